/*
 * Orders Gantt items: items with the same parent use their own CompareTo, a group comes before any
 * item that ContainsParentDeep places under it, and other pairs are compared by DeepItem.
 */
using System;
using System.Collections.Generic;
using KS.Gantt;
using CSAddOn;

namespace CSAddOn
{
  public class MyGanttItemComparer : IComparer<KS.Gantt.GanttItem>
  {
    public int Compare(KS.Gantt.GanttItem item1, KS.Gantt.GanttItem item2)
    {
      if (item1 == item2) return 0;

      if (item1.ParentItem == item2.ParentItem)
      {            
        return item1.CompareTo(item2);
      }

      // The casts are reached only when ItemType is GROUP.
      if (item1.ItemType == GanttItemType.GROUP && item2.ContainsParentDeep((GroupItem)item1))
        return -1;
      if (item2.ItemType == GanttItemType.GROUP && item1.ContainsParentDeep((GroupItem)item2))
        return 1;
      
      return item1.DeepItem.CompareTo(item2.DeepItem);
    }
  }
}
