/*
 * Keeps an INI text as an ordered list of lines and reads and edits it in place. Every lookup
 * first finds a section header by regex and then scans forward until the next header. Edits
 * rewrite, insert or remove single lines, set HasChanged, and leave all other lines, comments and
 * blank lines untouched until Save writes the list back. Option splits a command-line prototype
 * into '|'-separated aliases and classifies from them whether the option takes a value.
 */
namespace QuaroZo.Commons.Config {
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Text;
    using System.Text.RegularExpressions;
    
    
    public class IniFile : IEnumerable<string> {
        
        /// <summary>
        /// CommentKey prefixes the first character, '#'; SetValue and GetSection test for the same
        /// two characters with their own "^[#;]" pattern.
        /// </summary>
        private const string COMMENT_CHARACTERS = "#;";
        
        /// <summary>
        /// The key is everything before the first '=' after leading spaces or tabs, and the value
        /// is everything after it, so "  port = 80" gives key "port " and value " 80", which
        /// callers trim. A commented line "#port=80" yields key "#port", so it never matches
        /// "port".
        /// </summary>
        private static readonly Regex REGEX_ENTRY = new Regex("^[ \\t]*(?<key>([^=])+)=(?<value>.*)$");
        
        /// <summary>
        /// The '[' must be in the first column and the name ends at the first ']', so "[db] x"
        /// gives "db" and "  [db]" is not a header.
        /// </summary>
        private static readonly Regex REGEX_SECTION = new Regex("^(\\[(?<section>[^\\]]+)\\])");
        
        /// <summary>
        /// All reads and edits work on this list; the indices returned by the search helpers are
        /// positions in it and go stale after any insert or removal.
        /// </summary>
        private List<string> m_lines;
        
        public string FileName {get;set;}
        
        public IniFile() {
            this.m_lines = new List<string>();
        }
        
        public IniFile(string filename) {
            this.FileName = filename;
            this.m_lines = File.ReadAllLines(filename, Encoding.Default).ToList();
        }
        
        public IniFile(IEnumerable<string> content) {
            Expect.NotNull(content, "content");
            this.m_lines = content.ToList();
        }
        
        /// <summary>
        /// FileName must be set. The content constructor leaves it null. Lines are written in the
        /// system's ANSI code page, the one the file constructor reads them in.
        /// </summary>
        public void Save() {
            File.WriteAllLines(this.FileName, this.m_lines.ToArray(), Encoding.Default);
            this.HasChanged = false;
        }
        
        public int LinesCount {
            get {
                return this.m_lines.Count;
            }
        }
        
        /// <summary>
        /// Only the first active match in the section is commented. Because the prefixed line's key
        /// becomes "#key", later lookups no longer find it.
        /// </summary>
        public bool CommentKey(string section, string key, bool caseSensitive) {
            int keyLineIndex = this.SearchKeyLine(section, key, caseSensitive);
            if ((keyLineIndex < 0)) {
                return false;
            }
            this.m_lines[keyLineIndex] = (COMMENT_CHARACTERS[0] + (this.m_lines[keyLineIndex]));
            this.HasChanged = true;
            return true;
        }
        
        /// <summary>
        /// Removes only the first matching line, so a duplicate further down the section becomes
        /// the one GetValue returns.
        /// </summary>
        public bool DeleteKey(string section, string key, bool caseSensitive) {
            int keyLineIndex = this.SearchKeyLine(section, key, caseSensitive);
            if ((keyLineIndex < 0)) {
                return false;
            }
            this.m_lines.RemoveAt(keyLineIndex);
            this.HasChanged = true;
            return true;
        }
        
        public string GetValue(string section, string key) {
            return this.GetValue(section, key, true);
        }
        
        /// <summary>
        /// Returns null when the section or key is missing and an empty string for "key=". Only the
        /// first '=' splits, so "url=a=b" gives "a=b".
        /// </summary>
        public string GetValue(string section, string key, bool caseSensitive) {
            int keyLineIndex = this.SearchKeyLine(section, key, caseSensitive);
            if ((keyLineIndex < 0)) {
                return null;
            }
            return REGEX_ENTRY.Match(this.m_lines[keyLineIndex]).Groups["value"].Value.Trim();
        }
        
