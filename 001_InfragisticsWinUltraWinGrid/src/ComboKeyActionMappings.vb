Imports Infragistics.Win

''' <summary>
''' One entry of ComboKeyActionMappings, in the same form as GridKeyActionMapping but with
''' UltraComboAction and UltraComboState.
''' </summary>
Public Class ComboKeyActionMapping
    Inherits KeyActionMappingBase

    Public Sub New(ByVal keyCode As Keys, ByVal actionCode As UltraComboAction, _
                   ByVal stateDisallowed As UltraComboState, ByVal stateRequired As UltraComboState, _
                   ByVal specialKeysDisallowed As SpecialKeys, ByVal specialKeysRequired As SpecialKeys)
        MyBase.New(keyCode, actionCode, CLng(stateDisallowed), CLng(stateRequired), specialKeysDisallowed, specialKeysRequired)
    End Sub

    Public Shadows ReadOnly Property ActionCode() As UltraComboAction
        Get
            Return CType(MyBase.ActionCode, UltraComboAction)
        End Get
    End Property

    Public Shadows ReadOnly Property StateDisallowed() As UltraComboState
        Get
            Return CType(MyBase.StateDisallowed, UltraComboState)
        End Get
    End Property

    Public Shadows ReadOnly Property StateRequired() As UltraComboState
        Get
            Return CType(MyBase.StateRequired, UltraComboState)
        End Get
    End Property
End Class

''' <summary>
''' Key-to-action table of the UltraCombo. Up and Down move through the rows and, with Alt,
''' open or close the list like F4; Home and End go to the first and last row while the list
''' is open or there is no text box; Escape, and Enter in DropDownList style, close an open list.
''' </summary>
Public Class ComboKeyActionMappings
    Inherits KeyActionMappingsBase

    Public Sub New()
        MyBase.New(14)
    End Sub

    Public Overrides Sub LoadDefaultMappings()
        Dim none As UltraComboState = CType(0, UltraComboState)
        Dim noKeys As SpecialKeys = CType(0, SpecialKeys)
        Dim mappings As ComboKeyActionMapping() = New ComboKeyActionMapping() _
        {
            New ComboKeyActionMapping(Keys.F4, UltraComboAction.ToggleDropdown, none, none, SpecialKeys.Alt, noKeys),
            New ComboKeyActionMapping(Keys.Down, UltraComboAction.ToggleDropdown, none, none, noKeys, SpecialKeys.Alt),
            New ComboKeyActionMapping(Keys.Up, UltraComboAction.ToggleDropdown, none, none, noKeys, SpecialKeys.Alt),
            New ComboKeyActionMapping(Keys.Down, UltraComboAction.NextRow, none, none, SpecialKeys.Alt, noKeys),
            New ComboKeyActionMapping(Keys.Up, UltraComboAction.PrevRow, none, none, SpecialKeys.Alt, noKeys),
            New ComboKeyActionMapping(Keys.PageDown, UltraComboAction.PageDown, none, none, SpecialKeys.Alt, noKeys),
            New ComboKeyActionMapping(Keys.PageUp, UltraComboAction.PageUp, none, none, SpecialKeys.Alt, noKeys),
            New ComboKeyActionMapping(Keys.Home, UltraComboAction.FirstRow, UltraComboState.EditMode, none, SpecialKeys.Alt, noKeys),
            New ComboKeyActionMapping(Keys.End, UltraComboAction.LastRow, UltraComboState.EditMode, none, SpecialKeys.Alt, noKeys),
            New ComboKeyActionMapping(Keys.Home, UltraComboAction.FirstRow, none, UltraComboState.DroppedDown, SpecialKeys.Alt, noKeys),
            New ComboKeyActionMapping(Keys.End, UltraComboAction.LastRow, none, UltraComboState.DroppedDown, SpecialKeys.Alt, noKeys),
            New ComboKeyActionMapping(Keys.Escape, UltraComboAction.CloseDropdown, none, UltraComboState.DroppedDown, SpecialKeys.Alt, noKeys),
            New ComboKeyActionMapping(Keys.Enter, UltraComboAction.CloseDropdown, UltraComboState.EditMode, UltraComboState.DroppedDown, SpecialKeys.Alt, noKeys)
        }

        For Each mapping As ComboKeyActionMapping In mappings
            MyBase.Add(mapping)
        Next
    End Sub

    ''' <summary>
    ''' Replaces the table with one entry per action and no state or modifier limits, so
    ''' IsActionAllowed accepts every action that code performs.
    ''' </summary>
    Friend Sub InternalLoadAllActions()
        MyBase.Clear()
        For Each action As UltraComboAction In [Enum].GetValues(GetType(UltraComboAction))
            MyBase.Add(New ComboKeyActionMapping(Keys.None, action, CType(0, UltraComboState), CType(0, UltraComboState), CType(0, SpecialKeys), CType(0, SpecialKeys)))
        Next
    End Sub

    ''' <summary>
    ''' True when an entry for actionCode has all its StateRequired bits set in currentState
    ''' and none of its StateDisallowed bits.
    ''' </summary>
    Public Overloads Function IsActionAllowed(ByVal actionCode As UltraComboAction, ByVal currentState As UltraComboState) As Boolean
        Me.VerifyMappingsAreLoaded()

        For i As Integer = 0 To Me.Count - 1
            Dim mapping As ComboKeyActionMapping = CType(MyBase.GetItem(i), ComboKeyActionMapping)
            If mapping.ActionCode = actionCode AndAlso _
                (currentState And mapping.StateRequired) = mapping.StateRequired AndAlso _
                (currentState And mapping.StateDisallowed) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function
End Class
