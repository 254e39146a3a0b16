/*
 * Orders siblings by Text, with Key breaking ties, but two sibling rows use their own CompareTo; a
 * group precedes any item ContainsParentDeep places under it.
 */
using System;
using System.Collections.Generic;
using KS.Gantt;

namespace CSAddOn
{
  public class MyGanttItemComparerByAlphabeticGroups : IComparer<KS.Gantt.GanttItem>
  {
    public int Compare(KS.Gantt.GanttItem item1, KS.Gantt.GanttItem item2)
    {
      if (item1 == item2) return 0;

      if (item1.ParentItem == item2.ParentItem)
      {

        if ((item1.ItemType == GanttItemType.ROW) && (item2.ItemType == GanttItemType.ROW))
          return item1.CompareTo(item2);
        // A row "B" and a group "A" are ordered by Text, so the group comes first.
        if (item1.Text == item2.Text)
          return item1.Key.CompareTo(item2.Key);
        return item1.Text.CompareTo(item2.Text);
      }

      if (item1.ItemType == GanttItemType.GROUP && item2.ContainsParentDeep((GroupItem)item1))
        return -1;
      if (item2.ItemType == GanttItemType.GROUP && item1.ContainsParentDeep((GroupItem)item2))
        return 1;

      // Items under different parents are compared through their DeepItem with the same rules as
      // siblings.
      GanttItem item1Deep = item1.DeepItem;
      GanttItem item2Deep = item2.DeepItem;

      if ((item1Deep.ItemType == GanttItemType.ROW) && (item2Deep.ItemType == GanttItemType.ROW))
        return item1Deep.CompareTo(item2Deep);
      if (item1Deep.Text != item2Deep.Text)
        return item1Deep.Text.CompareTo(item2Deep.Text);
      return item1Deep.Key.CompareTo(item2Deep.Key);
    }
  }
}
