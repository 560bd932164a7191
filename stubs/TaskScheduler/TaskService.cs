// Stand-in for the Microsoft.Win32.TaskScheduler library (the Windows Task Scheduler wrapper; not available
// on Mono/Linux). Holds only the members the program calls. Registered tasks are kept in a text file, one
// line per task: name<TAB>description<TAB>triggers<TAB>actions<TAB>runlevel/group. The file is
// $TASKSCHEDULER_FILE, else TaskScheduler/tasks.txt under the user's application data folder (else temp).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Microsoft.Win32.TaskScheduler
{
    public sealed class TaskService : IDisposable
    {
        public TaskFolder RootFolder
        {
            get { return new TaskFolder(); }
        }

        public TaskDefinition NewTask()
        {
            return new TaskDefinition();
        }

        /// <summary>
        /// Dispose does nothing here, while the real TaskService releases its connection to the
        /// Task Scheduler service.
        /// </summary>
        public void Dispose()
        {
        }
    }

    public sealed class TaskDefinition
    {
        public TaskRegistrationInfo RegistrationInfo { get; } = new TaskRegistrationInfo();
        public List<LogonTrigger> Triggers { get; } = new List<LogonTrigger>();
        public List<ExecAction> Actions { get; } = new List<ExecAction>();
        public TaskPrincipal Principal { get; } = new TaskPrincipal();
    }

    public sealed class TaskRegistrationInfo
    {
        public string Description { get; set; }
    }

    public sealed class LogonTrigger
    {
        public TimeSpan Delay { get; set; }

        public override string ToString()
        {
            return "Logon, delay " + Delay;
        }
    }

    public sealed class ExecAction
    {
        private readonly string path;
        private readonly string arguments;

        /// <summary>
        /// The workingDirectory argument is ignored, unlike the real ExecAction, which keeps it as
        /// its WorkingDirectory property.
        /// </summary>
        public ExecAction(string path, string arguments, string workingDirectory)
        {
            this.path = path;
            this.arguments = arguments;
        }

        public override string ToString()
        {
            return string.IsNullOrEmpty(arguments) ? path : path + " " + arguments;
        }
    }

    public enum TaskRunLevel
    {
        LUA,
        Highest
    }

    public sealed class TaskPrincipal
    {
        public TaskRunLevel RunLevel { get; set; }
        public string GroupId { get; set; }
    }

    public sealed class TaskFolder
    {
        /// <summary>
        /// This returns nothing, unlike the real RegisterTaskDefinition, which returns the
        /// registered Task.
        /// </summary>
        public void RegisterTaskDefinition(string path, TaskDefinition definition)
        {
            string[] fields =
            {
                path,
                definition.RegistrationInfo.Description,
                string.Join("; ", definition.Triggers),
                string.Join("; ", definition.Actions),
                definition.Principal.RunLevel + "/" + definition.Principal.GroupId
            };
            List<string> lines = ReadTasks().Where(line => !IsTask(line, path)).ToList();
            lines.Add(string.Join("\t", fields.Select(field => (field ?? "").Replace('\t', ' ').Replace('\r', ' ').Replace('\n', ' '))));
            Directory.CreateDirectory(Path.GetDirectoryName(TasksFile()));
            File.WriteAllLines(TasksFile(), lines);
        }

        public void DeleteTask(string name)
        {
            List<string> lines = ReadTasks();
            if (lines.RemoveAll(line => IsTask(line, name)) == 0)
                throw new FileNotFoundException("The task \"" + name + "\" does not exist.", name);
            File.WriteAllLines(TasksFile(), lines);
        }

        private static bool IsTask(string line, string name)
        {
            return string.Equals(line.Split('\t')[0], name, StringComparison.OrdinalIgnoreCase);
        }

        private static List<string> ReadTasks()
        {
            string file = TasksFile();
            return File.Exists(file) ? File.ReadAllLines(file).Where(line => line.Length > 0).ToList() : new List<string>();
        }

        private static string TasksFile()
        {
            string file = Environment.GetEnvironmentVariable("TASKSCHEDULER_FILE");
            if (!string.IsNullOrEmpty(file))
                return Path.GetFullPath(file);
            string folder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            if (string.IsNullOrEmpty(folder))
                folder = Path.GetTempPath();
            return Path.Combine(folder, "TaskScheduler", "tasks.txt");
        }
    }
}
