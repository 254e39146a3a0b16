// Stand-in for the Gantt control's item kinds (KS.Gantt): a group holds other items, a row is a task line.
namespace KS.Gantt
{
  public enum GanttItemType
  {
    GROUP,
    ROW
  }
}
