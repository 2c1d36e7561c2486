#Region "ColScrollRegionEventArgs"
Public Class ColScrollRegionEventArgs
    Inherits EventArgs

    Private _colScrollRegion As ColScrollRegion

    Public Sub New(ByVal colScrollRegion As ColScrollRegion)
        Me._colScrollRegion = colScrollRegion
    End Sub

    Public ReadOnly Property ColScrollRegion() As ColScrollRegion
        Get
            Return Me._colScrollRegion
        End Get
    End Property
End Class
#End Region ' ColScrollRegionEventArgs

#Region "RowScrollRegionEventArgs"
Public Class RowScrollRegionEventArgs
    Inherits EventArgs

    Private _rowScrollRegion As RowScrollRegion

    Public Sub New(ByVal rowScrollRegion As RowScrollRegion)
        Me._rowScrollRegion = rowScrollRegion
    End Sub

    Public ReadOnly Property RowScrollRegion() As RowScrollRegion
        Get
            Return Me._rowScrollRegion
        End Get
    End Property
End Class
#End Region ' RowScrollRegionEventArgs

#Region "RowSelectedEventArgs"
Public Class RowSelectedEventArgs
    Inherits EventArgs

    Private _row As UltraGridRow

    ' row is Nothing when the selection was cleared.
    Public Sub New(ByVal row As UltraGridRow)
        Me._row = row
    End Sub

    Public ReadOnly Property Row() As UltraGridRow
        Get
            Return Me._row
        End Get
    End Property
End Class
#End Region ' RowSelectedEventArgs

#Region "Delegates"
Public Delegate Sub InitializeLayoutEventHandler(ByVal sender As Object, ByVal e As InitializeLayoutEventArgs)
Public Delegate Sub InitializeRowEventHandler(ByVal sender As Object, ByVal e As InitializeRowEventArgs)
Public Delegate Sub RowSelectedEventHandler(ByVal sender As Object, ByVal e As RowSelectedEventArgs)
Public Delegate Sub BeforeExitEditModeEventHandler(ByVal sender As Object, ByVal e As BeforeExitEditModeEventArgs)
#End Region ' Delegates
