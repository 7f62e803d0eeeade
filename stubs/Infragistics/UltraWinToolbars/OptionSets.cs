// Stand-in for the option sets of Infragistics.Win.UltraWinToolbars (Infragistics, not served by any registry), written from the project's calls.
// State buttons in one option set are checked one at a time.
using System;
using System.Collections;
using System.Collections.Generic;

namespace Infragistics.Win.UltraWinToolbars
{
    public class OptionSetToolsCollection : IEnumerable
    {
        internal readonly List<StateButtonTool> list = new List<StateButtonTool>();
        private readonly OptionSet set;
        internal OptionSetToolsCollection(OptionSet set) { this.set = set; }

        public int Count { get { return list.Count; } }

        public void AddToolRange(string[] keys)
        {
            foreach (var k in keys)
            {
                var t = set.manager.Tools[k] as StateButtonTool;
                if (t == null || list.Contains(t)) continue;
                t.optionSet = set;
                list.Add(t);
            }
        }

        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class OptionSet
    {
        internal readonly UltraToolbarsManager manager;
        internal OptionSet(UltraToolbarsManager manager, bool allowAllUp, string key) { this.manager = manager; AllowAllUp = allowAllUp; Key = key; Tools = new OptionSetToolsCollection(this); }
        public string Key { get; private set; }
        public bool AllowAllUp { get; set; }
        public OptionSetToolsCollection Tools { get; private set; }
    }

    public class OptionSetsCollection : IEnumerable
    {
        private readonly List<OptionSet> list = new List<OptionSet>();
        private readonly UltraToolbarsManager manager;
        internal OptionSetsCollection(UltraToolbarsManager manager) { this.manager = manager; }

        public int Count { get { return list.Count; } }
        public OptionSet this[int index] { get { return list[index]; } }
        public OptionSet this[string key] { get { return list.Find(s => s.Key == key); } }
        public bool Exists(string key) { return list.Exists(s => s.Key == key); }

        /// <summary>Adds a set and returns its index.</summary>
        public int Add(bool allowAllUp, string key) { list.Add(new OptionSet(manager, allowAllUp, key)); return list.Count - 1; }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }
}
