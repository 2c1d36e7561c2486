Option Strict On
Option Explicit On

#Region ""

Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports Infragistics.Win
Imports Infragistics.Shared

#End Region ' 

#Region "DataErrorInfo Class"

''' <summary>
''' Provides data error information used by the <see cref="ErrorEventArgs"/> class.
''' </summary>
''' <seealso cref="ErrorEventArgs"/>
''' <seealso cref="DataErrorSource"/>
''' <seealso cref="MaskErrorInfo"/>
Public Class DataErrorInfo

    ''' <summary>
    ''' Instantiates an instance of this class with no initial values.
    ''' </summary>
    ''' <remarks>
    ''' <p class="remarks">The <see cref="Exception"/> or <see cref="ErrorText"/> property of the <see cref="ErrorEventArgs" /> that is passed is set in later to inform the grid about the Data source which sets it in the <see cref="Infragistics.Win.UltraWinGrid.UltraGrid.Error"/> Event.</p>
    ''' </remarks>
    Friend Sub New()
        ' Every field keeps its declared default: Nothing, and DataErrorSource.Unspecified for
        ' Source. The Friend Set methods fill them in later. ErrorText has no setter, so it
        ' stays Nothing for instances made this way.
        Exit Sub
    End Sub

    ''' <summary>
    ''' Initializes a new instance of this class with specified values for the
    ''' </summary>
    Friend Sub New(ByVal exception As System.Exception, ByVal invalidValue As Object, ByVal row As UltraGridRow, ByVal cell As UltraGridCell, ByVal source As DataErrorSource, ByVal errorText As String)
        ' errorText is taken as supplied. It is not derived from exception here.
        Me._exception = exception
        Me._invalidValue = invalidValue
        Me._row = row
        Me._cell = cell
        Me._source = source

        ' set the Error Text property to the value of the 
        ' ErrorText property of the DataErrorInfo instance 
        ' that can be either the Exception.Message property 
        ' or the value assigned by the developer
        '
        Me._errorText = errorText
    End Sub

    Private _exception As System.Exception = Nothing
    Private _row As UltraGridRow = Nothing
    Private _cell As UltraGridCell = Nothing
    Private _errorText As String = Nothing
    Private _invalidValue As Object = Nothing
    ''' <summary>
    ''' Source stays Unspecified until a constructor or SetSource assigns it.
    ''' </summary>
    Private _source As DataErrorSource = DataErrorSource.Unspecified

    ''' <summary>
    ''' Returns the exception caught during operation.
    ''' </summary>
    Public ReadOnly Property Exception() As System.Exception
        Get
            Return Me._exception
        End Get
    End Property


    ''' <summary>
    ''' Returns the <see cref="UltraGridRow" /> object as specified in the Save() method 
    ''' (the UltraGrid currently does not support BindingManagerBase).
    ''' </summary>
    Public ReadOnly Property Row() As UltraGridRow
        Get
            Return Me._row
        End Get
    End Property

    ''' <summary>
    ''' Returns the <see cref="UltraGridCell" /> object containing the invalid value
    ''' </summary>
    Public ReadOnly Property Cell() As UltraGridCell
        Get
            Return Me._cell
        End Get
    End Property

    ''' <summary>
    ''' [Note]Contains the exceptions message as specified in Save() method 
    ''' or value assigned by the developer.
    ''' </summary>
    Public ReadOnly Property ErrorText() As String
        Get
            Return Me._errorText
        End Get
    End Property

    ''' <summary>
    ''' Returns the invalid value whose underlying cause is the third parameter 
    ''' in the exception's constructor.
    ''' </summary>
    Public ReadOnly Property InvalidValue() As Object
        Get
            Return Me._invalidValue
        End Get
    End Property

    ''' <summary>
    ''' Indicates the source of the error information.
    ''' </summary>
    Public ReadOnly Property Source() As DataErrorSource
        Get
            Return Me._source
        End Get
    End Property

#Region "Shouldn't be needed with version 3"

    ''' <summary>
    ''' The public properties are read-only. These Friend setters let code in this assembly fill
    ''' an instance after construction. There is none for ErrorText.
    ''' </summary>
    Friend Sub SetInvalidValue(ByVal invalidvalue As Object)
        Me._invalidValue = invalidvalue
    End Sub
    Friend Sub SetCell(ByVal cell As UltraGridCell)
        Me._cell = cell
    End Sub

    Friend Sub SetRow(ByVal row As UltraGridRow)
        Me._row = row
    End Sub

    Friend Sub SetException(ByVal exception As System.Exception)
        Me._exception = exception
    End Sub

    Friend Sub SetSource(ByVal source As DataErrorSource)
        Me._source = source
    End Sub

#End Region

End Class

#End Region ' DataErrorInfo Class
