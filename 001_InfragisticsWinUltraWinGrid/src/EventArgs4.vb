#Region "ColScrollRegionEventArgs"
''' <summary>
''' This is plain EventArgs with no Cancel flag, like the row scroll region and row selected
''' arguments below.
''' </summary>
Public Class ColScrollRegionEventArgs
    Inherits EventArgs

    Public Sub New(ByVal colScrollRegion As ColScrollRegion)
    End Sub
End Class
#End Region ' ColScrollRegionEventArgs

#Region "RowScrollRegionEventArgs"
Public Class RowScrollRegionEventArgs
    Inherits EventArgs

    Public Sub New(ByVal rowScrollRegion As RowScrollRegion)
    End Sub
End Class
#End Region ' RowScrollRegionEventArgs

#Region "RowSelectedEventArgs"
Public Class RowSelectedEventArgs
    Inherits EventArgs

    Public Sub New(ByVal row As UltraGridRow)
    End Sub
End Class
#End Region ' RowSelectedEventArgs

#Region "Delegates"
''' <summary>
''' Each delegate follows the sender-and-arguments event pattern; a handler for an event of one of
''' these types must take exactly these two parameters.
''' </summary>
Public Delegate Sub InitializeLayoutEventHandler(ByVal sender As Object, ByVal e As InitializeLayoutEventArgs)
Public Delegate Sub InitializeRowEventHandler(ByVal sender As Object, ByVal e As InitializeRowEventArgs)
''' <summary>
''' This pairs with RowSelectedEventArgs above.
''' </summary>
Public Delegate Sub RowSelectedEventHandler(ByVal sender As Object, ByVal e As RowSelectedEventArgs)
Public Delegate Sub BeforeExitEditModeEventHandler(ByVal sender As Object, ByVal e As BeforeExitEditModeEventArgs)
#End Region ' Delegates
