Imports Infragistics.Win

''' <summary>
''' One entry of GridKeyActionMappings: a key, the grid action it performs, the UltraGridState
''' bits that must be clear (StateDisallowed) or set (StateRequired), and the same two masks for
''' Shift, Ctrl and Alt.
''' </summary>
Public Class GridKeyActionMapping
    Inherits KeyActionMappingBase

    Public Sub New(ByVal keyCode As Keys, ByVal actionCode As UltraGridAction, _
                   ByVal stateDisallowed As UltraGridState, ByVal stateRequired As UltraGridState, _
                   ByVal specialKeysDisallowed As SpecialKeys, ByVal specialKeysRequired As SpecialKeys)
        MyBase.New(keyCode, actionCode, CLng(stateDisallowed), CLng(stateRequired), specialKeysDisallowed, specialKeysRequired)
    End Sub

    Public Shadows ReadOnly Property ActionCode() As UltraGridAction
        Get
            Return CType(MyBase.ActionCode, UltraGridAction)
        End Get
    End Property

    Public Shadows ReadOnly Property StateDisallowed() As UltraGridState
        Get
            Return CType(MyBase.StateDisallowed, UltraGridState)
        End Get
    End Property

    Public Shadows ReadOnly Property StateRequired() As UltraGridState
        Get
            Return CType(MyBase.StateRequired, UltraGridState)
        End Get
    End Property
End Class
