/*
 * Orders Gantt items by the number in their PositionOnScreen property, read as text and parsed
 * through USStringToDouble, which accepts a dot or a comma as the decimal mark.
 */
using System.Collections.Generic;
using KS.Gantt;

using CSAddOn;

namespace CSAddOn
{
  public class MyGanttItemComparerAsWBS : IComparer<GanttItem>
  {
    ConversionFunctions Conversion = new ConversionFunctions();
    public int Compare(GanttItem item1, GanttItem item2)
    {
      bool bOk = false;

      if (item1 != null && item2 != null)
      {
        bOk = true;
      }
      if (bOk)
      {
        string strValue = (string)item1.GetProperty("PositionOnScreen");
        // A missing property leaves -1, which the tests below treat as having no position.
        double nGanttItem1 = -1;
        if (strValue != null)
        {
          nGanttItem1 = Conversion.USStringToDouble(strValue);
        }
        strValue = (string)item2.GetProperty("PositionOnScreen");
        double nGanttItem2 = -1;
        if (strValue != null)
        {
          nGanttItem2 = Conversion.USStringToDouble(strValue);
        }
        // Positions above zero are ordered by value, and equal ones compare equal; an item without
        // such a position comes before the items with one.
        if (item1 == item2) return 0;
        if (nGanttItem1 > 0 & nGanttItem2 > 0)
        {
          if (nGanttItem1 > nGanttItem2) return 1;
          else if (nGanttItem1 < nGanttItem2) return -1;
          else return 0;
        }
        // False sorts before true, so an item with no position above zero comes first: -1 against
        // 3.5 gives -1, and two items without such a position compare equal.
        return (nGanttItem1 > 0).CompareTo(nGanttItem2 > 0);
      }
      // Reached only when either item is null.
      return -1;
    }
  }
}
