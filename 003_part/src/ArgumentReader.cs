using System;
using System.Collections.Generic;

namespace GalroVia.H264LevelEditor
{
    /// <summary>
    /// Collects switches from the process command line, keyed by the switch text including its
    /// prefix, e.g. "-i". A switch starts with "-" or "/" and takes the next argument as its value
    /// unless that is a switch too. Arguments that neither are a switch nor follow one are ignored.
    /// </summary>
    internal sealed class ArgumentReader
    {
        private readonly Dictionary<string, string> switches = new Dictionary<string, string>();
        private readonly bool caseInsensitive;
        private readonly int count;

        public ArgumentReader(bool caseInsensitive)
        {
            this.caseInsensitive = caseInsensitive;
            // Element 0 is the program's path, which under Mono starts with "/".
            string[] args = Environment.GetCommandLineArgs();
            this.count = args.Length - 1;
            for (int i = 1; i < args.Length; i++)
            {
                if (IsSwitch(args[i]))
                {
                    string name = args[i];
                    string value = null;
                    if (i + 1 < args.Length && !IsSwitch(args[i + 1]))
                    {
                        value = args[++i];
                    }
                    this.switches[this.Key(name)] = value;
                }
            }
        }

        private static bool IsSwitch(string element)
        {
            return element.StartsWith("-") || element.StartsWith("/");
        }

        private string Key(string name)
        {
            return this.caseInsensitive ? name.ToLowerInvariant() : name;
        }

        /// <summary>
        /// The number of arguments, the program's path left out.
        /// </summary>
        public int Count()
        {
            return this.count;
        }

        /// <summary>
        /// Whether the switch was given.
        /// </summary>
        public bool IsSwitchPresent(string name)
        {
            return this.switches.ContainsKey(this.Key(name));
        }

        /// <summary>
        /// Whether any of the switches was given.
        /// </summary>
        public bool IsAnySwitchPresent(string[] names)
        {
            return Array.Exists(names, this.IsSwitchPresent);
        }

        /// <summary>
        /// The switch's value converted to T; defaultValue when the switch is missing, or when it
        /// was given without a value unless allowEmpty is set.
        /// </summary>
        public T GetSwitchValue<T>(string name, T defaultValue, bool allowEmpty)
        {
            string value;
            if (!this.switches.TryGetValue(this.Key(name), out value) || (string.IsNullOrEmpty(value) && !allowEmpty))
            {
                return defaultValue;
            }
            return (T)Convert.ChangeType(value, typeof(T));
        }

        /// <summary>
        /// The switches given that are not among known.
        /// </summary>
        public string[] GetUnknownSwitches(string[] known)
        {
            List<string> unknown = new List<string>(this.switches.Keys);
            unknown.RemoveAll(name => Array.Exists(known, k => this.Key(k) == name));
            return unknown.ToArray();
        }
    }
}
