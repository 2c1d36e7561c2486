Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

''' <summary>
''' A grid that serves as a value list: its rows drop down below a cell or a combo, one row's
''' ValueMember is the value and its DisplayMember the text.
''' </summary>
Public MustInherit Class UltraDropDownBase
    Inherits UltraGridBase
    Implements IValueList

    ''' <summary>
    ''' Caps the number of rows the drop-down window is sized for. Longer lists scroll inside it.
    ''' </summary>
    Private Const MAX_DROPDOWN_ROWS As Integer = 8

    Private valueMemberValue As String = String.Empty
    Private displayMemberValue As String = String.Empty
    ''' <summary>
    ''' Set by IValueList.Activate and cleared by DeActivate. Only an IValueListOwner receives
    ''' close-up and selection notifications.
    ''' </summary>
    Private owner As Object = Nothing
    ''' <summary>
    ''' Created on the first drop-down and reused for later ones; Dispose releases it.
    ''' </summary>
    Private popup As Form = Nothing
    ''' <summary>
    ''' The control moved into the popup and the parent it came from, saved so ClosePopup can put it
    ''' back.
    ''' </summary>
    Private popupHost As Control = Nothing
    Private popupHostParent As Control = Nothing
    ''' <summary>
    ''' Index of the selected row among the top-level rows; -1 means none.
    ''' </summary>
    Private selectedIndexValue As Integer = -1

    ' The row the combo shows as selected.
    Protected currentActiveRow As UltraGridRow = Nothing

    Protected Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The popup is closed first so the host control returns to its own parent. Disposing a
        ' Form disposes its child controls.
        If disposing AndAlso Me.popup IsNot Nothing Then
            Me.ClosePopup()
            Me.popup.Dispose()
            Me.popup = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Members"

    ' The column whose value an item stands for.
    <DefaultValue("")> _
    Public Property ValueMember() As String
        Get
            Return Me.valueMemberValue
        End Get
        Set(ByVal value As String)
            ' Nothing is stored as an empty string, so the Length checks elsewhere never meet
            ' Nothing.
            Me.valueMemberValue = If(value, String.Empty)
        End Set
    End Property

    ' The column whose text an item shows; the value column when not set.
    <DefaultValue("")> _
    Public Property DisplayMember() As String
        Get
            Return Me.displayMemberValue
        End Get
        Set(ByVal value As String)
            Me.displayMemberValue = If(value, String.Empty)
        End Set
    End Property

    Friend ReadOnly Property DisplayMemberResolved() As String
        Get
            If Me.displayMemberValue.Length > 0 Then
                Return Me.displayMemberValue
            End If
            Return Me.valueMemberValue
        End Get
    End Property

    ' Without a ValueMember the first column of the list is used.
    Friend Sub InitializeValueMemberIfToFirstColumn()
        ' Only fills an empty ValueMember, and only from the first band's first column. A member
        ' set by the user is never replaced.
        If Me.valueMemberValue.Length = 0 AndAlso Me.DisplayLayout.Bands.Count > 0 AndAlso Me.DisplayLayout.Bands(0).Columns.Count > 0 Then
            Me.valueMemberValue = Me.DisplayLayout.Bands(0).Columns(0).Key
        End If
    End Sub

    Protected Friend Overrides Sub OnListManagerBound()
        Me.InitializeValueMemberIfToFirstColumn()
    End Sub

    Private Function GetColumn(ByVal key As String) As UltraGridColumn
        ' Nothing when there are no bands, no key, or no column with that key in the first band;
        ' the item lookups then return Nothing.
        If Me.DisplayLayout.Bands.Count = 0 OrElse key Is Nothing OrElse Not Me.DisplayLayout.Bands(0).Columns.Exists(key) Then
            Return Nothing
        End If
        Return Me.DisplayLayout.Bands(0).Columns(key)
    End Function

    Private Function GetItemValue(ByVal index As Integer) As Object
        Me.InitializeValueMemberIfToFirstColumn()
        Dim column As UltraGridColumn = Me.GetColumn(Me.valueMemberValue)
        ' The index is checked against the top-level rows, the same range ItemCount reports.
        If column Is Nothing OrElse index < 0 OrElse index >= Me.Rows.Count Then
            Return Nothing
        End If
        Return Me.Rows(index).GetCellValue(column)
    End Function

    Private Function GetItemText(ByVal index As Integer) As String
        Me.InitializeValueMemberIfToFirstColumn()
        Dim column As UltraGridColumn = Me.GetColumn(Me.DisplayMemberResolved)
        If column Is Nothing OrElse index < 0 OrElse index >= Me.Rows.Count Then
            Return Nothing
        End If
        ' Uses the cell's display text, which can differ from the value GetItemValue returns.
        Return Me.Rows(index).GetCellText(column)
    End Function

#End Region ' Members

#Region "Events"

    Protected Overridable Sub FireAfterCloseUp()
    End Sub

    Protected Overridable Sub FireAfterDropDown()
    End Sub

    ' True when a handler cancelled the drop-down.
    Protected Overridable Function FireBeforeDropDown() As Boolean
        ' Returning True makes DropDownList return without showing the list.
        Return False
    End Function

    Protected Overridable Sub FireRowSelected(ByVal e As RowSelectedEventArgs)
    End Sub

    Protected Friend Overridable Function IsEventInProgress(ByVal eventId As [Enum]) As Boolean
        Return False
    End Function

    ' The list changed: the selected item follows the active row.
    Friend Sub FireListChanged()
        Dim row As UltraGridRow = Me.ActiveRow
        Me.selectedIndexValue = If(row Is Nothing, -1, row.Index)
    End Sub

    ''' <summary>
    ''' Records the row and its index and raises RowSelected; returning True lets the change go
    ''' ahead.
    ''' </summary>
    Protected Friend Overrides Function OnActiveRowChange(ByVal newActiveRow As UltraGridRow, ByVal scrollIntoView As Boolean) As Boolean
        Me.currentActiveRow = newActiveRow
        Me.selectedIndexValue = newActiveRow.Index
        Me.FireRowSelected(New RowSelectedEventArgs(newActiveRow))
        Return True
    End Function

    Protected Friend Overrides Function OnActiveRowCleared(ByVal update As Boolean) As Boolean
        Me.currentActiveRow = Nothing
        Me.selectedIndexValue = -1
        Return True
    End Function

    ' Tab leaves the control for the next (or previous) one.
    Friend Sub SetFocusToNextControl(ByVal forward As Boolean)
        ' The hook runs before focus moves. SelectNextControl goes only to tab stops, includes
        ' nested controls and wraps around.
        Me.OnSelectingNextControl()
        Dim form As Form = Me.FindForm()
        If form IsNot Nothing Then
            form.SelectNextControl(Me, forward, True, True, True)
        End If
    End Sub

    Protected Friend Overridable Sub OnSelectingNextControl()
    End Sub

    ' Keys over the dropped-down list move its active row.
    Protected Friend Overrides Function PerformKeyAction(ByVal actionCode As [Enum], ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
        If TypeOf actionCode Is UltraGridAction Then
            ' Only actions that resolve to a row move the selection. Anything else returns False
            ' and leaves the key for other handling.
            Dim item As UltraGridRow = TryCast(Me.DisplayLayout.GetSelectableItem(CType(actionCode, UltraGridAction), shiftKeyDown, ctlKeyDown), UltraGridRow)
            If item IsNot Nothing Then
                Me.ActiveRow = item
                Return True
            End If
        End If
        Return False
    End Function

#End Region ' Events

#Region "Drop down"

    Public ReadOnly Property IsDroppedDown() As Boolean Implements IValueList.IsDroppedDown
        Get
            Return Me.popup IsNot Nothing AndAlso Me.popup.Visible
        End Get
    End Property

    ' Shows the rows in a window below the given screen rectangle.
    Private Sub DropDownList(ByVal rect As Rectangle, ByVal selectedIndex As Integer)
        ' A list already down is left as it is, and a cancelled BeforeDropDown shows nothing.
        If Me.IsDroppedDown OrElse Me.FireBeforeDropDown() Then
            Return
        End If

        If Me.popup Is Nothing Then
            Me.popup = New Form()
            ' A borderless, topmost window outside the taskbar, placed by hand. Losing activation
            ' closes the list.
            Me.popup.FormBorderStyle = FormBorderStyle.None
            Me.popup.ShowInTaskbar = False
            Me.popup.StartPosition = FormStartPosition.Manual
            Me.popup.TopMost = True
            AddHandler Me.popup.Deactivate, AddressOf Me.OnPopupDeactivate
        End If

        ' The display control (the combo's drop-down control, or this control) moves into
        ' the window while the list is down.
        Me.popupHost = Me.ControlForGridDisplay
        Me.popupHostParent = Me.popupHost.Parent
        Me.popupHost.Parent = Me.popup
        Me.popupHost.Dock = DockStyle.Fill
        Me.popupHost.Visible = True

        ' Falls back to 18 pixels when there is no band to resolve a row height from.
        Dim rowHeight As Integer = 18
        If Me.DisplayLayout.Bands.Count > 0 Then
            rowHeight = Me.DisplayLayout.Bands(0).RowHeightResolved
        End If
        Dim headerHeight As Integer = If(Me.DisplayLayout.Bands.Count > 0, Me.DisplayLayout.Bands(0).GetTotalHeaderHeight, 0)
        ' Between 1 and 8 rows. For example, 20 rows of 18 pixels under a 20-pixel header give 20
        ' + 8 × 18 + 4 = 168, and an empty list still gets 20 + 18 + 4 = 42.
        Dim visibleRows As Integer = Math.Max(1, Math.Min(MAX_DROPDOWN_ROWS, Me.Rows.Count))
        ' At least as wide as the rectangle it drops from, and wide enough for all columns plus a
        ' vertical scroll bar.
        Dim width As Integer = Math.Max(rect.Width, Me.DisplayLayout.GetOverallExtent(Nothing) + SystemInformation.VerticalScrollBarWidth + 4)
        Dim height As Integer = headerHeight + visibleRows * rowHeight + 4

        Dim area As Rectangle = Screen.FromRectangle(rect).WorkingArea
        Dim location As New Point(rect.Left, rect.Bottom)
        ' The list opens below the rectangle, or above it when it would pass the bottom of the
        ' working area. With rect.Bottom 900, height 168 and area bottom 1000, it moves to
        ' rect.Top - 168, but never above the area's top.
        If location.Y + height > area.Bottom Then
            location.Y = Math.Max(area.Top, rect.Top - height)
        End If
        Me.popup.Bounds = New Rectangle(location, New Size(width, height))

        ' The row is selected before the window shows, so the first paint already marks it.
        Me.SelectedItemIndexInternal(selectedIndex)
        Me.popup.Show()
        Me.DisplayLayout.DirtyGridElement(True)
        Me.FireAfterDropDown()
    End Sub

    Private Sub OnPopupDeactivate(ByVal sender As Object, ByVal e As EventArgs)
        Me.CloseUpList()
    End Sub

    Private Sub ClosePopup()
        If Me.popup Is Nothing OrElse Not Me.popup.Visible Then
            Return
        End If
        Me.popup.Hide()
        If Me.popupHost IsNot Nothing Then
            Me.popupHost.Parent = Me.popupHostParent
            ' This control goes back to being hidden, as UltraDropDown is created. Any other host
            ' stays visible in its original parent.
            Me.popupHost.Visible = Me.popupHost IsNot Me
            Me.popupHost = Nothing
            Me.popupHostParent = Nothing
        End If
    End Sub

    Private Sub CloseUpList()
        ' Returns when the list is not down, so a second close from Deactivate or CloseUp does
        ' nothing.
        If Not Me.IsDroppedDown Then
            Return
        End If
        Me.ClosePopup()
        ' The owner hears of the close before AfterCloseUp fires.
        Dim listOwner As IValueListOwner = TryCast(Me.owner, IValueListOwner)
        If listOwner IsNot Nothing Then
            listOwner.OnCloseUp()
        End If
        Me.FireAfterCloseUp()
    End Sub

    ' A click on a row of the dropped-down list picks it and closes the list.
    Friend Sub OnListRowClicked(ByVal row As UltraGridRow)
        ' Group-by rows carry no item, so clicking one neither selects anything nor closes the
        ' list.
        If row Is Nothing OrElse TypeOf row Is UltraGridGroupByRow Then
            Return
        End If
        ' Setting ActiveRow raises RowSelected through OnActiveRowChange. The owner then gets the
        ' selection change and its commit, in that order, before the list closes.
        Me.ActiveRow = row
        Me.selectedIndexValue = row.Index
        Dim listOwner As IValueListOwner = TryCast(Me.owner, IValueListOwner)
        If listOwner IsNot Nothing Then
            listOwner.OnSelectedItemChanged()
            listOwner.OnSelectionChangeCommitted()
        End If
        Me.CloseUpList()
    End Sub

    Private Sub SelectedItemIndexInternal(ByVal index As Integer)
        ' Any out-of-range index, -1 included, clears both the selection and the active row.
        If index < 0 OrElse index >= Me.Rows.Count Then
            Me.selectedIndexValue = -1
            Me.ActiveRow = Nothing
        Else
            Me.selectedIndexValue = index
            Me.ActiveRow = Me.Rows(index)
        End If
    End Sub

#End Region ' Drop down

#Region "IValueList"

    Private Sub Activate(ByVal owner As Object) Implements IValueList.Activate
        Me.owner = owner
    End Sub

    Private Sub DeActivate(ByVal owner As Object) Implements IValueList.DeActivate
        ' A DeActivate from anything but the current owner is ignored.
        If Me.owner Is owner Then
            Me.CloseUpList()
            Me.owner = Nothing
        End If
    End Sub

    Private Sub DropDown(ByVal rect As Rectangle, ByVal selectedIndex As Integer, ByVal text As String) Implements IValueList.DropDown
        ' The text argument is not used; the list opens on selectedIndex.
        Me.DropDownList(rect, selectedIndex)
    End Sub

    Private Sub CloseUp() Implements IValueList.CloseUp
        Me.CloseUpList()
    End Sub

    Private ReadOnly Property ItemCount() As Integer Implements IValueList.ItemCount
        Get
            Return Me.Rows.Count
        End Get
    End Property

    Private Property SelectedItemIndex() As Integer Implements IValueList.SelectedItemIndex
        Get
            Return Me.selectedIndexValue
        End Get
        Set(ByVal value As Integer)
            Me.SelectedItemIndexInternal(value)
        End Set
    End Property

    Private Function GetText(ByVal index As Integer) As String Implements IValueList.GetText
        Return Me.GetItemText(index)
    End Function

    ' The text of the item with the value; index gets the item's index (-1 when none).
    Private Function GetText(ByVal dataValue As Object, ByRef index As Integer) As String Implements IValueList.GetText
        Dim count As Integer = Me.Rows.Count
        ' index is used as a hint. The hinted row is checked first, and a full scan runs only when
        ' it does not match. Object.Equals treats two Nothing values as equal, and boxed values of
        ' different types, such as Integer 1 and Long 1, do not match.
        If index >= 0 AndAlso index < count AndAlso Object.Equals(Me.GetItemValue(index), dataValue) Then
            Return Me.GetItemText(index)
        End If
        For i As Integer = 0 To count - 1
            If Object.Equals(Me.GetItemValue(i), dataValue) Then
                index = i
                Return Me.GetItemText(i)
            End If
        Next
        index = -1
        Return Nothing
    End Function

    Private Function GetValue(ByVal index As Integer) As Object Implements IValueList.GetValue
        Return Me.GetItemValue(index)
    End Function

    ' The value of the item showing the text (case-insensitive); index gets its index.
    Private Function GetValue(ByVal text As String, ByRef index As Integer) As Object Implements IValueList.GetValue
        ' An exact match only, searched from the first item.
        Return Me.GetValue(text, index, 0, False)
    End Function

    ' partial matches items whose text starts with the text.
    Private Function GetValue(ByVal text As String, ByRef index As Integer, ByVal startIndex As Integer, ByVal [partial] As Boolean) As Object Implements IValueList.GetValue
        Dim count As Integer = Me.Rows.Count
        ' A negative startIndex starts from 0, and the first matching item wins.
        For i As Integer = Math.Max(0, startIndex) To count - 1
            Dim itemText As String = If(Me.GetItemText(i), String.Empty)
            ' Both comparisons ignore case in the current culture. With partial set, "ca" finds
            ' "Canada"; without it, only "ca" or "CA" match. An item without text compares as an
            ' empty string.
            If String.Compare(itemText, text, True) = 0 OrElse ([partial] AndAlso itemText.StartsWith(text, StringComparison.CurrentCultureIgnoreCase)) Then
                index = i
                Return Me.GetItemValue(i)
            End If
        Next
        index = -1
        Return Nothing
    End Function

#End Region ' IValueList

End Class

''' <summary>
''' A drop-down grid a column can use as its value list.
''' </summary>
<ToolboxItem(True)> _
Public Class UltraDropDown
    Inherits UltraDropDownBase
    Implements ISupportInitialize

    Public Sub New()
        MyBase.New()
        ' The control stays hidden on its form and is shown only inside the drop-down window.
        Me.Visible = False
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        Me.InternalBeginInit()
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
        Me.InternalEndInit()
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        If Me.IsDroppedDown AndAlso e.Button = MouseButtons.Left Then
            ' Only while the list is down and the left button is released. The row comes from the
            ' element under the pointer, and a point off any row gives Nothing, which
            ' OnListRowClicked ignores.
            Dim element As UIElement = Me.DisplayLayout.UIElement.ElementFromPoint(e.Location)
            If element IsNot Nothing Then
                Me.OnListRowClicked(CType(element.GetContext(GetType(UltraGridRow)), UltraGridRow))
            End If
        End If
    End Sub

