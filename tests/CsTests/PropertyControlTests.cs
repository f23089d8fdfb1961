/*
 * Tests a property grid control. Build fills one group with a text item and a checkbox item, then
 * takes the control's private DataGridView by reflection so tests can set cells and read row
 * visibility directly. The tests check three things: a value the user sets comes back once the
 * host's handler applies it, a group's title row hides when none of its items is visible, and a
 * group collapsed by a click keeps its title after ChangeGroup.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using ValnoTix;
using Xunit;
using static ValnoTix.Types;

public class PropertyControlTests
{
    /// <summary>
    /// Keys the tests use to look up the group and its two items.
    /// </summary>
    const int GroupMain = 1, ItemName = 10, ItemEnabled = 11;

    /// <summary>
    /// Rows are reached by index: the group's title sits at PropertyControlAssignedIndex, with its
    /// items in the rows after it.
    /// </summary>
    static (PropertyControl, DataGridView, Dictionary<int, propertyGroup>) Build(bool nameVisible, bool flagVisible)
    {
        var items = new Dictionary<int, propertyItem>
        {
            { ItemName, new propertyItem("Name", "Device name", PROPERTYCONTROL_ITEMTYPE.TEXT, null, "ECU1", null, true, nameVisible, Color.Empty, Color.Empty) },
            { ItemEnabled, new propertyItem("Enabled", "Enabled", PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, null, false, null, true, flagVisible, Color.Empty, Color.Empty) },
        };
        var groups = new Dictionary<int, propertyGroup> { { GroupMain, new propertyGroup("Main", items, true) } };
        var control = new PropertyControl();
        control.Init("Settings", 1f, new Dictionary<string, string>());
        control.AddGroups(groups);
        var grid = (DataGridView)typeof(PropertyControl).GetField("propertyGrid", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(control);
        return (control, grid, groups);
    }

    [Fact]
    public void HoldsItemsAndReturnsValueTheUserSet()
    {
        var (control, grid, groups) = Build(true, true);
        // The host applies what the user ticked, as the device editor does on SomethingHasHappened.
        control.SomethingHasHappened += (s, e) =>
        {
            // Setting the cell raises SomethingHasHappened, and the last out value holds what was
            // entered. ChangeItem stores it, so GetItemvalue reads true afterwards.
            control.GetLatestEventAttributes(out _, out _, out int item, out _, out _, out _, out object newValue);
            control.ChangeItem(item, null, newValue, null);
        };
        Assert.Equal("ECU1", control.GetItemvalue(ItemName));
        int row = groups[GroupMain].PropertyControlAssignedIndex + 2; // title, name, then the flag
        grid.Rows[row].Cells[1].Value = true;
        Assert.Equal(true, control.GetItemvalue(ItemEnabled));
        // Key 99 was never added, so its lookup gives null.
        Assert.Null(control.GetItemvalue(99));
    }

    [Fact]
    public void GroupTitleFollowsItemVisibility()
    {
        var (control, grid, groups) = Build(false, true);
        int title = groups[GroupMain].PropertyControlAssignedIndex;
        // The name is hidden but the flag is visible, so one visible item keeps the title shown.
        control.CheckGroupVisibility(GroupMain);
        Assert.True(grid.Rows[title].Visible);

        // The last argument hides the flag, which leaves the group with no visible item.
        control.ChangeItem(ItemEnabled, null, null, null, null, false);
        control.CheckGroupVisibility(GroupMain);
        Assert.False(grid.Rows[title].Visible);
    }

    [Fact]
    public void GroupTheUserCollapsedKeepsItsTitleWhenChanged()
    {
        var (control, grid, groups) = Build(true, true);
        int title = groups[GroupMain].PropertyControlAssignedIndex;
        // The user clicks the group's title, which collapses it.
        typeof(PropertyControl).GetMethod("DataGridPropertyView_cellContentClick", BindingFlags.Instance | BindingFlags.NonPublic)
            .Invoke(control, new object[] { grid, new DataGridViewCellEventArgs(1, title) });
        // The row after the title, the name item, is hidden once the group is collapsed.
        Assert.False(grid.Rows[title + 1].Visible);

        // Renaming the group still leaves its title row shown while the group stays collapsed.
        control.ChangeGroup(GroupMain, "Main settings");
        Assert.True(grid.Rows[title].Visible);
    }
}
