using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace VALRETIA.Framework.Text
{
    /// <summary>
    /// Language texts of one program (AppName), read from the language file
    /// "&lt;LangFilePath&gt;\&lt;AppName&gt;_&lt;Language&gt;.lang", else the file of the neutral language
    /// ("en" for "en-US"). The file has sections and keys:
    /// <code>
    /// ; comment
    /// [Section]
    /// Key=Text with \(0), \(1) for the arguments and \n for a new line
    /// </code>
    /// A key is read as "Section.Key", case-insensitive.
    /// </summary>
    public class NLS
    {
        /// <summary>Result codes of the lookups.</summary>
        public const int NLS_OK = 0, NLS_NOT_FOUND = 1, NLS_SUBSTITUTE_ERROR = 2, NLS_VALUE_ERROR = 3;

        private readonly Dictionary<string, string> _texts = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private string _language = "";

        public NLS()
        {
        }

        public NLS(string appName, string language, string path)
        {
            AppName = appName;
            LangFilePath = path;
            Language = language;
        }

        public string AppName { get; set; } = "";
        public string LangFilePath { get; set; } = "";
        /// <summary>The last error of loading a language file or of a lookup, "" when it was read or found.</summary>
        public string LastError { get; private set; } = "";

        /// <summary>Setting it reads the language file of that language.</summary>
        public string Language
        {
            get => _language;
            set
            {
                _texts.Clear();
                LastError = "";
                string file = FindLanguageFile(value);
                if (file == null)
                {
                    LastError = $"No language file for '{AppName}' and language '{value}' in '{LangFilePath}'";
                    return;
                }
                try
                {
                    ReadFile(file);
                    _language = value;
                }
                catch (Exception ex)
                {
                    LastError = $"{file}: {ex.Message}";
                }
            }
        }

        public string GetNLString(string key, params object[] args)
        {
            int rc = 0;
            return GetNLString(key, ref rc, args);
        }

        /// <summary>The text of "Section.Key" with its arguments; rc is 0, or 1 when the key is missing
        /// (the key is returned) or 2 when an argument is missing.</summary>
        public string GetNLString(string key, ref int rc, params object[] args)
        {
            if (!_texts.TryGetValue(key, out string text))
            {
                rc = NLS_NOT_FOUND;
                LastError = $"Key '{key}' not found";
                return key;
            }
            rc = NLS_OK;
            LastError = "";
            return Substitute(text, args, ref rc);
        }

        /// <summary>The integer value of "Section.Key"; rc 3 when it is not a number.</summary>
        public int GetNLInt(string key, ref int rc)
        {
            string text = GetNLString(key, ref rc);
            if (rc != NLS_OK) return 0;
            if (int.TryParse(text.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out int value)) return value;
            rc = NLS_VALUE_ERROR;
            return 0;
        }

        public string NLTranslate(string chapter, string key, params string[] subst)
        {
            return GetNLString(chapter + "." + key, subst);
        }

        /// <summary>Replaces \(n) with argument n and \n with a new line.</summary>
        internal static string Substitute(string text, object[] args, ref int rc)
        {
            var sb = new StringBuilder();
            for (int i = 0; i < text.Length; i++)
            {
                char c = text[i];
                if (c == '\\' && i + 1 < text.Length)
                {
                    char next = text[i + 1];
                    if (next == 'n') { sb.Append('\n'); i++; continue; }
                    if (next == '\\') { sb.Append('\\'); i++; continue; }
                    int close = text.IndexOf(')', i);
                    if (next == '(' && close > i && int.TryParse(text.Substring(i + 2, close - i - 2), out int n))
                    {
                        if (args != null && n < args.Length) sb.Append(Convert.ToString(args[n], CultureInfo.CurrentCulture));
                        else rc = NLS_SUBSTITUTE_ERROR;
                        i = close;
                        continue;
                    }
                }
                sb.Append(c);
            }
            return sb.ToString();
        }

        private string FindLanguageFile(string language)
        {
            if (string.IsNullOrEmpty(language) || string.IsNullOrEmpty(LangFilePath)) return null;
            string folder = LangFilePath.Replace('\\', Path.DirectorySeparatorChar);
            if (!Directory.Exists(folder)) return null;
            var names = new List<string> { $"{AppName}_{language}.lang" };
            int dash = language.IndexOf('-');
            if (dash > 0) names.Add($"{AppName}_{language.Substring(0, dash)}.lang");
            string[] files = Directory.GetFiles(folder, "*.lang");
            foreach (string name in names)
            {
                string found = files.FirstOrDefault(f => string.Equals(Path.GetFileName(f), name, StringComparison.OrdinalIgnoreCase));
                if (found != null) return found;
            }
            return null;
        }

        private void ReadFile(string file)
        {
            string section = "";
            int lineNo = 0;
            foreach (string raw in File.ReadAllLines(file, Encoding.UTF8))
            {
                lineNo++;
                string line = raw.Trim();
                if (line.Length == 0 || line.StartsWith(";")) continue;
                if (line.StartsWith("[") && line.EndsWith("]"))
                {
                    section = line.Substring(1, line.Length - 2).Trim();
                    continue;
                }
                int eq = line.IndexOf('=');
                if (eq <= 0) throw new InvalidDataException($"line {lineNo}: no key=text");
                _texts[section + "." + line.Substring(0, eq).Trim()] = line.Substring(eq + 1);
            }
        }
    }
}
