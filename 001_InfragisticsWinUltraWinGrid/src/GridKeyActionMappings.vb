Option Strict On

Imports System.ComponentModel
Imports System.Collections
Imports System.Windows.Forms
Imports Infragistics.Win
Imports Infragistics.Shared

''' <summary>
''' Key-to-action table for the grid. Each entry ties a key to an UltraGridAction, two
''' UltraGridState masks and two SpecialKeys masks. The same key appears many times, and only
''' the masks tell those entries apart. Every public accessor here calls VerifyMappingsAreLoaded
''' before touching the list.
''' </summary>
Public Class GridKeyActionMappings
    Inherits KeyActionMappingsBase

    ''' <summary>
    ''' Builds an empty table. No load method runs here. Entries come only from LoadDefaultMappings,
    ''' InternalLoadAllActions, the Item setter, or Add calls made elsewhere, so a caller that needs
    ''' a populated table must arrange one of those itself.
    ''' </summary>
    Public Sub New()
        ' The literal 75 is passed to the base constructor unchanged. Nothing else in this class
        ' reads it, and neither table built below depends on it; those tables hold 53 and 56
        ' entries.
        MyBase.New(75)
    End Sub

    ''' <summary>
    ''' Replaces the whole collection with a table that has the same keys and states as the
    ''' default one, but with most modifier masks zero. It has no Alt+Up or Alt+Down dropdown
    ''' entries. It does hold EnterEditMode and ExitEditMode, which the default table has no
    ''' entry for, so IsActionAllowed can return True for those two while this table is loaded.
    ''' </summary>
    Friend Sub InternalLoadAllActions()
        ' A new array is built on each call and lives only for that call. Of its 53 entries, every
        ' sixth modifier argument is zero, and only five fifth arguments are nonzero. ExpandRow
        ' and PrevRow carry Alt, ToggleCheckbox carries Shift, Ctrl and Alt, and FirstCellInRow
        ' and LastCellInRow carry Ctrl and Alt. So where the default table tells entries for one
        ' key apart by modifiers, here only the action and the state masks can differ. The default
        ' table's Down entry for FirstRowInGrid has no counterpart here; Right and Home are the
        ' only keys listed for that action.
        Dim mappings As GridKeyActionMapping() = New GridKeyActionMapping() _
    {
        New GridKeyActionMapping(Keys.Right, UltraGridAction.NextCell, UltraGridState.InEdit, UltraGridState.Cell, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Tab, UltraGridAction.NextCellByTab, CType(0, UltraGridState), UltraGridState.Cell, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Left, UltraGridAction.PrevCell, UltraGridState.InEdit, UltraGridState.Cell, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Tab, UltraGridAction.PrevCellByTab, CType(0, UltraGridState), UltraGridState.Cell, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Up, UltraGridAction.AboveCell, UltraGridState.InEdit, UltraGridState.Cell, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Down, UltraGridAction.BelowCell, UltraGridState.InEdit, UltraGridState.Cell, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Home, UltraGridAction.FirstRowInBand, UltraGridState.Cell, UltraGridState.Row, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.End, UltraGridAction.LastRowInBand, UltraGridState.Cell, UltraGridState.Row, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Right, UltraGridAction.FirstRowInGrid, UltraGridState.Row, CType(0, UltraGridState), CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Home, UltraGridAction.FirstRowInGrid, UltraGridState.Cell, UltraGridState.Row, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.End, UltraGridAction.LastRowInGrid, UltraGridState.Cell, UltraGridState.Row, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Right, UltraGridAction.ExpandRow, UltraGridState.Cell Or UltraGridState.RowExpanded, UltraGridState.RowExpandable, SpecialKeys.Alt, CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Left, UltraGridAction.CollapseRow, UltraGridState.Cell, UltraGridState.RowExpanded, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Right, UltraGridAction.NextRow, UltraGridState.Cell Or UltraGridState.RowExpandable, UltraGridState.Row, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Right, UltraGridAction.NextRow, UltraGridState.Cell, UltraGridState.Row Or UltraGridState.RowExpanded, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Tab, UltraGridAction.NextRowByTab, UltraGridState.Cell Or UltraGridState.LastRowInGrid, UltraGridState.Row, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Left, UltraGridAction.PrevRow, UltraGridState.Cell Or UltraGridState.RowExpanded, UltraGridState.Row, SpecialKeys.Alt, CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Tab, UltraGridAction.PrevRowByTab, UltraGridState.Cell Or UltraGridState.FirstRowInGrid, UltraGridState.Row, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Up, UltraGridAction.AboveRow, UltraGridState.Cell, UltraGridState.Row, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Down, UltraGridAction.BelowRow, UltraGridState.Cell, UltraGridState.Row, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Space, UltraGridAction.ToggleCheckbox, CType(0, UltraGridState), UltraGridState.InEdit Or UltraGridState.IsCheckbox, SpecialKeys.Shift Or SpecialKeys.Ctrl Or SpecialKeys.Alt, CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Space, UltraGridAction.ToggleCellSel, UltraGridState.InEdit, UltraGridState.Cell, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Space, UltraGridAction.ToggleRowSel, UltraGridState.Cell, UltraGridState.Row, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Space, UltraGridAction.DeactivateCell, CType(0, UltraGridState), UltraGridState.Cell, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Space, UltraGridAction.ActivateCell, UltraGridState.Cell, UltraGridState.Row, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Right, UltraGridAction.NextCellInBand, UltraGridState.InEdit, UltraGridState.Cell, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Left, UltraGridAction.PrevCellInBand, UltraGridState.InEdit, UltraGridState.Cell, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Home, UltraGridAction.FirstCellInRow, UltraGridState.CellFirst Or UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Ctrl Or SpecialKeys.Alt, CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.End, UltraGridAction.LastCellInRow, UltraGridState.CellLast Or UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Ctrl Or SpecialKeys.Alt, CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Home, UltraGridAction.FirstCellInBand, UltraGridState.InEdit, UltraGridState.CellFirst, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.End, UltraGridAction.LastCellInBand, UltraGridState.InEdit, UltraGridState.CellLast, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Home, UltraGridAction.FirstCellInGrid, UltraGridState.InEdit, UltraGridState.Cell, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.End, UltraGridAction.LastCellInGrid, UltraGridState.InEdit, UltraGridState.Cell, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.PageUp, UltraGridAction.PageUpCell, UltraGridState.InEdit, UltraGridState.Cell, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.PageDown, UltraGridAction.PageDownCell, UltraGridState.InEdit, UltraGridState.Cell, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.PageUp, UltraGridAction.PageUpRow, UltraGridState.Cell, UltraGridState.Row, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.PageDown, UltraGridAction.PageDownRow, UltraGridState.Cell, UltraGridState.Row, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Escape, UltraGridAction.UndoCell, UltraGridState.IsDroppedDown, UltraGridState.InEdit, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Escape, UltraGridAction.UndoRow, UltraGridState.InEdit, UltraGridState.Row Or UltraGridState.RowDirty, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Enter, UltraGridAction.ExpandRow, UltraGridState.IsDroppedDown Or UltraGridState.RowExpanded, UltraGridState.GroupByRow, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Enter, UltraGridAction.CollapseRow, UltraGridState.IsDroppedDown, UltraGridState.RowExpanded Or UltraGridState.GroupByRow, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.F4, UltraGridAction.ToggleDropdown, CType(0, UltraGridState), UltraGridState.HasDropdown Or UltraGridState.InEdit, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.F2, UltraGridAction.ToggleEditMode, UltraGridState.SwapDroppedDown, UltraGridState.Cell, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.F4, UltraGridAction.EnterEditModeAndDropdown, UltraGridState.InEdit, UltraGridState.HasDropdown, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.F6, UltraGridAction.NextRegion, CType(0, UltraGridState), CType(0, UltraGridState), CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.F6, UltraGridAction.PrevRegion, CType(0, UltraGridState), CType(0, UltraGridState), CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Delete, UltraGridAction.DeleteRows, UltraGridState.InEdit, UltraGridState.Row, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.F2, UltraGridAction.EnterEditMode, UltraGridState.InEdit, UltraGridState.Cell, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.F2, UltraGridAction.ExitEditMode, CType(0, UltraGridState), UltraGridState.InEdit, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Right, UltraGridAction.NextCellInBand, CType(0, UltraGridState), UltraGridState.Cell Or UltraGridState.InEdit Or UltraGridState.IsCheckbox, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Left, UltraGridAction.PrevCellInBand, CType(0, UltraGridState), UltraGridState.Cell Or UltraGridState.InEdit Or UltraGridState.IsCheckbox, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Up, UltraGridAction.AboveCell, CType(0, UltraGridState), UltraGridState.Cell Or UltraGridState.InEdit Or UltraGridState.IsCheckbox, CType(0, SpecialKeys), CType(0, SpecialKeys)),
        New GridKeyActionMapping(Keys.Down, UltraGridAction.BelowCell, CType(0, UltraGridState), UltraGridState.Cell Or UltraGridState.InEdit Or UltraGridState.IsCheckbox, CType(0, SpecialKeys), CType(0, SpecialKeys))
    }

        ' Clear runs before the loop, so calling this again does not leave a second copy of
        ' every entry behind.
        MyBase.Clear()
        ' The loop walks the array by index from 0 to Length - 1. Entries therefore land in the
        ' collection in the order written above, and IsActionAllowed scans them in that same
        ' order. Length is read once, when the For starts.
        For i As Integer = 0 To mappings.Length - 1
            ' MyBase.Add calls the base implementation directly, so if Add is overridable and
            ' overridden further down, that override is skipped here. LoadDefaultMappings reaches
            ' such an override through Me.Add instead. Because Clear ran first and each call
            ' appends one entry, Count ends at 53 whatever it held before.
            MyBase.Add(mappings(i))
        Next
    End Sub

    ''' <summary>
    ''' Appends the standard table without clearing the collection first. Keys that serve
    ''' several actions differ only in their two modifier masks. Tab lists Shift in the fifth
    ''' argument for NextCellByTab and in the sixth for PrevCellByTab, and F6 does the same for
    ''' NextRegion and PrevRegion. Home and End list Ctrl in the fifth argument for the band
    ''' targets and in the sixth for the grid targets. Space lists Ctrl in the fifth argument
    ''' for the checkbox and selection toggles and in the sixth for ActivateCell and
    ''' DeactivateCell. Up and Down list Alt in the fifth argument for AboveCell, BelowCell,
    ''' AboveRow and BelowRow, and in the sixth for ToggleDropdown and EnterEditModeAndDropdown.
    ''' Those two dropdown actions then differ in whether InEdit sits beside HasDropdown or in
    ''' the other state argument.
    ''' </summary>
    Public Overrides Sub LoadDefaultMappings()
        ' This array holds 56 entries. In every entry the fifth and sixth masks share no bit, so
        ' each modifier is named at most once per entry. Wherever a sixth mask is nonzero, the
        ' same key has a sibling entry with that modifier in its fifth mask. FirstRowInGrid is
        ' reachable from Right, Down and Home, and the Right and Down entries carry identical
        ' masks. The last four entries have both modifier masks zero and a three-bit state mask of
        ' Cell, InEdit and IsCheckbox.
        Dim mappings As GridKeyActionMapping() = New GridKeyActionMapping() _
    {
    New GridKeyActionMapping(Keys.Right             , UltraGridAction.NextCell              , UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Ctrl Or SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Tab               , UltraGridAction.NextCellByTab         , CType(0, UltraGridState), UltraGridState.Cell, SpecialKeys.Shift Or SpecialKeys.Ctrl Or SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Left              , UltraGridAction.PrevCell              , UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Ctrl Or SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Tab               , UltraGridAction.PrevCellByTab         , CType(0, UltraGridState), UltraGridState.Cell, SpecialKeys.Ctrl Or SpecialKeys.Alt, SpecialKeys.Shift),
    New GridKeyActionMapping(Keys.Up                , UltraGridAction.AboveCell             , UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Down              , UltraGridAction.BelowCell             , UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Home              , UltraGridAction.FirstRowInBand        , UltraGridState.Cell, UltraGridState.Row, SpecialKeys.Ctrl Or SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.End               , UltraGridAction.LastRowInBand         , UltraGridState.Cell, UltraGridState.Row, SpecialKeys.Ctrl Or SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Right             , UltraGridAction.FirstRowInGrid        , UltraGridState.Row, CType(0, UltraGridState), SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Down              , UltraGridAction.FirstRowInGrid        , UltraGridState.Row, CType(0, UltraGridState), SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Home              , UltraGridAction.FirstRowInGrid        , UltraGridState.Cell, UltraGridState.Row, SpecialKeys.Alt, SpecialKeys.Ctrl),
    New GridKeyActionMapping(Keys.End               , UltraGridAction.LastRowInGrid         , UltraGridState.Cell, UltraGridState.Row, SpecialKeys.Alt, SpecialKeys.Ctrl),
    New GridKeyActionMapping(Keys.Right             , UltraGridAction.ExpandRow             , UltraGridState.Cell Or UltraGridState.RowExpanded, UltraGridState.RowExpandable, SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Left              , UltraGridAction.CollapseRow           , UltraGridState.Cell, UltraGridState.RowExpanded, SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Right             , UltraGridAction.NextRow               , UltraGridState.Cell Or UltraGridState.RowExpandable, UltraGridState.Row, SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Right             , UltraGridAction.NextRow               , UltraGridState.Cell, UltraGridState.Row Or UltraGridState.RowExpanded, SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Tab               , UltraGridAction.NextRowByTab          , UltraGridState.Cell Or UltraGridState.LastRowInGrid, UltraGridState.Row, SpecialKeys.Shift Or SpecialKeys.Ctrl Or SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Left              , UltraGridAction.PrevRow               , UltraGridState.Cell Or UltraGridState.RowExpanded, UltraGridState.Row, SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Tab               , UltraGridAction.PrevRowByTab          , UltraGridState.Cell Or UltraGridState.FirstRowInGrid, UltraGridState.Row, SpecialKeys.Ctrl Or SpecialKeys.Alt, SpecialKeys.Shift),
    New GridKeyActionMapping(Keys.Up                , UltraGridAction.AboveRow              , UltraGridState.Cell, UltraGridState.Row, SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Down              , UltraGridAction.BelowRow              , UltraGridState.Cell, UltraGridState.Row, SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Space             , UltraGridAction.ToggleCheckbox        , CType(0, UltraGridState), UltraGridState.InEdit Or UltraGridState.IsCheckbox, SpecialKeys.Shift Or SpecialKeys.Ctrl Or SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Space             , UltraGridAction.ToggleCellSel         , UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Shift Or SpecialKeys.Ctrl Or SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Space             , UltraGridAction.ToggleRowSel          , UltraGridState.Cell, UltraGridState.Row, SpecialKeys.Shift Or SpecialKeys.Ctrl Or SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Space             , UltraGridAction.DeactivateCell        , CType(0, UltraGridState), UltraGridState.Cell, SpecialKeys.Shift Or SpecialKeys.Alt, SpecialKeys.Ctrl),
    New GridKeyActionMapping(Keys.Space             , UltraGridAction.ActivateCell          , UltraGridState.Cell, UltraGridState.Row, SpecialKeys.Shift Or SpecialKeys.Alt, SpecialKeys.Ctrl),
    New GridKeyActionMapping(Keys.Right             , UltraGridAction.NextCellInBand        , UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Alt, SpecialKeys.Ctrl),
    New GridKeyActionMapping(Keys.Left              , UltraGridAction.PrevCellInBand        , UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Alt, SpecialKeys.Ctrl),
    New GridKeyActionMapping(Keys.Home              , UltraGridAction.FirstCellInRow        , UltraGridState.CellFirst Or UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Ctrl Or SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.End               , UltraGridAction.LastCellInRow         , UltraGridState.CellLast Or UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Ctrl Or SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Home              , UltraGridAction.FirstCellInBand       , UltraGridState.InEdit, UltraGridState.CellFirst, SpecialKeys.Ctrl Or SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.End               , UltraGridAction.LastCellInBand        , UltraGridState.InEdit, UltraGridState.CellLast, SpecialKeys.Ctrl Or SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Home              , UltraGridAction.FirstCellInGrid       , UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Alt, SpecialKeys.Ctrl),
    New GridKeyActionMapping(Keys.End               , UltraGridAction.LastCellInGrid        , UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Alt, SpecialKeys.Ctrl),
    New GridKeyActionMapping(Keys.PageUp            , UltraGridAction.PageUpCell            , UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.PageDown          , UltraGridAction.PageDownCell          , UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.PageUp            , UltraGridAction.PageUpRow             , UltraGridState.Cell, UltraGridState.Row, SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.PageDown          , UltraGridAction.PageDownRow           , UltraGridState.Cell, UltraGridState.Row, SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Escape            , UltraGridAction.UndoCell              , UltraGridState.IsDroppedDown, UltraGridState.InEdit, SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Escape            , UltraGridAction.UndoRow               , UltraGridState.InEdit, UltraGridState.Row Or UltraGridState.RowDirty, SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Enter             , UltraGridAction.ExpandRow             , UltraGridState.IsDroppedDown Or UltraGridState.RowExpanded, UltraGridState.GroupByRow, SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Enter             , UltraGridAction.CollapseRow           , UltraGridState.IsDroppedDown, UltraGridState.RowExpanded Or UltraGridState.GroupByRow, SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.F4                , UltraGridAction.ToggleDropdown        , CType(0, UltraGridState), UltraGridState.HasDropdown Or UltraGridState.InEdit, SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Up                , UltraGridAction.ToggleDropdown        , CType(0, UltraGridState), UltraGridState.HasDropdown Or UltraGridState.InEdit, CType(0, SpecialKeys), SpecialKeys.Alt),
    New GridKeyActionMapping(Keys.Down              , UltraGridAction.ToggleDropdown        , CType(0, UltraGridState), UltraGridState.HasDropdown Or UltraGridState.InEdit, CType(0, SpecialKeys), SpecialKeys.Alt),
    New GridKeyActionMapping(Keys.F2                , UltraGridAction.ToggleEditMode        , UltraGridState.SwapDroppedDown, UltraGridState.Cell, SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.F4                , UltraGridAction.EnterEditModeAndDropdown, UltraGridState.InEdit, UltraGridState.HasDropdown, SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Up                , UltraGridAction.EnterEditModeAndDropdown, UltraGridState.InEdit, UltraGridState.HasDropdown, CType(0, SpecialKeys), SpecialKeys.Alt),
    New GridKeyActionMapping(Keys.Down              , UltraGridAction.EnterEditModeAndDropdown, UltraGridState.InEdit, UltraGridState.HasDropdown, CType(0, SpecialKeys), SpecialKeys.Alt),
    New GridKeyActionMapping(Keys.F6                , UltraGridAction.NextRegion            , CType(0, UltraGridState), CType(0, UltraGridState), SpecialKeys.Shift Or SpecialKeys.Ctrl Or SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.F6                , UltraGridAction.PrevRegion            , CType(0, UltraGridState), CType(0, UltraGridState), SpecialKeys.Ctrl Or SpecialKeys.Alt, SpecialKeys.Shift),
    New GridKeyActionMapping(Keys.Delete            , UltraGridAction.DeleteRows            , UltraGridState.InEdit, UltraGridState.Row, SpecialKeys.Shift Or SpecialKeys.Ctrl Or SpecialKeys.Alt, CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Right             , UltraGridAction.NextCellInBand        , CType(0, UltraGridState), UltraGridState.Cell Or UltraGridState.InEdit Or UltraGridState.IsCheckbox, CType(0, SpecialKeys), CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Left              , UltraGridAction.PrevCellInBand        , CType(0, UltraGridState), UltraGridState.Cell Or UltraGridState.InEdit Or UltraGridState.IsCheckbox, CType(0, SpecialKeys), CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Up                , UltraGridAction.AboveCell             , CType(0, UltraGridState), UltraGridState.Cell Or UltraGridState.InEdit Or UltraGridState.IsCheckbox, CType(0, SpecialKeys), CType(0, SpecialKeys)),
    New GridKeyActionMapping(Keys.Down              , UltraGridAction.BelowCell             , CType(0, UltraGridState), UltraGridState.Cell Or UltraGridState.InEdit Or UltraGridState.IsCheckbox, CType(0, SpecialKeys), CType(0, SpecialKeys))
    }

        ' Unlike InternalLoadAllActions, this goes through Me.Add and never clears, so entries
        ' already in the collection stay ahead of these.
        For Each mapping As GridKeyActionMapping In mappings
            ' Each call appends all 56 entries again, so two calls on an empty collection leave
            ' 112, with every entry present twice. IsActionAllowed gives the same answers either
            ' way, because it only asks whether any entry passes. Count and the items a For Each
            ' visits do change. If Add is overridable and overridden, Me.Add reaches that override
            ' for each entry.
            Me.Add(mapping)
        Next

    End Sub

    ''' <summary>
    ''' Typed indexer that shadows the base one. The getter's CType throws InvalidCastException
    ''' if the stored entry is not a GridKeyActionMapping. A stored Nothing is returned as
    ''' Nothing.
    ''' </summary>
    Default Public Shadows Property Item(ByVal index As Integer) As GridKeyActionMapping
        Get
            ' The check runs ahead of GetItem on every read, so no read by index reaches the list
            ' before it. The setter, GetEnumerator, IsActionAllowed and CopyTo keep the same
            ' order: the check first, then the list.
            Me.VerifyMappingsAreLoaded()

            ' Indices are zero-based, which the 0 to Count - 1 scan in IsActionAllowed relies on.
            ' An index outside that range is left to GetItem to handle. MyBase routes the call to
            ' the base method, not to any shadowing member here.
            Return CType(MyBase.GetItem(index), GridKeyActionMapping)
        End Get
        Set(ByVal Value As GridKeyActionMapping)
            ' Like the getter, the setter runs the check first, so a write at an index never lands
            ' in the list ahead of it.
            Me.VerifyMappingsAreLoaded()

            ' Assigning through the list indexer replaces the entry at index rather than inserting
            ' one, so Count is unchanged. The new mapping takes the old one's place in scan order.
            ' That can change how far IsActionAllowed scans before it stops. It changes its True
            ' or False answer only if the replaced entry was the sole passing one for its action,
            ' or the new one passes where none did.
            MyBase.List(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Shadows the base GetEnumerator so that a Visual Basic For Each over this collection,
    ''' which binds by pattern, gets the typed Current of GridKeyActionMappingEnumerator.
    ''' </summary>
    Public Shadows Function GetEnumerator() As GridKeyActionMappingEnumerator
        ' Each call builds a new enumerator. Two loops over the collection, nested or one after
        ' the other, therefore keep separate positions. The check runs before the enumerator is
        ' created.
        Me.VerifyMappingsAreLoaded()
        ' Passes this collection itself to the enumerator's constructor. The typed enumerator gets
        ' no other data from here.
        Return New GridKeyActionMappingEnumerator(Me)
    End Function 'GetEnumerator

    ''' <summary>
    ''' True when at least one entry for actionCode has every bit of its StateRequired set in
    ''' currentState and none of its StateDisallowed bits set. The key and both modifier masks
    ''' play no part in this test. An action listed more than once, such as NextRow, ExpandRow
    ''' or CollapseRow in the default table, passes if any one of its entries passes. An empty
    ''' collection, or an action with no entry, gives False. This reads the key entries, not the
    ''' table built by CreateActionStateMappingsCollection, so removing every key entry for an
    ''' action makes it report as not allowed.
    ''' </summary>
    Public Overloads Function IsActionAllowed(ByVal actionCode As UltraGridAction, ByVal currentState As UltraGridState) As Boolean
        ' The check runs once here, before Count is read. Visual Basic evaluates the For upper
        ' bound Count - 1 a single time, when the loop starts, so the number of entries that can
        ' be scanned is fixed at that moment.
        Me.VerifyMappingsAreLoaded()

        ' With Count 0 the bound is -1 and the body never runs, which leads straight to the False
        ' below. AndAlso stops at the ActionCode comparison for entries of other actions. Their
        ' masks are never tested, so a 56-entry table with two entries for the requested action
        ' does only two mask tests.
        For i As Integer = 0 To Count - 1
            ' Me(i) goes through Item, so VerifyMappingsAreLoaded runs again for every entry
            ' scanned.
            With Me(i)
                ' Example: an entry requiring Cell Or InEdit and disallowing nothing matches a
                ' state of Cell Or InEdit Or Row, because And leaves exactly Cell Or InEdit.
                ' The same state fails against an entry that requires Cell but disallows
                ' InEdit. A StateRequired of 0 always passes the first test, and a
                ' StateDisallowed of 0 always passes the second.
                If .ActionCode = actionCode AndAlso _
                    (currentState And .StateRequired) = .StateRequired AndAlso _
                    (currentState And .StateDisallowed) = 0 Then
                    ' The first passing entry ends the scan, and later entries are not read.
                    ' Suppose an action has entry A, requiring Row and disallowing Cell, and entry
                    ' B, requiring Row Or RowExpanded and also disallowing Cell. With state Row, A
                    ' passes and B is never read. With state Row Or Cell, both fail on Cell and
                    ' the scan goes on to the end. Entry order therefore changes only how far the
                    ' scan runs, never the answer.
                    Return True
                End If
            End With
        Next
        ' Reached when no entry whose ActionCode equals actionCode passed both mask tests. This
        ' covers three cases: an action with no entries at all, an action whose every entry fails,
        ' and an empty list.
        Return False
    End Function

    ''' <summary>
    ''' Typed overload that calls VerifyMappingsAreLoaded like the other accessors. Checks on
    ''' array and index are left to the base CopyTo.
    ''' </summary>
    Public Shadows Sub CopyTo(ByVal array As GridKeyActionMapping(), ByVal index As Integer)
        ' Runs the same check as every other accessor before any entry is copied out.
        Me.VerifyMappingsAreLoaded()

        ' MyBase sends this call to the base CopyTo rather than back into this Shadows method, so
        ' there is no recursion. The typed array is accepted where the base expects its own
        ' parameter type. Where copying starts in the target is given by index, and checks on it
        ' are made by the base.
        MyBase.CopyTo(array, index)
    End Sub

    ''' <summary>
    ''' Pairs each UltraGridAction with two state masks, given in the same order as the state
    ''' arguments of the key tables. ExpandRow and CollapseRow each appear twice: once with the
    ''' row-expansion states used by the Alt+arrow entries, and once with the GroupByRow states
    ''' used by the Enter entries. NextRegion and PrevRegion carry 0 in both masks.
    ''' </summary>
    Protected Overrides Function CreateActionStateMappingsCollection() As Infragistics.Win.KeyActionMappingsBase.ActionStateMappingsCollection
        ' The array holds 47 entries for 45 distinct actions; only ExpandRow and CollapseRow
        ' repeat. Masks here do not always match the key entries for the same action. NextCell has
        ' 0 and Cell here but InEdit and Cell in both key tables. NextRow has a single entry, 0
        ' and Row, while the key tables hold two NextRow entries with more specific masks.
        ' EnterEditMode and ExitEditMode are listed here whichever key table is loaded.
        Dim mappings As KeyActionMappingsBase.ActionStateMapping() = New KeyActionMappingsBase.ActionStateMapping() _
        {
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.NextCell, 0, UltraGridState.Cell),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.NextCellByTab, 0, UltraGridState.Cell),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.PrevCell, 0, UltraGridState.Cell),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.PrevCellByTab, 0, UltraGridState.Cell),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.AboveCell, 0, UltraGridState.Cell),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.BelowCell, 0, UltraGridState.Cell),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.FirstRowInBand, 0, UltraGridState.Row),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.LastRowInBand, 0, UltraGridState.Row),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.FirstRowInGrid, 0, UltraGridState.Row),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.LastRowInGrid, 0, UltraGridState.Row),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.ExpandRow, UltraGridState.RowExpanded, UltraGridState.RowExpandable),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.CollapseRow, 0, UltraGridState.RowExpanded),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.NextRow, 0, UltraGridState.Row),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.NextRowByTab, UltraGridState.LastRowInGrid, UltraGridState.Row),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.PrevRow, UltraGridState.RowExpanded, UltraGridState.Row),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.PrevRowByTab, UltraGridState.FirstRowInGrid, UltraGridState.Row),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.AboveRow, 0, UltraGridState.Row),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.BelowRow, 0, UltraGridState.Row),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.ToggleCheckbox, 0, UltraGridState.InEdit Or UltraGridState.IsCheckbox),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.ToggleCellSel, UltraGridState.InEdit, UltraGridState.Cell),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.ToggleRowSel, UltraGridState.Cell, UltraGridState.Row),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.DeactivateCell, 0, UltraGridState.Cell),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.ActivateCell, UltraGridState.Cell, UltraGridState.Row),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.NextCellInBand, 0, UltraGridState.Cell),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.PrevCellInBand, 0, UltraGridState.Cell),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.FirstCellInRow, UltraGridState.CellFirst, UltraGridState.Cell),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.LastCellInRow, UltraGridState.CellLast, UltraGridState.Cell),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.FirstCellInBand, 0, UltraGridState.CellFirst),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.LastCellInBand, 0, UltraGridState.CellLast),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.FirstCellInGrid, 0, UltraGridState.Cell),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.LastCellInGrid, 0, UltraGridState.Cell),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.PageUpCell, 0, UltraGridState.Cell),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.PageDownCell, 0, UltraGridState.Cell),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.PageUpRow, 0, UltraGridState.Row),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.PageDownRow, 0, UltraGridState.Row),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.UndoCell, UltraGridState.IsDroppedDown, UltraGridState.InEdit),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.UndoRow, UltraGridState.InEdit, UltraGridState.Row Or UltraGridState.RowDirty),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.ExpandRow, UltraGridState.IsDroppedDown Or UltraGridState.RowExpanded, UltraGridState.GroupByRow),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.CollapseRow, UltraGridState.IsDroppedDown, UltraGridState.RowExpanded Or UltraGridState.GroupByRow),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.ToggleDropdown, 0, UltraGridState.HasDropdown Or UltraGridState.InEdit),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.ToggleEditMode, UltraGridState.SwapDroppedDown, UltraGridState.Cell),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.EnterEditModeAndDropdown, UltraGridState.InEdit, UltraGridState.HasDropdown),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.NextRegion, 0, 0),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.PrevRegion, 0, 0),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.DeleteRows, 0, UltraGridState.Row),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.EnterEditMode, 0, UltraGridState.Cell),
                New KeyActionMappingsBase.ActionStateMapping(UltraGridAction.ExitEditMode, 0, UltraGridState.InEdit)
        }

        ' A new array and a new collection are built on every call, and this class caches neither.
        ' Each call therefore returns a separate collection holding the same 47 pairs, and changes
        ' to one returned collection cannot reach the array of another call.
        Return New KeyActionMappingsBase.ActionStateMappingsCollection(mappings)
    End Function

    ''' <summary>
    ''' Adds only a typed Current on top of DisposableObjectEnumeratorBase.
    ''' </summary>
    Public Class GridKeyActionMappingEnumerator
        Inherits DisposableObjectEnumeratorBase

        ''' <summary>
        ''' The enumerator keeps no field of its own. All of its position and disposal state lives
        ''' in DisposableObjectEnumeratorBase, which receives the collection below.
        ''' </summary>
        Public Sub New(ByVal mappings As GridKeyActionMappings)
            ' Hands the GridKeyActionMappings instance to the base constructor as given. How the
            ' base walks the entries is defined there.
            MyBase.New(mappings)
        End Sub 'New


        ''' <summary>
        ''' Nothing is cached, so each read casts again from the base IEnumerator.Current. Reading
        ''' before the first MoveNext, or after the last, gives whatever the base
        ''' IEnumerator.Current gives at those positions, passed through the same CType.
        ''' </summary>
        Public ReadOnly Property Current() As GridKeyActionMapping
            Get
                ' Reads the base IEnumerator.Current. The CType throws InvalidCastException if
                ' the item there is not a GridKeyActionMapping.
                Return CType(CType(Me, IEnumerator).Current, GridKeyActionMapping)
            End Get
        End Property
    End Class 'GridKeyActionMappingEnumerator
End Class 'GridKeyActionMappings
