Imports System.ComponentModel
Imports Infragistics.Win

#Region "BeforeCustomRowFilterDialogEventArgs"
''' <summary>
''' Cancel comes from CancelEventArgs and starts False; a handler sets it to True to cancel.
''' </summary>
Public Class BeforeCustomRowFilterDialogEventArgs
    Inherits CancelEventArgs

    Public Sub New(ByVal customRowFiltersDialog As CustomRowFiltersDialog)
    End Sub
End Class
#End Region ' BeforeCustomRowFilterDialogEventArgs

#Region "BeforeRowFilterDropDownEventArgs"
''' <summary>
''' This also derives from CancelEventArgs, so handlers get the same Cancel flag, which starts
''' False.
''' </summary>
Public Class BeforeRowFilterDropDownEventArgs
    Inherits CancelEventArgs

    Public Sub New(ByVal column As UltraGridColumn, ByVal rows As RowsCollection, ByVal valueList As ValueList)
    End Sub
End Class
#End Region ' BeforeRowFilterDropDownEventArgs

#Region "BeforeSummaryDialogEventArgs"
''' <summary>
''' This is cancelable the same way, through the inherited Cancel property.
''' </summary>
Public Class BeforeSummaryDialogEventArgs
    Inherits CancelEventArgs

    Public Sub New(ByVal column As UltraGridColumn)
    End Sub
End Class
#End Region ' BeforeSummaryDialogEventArgs

#Region "BeforeExitEditModeEventArgs"
''' <summary>
''' The inherited Cancel flag starts False for each new instance.
''' </summary>
Public Class BeforeExitEditModeEventArgs
    Inherits CancelEventArgs

    Public Sub New(ByVal forceExit As Boolean, ByVal cancellingEditOperation As Boolean)
    End Sub
End Class
#End Region ' BeforeExitEditModeEventArgs

#Region "FilterRowEventArgs"
' Raised after a row has been tested against the column filters.
Public Class FilterRowEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' This derives from EventArgs rather than CancelEventArgs, so it carries no Cancel flag.
    ''' </summary>
    Public Sub New(ByVal row As UltraGridRow)
    End Sub
End Class
#End Region ' FilterRowEventArgs