        public void SetValue(string section, string key, string value) {
            this.SetValue(section, key, value, true);
        }
        
        /// <summary>
        /// Order of attempts: replace an active entry; else, if the section is missing, append a
        /// header, the entry and a blank line at the end; else revive a commented entry holding the
        /// same value; else insert after the last commented entry for the key, or directly after
        /// the header.
        /// </summary>
        public void SetValue(string section, string key, string value, bool caseSensitive) {
            Expect.NotNull(section, "section");
            Expect.NotNull(key, "key");
            try {
                int keyLine = this.SearchKeyLine(section, key, caseSensitive);
                if ((keyLine >= 0)) {
                    // The line is rebuilt as key=value without spaces or indentation, using the
                    // caller's casing of the key.
                    this.m_lines[keyLine] = (key + ("=" + value));
                    return;
                }
                int sectionLineIndex = this.SearchSectionLine(section, caseSensitive);
                if ((sectionLineIndex < 0)) {
                    this.m_lines.Add("[" + (section + "]"));
                    this.m_lines.Add(key + ("=" + value));
                    this.m_lines.Add(string.Empty);
                    return;
                }
                int commentedKeyLine = -1;
                StringComparison comparison = (caseSensitive) ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
                for (int i = sectionLineIndex + 1; (i < this.m_lines.Count); i++) {
                    // Lines are trimmed here, so any line starting with '[' after trimming ends
                    // the section scan.
                    string line = this.m_lines[i].Trim();
                    if ((line != string.Empty)) {
                        if (line.StartsWith("[")) {
                            break;
                        }
                        if (Regex.IsMatch(line, "^[#;]")) {
                            string lineWithoutComment = line.Substring(1);
                            // Splits on every '=' and compares untrimmed parts: "#port=80" matches
                            // key "port" and value "80", but "# port=80" and a value holding '='
                            // do not.
                            string[] parts = lineWithoutComment.Split('=');
                            if (((parts.Length >= 2) 
                                        && parts[0].Equals(key, comparison))) {
                                if (parts[1].Equals(value, StringComparison.Ordinal)) {
                                    // With "#port=80" and value "80", the line simply becomes
                                    // "port=80" and nothing is inserted.
                                    this.m_lines[i] = lineWithoutComment;
                                    return;
                                }
                                // The scan continues, so the last commented occurrence of the key
                                // in the section is kept.
                                commentedKeyLine = i;
                            }
                        }
                    }
                }
                // commentedKeyLine is at least 1 when set, since the scan starts after the section header.
                if ((commentedKeyLine > 0)) {
                    // Puts the new entry right below its commented form, e.g. "#port=80" followed
                    // by "port=81".
                    this.m_lines.Insert((commentedKeyLine + 1), key + ("=" + value));
                    return;
                }
                this.m_lines.Insert((sectionLineIndex + 1), key + ("=" + value));
            }
            finally {
                // Setting the flag in finally marks the file changed on every return path.
                this.HasChanged = true;
            }
        }
        
        /// <summary>
        /// The section is always matched case-insensitively. Keys and values are stored untrimmed,
        /// so "a = 1" gives key "a " and value " 1". The first occurrence of a key wins, and a
        /// missing section gives an empty dictionary.
        /// </summary>
        public IDictionary<string, string> GetSection(string section) {
            Dictionary<string, string> result = new Dictionary<string, string>();
            int sectionLineIndex = this.SearchSectionLine(section, false);
            if ((sectionLineIndex < 0)) {
                return result;
            }
            for (int i = (sectionLineIndex + 1); (i < this.m_lines.Count); i++) {
                string line = this.m_lines[i].Trim();
                if ((line != string.Empty)) {
                    if (line.StartsWith("[")) {
                        break;
                    }
                    if (!Regex.IsMatch(line, "^[#;]")) {
                        Match m = REGEX_ENTRY.Match(line);
                        if ((m.Success && (result.ContainsKey(m.Groups["key"].Value) == false))) {
                            result.Add(m.Groups["key"].Value, m.Groups["value"].Value);
                        }
                    }
                }
            }
            return result;
        }
        
