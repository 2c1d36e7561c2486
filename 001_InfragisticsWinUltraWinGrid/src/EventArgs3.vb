Imports System.ComponentModel
Imports Infragistics.Win

#Region "BeforeCustomRowFilterDialogEventArgs"
Public Class BeforeCustomRowFilterDialogEventArgs
    Inherits CancelEventArgs

    Private _customRowFiltersDialog As CustomRowFiltersDialog

    Public Sub New(ByVal customRowFiltersDialog As CustomRowFiltersDialog)
        Me._customRowFiltersDialog = customRowFiltersDialog
    End Sub

    Public ReadOnly Property CustomRowFiltersDialog() As CustomRowFiltersDialog
        Get
            Return Me._customRowFiltersDialog
        End Get
    End Property
End Class
#End Region ' BeforeCustomRowFilterDialogEventArgs

#Region "BeforeRowFilterDropDownEventArgs"
Public Class BeforeRowFilterDropDownEventArgs
    Inherits CancelEventArgs

    Private _column As UltraGridColumn
    Private _rows As RowsCollection
    Private _valueList As ValueList

    Public Sub New(ByVal column As UltraGridColumn, ByVal rows As RowsCollection, ByVal valueList As ValueList)
        Me._column = column
        Me._rows = rows
        Me._valueList = valueList
    End Sub

    Public ReadOnly Property Column() As UltraGridColumn
        Get
            Return Me._column
        End Get
    End Property

    ' Nothing when the filter list covers all rows of the band.
    Public ReadOnly Property Rows() As RowsCollection
        Get
            Return Me._rows
        End Get
    End Property

    ' The list about to drop down; handlers may change its items.
    Public ReadOnly Property ValueList() As ValueList
        Get
            Return Me._valueList
        End Get
    End Property
End Class
#End Region ' BeforeRowFilterDropDownEventArgs

#Region "BeforeSummaryDialogEventArgs"
Public Class BeforeSummaryDialogEventArgs
    Inherits CancelEventArgs

    Private _column As UltraGridColumn

    Public Sub New(ByVal column As UltraGridColumn)
        Me._column = column
    End Sub

    Public ReadOnly Property Column() As UltraGridColumn
        Get
            Return Me._column
        End Get
    End Property
End Class
#End Region ' BeforeSummaryDialogEventArgs

#Region "BeforeExitEditModeEventArgs"
Public Class BeforeExitEditModeEventArgs
    Inherits CancelEventArgs

    Private _forceExit As Boolean
    Private _cancellingEditOperation As Boolean

    Public Sub New(ByVal forceExit As Boolean, ByVal cancellingEditOperation As Boolean)
        Me._forceExit = forceExit
        Me._cancellingEditOperation = cancellingEditOperation
    End Sub

    ' True when the cell must leave edit mode whatever a handler sets in Cancel.
    Public ReadOnly Property ForceExit() As Boolean
        Get
            Return Me._forceExit
        End Get
    End Property

    ' True when the edit is being undone rather than committed.
    Public ReadOnly Property CancellingEditOperation() As Boolean
        Get
            Return Me._cancellingEditOperation
        End Get
    End Property
End Class
#End Region ' BeforeExitEditModeEventArgs

#Region "FilterRowEventArgs"
' Raised after a row has been tested against the column filters; handlers may change
' Row.Hidden.
Public Class FilterRowEventArgs
    Inherits EventArgs

    Private _row As UltraGridRow

    Public Sub New(ByVal row As UltraGridRow)
        Me._row = row
    End Sub

    Public ReadOnly Property Row() As UltraGridRow
        Get
            Return Me._row
        End Get
    End Property
End Class
#End Region ' FilterRowEventArgs