End Class

''' <summary>
''' The window a combo's rows are drawn in while its list is down; it draws and routes the
''' mouse through the combo's layout.
''' </summary>
<ToolboxItem(False)> _
Friend Class ComboDropDownControl
    Inherits Control

    Private combo As UltraCombo

    Friend Sub New(ByVal combo As UltraCombo)
        Me.combo = combo
        ' Double-buffered painting done entirely by this control, repainted in full on every
        ' resize.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
        Me.Visible = False
    End Sub

    Private ReadOnly Property Element() As UIElement
        Get
            Return Me.combo.DisplayLayout.GetUIElement(True)
        End Get
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim layout As UltraGridLayout = Me.combo.DisplayLayout
        Dim element As UIElement = Me.Element
        ' BeginDraw and EndDraw are paired in a Finally, so the layout leaves drawing mode even if
        ' Draw throws.
        layout.BeginDraw()
        Try
            element.Draw(e.Graphics, e.ClipRectangle, False, AlphaBlendMode.Disabled)
        Finally
            layout.EndDraw()
        End Try
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ' The grid element is dirtied so the next paint lays the rows out for the new size.
        Me.combo.DisplayLayout.DirtyGridElement(True)
    End Sub

    ' The open list has the focus; its keys go to the combo, as they do while the list is
    ' closed (Down moves, Enter picks).
    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        ' Every key, including arrows, Tab and Enter, reaches OnKeyDown here instead of being
        ' taken as a dialog key.
        Return True
    End Function

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        Me.combo.OnKeyDownForwarded(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        If e.Button <> MouseButtons.Left Then
            Return
        End If
        Dim hit As UIElement = Me.Element.ElementFromPoint(e.Location)
        If hit Is Nothing Then
            Return
        End If
        ' Scroll bars and the like keep the list open; a row closes it.
        Dim row As UltraGridRow = CType(hit.GetContext(GetType(UltraGridRow)), UltraGridRow)
        ' AndAlso binds tighter than OrElse, so a hit on a RowUIElement itself passes even without
        ' the first check. A Nothing row is then ignored by OnListRowClicked.
        If row IsNot Nothing AndAlso hit.GetAncestor(GetType(RowUIElement)) IsNot Nothing OrElse TypeOf hit Is RowUIElement Then
            Me.combo.OnListRowClicked(row)
        End If
    End Sub

End Class

''' <summary>
''' The combo's events in progress; an event fires only while the combo lives.
''' </summary>
Public Class ComboEventManager
    Inherits InProgressEvents(Of ComboEventIds)

    Private combo As UltraCombo

    Friend Sub New(ByVal combo As UltraCombo)
        Me.combo = combo
    End Sub

    Friend Function CanFireEvent(ByVal id As ComboEventIds) As Boolean
        ' False while the same event is already running, which stops re-entrant firing, and false
        ' once the combo has been disposed.
        Return Not Me.InProgress(id) AndAlso Not Me.combo.IsDisposed
    End Function

End Class