        /// <summary>
        /// Yields names lazily in file order, untrimmed and with duplicates, reading the current
        /// lines as it goes.
        /// </summary>
        public IEnumerable<string> GetAllSections() {
            for (int i = 0; (i < this.m_lines.Count); i++) {
                Match m = REGEX_SECTION.Match(this.m_lines[i]);
                if (m.Success) {
                    yield return m.Groups["section"].Value;
                }
            }
        }
        
        /// <summary>
        /// Counts distinct active keys, with the same case-insensitive section match as GetSection.
        /// </summary>
        public int KeyValueCount(string section) {
            return this.GetSection(section).Count;
        }
        
        /// <summary>
        /// Set by edits and cleared only by Save; the constructors leave it false.
        /// </summary>
        public bool HasChanged {get; private set;}
        
        /// <summary>
        /// Enumerates raw lines, comments and blanks included; editing the file during enumeration
        /// makes the List enumerator throw.
        /// </summary>
        public IEnumerator<string> GetEnumerator() {
            return this.m_lines.GetEnumerator();
        }
        
        /// <summary>
        /// Returns the first header whose trimmed name matches, or -1.
        /// </summary>
        private int SearchSectionLine(string section, bool caseSensitive) {
            StringComparison comparison = (caseSensitive) ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            for (int i = 0; (i < this.m_lines.Count); i++) {
                Match m = REGEX_SECTION.Match(this.m_lines[i]);
                if ((m.Success && m.Groups["section"].Value.Trim().Equals(section, comparison))) {
                    return i;
                }
            }
            return -1;
        }
        
        /// <summary>
        /// Stops with -1 at the next first-column header. Blank lines and comments never match,
        /// because they fail the regex or keep their comment character in the key.
        /// </summary>
        private int SearchKeyLine(string section, string key, bool caseSensitive) {
            StringComparison comparison = (caseSensitive) ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            int sectionLineIndex = this.SearchSectionLine(section, caseSensitive);
            if ((sectionLineIndex >= 0)) {
                for (int i = (sectionLineIndex + 1); (i < this.m_lines.Count); i++) {
                    string line = this.m_lines[i];
                    if (REGEX_SECTION.IsMatch(line)) {
                        return -1;
                    }
                    Match m = REGEX_ENTRY.Match(this.m_lines[i]);
                    if ((m.Success && m.Groups["key"].Value.Trim().Equals(key, comparison))) {
                        return i;
                    }
                }
            }
            return -1;
        }
        
        IEnumerator IEnumerable.GetEnumerator() {
            return this.GetEnumerator();
        }
    }
    
    /// <summary>
    /// The prototype is split into aliases and its value kind is fixed once, in the constructor.
    /// </summary>
    public class Option {
        
        private string prototype;
        
        private string description;
        
        private Action<string> action;
        
        private string[] prototypes;
        
        private OptionValue type;
        
        public Option(string prototype, string description, Action<string> action) {
            this.prototype = prototype;
            // "n|name=" becomes the aliases "n" and "name=".
            this.prototypes = prototype.Split('|');
            this.description = description;
            this.action = action;
            this.type = this.GetOptionValue();
        }
        
        public string Prototype {
            get {
                return this.prototype;
            }
        }
        
        public string Description {
            get {
                return this.description;
            }
        }
        
        public Action<string> Action {
            get {
                return this.action;
            }
        }
        
        internal string[] Prototypes {
            get {
                return this.prototypes;
            }
        }
        
        internal OptionValue OptionValue {
            get {
                return this.type;
            }
        }
        
        /// <summary>
        /// Aliases are checked in order, '=' before ':' within each, so "o|out=" is Required,
        /// "c:|x=" is Optional and "v|verbose" is None.
        /// </summary>
        private OptionValue GetOptionValue() {
            foreach (string str in this.Prototypes) {
                if ((str.IndexOf('=') >= 0)) {
                    return OptionValue.Required;
                }
                if ((str.IndexOf(':') >= 0)) {
                    return OptionValue.Optional;
                }
            }
            return OptionValue.None;
        }
        
        public override string ToString() {
            return this.Prototype;
        }
    }
}
