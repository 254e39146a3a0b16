// Stand-in for the Gantt control's item (KS.Gantt.GanttItem): an item in the chart's tree of groups and rows.
using System.Collections.Generic;
using System.Threading;

namespace KS.Gantt
{
  public class GanttItem
  {
    static int added;
    // The order in which items were added, so siblings keep their place under their parent.
    readonly int place = Interlocked.Increment(ref added);
    readonly Dictionary<string, object> properties = new Dictionary<string, object>();

    /// <summary>A row under the given group, or at the top of the chart when parent is null.</summary>
    public GanttItem(GroupItem parent, string key, string text) : this(parent, key, text, GanttItemType.ROW) { }

    protected GanttItem(GroupItem parent, string key, string text, GanttItemType itemType)
    {
      ParentItem = parent;
      Key = key;
      Text = text;
      ItemType = itemType;
    }

    public GroupItem ParentItem { get; }
    public GanttItemType ItemType { get; }
    public string Key { get; }
    public string Text { get; }

    /// <summary>The item's ancestor at the top of the chart (the item itself when it is at the top).</summary>
    public GanttItem DeepItem
    {
      get
      {
        GanttItem item = this;
        while (item.ParentItem != null) item = item.ParentItem;
        return item;
      }
    }

    /// <summary>True when the group is the item's parent or an ancestor at any depth.</summary>
    public bool ContainsParentDeep(GroupItem group)
    {
      for (GroupItem parent = ParentItem; parent != null; parent = parent.ParentItem)
        if (parent == group) return true;
      return false;
    }

    /// <summary>Orders items by their place: siblings in the order they were added under their parent.</summary>
    public int CompareTo(GanttItem other)
    {
      return place.CompareTo(other.place);
    }

    /// <summary>The value of a user property, or null when the item has none of that name.</summary>
    public object GetProperty(string name)
    {
      object value;
      return properties.TryGetValue(name, out value) ? value : null;
    }

    public void SetProperty(string name, object value)
    {
      properties[name] = value;
    }
  }
}
