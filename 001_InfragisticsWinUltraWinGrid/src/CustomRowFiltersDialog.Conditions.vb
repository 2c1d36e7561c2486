' Row objects and marker types behind the custom filter dialog's inner grid. FilterConditionRow
' holds one operator and operand pair and is bound as a grid row. The three marker classes stand
' in the operand value list for blanks, DBNull and empty text, and they display localized strings.
' SpecialOperandClass carries a regex or wildcard pattern as its own display text.
Imports System
Imports System.Text.RegularExpressions

#Region "FilterConditionRow"

Friend Class FilterConditionRow
	Private compOperator As Object = Nothing
	Private compOperand As Object = Nothing

	Friend Sub New()
	End Sub

	Public Property [Operator]() As Object
		Get
			' An unset operator reads as DBNull.Value, so the bound grid cell shows as null.
			If compOperator Is Nothing Then
				Return DBNull.Value
			End If

			Return compOperator
		End Get
		Set(ByVal Value As Object)
			compOperator = Value

			' A value that is not the enum, such as a member name held as text, is parsed into the
			' enum. If parsing throws, the raw value is kept, so readers must still check the type
			' before casting.
			If compOperator IsNot Nothing AndAlso Not (TypeOf compOperator Is FilterComparisionOperator) Then
				Try
					compOperator = CType([Enum].Parse(GetType(FilterComparisionOperator), compOperator.ToString()), FilterComparisionOperator)
				Catch
				End Try
			End If
		End Set
	End Property

	Public Property Operand() As Object
		Get
			' An unset operand also reads as DBNull.Value, which the dialog displays using the
			' Operand column's NullText.
			If compOperand Is Nothing Then
				Return DBNull.Value
			End If

			Return compOperand
		End Get
		Set(ByVal Value As Object)
			compOperand = Value
		End Set
	End Property
End Class

#End Region

#Region "EmptyStringClass"
Friend Class EmptyStringClass
	Friend Sub New()
	End Sub

	Public Overrides Function ToString() As String
		Return CustomRowFiltersDialog.EMPTY_STRING
	End Function

End Class
#End Region

#Region "BlanksClass"
Friend Class BlanksClass
	Friend Sub New()
	End Sub

	Public Overrides Function ToString() As String
		Return CustomRowFiltersDialog.BLANKS_STRING
	End Function
End Class
#End Region

#Region "DBNullClass"
Friend Class DBNullClass
	Friend Sub New()
	End Sub

	Public Overrides Function ToString() As String
		Return CustomRowFiltersDialog.DBNULL_STRING
	End Function
End Class
#End Region

#Region "SpecialOperand"
Friend Class SpecialOperandClass

	' Deal with translating Empty, DBNull, Regex, etc. string in mulitple languages.
	'
	Friend Sub New(ByVal operandType As SpecialOperandType, ByVal val As String)
		Me.val = val
		Me.m_operandType = operandType
	End Sub

	Friend ReadOnly Property OperandType() As SpecialOperandType
		Get
			Return Me.m_operandType
		End Get
	End Property

	Public Overrides Function ToString() As String
		' A missing pattern is returned as "", so GetColumnFilters never passes Nothing as a
		' pattern.
		If val Is Nothing Then
			Return ""
		Else
			Return val
		End If
	End Function

	Friend Enum SpecialOperandType As Integer
		Regex = 0
		Wildcard = 1
	End Enum

	Private m_operandType As SpecialOperandType
	Private val As String

End Class
#End Region
