// Stand-in for System.Management (WMI, not available on Mono/Linux: Mono's ManagementObjectSearcher.Get
// throws NotImplementedException). Answers only the class the program queries, Win32_OperatingSystem,
// with one object whose Caption is this machine's OS name; any other class gives an empty collection.
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;

namespace System.Management
{
    public class ManagementObjectSearcher
    {
        private readonly string queryString;

        /// <summary>
        /// The scope argument is ignored here, while the library's searcher runs the query in that
        /// WMI scope.
        /// </summary>
        public ManagementObjectSearcher(string scope, string queryString)
        {
            this.queryString = queryString;
        }

        public ManagementObjectCollection Get()
        {
            var objects = new List<ManagementObject>();
            Match match = Regex.Match(queryString ?? "", @"^\s*SELECT\s+.+?\s+FROM\s+(\w+)", RegexOptions.IgnoreCase);
            if (match.Success && string.Equals(match.Groups[1].Value, "Win32_OperatingSystem", StringComparison.OrdinalIgnoreCase))
            {
                var os = new ManagementObject();
                os.Properties["Caption"] = OperatingSystemName();
                objects.Add(os);
            }
            return new ManagementObjectCollection(objects);
        }

        // PRETTY_NAME from /etc/os-release, else the runtime's description of the OS.
        private static string OperatingSystemName()
        {
            try
            {
                foreach (string line in File.ReadAllLines("/etc/os-release"))
                {
                    if (line.StartsWith("PRETTY_NAME=", StringComparison.Ordinal))
                        return line.Substring("PRETTY_NAME=".Length).Trim().Trim('"', '\'');
                }
            }
            catch (IOException)
            {
            }
            catch (UnauthorizedAccessException)
            {
            }
            return Environment.OSVersion.ToString();
        }
    }

    public class ManagementObjectCollection : IEnumerable
    {
        private readonly List<ManagementObject> objects;

        internal ManagementObjectCollection(List<ManagementObject> objects)
        {
            this.objects = objects;
        }

        public IEnumerator GetEnumerator()
        {
            return objects.GetEnumerator();
        }
    }

    public class ManagementObject
    {
        internal readonly Dictionary<string, object> Properties = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        public object this[string propertyName]
        {
            // An unknown property name throws KeyNotFoundException here, whereas the library
            // throws ManagementException.
            get { return Properties[propertyName]; }
        }
    }
}
