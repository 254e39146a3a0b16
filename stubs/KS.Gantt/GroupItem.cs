// Stand-in for the Gantt control's group item (KS.Gantt.GroupItem): an item that holds other items.
namespace KS.Gantt
{
  public class GroupItem : GanttItem
  {
    public GroupItem(GroupItem parent, string key, string text) : base(parent, key, text, GanttItemType.GROUP) { }
  }
}
