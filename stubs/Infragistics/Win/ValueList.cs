// Stand-in for Infragistics.Win value lists (not served by any registry), written from the project's calls.
using System;
using System.Collections;
using System.Collections.Generic;
using Infragistics.Shared;

namespace Infragistics.Win
{
    /// <summary>A list of value/text pairs that a column or editor shows instead of raw values.</summary>
    public interface IValueList
    {
        int ItemCount { get; }
        object GetValue(int index);
        int SelectedItemIndex { get; set; }
        string GetText(int index);
        string GetText(object dataValue, ref int index);
    }

    public class ValueListItem : SubObjectBase
    {
        public ValueListItem() { }
        public ValueListItem(object dataValue) { DataValue = dataValue; }
        public ValueListItem(object dataValue, string displayText) { DataValue = dataValue; DisplayText = displayText; }
        public object DataValue { get; set; }
        private string _displayText;
        public string DisplayText { get { return _displayText ?? (DataValue == null ? "" : DataValue.ToString()); } set { _displayText = value; } }
        public override string ToString() { return DisplayText; }
    }

    public class ValueListItemsCollection : IEnumerable
    {
        private readonly ValueList _owner;
        internal readonly List<ValueListItem> Items = new List<ValueListItem>();
        internal ValueListItemsCollection(ValueList owner) { _owner = owner; }
        internal Action Changed;
        public int Count { get { return Items.Count; } }
        public ValueListItem this[int index] { get { return Items[index]; } }
        public ValueListItem Add(object dataValue) { return Add(new ValueListItem(dataValue)); }
        public ValueListItem Add(object dataValue, string displayText) { return Add(new ValueListItem(dataValue, displayText)); }
        public ValueListItem Add(ValueListItem item) { Items.Add(item); _owner.Sort(); Changed?.Invoke(); return item; }
        public void AddRange(ValueListItem[] items) { Items.AddRange(items); _owner.Sort(); Changed?.Invoke(); }
        public void Clear() { Items.Clear(); Changed?.Invoke(); }
        public void RemoveAt(int index) { Items.RemoveAt(index); Changed?.Invoke(); }
        public void Remove(ValueListItem item) { Items.Remove(item); Changed?.Invoke(); }
        public IEnumerator GetEnumerator() { return Items.GetEnumerator(); }
    }

    public class ValueList : SubObjectBase, IValueList
    {
        private ValueListSortStyle _sortStyle;
        public ValueList() { ValueListItems = new ValueListItemsCollection(this); }
        public ValueList(string key) : this() { Key = key; }
        public string Key { get; set; }
        public ValueListItemsCollection ValueListItems { get; }
        public ValueListSortStyle SortStyle { get { return _sortStyle; } set { _sortStyle = value; Sort(); } }
        public int DropDownListWidth { get; set; }
        public DropDownListAlignment DropDownListAlignment { get; set; }
        public int SelectedIndex { get; set; } = -1;
        public int SelectedItemIndex { get { return SelectedIndex; } set { SelectedIndex = value; } }
        public ValueListItem SelectedItem { get { return SelectedIndex >= 0 && SelectedIndex < ValueListItems.Count ? ValueListItems[SelectedIndex] : null; } }

        internal void Sort()
        {
            Comparison<ValueListItem> cmp = null;
            switch (_sortStyle)
            {
                case ValueListSortStyle.Ascending: cmp = (a, b) => string.Compare(a.DisplayText, b.DisplayText, StringComparison.CurrentCultureIgnoreCase); break;
                case ValueListSortStyle.Descending: cmp = (a, b) => string.Compare(b.DisplayText, a.DisplayText, StringComparison.CurrentCultureIgnoreCase); break;
            }
            if (cmp != null) ValueListItems.Items.Sort(cmp);
        }

        public int FindStringExact(string text)
        {
            return ValueListItems.Items.FindIndex(i => string.Equals(i.DisplayText, text, StringComparison.CurrentCultureIgnoreCase));
        }
        public int FindString(string text)
        {
            return ValueListItems.Items.FindIndex(i => i.DisplayText.StartsWith(text ?? "", StringComparison.CurrentCultureIgnoreCase));
        }

        public int ItemCount { get { return ValueListItems.Count; } }
        public object GetValue(int index) { return ValueListItems[index].DataValue; }
        public string GetText(int index) { return ValueListItems[index].DisplayText; }
        public string GetText(object dataValue, ref int index)
        {
            for (int i = 0; i < ValueListItems.Count; i++)
                if (object.Equals(ValueListItems[i].DataValue, dataValue) || (dataValue != null && ValueListItems[i].DataValue != null && ValueListItems[i].DataValue.ToString() == dataValue.ToString()))
                { index = i; return ValueListItems[i].DisplayText; }
            index = -1;
            return null;
        }
    }

    public class ValueListsCollection : IEnumerable
    {
        private readonly List<ValueList> _items = new List<ValueList>();
        public int Count { get { return _items.Count; } }
        public ValueList Add(string key) { ValueList v = new ValueList(key); _items.Add(v); return v; }
        public ValueList Add(ValueList valueList) { _items.Add(valueList); return valueList; }
        public void Clear() { _items.Clear(); }
        public bool Exists(string key) { return _items.Exists(v => string.Equals(v.Key, key, StringComparison.OrdinalIgnoreCase)); }
        public ValueList this[int index] { get { return _items[index]; } }
        public ValueList this[string key]
        {
            get
            {
                ValueList v = _items.Find(x => string.Equals(x.Key, key, StringComparison.OrdinalIgnoreCase));
                if (v == null) throw new ArgumentException("Key not found: " + key);
                return v;
            }
        }
        public IEnumerator GetEnumerator() { return _items.GetEnumerator(); }
    }
}
