' Stand-in for the grid vendor's Infragistics.Win base library: key-to-action tables and the
' selection strategies the grid selects items with.
Namespace Infragistics.Win

    ' One key mapping: pressing KeyCode performs ActionCode when the control's state has every
    ' StateRequired bit and no StateDisallowed bit, and the Shift/Ctrl/Alt keys likewise.
    Public Class KeyActionMappingBase
        Private ReadOnly _keyCode As Keys
        Private ReadOnly _actionCode As [Enum]
        Private ReadOnly _stateDisallowed, _stateRequired As Long
        Private ReadOnly _specialDisallowed, _specialRequired As SpecialKeys

        Public Sub New(keyCode As Keys, actionCode As [Enum], stateDisallowed As Long, stateRequired As Long,
                       specialKeysDisallowed As SpecialKeys, specialKeysRequired As SpecialKeys)
            _keyCode = keyCode : _actionCode = actionCode
            _stateDisallowed = stateDisallowed : _stateRequired = stateRequired
            _specialDisallowed = specialKeysDisallowed : _specialRequired = specialKeysRequired
        End Sub

        Public ReadOnly Property KeyCode As Keys
            Get
                Return _keyCode
            End Get
        End Property

        Public ReadOnly Property ActionCode As [Enum]
            Get
                Return _actionCode
            End Get
        End Property

        Public ReadOnly Property StateDisallowed As Long
            Get
                Return _stateDisallowed
            End Get
        End Property

        Public ReadOnly Property StateRequired As Long
            Get
                Return _stateRequired
            End Get
        End Property

        Friend Function Matches(state As Long, special As SpecialKeys) As Boolean
            Return (state And _stateRequired) = _stateRequired AndAlso (state And _stateDisallowed) = 0 AndAlso
                (special And _specialRequired) = _specialRequired AndAlso (special And _specialDisallowed) = 0
        End Function
    End Class

    ' The key mappings of a control (loaded with LoadDefaultMappings on first use) and, per action,
    ' the states in which it may be performed at all.
    Public Class KeyActionMappingsBase
        Implements IEnumerable

        Private ReadOnly items As ArrayList
        Private loaded As Boolean

        Protected Sub New(initialCapacity As Integer)
            items = New ArrayList(Math.Max(0, initialCapacity))
        End Sub

        Protected ReadOnly Property List As IList
            Get
                Return items
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Me.VerifyMappingsAreLoaded()
                Return items.Count
            End Get
        End Property

        Public Function GetItem(index As Integer) As Object
            Me.VerifyMappingsAreLoaded()
            Return items(index)
        End Function

        Public Sub Add(mapping As KeyActionMappingBase)
            Me.VerifyMappingsAreLoaded()
            items.Add(mapping)
        End Sub

        ' Empties the table; the default mappings are not loaded again.
        Public Sub Clear()
            loaded = True
            items.Clear()
        End Sub

        Public Sub CopyTo(array As Array, index As Integer)
            Me.VerifyMappingsAreLoaded()
            items.CopyTo(array, index)
        End Sub

        Protected Friend Sub VerifyMappingsAreLoaded()
            If loaded Then Return
            loaded = True
            Me.LoadDefaultMappings()
        End Sub

        Public Overridable Sub LoadDefaultMappings()
        End Sub

        Protected Overridable Function CreateActionStateMappingsCollection() As ActionStateMappingsCollection
            Return New ActionStateMappingsCollection(New ActionStateMapping() {})
        End Function

        Friend Shared Function GetSpecialKeys(modifiers As Keys) As SpecialKeys
            Dim special As SpecialKeys = 0
            If (modifiers And Keys.Shift) = Keys.Shift Then special = special Or SpecialKeys.Shift
            If (modifiers And Keys.Control) = Keys.Control Then special = special Or SpecialKeys.Ctrl
            If (modifiers And Keys.Alt) = Keys.Alt Then special = special Or SpecialKeys.Alt
            Return special
        End Function

        ' Whether keyData (key code plus modifier keys) has a mapping that applies in currentState.
        Public Function IsKeyMapped(keyData As Keys, currentState As Long) As Boolean
            Me.VerifyMappingsAreLoaded()
            Dim keyCode As Keys = keyData And Keys.KeyCode
            Dim special As SpecialKeys = GetSpecialKeys(keyData And Keys.Modifiers)
            For Each m As KeyActionMappingBase In items
                If m IsNot Nothing AndAlso m.KeyCode = keyCode AndAlso m.Matches(currentState, special) Then Return True
            Next
            Return False
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Me.VerifyMappingsAreLoaded()
            Return items.GetEnumerator()
        End Function

        ' The action-state table a derived class builds; the grid and the combo test actions
        ' against their key entries, so nothing here reads it.
        Public Class ActionStateMapping
            Public Sub New(actionCode As [Enum], stateDisallowed As Long, stateRequired As Long)
            End Sub
        End Class

        Public Class ActionStateMappingsCollection
            Public Sub New(mappings As ActionStateMapping())
            End Sub
        End Class
    End Class

    Public Interface ISelectionStrategy
        ' Selects as a keyboard navigation to item asks (Shift extends, Ctrl only moves); True when
        ' the item became active.
        Function ProcessKeyBoardItem(item As ISelectableItem, shiftKeyDown As Boolean, ctlKeyDown As Boolean) As Boolean
    End Interface

    Public Interface ISelectionStrategyProvider
        ReadOnly Property SelectionStrategyRow As ISelectionStrategy
        ReadOnly Property SelectionStrategyCell As ISelectionStrategy
        ReadOnly Property SelectionStrategyColumn As ISelectionStrategy
    End Interface

    ' The control side of selecting: activation, selection and scrolling while dragging.
    Public Interface ISelectionManager
        Function GetSelectionStrategy(item As ISelectableItem) As ISelectionStrategy
        Function ActivateItem(item As ISelectableItem) As Boolean
        Sub SelectItem(item As ISelectableItem, clearExistingSelection As Boolean)
        Sub SelectRange(item As ISelectableItem, clearExistingSelection As Boolean)
        Function DoesDragNeedScrollHorizontal(mousePosition As Point, ByRef timerInterval As Integer) As Boolean
        Sub DoDragScrollHorizontal(timerInterval As Integer)
        Sub OnDragEnd(cancelled As Boolean)
    End Interface

    Public MustInherit Class SelectionStrategyBase
        Implements ISelectionStrategy

        Private ReadOnly managerValue As ISelectionManager

        Protected Sub New(manager As ISelectionManager)
            managerValue = manager
        End Sub

        Protected ReadOnly Property Manager As ISelectionManager
            Get
                Return managerValue
            End Get
        End Property

        Public Overridable ReadOnly Property IsSingleSelect As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable ReadOnly Property IsMultiSelect As Boolean
            Get
                Return False
            End Get
        End Property

        Public MustOverride Function ProcessKeyBoardItem(item As ISelectableItem, shiftKeyDown As Boolean, ctlKeyDown As Boolean) As Boolean Implements ISelectionStrategy.ProcessKeyBoardItem
    End Class

    ' Any number of items: plain navigation selects the item alone, Shift selects the range from
    ' the pivot, Ctrl moves without changing the selection.
    Public Class SelectionStrategyExtended
        Inherits SelectionStrategyBase

        Public Sub New(manager As ISelectionManager)
            MyBase.New(manager)
        End Sub

        Public Overrides ReadOnly Property IsMultiSelect As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides Function ProcessKeyBoardItem(item As ISelectableItem, shiftKeyDown As Boolean, ctlKeyDown As Boolean) As Boolean
            If item Is Nothing OrElse Me.Manager Is Nothing OrElse Not Me.Manager.ActivateItem(item) Then Return False
            If shiftKeyDown Then
                Me.Manager.SelectRange(item, Not ctlKeyDown)
            ElseIf Not ctlKeyDown Then
                Me.Manager.SelectItem(item, True)
            End If
            Return True
        End Function
    End Class

End Namespace
