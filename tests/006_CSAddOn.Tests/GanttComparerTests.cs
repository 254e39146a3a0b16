using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;
using CSAddOn;
using KS.Gantt;
using Xunit;

namespace CSAddOn.Tests
{
  public class GanttComparerTests
  {
    // Two levels of groups, added in this order: Walls > Masonry > (Mortar, Bricks); Foundations > (Excavation, Concrete); Roof.
    readonly List<GanttItem> items = new List<GanttItem>();

    public GanttComparerTests()
    {
      var walls = Add(new GroupItem(null, "W", "Walls"), "1");
      var foundations = Add(new GroupItem(null, "F", "Foundations"), "2");
      var masonry = Add(new GroupItem(walls, "W1", "Masonry"), "1.1");
      Add(new GanttItem(foundations, "F1", "Excavation"), "2,2");
      Add(new GanttItem(null, "R", "Roof"), "3");
      Add(new GanttItem(masonry, "W11", "Mortar"), "1,12");
      Add(new GanttItem(foundations, "F2", "Concrete"), "2.1");
      Add(new GanttItem(masonry, "W12", "Bricks"), "1.11");
    }

    T Add<T>(T item, string position) where T : GanttItem
    {
      item.SetProperty("PositionOnScreen", position);
      items.Insert(items.Count / 2, item);
      return item;
    }

    // Sorts as the host's chart does, the items at the top among themselves and each group's items among themselves,
    // and gives the keys depth first.
    string Sorted(IComparer<GanttItem> comparer, GroupItem parent = null)
    {
      var level = items.Where(i => i.ParentItem == parent).ToList();
      level.Sort(comparer);
      return string.Join(" ", level.Select(i => i is GroupItem g ? (i.Key + " " + Sorted(comparer, g)).Trim() : i.Key));
    }

    // Groups two deep, 30 items added in tree order and shuffled: T1..T3, each with the sub-groups S1 ("Upper") and
    // S2 ("Lower") of three rows, then a row X ("Scaffold"). The top groups' texts run against their keys.
    void DeepChart()
    {
      items.Clear();
      string[] texts = { "Walls", "Roof", "Foundations" };
      for (int t = 1; t <= 3; t++)
      {
        var top = new GroupItem(null, "T" + t, texts[t - 1]);
        items.Insert(items.Count / 2, top);
        foreach (var sub in new[] { new GroupItem(top, top.Key + "S1", "Upper"), new GroupItem(top, top.Key + "S2", "Lower") })
        {
          items.Insert(items.Count / 2, sub);
          for (int r = 1; r <= 3; r++) items.Insert(items.Count / 2, new GanttItem(sub, sub.Key + "R" + r, "Row " + (4 - r)));
        }
        items.Insert(items.Count / 2, new GanttItem(top, top.Key + "X", "Scaffold"));
      }
    }

    // The keys of the top group Tt depth first, its children in the order given, each sub-group with its rows R1..R3.
    static string Branch(int t, params string[] children) =>
      "T" + t + " " + string.Join(" ", children.Select(c => c == "X" ? "T" + t + c : string.Join(" ", new[] { "", "R1", "R2", "R3" }.Select(r => "T" + t + c + r))));

    [Fact]
    public void TreeOrderPutsEachGroupBeforeItsItemsAndKeepsSiblingsInPlace()
    {
      Assert.Equal("W W1 W11 W12 F F1 F2 R", Sorted(new MyGanttItemComparer()));
    }

    [Fact]
    public void AlphabeticGroupsSortGroupsByTextButKeepRowsInPlace()
    {
      Assert.Equal("F F1 F2 R W W1 W11 W12", Sorted(new MyGanttItemComparerByAlphabeticGroups()));
    }

    [Fact]
    public void TreeOrderComesBackForGroupsTwoDeep()
    {
      DeepChart();
      Assert.Equal(string.Join(" ", new[] { 1, 2, 3 }.Select(t => Branch(t, "S1", "S2", "X"))), Sorted(new MyGanttItemComparer()));
    }

    [Fact]
    public void AlphabeticGroupsOrderEachParentsItemsForGroupsTwoDeep()
    {
      DeepChart();
      Assert.Equal(string.Join(" ", new[] { 3, 2, 1 }.Select(t => Branch(t, "S2", "X", "S1"))), Sorted(new MyGanttItemComparerByAlphabeticGroups()));
    }

    [Fact]
    public void AlphabeticGroupsFallBackToKeyForEqualText()
    {
      var comparer = new MyGanttItemComparerByAlphabeticGroups();
      var b = new GroupItem(null, "B", "Same");
      var a = new GanttItem(null, "A", "Same");
      Assert.True(comparer.Compare(a, b) < 0);
      Assert.True(comparer.Compare(b, a) > 0);
    }

    [Fact]
    public void WbsOrdersByPositionWrittenWithDotOrComma()
    {
      Assert.Equal("W W1 W12 W11 F F2 F1 R", Sorted(new MyGanttItemComparerAsWBS()));
    }

    // An item without a position comes first, either way round; an item and a twin at the same place compare equal.
    [Fact]
    public void WbsPutsAnItemWithoutPositionFirstAndComparesEqualPositionsEqual()
    {
      var comparer = new MyGanttItemComparerAsWBS();
      var none = new GanttItem(null, "N", "No position");
      var walls = items.Single(i => i.Key == "W");
      var twin = new GanttItem(null, "T", "Same place");
      twin.SetProperty("PositionOnScreen", "1,0");
      Assert.Equal(-1, comparer.Compare(none, walls));
      Assert.Equal(1, comparer.Compare(walls, none));
      Assert.Equal(0, comparer.Compare(none, none));
      Assert.Equal(0, comparer.Compare(walls, twin));
      items.Add(none);
      Assert.Equal("N W W1 W12 W11 F F2 F1 R", Sorted(comparer));
    }

    [Fact]
    public void ConversionReadsDotAndCommaUnderACommaCulture()
    {
      var culture = Thread.CurrentThread.CurrentCulture;
      var uiCulture = Thread.CurrentThread.CurrentUICulture;
      try
      {
        Thread.CurrentThread.CurrentCulture = Thread.CurrentThread.CurrentUICulture = new CultureInfo("fr-FR");
        var conversion = new ConversionFunctions();
        Assert.Equal(1.5, conversion.USStringToDouble("1.5"));
        Assert.Equal(1.5, conversion.USStringToDouble("1,5"));
        Assert.Equal("1.5", conversion.AlwaysADot("1,5"));
        // The separator follows the culture that numbers are read with, not the language of the screens.
        Thread.CurrentThread.CurrentUICulture = new CultureInfo("en-US");
        Assert.Equal(1.5, new ConversionFunctions().USStringToDouble("1.5"));
      }
      finally
      {
        Thread.CurrentThread.CurrentCulture = culture;
        Thread.CurrentThread.CurrentUICulture = uiCulture;
      }
    }
  }
}
