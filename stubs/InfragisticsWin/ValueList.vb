' Stand-in for the grid vendor's Infragistics.Win base library: value lists (data value / display
' text pairs) that drop down under an owner's area so the user can pick an item.
Imports System.Drawing.Design

Namespace Infragistics.Win

    ' A list an owner can drop down and read items of.
    Public Interface IValueList
        Sub Activate(owner As Object)
        Sub DeActivate(owner As Object)
        ' Shows the list under rect (screen coordinates) with the item at selectedItemIndex (or
        ' the one whose text is text) selected.
        Sub DropDown(rect As Rectangle, selectedItemIndex As Integer, text As String)
        Sub CloseUp()
        ReadOnly Property IsDroppedDown As Boolean
        ReadOnly Property ItemCount As Integer
        Property SelectedItemIndex As Integer
        Function GetText(index As Integer) As String
        Function GetText(dataValue As Object, ByRef index As Integer) As String
        Function GetValue(index As Integer) As Object
        Function GetValue(text As String, ByRef index As Integer) As Object
        Function GetValue(text As String, ByRef index As Integer, startIndex As Integer, [partial] As Boolean) As Object
    End Interface

    ' The object a value list is dropped down for; the list reports to it.
    Public Interface IValueListOwner
        ReadOnly Property Control As Control
        ReadOnly Property EditControl As Control
        ReadOnly Property ImageList As ImageList
        ReadOnly Property IsDropDownList As Boolean
        ReadOnly Property SizeOfImages As Size
        ReadOnly Property ValueLists As ValueListsCollection
        Sub OnCloseUp()
        Sub OnListGotFocus()
        Sub OnSelectedItemChanged()
        Sub OnSelectionChangeCommitted()
        Sub ResolveValueListAppearance(ByRef appData As AppearanceData, requestedProps As AppearancePropFlags)
    End Interface

    Public Enum ValueListPropIds
        DisplayStyle
        ValueListItems
    End Enum

    <Serializable>
    Public Class ValueListItem
        Private _dataValue As Object
        Private _displayText As String
        Private _appearance As AppearanceBase

        Public Sub New(dataValue As Object, displayText As String)
            _dataValue = dataValue
            _displayText = displayText
        End Sub

        Public Property DataValue As Object
            Get
                Return _dataValue
            End Get
            Set(value As Object)
                _dataValue = value
            End Set
        End Property

        ' The text set for the item, else the data value's text.
        Public Property DisplayText As String
            Get
                If _displayText IsNot Nothing Then Return _displayText
                If _dataValue Is Nothing OrElse TypeOf _dataValue Is DBNull Then Return String.Empty
                Return _dataValue.ToString()
            End Get
            Set(value As String)
                _displayText = value
            End Set
        End Property

        Public ReadOnly Property Appearance As AppearanceBase
            Get
                If _appearance Is Nothing Then _appearance = New Appearance()
                Return _appearance
            End Get
        End Property

        Public ReadOnly Property HasAppearance As Boolean
            Get
                Return _appearance IsNot Nothing
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Me.DisplayText
        End Function
    End Class

    <Serializable>
    Public Class ValueListItemsCollection
        Implements IEnumerable
        Private ReadOnly owner As ValueList
        Private ReadOnly items As New List(Of ValueListItem)

        Friend Sub New(owner As ValueList)
            Me.owner = owner
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As ValueListItem
            Get
                Return items(index)
            End Get
        End Property

        Public Function Add(dataValue As Object, displayText As String) As ValueListItem
            Return Me.Add(New ValueListItem(dataValue, displayText))
        End Function

        Public Function Add(item As ValueListItem) As ValueListItem
            items.Add(item)
            owner.OnItemsChanged()
            Return item
        End Function

        Public Function Insert(index As Integer, dataValue As Object, displayText As String) As ValueListItem
            Dim item As New ValueListItem(dataValue, displayText)
            items.Insert(index, item)
            owner.OnItemsChanged()
            Return item
        End Function

        Public Sub Remove(item As ValueListItem)
            If items.Remove(item) Then owner.OnItemsChanged()
        End Sub

        Public Sub Remove(index As Integer)
            Me.RemoveAt(index)
        End Sub

        Public Sub RemoveAt(index As Integer)
            items.RemoveAt(index)
            owner.OnItemsChanged()
        End Sub

        Public Sub Clear()
            items.Clear()
            owner.OnItemsChanged()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return items.GetEnumerator()
        End Function
    End Class

    ' A keyed list of data value / display text items that drops down as a list box.
    <Serializable>
    Public Class ValueList
        Inherits KeyedSubObjectBase
        Implements IValueList

        Private ReadOnly items As ValueListItemsCollection
        Private displayStyleValue As ValueListDisplayStyle
        Private selectedIndex As Integer = -1
        <NonSerialized> Private appearancesValue As AppearancesCollection
        <NonSerialized> Friend InternalIDValue As Integer
        <NonSerialized> Private owner As Object
        <NonSerialized> Private dropDownWindow As DropDownForm

        Public Sub New()
            items = New ValueListItemsCollection(Me)
        End Sub

        Public Sub New(key As String)
            MyBase.New(key)
            items = New ValueListItemsCollection(Me)
        End Sub

        <AttributeUsage(AttributeTargets.Class Or AttributeTargets.Property)>
        Public Class ValueListBindable
            Inherits Attribute

            Public Sub New(bindable As Boolean)
            End Sub
        End Class

        Public ReadOnly Property ValueListItems As ValueListItemsCollection
            Get
                Return items
            End Get
        End Property

        Public Property DisplayStyle As ValueListDisplayStyle
            Get
                Return displayStyleValue
            End Get
            Set(value As ValueListDisplayStyle)
                If value = displayStyleValue Then Return
                displayStyleValue = value
                Me.NotifyPropChange(ValueListPropIds.DisplayStyle)
            End Set
        End Property

        Public ReadOnly Property Appearances As AppearancesCollection
            Get
                Return appearancesValue
            End Get
        End Property

        Public Sub InitAppearances(appearances As AppearancesCollection)
            appearancesValue = appearances
        End Sub

        ' Identifies the list within its ValueListsCollection (0 when in none).
        Public ReadOnly Property InternalID As Integer
            Get
                Return InternalIDValue
            End Get
        End Property

        ' The contents changed: an open drop-down shows the items again.
        Public Sub BumpContentsVersion()
            If dropDownWindow IsNot Nothing AndAlso dropDownWindow.Visible Then dropDownWindow.LoadItems()
        End Sub

        Friend Sub OnItemsChanged()
            If selectedIndex >= items.Count Then selectedIndex = -1
            Me.BumpContentsVersion()
            Me.NotifyPropChange(ValueListPropIds.ValueListItems)
        End Sub

        Private ReadOnly Property ListOwner As IValueListOwner
            Get
                Return TryCast(owner, IValueListOwner)
            End Get
        End Property

        ' The text the list shows for an item.
        Friend Function GetListText(index As Integer) As String
            Dim item As ValueListItem = items(index)
            Select Case displayStyleValue
                Case ValueListDisplayStyle.DataValue
                    Return If(item.DataValue Is Nothing, String.Empty, item.DataValue.ToString())
                Case ValueListDisplayStyle.DisplayTextAndDataValue
                    Return item.DisplayText & " (" & If(item.DataValue Is Nothing, String.Empty, item.DataValue.ToString()) & ")"
                Case Else
                    Return item.DisplayText
            End Select
        End Function

#Region "IValueList"

        Public Sub Activate(owner As Object) Implements IValueList.Activate
            If Me.owner IsNot owner AndAlso Me.IsDroppedDown Then Me.CloseUp()
            Me.owner = owner
        End Sub

        Public Sub DeActivate(owner As Object) Implements IValueList.DeActivate
            If Me.owner IsNot owner Then Return
            If Me.IsDroppedDown Then Me.CloseUp()
            Me.owner = Nothing
        End Sub

        Public Sub DropDown(rect As Rectangle, selectedItemIndex As Integer, text As String) Implements IValueList.DropDown
            If selectedItemIndex < 0 AndAlso text IsNot Nothing Then Me.GetValue(text, selectedItemIndex)
            selectedIndex = If(selectedItemIndex >= 0 AndAlso selectedItemIndex < items.Count, selectedItemIndex, -1)
            If dropDownWindow Is Nothing OrElse dropDownWindow.IsDisposed Then dropDownWindow = New DropDownForm(Me)
            dropDownWindow.Open(rect, Me.ListOwner)
        End Sub

        Public Sub CloseUp() Implements IValueList.CloseUp
            If Not Me.IsDroppedDown Then Return
            dropDownWindow.Close2()
            If Me.ListOwner IsNot Nothing Then Me.ListOwner.OnCloseUp()
        End Sub

        Public ReadOnly Property IsDroppedDown As Boolean Implements IValueList.IsDroppedDown
            Get
                Return dropDownWindow IsNot Nothing AndAlso Not dropDownWindow.IsDisposed AndAlso dropDownWindow.Visible
            End Get
        End Property

        Public ReadOnly Property ItemCount As Integer Implements IValueList.ItemCount
            Get
                Return items.Count
            End Get
        End Property

        Public Property SelectedItemIndex As Integer Implements IValueList.SelectedItemIndex
            Get
                Return selectedIndex
            End Get
            Set(value As Integer)
                If value < -1 OrElse value >= items.Count Then value = -1
                If value = selectedIndex Then Return
                selectedIndex = value
                If Me.IsDroppedDown Then dropDownWindow.SyncSelection()
                If Me.ListOwner IsNot Nothing Then Me.ListOwner.OnSelectedItemChanged()
            End Set
        End Property

        ' Called by the drop-down when the user picks an item.
        Friend Sub CommitSelection(index As Integer)
            Me.SelectedItemIndex = index
            Dim listOwner As IValueListOwner = Me.ListOwner
            dropDownWindow.Close2()
            If listOwner IsNot Nothing Then
                listOwner.OnSelectionChangeCommitted()
                listOwner.OnCloseUp()
            End If
        End Sub

        Friend Sub OnDropDownDismissed()
            If Me.ListOwner IsNot Nothing Then Me.ListOwner.OnCloseUp()
        End Sub

        Public Function GetText(index As Integer) As String Implements IValueList.GetText
            If index < 0 OrElse index >= items.Count Then Return Nothing
            Return items(index).DisplayText
        End Function

        ' The display text of the item whose data value equals dataValue (index -1 and Nothing if none).
        Public Function GetText(dataValue As Object, ByRef index As Integer) As String Implements IValueList.GetText
            For i As Integer = 0 To items.Count - 1
                Dim v As Object = items(i).DataValue
                If Object.Equals(v, dataValue) OrElse (v IsNot Nothing AndAlso dataValue IsNot Nothing AndAlso v.GetType() IsNot dataValue.GetType() AndAlso
                    Not TypeOf v Is DBNull AndAlso Not TypeOf dataValue Is DBNull AndAlso String.Equals(v.ToString(), dataValue.ToString())) Then
                    index = i
                    Return items(i).DisplayText
                End If
            Next
            index = -1
            Return Nothing
        End Function

        Public Function GetValue(index As Integer) As Object Implements IValueList.GetValue
            If index < 0 OrElse index >= items.Count Then Return Nothing
            Return items(index).DataValue
        End Function

        Public Function GetValue(text As String, ByRef index As Integer) As Object Implements IValueList.GetValue
            Return Me.GetValue(text, index, 0, False)
        End Function

        ' The data value of the first item from startIndex whose display text is text (or starts
        ' with it when partial), case-insensitively.
        Public Function GetValue(text As String, ByRef index As Integer, startIndex As Integer, [partial] As Boolean) As Object Implements IValueList.GetValue
            index = -1
            If text Is Nothing Then Return Nothing
            For i As Integer = Math.Max(0, startIndex) To items.Count - 1
                Dim itemText As String = items(i).DisplayText
                If If([partial], itemText.StartsWith(text, StringComparison.CurrentCultureIgnoreCase), String.Equals(itemText, text, StringComparison.CurrentCultureIgnoreCase)) Then
                    index = i
                    Return items(i).DataValue
                End If
            Next
            Return Nothing
        End Function

#End Region

        Protected Overrides Sub OnDispose()
            If dropDownWindow IsNot Nothing Then
                dropDownWindow.Close2()
                dropDownWindow.Dispose()
            End If
            MyBase.OnDispose()
        End Sub

        ' The list window: a borderless top-most form under the owner's area; a click on an item
        ' commits it, a click anywhere else closes the list.
        Private Class DropDownForm
            Inherits Form
            Implements IMessageFilter

            Private Const MaxVisibleItems As Integer = 8
            Private ReadOnly list As ValueList
            Private ReadOnly box As ListBox
            Private filtering As Boolean

            Public Sub New(list As ValueList)
                Me.list = list
                Me.FormBorderStyle = FormBorderStyle.None
                Me.ShowInTaskbar = False
                Me.StartPosition = FormStartPosition.Manual
                Me.TopMost = True
                box = New ListBox() With {.Dock = DockStyle.Fill, .IntegralHeight = False, .BorderStyle = BorderStyle.FixedSingle}
                AddHandler box.MouseUp, AddressOf OnBoxMouseUp
                AddHandler box.KeyDown, AddressOf OnBoxKeyDown
                Me.Controls.Add(box)
            End Sub

            Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
                Get
                    Return True
                End Get
            End Property

            Friend Sub LoadItems()
                box.BeginUpdate()
                box.Items.Clear()
                For i As Integer = 0 To list.items.Count - 1
                    box.Items.Add(list.GetListText(i))
                Next
                box.EndUpdate()
                Me.SyncSelection()
            End Sub

            Friend Sub SyncSelection()
                If list.selectedIndex < box.Items.Count Then box.SelectedIndex = list.selectedIndex
            End Sub

            Friend Sub Open(rect As Rectangle, owner As IValueListOwner)
                Dim font As Font = If(owner IsNot Nothing AndAlso owner.Control IsNot Nothing, owner.Control.Font, Control.DefaultFont)
                If owner IsNot Nothing Then
                    Dim app As New AppearanceData()
                    owner.ResolveValueListAppearance(app, AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor Or AppearancePropFlags.FontData)
                    box.BackColor = If(app.BackColor.IsEmpty, SystemColors.Window, app.BackColor)
                    box.ForeColor = If(app.ForeColor.IsEmpty, SystemColors.WindowText, app.ForeColor)
                    Dim created As Font = app.CreateFont(font)
                    If created IsNot Nothing Then font = created
                End If
                box.Font = font
                Me.LoadItems()
                Dim itemHeight As Integer = Math.Max(box.ItemHeight, font.Height)
                Dim width As Integer = rect.Width
                For i As Integer = 0 To box.Items.Count - 1
                    width = Math.Max(width, TextRenderer.MeasureText(CStr(box.Items(i)), font).Width + SystemInformation.VerticalScrollBarWidth + 6)
                Next
                Dim height As Integer = Math.Max(1, Math.Min(MaxVisibleItems, box.Items.Count)) * itemHeight + 4
                Dim area As Rectangle = Screen.FromRectangle(rect).WorkingArea
                Dim bounds As New Rectangle(rect.Left, rect.Bottom, Math.Min(width, area.Width), height)
                If bounds.Bottom > area.Bottom AndAlso rect.Top - height >= area.Top Then bounds.Y = rect.Top - height
                If bounds.Right > area.Right Then bounds.X = area.Right - bounds.Width
                Me.Bounds = bounds
                If Not filtering Then
                    Application.AddMessageFilter(Me)
                    filtering = True
                End If
                Me.Show()
                Me.Bounds = bounds
            End Sub

            Friend Sub Close2()
                If filtering Then
                    Application.RemoveMessageFilter(Me)
                    filtering = False
                End If
                Me.Hide()
            End Sub

            Private Sub OnBoxMouseUp(sender As Object, e As MouseEventArgs)
                Dim index As Integer = box.IndexFromPoint(e.Location)
                If e.Button = MouseButtons.Left AndAlso index >= 0 Then list.CommitSelection(index)
            End Sub

            ' The list has the focus while it is open: Down and Up move its selection (the owner is
            ' told), Enter picks the selected item.
            Private Sub OnBoxKeyDown(sender As Object, e As KeyEventArgs)
                Select Case e.KeyCode
                    Case Keys.Down, Keys.Up
                        list.SelectedItemIndex = Math.Max(0, Math.Min(list.items.Count - 1, list.selectedIndex + If(e.KeyCode = Keys.Down, 1, -1)))
                    Case Keys.Enter
                        If list.selectedIndex >= 0 Then list.CommitSelection(list.selectedIndex)
                    Case Else
                        Return
                End Select
                e.Handled = True
            End Sub

            ' A button press outside the list closes it.
            Private Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
                Const WM_LBUTTONDOWN As Integer = &H201, WM_RBUTTONDOWN As Integer = &H204, WM_MBUTTONDOWN As Integer = &H207, WM_NCLBUTTONDOWN As Integer = &HA1
                If m.Msg = WM_LBUTTONDOWN OrElse m.Msg = WM_RBUTTONDOWN OrElse m.Msg = WM_MBUTTONDOWN OrElse m.Msg = WM_NCLBUTTONDOWN Then
                    If Me.Visible AndAlso Not Me.Bounds.Contains(Control.MousePosition) Then
                        Me.Close2()
                        list.OnDropDownDismissed()
                    End If
                End If
                Return False
            End Function
        End Class
    End Class

    ' The value lists of a layout, found by key or by InternalID.
    <Serializable>
    Public Class ValueListsCollection
        Inherits KeyedSubObjectsCollectionBase

        Private lastID As Integer

        Protected Overrides ReadOnly Property InitialCapacity As Integer
            Get
                Return 4
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                Return False
            End Get
        End Property

        Public Function Add(key As String) As ValueList
            Return Me.Add(New ValueList(key))
        End Function

        Public Function Add(valueList As ValueList) As ValueList
            Me.InternalAdd(valueList)
            lastID += 1
            valueList.InternalIDValue = lastID
            Return valueList
        End Function

        Default Public ReadOnly Property Item(index As Integer) As ValueList
            Get
                Return DirectCast(Me.GetItem(index), ValueList)
            End Get
        End Property

        Default Public ReadOnly Property Item(key As String) As ValueList
            Get
                Return DirectCast(Me.GetItem(key), ValueList)
            End Get
        End Property

        Public Function GetValueListFromInternalID(id As Integer) As IValueList
            For i As Integer = 0 To Me.Count - 1
                If Me(i).InternalID = id Then Return Me(i)
            Next
            Return Nothing
        End Function
    End Class

    ' Design-time helpers named in the grid's attributes for its ValueList property.
    Public Class IValueListTypeConverter
        Inherits TypeConverter
    End Class

    ''' <summary>
    ''' With no overrides, this editor keeps UITypeEditor's defaults: GetEditStyle gives None and
    ''' EditValue hands the value back unchanged, so a property grid offers no picker for the
    ''' property. The Infragistics editor instead opens a drop-down for choosing one of the layout's
    ''' value lists.
    ''' </summary>
    Public Class ValueListEditor
        Inherits UITypeEditor
    End Class

End Namespace
