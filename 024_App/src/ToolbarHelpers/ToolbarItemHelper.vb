' Wraps single toolbar and menu items in state changes that tolerate Nothing and items of other
' types, so a calibration window can call one helper without testing the item first. Most public
' names are aliases routed to a few workers: SetChecked for the checked state, EnableItem and
' DisableItem for enabling, RefreshItem for redrawing, and settabletooltipstexts for the localized
' tooltip. ResetToolbarItem combines clearing the check with a redraw.
Namespace ToolbarHelpers
''' <summary>
''' Operations on one item of a calibration window's toolbars (ToolStripVettore, MenuStrip2d): its
''' checked, enabled and visible state and its tooltip from the menu texts.
''' </summary>
Module ToolbarItemHelper
    Public Sub CheckItem(ByVal item As ToolStripItem)
        SetChecked(item, True)
    End Sub
    Public Sub UncheckItem(ByVal item As ToolStripItem)
        SetChecked(item, False)
    End Sub
    Public Sub SetItemPressed(ByVal item As ToolStripItem)
        SetChecked(item, True)
    End Sub
    Public Sub SetItemUnpressed(ByVal item As ToolStripItem)
        SetChecked(item, False)
    End Sub
    ''' <summary>
    ''' Only ToolStripButton and ToolStripMenuItem carry a Checked flag. Any other item, or Nothing,
    ''' reads as False.
    ''' </summary>
    Public Function IsItemChecked(ByVal item As ToolStripItem) As Boolean
        If TypeOf item Is ToolStripButton Then Return DirectCast(item, ToolStripButton).Checked
        If TypeOf item Is ToolStripMenuItem Then Return DirectCast(item, ToolStripMenuItem).Checked
        Return False
    End Function
    ''' <summary>
    ''' Items of other types are left unchanged. Nothing is ignored too, because TypeOf on Nothing
    ''' is False, so no null test is needed here.
    ''' </summary>
    Private Sub SetChecked(ByVal item As ToolStripItem, ByVal value As Boolean)
        If TypeOf item Is ToolStripButton Then DirectCast(item, ToolStripButton).Checked = value
        If TypeOf item Is ToolStripMenuItem Then DirectCast(item, ToolStripMenuItem).Checked = value
    End Sub

    ''' <summary>
    ''' Nothing is accepted and ignored, here and in DisableItem and HideItem.
    ''' </summary>
    Public Sub EnableItem(ByVal item As ToolStripItem)
        If item IsNot Nothing Then item.Enabled = True
    End Sub
    Public Sub DisableItem(ByVal item As ToolStripItem)
        If item IsNot Nothing Then item.Enabled = False
    End Sub
    Public Sub SetToolbarItemEnable(ByVal item As ToolStripItem)
        EnableItem(item)
    End Sub
    Public Sub SetToolbarItemDisable(ByVal item As ToolStripItem)
        DisableItem(item)
    End Sub
    ''' <summary>
    ''' Has the same effect as EnableItem; the name adds no group handling of its own.
    ''' </summary>
    Public Sub ToolBarAlwaysEnabledGroup(ByVal item As ToolStripItem)
        EnableItem(item)
    End Sub
    Public Sub ToolBarAlwaysDisabledGroup(ByVal item As ToolStripItem)
        DisableItem(item)
    End Sub
    Public Sub HideItem(ByVal item As ToolStripItem)
        If item IsNot Nothing Then item.Visible = False
    End Sub

    ''' <summary>Redraws the item, so a change of state shows at once.</summary>
    Public Sub RefreshItem(ByVal item As ToolStripItem)
        If item IsNot Nothing Then item.Invalidate()
    End Sub
    Public Sub RefreshToolbarItem(ByVal item As ToolStripItem)
        RefreshItem(item)
    End Sub
    Public Sub UpdateItemState(ByVal item As ToolStripItem)
        RefreshItem(item)
    End Sub
    Public Sub ApplyToolbarItemStyle(ByVal item As ToolStripItem)
        RefreshItem(item)
    End Sub
    ''' <summary>The item's pressed state is cleared (the filter it shows is off).</summary>
    Public Sub ResetToolbarItem(ByVal item As ToolStripItem)
        ' Unchecking first and then redrawing makes the cleared state show at once.
        SetChecked(item, False)
        RefreshItem(item)
    End Sub
    Public Sub ResetFilterIndicator(ByVal item As ToolStripItem)
        ResetToolbarItem(item)
    End Sub

    ''' <summary>The item's tooltip in the current language (calibration window texts, by item name).</summary>
    Public Sub settabletooltipstexts(ByVal item As ToolStripItem)
        If item Is Nothing Then Exit Sub
        ' The text is looked up under the section "frmWinEditor" with the item's Name as the key,
        ' so renaming an item changes which text it receives.
        item.ToolTipText = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", item.Name, Nothing)
    End Sub
    Public Sub ImpostaToolTipPerEsportaExcel(ByVal item As ToolStripItem)
        settabletooltipstexts(item)
    End Sub
    Public Sub GestioneTAADisabilitataCambioLingua(ByVal item As ToolStripItem)
        settabletooltipstexts(item)
    End Sub
End Module
End Namespace
