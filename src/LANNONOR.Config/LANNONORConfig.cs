/*
 * Persists public instance members through reflection. Fields and Properties choose which members
 * are stored. ReadKeysFromConfig parses one section with ReadSection and converts each value with
 * FromText. WriteKeysToConfig formats values with ToText through AddKey and merges them into the
 * file with ReplaceSection. SetConfigurationFileName must be called before the parameterless read
 * or write. The section name comes from SetConfigurationSection or else from the runtime class
 * name.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Reflection;

namespace LANNONOR.Config
{
    /// <summary>
    /// Settings base class: the public fields and properties of the subclass are read from and
    /// written to one section of an INI-style file ("[Section]" then "Key=Value" lines). A key
    /// missing from the file leaves the member's default. The section defaults to the class name.
    /// </summary>
    public class LANNONORConfig
    {
        private string configFileName;
        private string configSection;
        /// <summary>
        /// No member resets readOnly, and Copy carries it over to the new object.
        /// </summary>
        private bool readOnly;

        /// <summary>Callers pass true or false; nothing here depends on it.</summary>
        public LANNONORConfig(bool flag)
        {
        }

        public LANNONORConfig()
        {
        }

        public void SetConfigurationFileName(string fileName)
        {
            configFileName = fileName;
        }

        public void SetConfigurationSection(string section)
        {
            configSection = section;
        }

        /// <summary>After this, WriteKeysToConfig writes nothing.</summary>
        public void SetReadOnly()
        {
            readOnly = true;
        }

        /// <summary>A memberwise copy, keeping the file name, section and private fields.</summary>
        public LANNONORConfig Copy()
        {
            // The clone is shallow, so the copy and the original share any reference-type members.
            return (LANNONORConfig)MemberwiseClone();
        }

        public void ReadKeysFromConfig()
        {
            // When there is no file, no file name or no matching section, the members keep their
            // current values rather than being reset.
            if (String.IsNullOrEmpty(configFileName) || !File.Exists(configFileName))
                return;
            Dictionary<string, string> keys = ReadSection(File.ReadAllLines(configFileName), Section);
            if (keys == null)
                return;
            string value;
            // The dictionary ignores case, so a member named Baud also picks up a "baud=" line. A
            // conversion error throws partway through, leaving the members read before it already
            // set.
            foreach (FieldInfo f in Fields())
                if (keys.TryGetValue(f.Name, out value))
                    f.SetValue(this, FromText(value, f.FieldType));
            foreach (PropertyInfo p in Properties())
                if (keys.TryGetValue(p.Name, out value))
                    p.SetValue(this, FromText(value, p.PropertyType), null);
        }

        public void WriteKeysToConfig()
        {
            WriteKeysToConfig(configFileName);
        }

        /// <summary>Writes this object's section into the named file, keeping its other sections.</summary>
        public void WriteKeysToConfig(string fileName)
        {
            if (readOnly)
                return;
            var section = new List<string>();
            // Owned names are collected without regard to case, so ReplaceSection drops old lines
            // for these keys however they were capitalised.
            var own = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            foreach (FieldInfo f in Fields())
            {
                own.Add(f.Name);
                AddKey(section, f.Name, f.GetValue(this));
            }
            foreach (PropertyInfo p in Properties())
            {
                own.Add(p.Name);
                AddKey(section, p.Name, p.GetValue(this, null));
            }
            // A missing file is treated as empty and is created containing only this section.
            string[] lines = File.Exists(fileName) ? File.ReadAllLines(fileName) : new string[0];
            File.WriteAllLines(fileName, ReplaceSection(lines, Section, section, own));
        }

        private string Section
        {
            // GetType returns the subclass, so each settings class gets its own section unless one
            // is named explicitly.
            get { return String.IsNullOrEmpty(configSection) ? GetType().Name : configSection; }
        }

        private IEnumerable<FieldInfo> Fields()
        {
            // Readonly fields are skipped because they could not be set back when read.
            foreach (FieldInfo f in GetType().GetFields(BindingFlags.Public | BindingFlags.Instance))
                if (!f.IsInitOnly && IsStored(f.FieldType))
                    yield return f;
        }

        private IEnumerable<PropertyInfo> Properties()
        {
            // A property needs both a getter and a setter, and indexers are excluded because they
            // have no single value to store.
            foreach (PropertyInfo p in GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance))
                if (p.CanRead && p.CanWrite && p.GetIndexParameters().Length == 0 && IsStored(p.PropertyType))
                    yield return p;
        }

        /// <summary>
        /// Types must match exactly, so members that are enums, long or nullable are neither read
        /// nor written.
        /// </summary>
        private static readonly Type[] storedTypes =
        {
            typeof(string), typeof(bool), typeof(int), typeof(double), typeof(float), typeof(decimal),
            typeof(DateTime), typeof(Guid), typeof(Color)
        };

        private static bool IsStored(Type t)
        {
            return Array.IndexOf(storedTypes, t) >= 0;
        }

        private static void AddKey(List<string> section, string name, object value)
        {
            if (value != null)  // a null string is left out, so it reads back as its default
                section.Add(name + "=" + ToText(value));
        }

        private static string ToText(object value)
        {
            if (value is Color)
            {
                Color c = (Color)value;
                // Known colors are written by name, such as "Red". Any other color is written as
                // "A,R,G,B", for example "255,16,32,48".
                return c.IsNamedColor ? c.Name : String.Format("{0},{1},{2},{3}", c.A, c.R, c.G, c.B);
            }
            if (value is DateTime)
                return ((DateTime)value).ToString("o", CultureInfo.InvariantCulture);
            if (value is double)
                return ((double)value).ToString("R", CultureInfo.InvariantCulture);
            if (value is float)
                return ((float)value).ToString("R", CultureInfo.InvariantCulture);
            return Convert.ToString(value, CultureInfo.InvariantCulture);
        }

        private static object FromText(string text, Type t)
        {
            // The text after '=' is not trimmed, so any spaces after the '=' stay part of a string
            // value.
            if (t == typeof(string))
                return text;
            if (t == typeof(Color))
            {
                string[] argb = text.Split(',');
                // Only text with exactly four comma-separated parts is read as ARGB. For example,
                // "255,0,128,0" gives A=255, R=0, G=128, B=0. Any other text is looked up as a
                // color name.
                if (argb.Length != 4)
                    return Color.FromName(text);
                return Color.FromArgb(int.Parse(argb[0]), int.Parse(argb[1]), int.Parse(argb[2]), int.Parse(argb[3]));
            }
            if (t == typeof(DateTime))
                return DateTime.Parse(text, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind);
            if (t == typeof(Guid))
                return new Guid(text);
            // The remaining stored types are bool, int, double, float and decimal, parsed with the
            // invariant culture.
            return Convert.ChangeType(text, t, CultureInfo.InvariantCulture);
        }

        private static bool IsHeader(string line, out string name)
        {
            string s = line.Trim();
            bool header = s.StartsWith("[") && s.EndsWith("]");
            // Both the whole line and the bracketed name are trimmed, so "  [ Port ] " names the
            // section "Port".
            name = header ? s.Substring(1, s.Length - 2).Trim() : null;
            return header;
        }

        /// <summary>The section's keys, or null when the file has no such section.</summary>
        private static Dictionary<string, string> ReadSection(string[] lines, string section)
        {
            // The dictionary stays null until a matching header appears. This lets a missing
            // section return null while an empty section returns an empty dictionary.
            Dictionary<string, string> keys = null;
            bool inSection = false;
            foreach (string line in lines)
            {
                string name;
                if (IsHeader(line, out name))
                {
                    // Any other header ends the section. If the same section appears again, its
                    // keys are merged into the same dictionary, and a later duplicate key
                    // overwrites an earlier one.
                    inSection = String.Equals(name, section, StringComparison.OrdinalIgnoreCase);
                    if (inSection && keys == null)
                        keys = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                }
                else if (inSection)
                {
                    int eq = line.IndexOf('=');
                    // Lines without '=', or that begin with it, are skipped. Lines before the
                    // first header are never read.
                    if (eq > 0)
                        keys[line.Substring(0, eq).Trim()] = line.Substring(eq + 1);
                }
            }
            return keys;
        }

        /// <summary>The section rewritten with these keys; keys of the section that belong to
        /// another class (two settings classes can share a section) are kept.</summary>
        private static List<string> ReplaceSection(string[] lines, string section, List<string> keys, HashSet<string> own)
        {
            var result = new List<string>();
            var others = new List<string>();
            bool inSection = false;
            foreach (string line in lines)
            {
                string name;
                if (IsHeader(line, out name))
                    inSection = String.Equals(name, section, StringComparison.OrdinalIgnoreCase);
                else if (inSection && line.IndexOf('=') > 0 && !own.Contains(line.Substring(0, line.IndexOf('=')).Trim()))
                    others.Add(line);
                // The section's own header is left out too, because inSection is already true when
                // that header is reached.
                if (!inSection)
                    result.Add(line);
            }
            // The section is always written at the end of the file, even if it stood elsewhere,
            // and repeated sections merge into one. For example, "[A] x=1 [B] y=2 [A] z=3",
            // written by an owner of x, becomes "[B] y=2 [A] z=3 x=…".
            result.Add("[" + section + "]");
            result.AddRange(others);
            result.AddRange(keys);
            return result;
        }
    }
}
