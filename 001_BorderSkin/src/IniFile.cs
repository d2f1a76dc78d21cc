using System;
using System.Collections.Generic;
using System.IO;

namespace BorderSkin;

/// <summary>
/// An ini file: [Section] headers, Key=Value lines and ; comments, names compared without case.
/// A missing file reads as empty.
/// </summary>
public class IniFile
{
    private readonly Dictionary<string, Dictionary<string, string>> Sections = new Dictionary<string, Dictionary<string, string>>(StringComparer.OrdinalIgnoreCase);

    public IniFile(string Path)
    {
        if (!File.Exists(Path))
        {
            return;
        }
        Dictionary<string, string> Section = null;
        foreach (string RawLine in File.ReadAllLines(Path))
        {
            string Line = RawLine.Trim();
            if (Line.StartsWith("[") && Line.EndsWith("]"))
            {
                string Name = Line.Substring(1, Line.Length - 2).Trim();
                if (!Sections.TryGetValue(Name, out Section))
                {
                    Section = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                    Sections.Add(Name, Section);
                }
            }
            else if (Section != null && !Line.StartsWith(";") && Line.Contains("="))
            {
                int Equal = Line.IndexOf('=');
                Section[Line.Substring(0, Equal).Trim()] = Line.Substring(Equal + 1).Trim();
            }
        }
    }

    public string GetValue(string Section, string Key, string Default)
    {
        if (Sections.TryGetValue(Section, out Dictionary<string, string> Keys) && Keys.TryGetValue(Key, out string Value))
        {
            return Value;
        }
        return Default;
    }

    public int GetValue(string Section, string Key, int Default)
    {
        return int.TryParse(GetValue(Section, Key, ""), out int Value) ? Value : Default;
    }

    public bool GetValue(string Section, string Key, bool Default)
    {
        return bool.TryParse(GetValue(Section, Key, ""), out bool Value) ? Value : Default;
    }

    public List<string> GetKeys(string Section)
    {
        if (Sections.TryGetValue(Section, out Dictionary<string, string> Keys))
        {
            return new List<string>(Keys.Keys);
        }
        return new List<string>();
    }
}
