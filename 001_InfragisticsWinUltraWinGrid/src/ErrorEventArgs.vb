Option Strict On
Option Explicit On

Imports System
Imports Infragistics.Shared
Imports System.ComponentModel

#Region "MaskErrorInfo"

''' <summary>
''' Provides mask error information used by the ErrorEventArgs object.
''' </summary>
''' <seealso cref="ErrorEventArgs"/>
''' <seealso cref="DataErrorInfo"/>
''' <seealso cref="UltraWinMaskedEdit.InvalidEditResult"/>
Public Class MaskErrorInfo

	''' <summary>
	''' startPos is the 0-based index of the first invalid character, or -1 when there is no
	''' invalid text.
	''' </summary>
	Friend Sub New( ByVal invalidText As String, ByVal startPos As Integer )
		Me._invalidText = invalidText
		Me._startPos = startPos
	End Sub

	Private _invalidText As String = Nothing
	Private _startPos As Integer = -1
	''' <summary>
	''' False by default, so the beep sounds unless a handler sets CancelBeep.
	''' </summary>
	Private _cancelBeep As Boolean = False

	''' <summary>
	''' Returns string entered by end-user that is invalid
	''' </summary>
	Public ReadOnly Property InvalidText() As String
		Get
			Return Me._invalidText
		End Get
	End Property

	''' <summary>
	''' 0-based index of the first character in the text causing the error. 
       ''' [Note](-1 if there is no invalid text).
	''' </summary>
	Public ReadOnly Property StartPos() As Integer
		Get
			Return Me._startPos
		End Get
	End Property

	''' <summary>
	''' Set to True to cancel the <b>Windows Beep</b> that is issued to indicate the error.
	''' </summary>
	Public Property CancelBeep() As Boolean
		Get
			Return Me._cancelBeep
		End Get
		Set( ByVal Value As Boolean )
			Me._cancelBeep = Value
		End Set
	End Property
End Class

#End Region ' MaskErrorInfo

#Region "ErrorEventArgs Class"

''' <summary>
''' Provides data for the <b>Error</b> event.
''' </summary>
''' <remarks>
''' <p class="body">Data is supplied to the event in order to inform the programmer as to the source of the error and other mitigating information associated with the causes of the error.</p>
''' <seealso cref="DataErrorInfo"/>
''' <seealso cref="MaskErrorInfo"/>
   ''' <seealso cref="UltraGrid.Error"/>
   ''' <seealso cref="UltraCombo.Error"/>
   ''' <seealso cref="UltraDropDown.Error"/>
''' </remarks>
Public Class ErrorEventArgs
	Inherits CancelEventArgs


#Region "Constructors"

	''' <summary>
	''' dataErrorInfo must be non-null, since its ErrorText is read immediately. MaskErrorInfo
	''' stays Nothing for this error type.
	''' </summary>
	Friend Sub New( ByVal dataErrorInfo As DataErrorInfo )
		Me._errorType = Infragistics.Win.UltraWinGrid.ErrorType.Data
		Me._dataErrorInfo = dataErrorInfo
		' set the Error Text property to the value of the 
		' ErrorText property of the DataErrorInfo instance 
		' that can be either the Exception.Message property 
		' or the value assigned by the developer
		'
		Me._errorDescription = dataErrorInfo.ErrorText
	End Sub

	''' <summary>
	''' DataErrorInfo stays Nothing for mask errors.
	''' </summary>
	Friend Sub New( ByVal maskErrorInfo As MaskErrorInfo, ByVal errorDescription As String )
		Me._errorType = Infragistics.Win.UltraWinGrid.ErrorType.Mask
		Me._maskErrorInfo = maskErrorInfo
		Me._errorDescription = errorDescription
	End Sub

	''' <summary>
	''' Generic errors carry neither DataErrorInfo nor MaskErrorInfo.
	''' </summary>
	Friend Sub New( ByVal description As String )
		Me._errorType = Infragistics.Win.UltraWinGrid.ErrorType.Generic
		Me._errorDescription = description
	End Sub
#End Region ' Constructors

#Region "Data"

	Private _dataErrorInfo As DataErrorInfo = Nothing
	Private _maskErrorInfo As MaskErrorInfo = Nothing

	Private _errorType As ErrorType = Infragistics.Win.UltraWinGrid.ErrorType.Generic
	Private _errorDescription As String = Nothing

#End Region ' Data

#Region "Properties"

	''' <summary>
	''' [Note]Contains a description of the error and also indicates to the developer the action, if any that was taken by the form.  When data-related errors occur the grid sets this property to the value of the ErrorText property of the <see cref="DataErrorInfo"/> class that can be either the exception message or the value assigned by the developer.
	''' </summary>
	''' <remarks>
	''' <p class="note"><b>Note:</b>Typically, depending on the type of error.ErrorType, the description may contain text such as "This entry is not valid... Do you still want to exit this cell?"  This kind of information is displayed by default when an error occurs, and can be overridden, supplied or customized by the developer in the Error event procedure.</p>
	''' </remarks>
	Public Property ErrorText() As String
		Get
			Return Me._errorDescription
		End Get
		Set( ByVal Value As String )
			' The setter rejects Nothing but accepts an empty string. The constructors store
			' whatever they are given, so the getter can still return Nothing.
			If Value Is Nothing Then
				Throw New ArgumentNullException(SR.GetString("LER_Exception_309"), SR.GetString("LER_Exception_333"))
			End If
			Me._errorDescription = Value
		End Set
	End Property

	''' <summary>
	''' Returns the <see cref="DataErrorInfo"/> objects when the <b>Error</b> event is fired
	''' </summary>
       Public ReadOnly Property DataErrorInfo() As DataErrorInfo
		Get
			' This is Nothing unless ErrorType is Data.
			Return Me._dataErrorInfo
		End Get
	End Property

       ''' <summary>
       ''' Returns the <see cref="MaskErrorInfo"/> object when the <b>Error</b> event is fired
       ''' </summary>
       Public ReadOnly Property MaskErrorInfo() As MaskErrorInfo
		Get
			' This is Nothing unless ErrorType is Mask.
			Return Me._maskErrorInfo
		End Get
	End Property

       ''' <summary>
       ''' Returns the error type when the <b>Error</b> event is fired
       ''' </summary>
       Public ReadOnly Property ErrorType() As ErrorType
		Get
			Return Me._errorType
		End Get
	End Property

#End Region ' Properties

   End Class

#End Region ' ErrorEventArgs Class
