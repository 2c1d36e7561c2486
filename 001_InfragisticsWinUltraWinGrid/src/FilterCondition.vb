Option Compare Text
Option Strict On
Option Explicit On

Imports System
Imports Infragistics.Shared
#Region ""

Imports System.ComponentModel
Imports Infragistics.Win

Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports Infragistics.Shared.Serialization

#End Region ' 

''' <summary>
''' Provides properties &amp; methods to access/manage the conditions for a column filter
''' </summary>
<Serializable()> _
Public Class FilterCondition
    Inherits SubObjectBase
    Implements ISerializable

    ''' <summary>
    ''' The operator picks the branch in Evaluate, and whether DoesRowPassCondition converts the
    ''' two values before comparing. Match and Like skip conversion.
    ''' </summary>
    Private _comparisionOperator As FilterComparisionOperator

#Region "Private Vars and Properties Not Serialized"

    ''' <summary>
    ''' Only the Friend constructor assigns this; the serialization constructor leaves it
    ''' Nothing. Column reads through it without a check, so Column and DoesRowPassCondition
    ''' need it non-null.
    ''' </summary>
    Private _parentCollection As FilterConditionsCollection = Nothing

#End Region

#Region "Private Vars to Hold Property Values"

    ''' <summary>
    ''' May hold a constant, Nothing, a Regex (used as is by Match), or an UltraGridColumn, in
    ''' which case that column's value in the same row is compared instead.
    ''' </summary>
    Private _compareValue As Object = Nothing

#End Region ' Private Vars to Hold Property Values

#Region "Private Vars for Caching Regex Object Created From a Pattern In a String"
    '' Private Vars for Caching Regex Object Created From a Pattern In a String
    Private cachedRegex As System.Text.RegularExpressions.Regex = Nothing
    ''' <summary>
    ''' The pattern string cachedRegex was built from. It is compared with String.Equals, which
    ''' is ordinal and case-sensitive even under Option Compare Text.
    ''' </summary>
    Private cachedRegexPattern As String = Nothing

#End Region ' Vars for Caching Regex Object Created From a Pattern In a String

#Region "Private Vars for Caching the Converted Data And Conversion Status"
    '' Private Vars for Caching the Converted Data And Conversion Status
    Private lastConversionSuccessfull As Boolean = False
    ''' <summary>
    ''' Conversion cache for the compare value. A hit needs the same column data type and the
    ''' very same object (Is), not just an equal value. When lastConversionSuccessfull is False,
    ''' the unconverted value is used.
    ''' </summary>
    Private lastAttemptedValueForConversion As Object = Nothing
    Private lastConvertedValue As Object = Nothing
    Private lastConversionDataType As System.Type = Nothing


#End Region  'Private Vars for Caching the Converted Data And Conversion Status


#Region "Constructor"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="parentCollection">Parent <see cref="FilterConditionsCollection"/></param>
    ''' <param name="comparisionOperator">Comparision operation to perform on the column value and the specified constant</param>
    ''' <param name="compareValue">Value to compare with the values in the column</param>
    Friend Sub New(ByVal parentCollection As FilterConditionsCollection, ByVal comparisionOperator As FilterComparisionOperator, ByVal compareValue As Object)
        ' The parent is required because Column, and with it every row test, reads through it.
        If parentCollection Is Nothing Then
            Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_43"), SR.GetString("LE_ArgumentNullException_328"))
        End If

        ' Enum.IsDefined rejects integers cast to the enum that match no named member.
        If Not System.Enum.IsDefined(GetType(FilterComparisionOperator), comparisionOperator) Then
            Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LE_ArgumentException_129"), CType(comparisionOperator, Integer), GetType(FilterComparisionOperator))
        End If

        ' set the comparision operator
        '
        Me._comparisionOperator = comparisionOperator
        ' Stored as given. Conversion to the column's type happens per row in
        ' DoesRowPassCondition, not here.
        Me._compareValue = compareValue

        ' set the parent collection
        '
        Me._parentCollection = parentCollection
    End Sub

#Region "XML Constructor"

    ''' <summary>
    ''' XML Constructor.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Entries are matched by name in any order. Unknown names are ignored, and missing
        ' names leave the field defaults. The parent collection is not restored here.
        Dim infoEntry As SerializationEntry

        Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator()

        ' get each property value that was serialized for this
        ' property collection and use it to initialize the desired
        ' property/prop collection property value.
        '
        Do While (enumerator.MoveNext())
            infoEntry = enumerator.Current

            Select Case infoEntry.Name
                Case "CompareValue"
                    Me._compareValue = Utils.DeserializeObjectProperty(infoEntry)
                Case "ComparisionOperator"
                    Me._comparisionOperator = CType(Utils.DeserializeProperty(infoEntry, GetType(FilterComparisionOperator), Me._comparisionOperator), FilterComparisionOperator)
                Case "Tag"
                    Me.DeserializeTag(infoEntry)
                Case Else
                    'do nothing
            End Select
        Loop
    End Sub

#End Region ' XML Constructor

#End Region ' Constructor

#Region "Properties"

    ''' <summary>
    ''' Determines how to compare the column values with the <see cref="CompareValue"/>
    ''' </summary>
    Public Property ComparisionOperator() As FilterComparisionOperator
        Get
            Return Me._comparisionOperator
        End Get
        Set(ByVal value As FilterComparisionOperator)
            ' Assigning the current value is a no-op. It neither validates nor raises a change
            ' notification.
            If value <> Me._comparisionOperator Then
                If Not System.Enum.IsDefined(GetType(FilterComparisionOperator), value) Then
                    Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LE_ArgumentException_104"), CType(value, Integer), GetType(FilterComparisionOperator))
                Else
                    Me._comparisionOperator = value
                    ' The notification is raised after the field is updated, so listeners read
                    ' the new operator.
                    Me.NotifyPropChange(PropertyIds.ComparisionOperator)
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' Gets or Sets the constant against which the row's value should be compared
    ''' </summary>
    ''' <remarks><seealso cref="ComparisionOperator"/><seealso cref="RowsCollection.ShouldDisplayRow"/></remarks>
    Public Property CompareValue() As Object
        Get
            Return Me._compareValue
        End Get
        Set(ByVal value As Object)
            ' This is a reference test. A boxed value equal to the current one is still a
            ' different object, so it is stored and raises a notification. Nothing replacing
            ' Nothing returns here.
            If value Is Me._compareValue Then
                Return
            End If

            Me._compareValue = value

            Me.NotifyPropChange(PropertyIds.CompareValue)
        End Set
    End Property

#End Region ' Properties

#Region "Methods"

    ''' <summary>
    ''' Writes Tag, then the operator and CompareValue. The parent collection is not written.
    ''' </summary>
    Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

        ' The stream records this simple assembly name instead of the full assembly identity
        ' of the type.
        info.AssemblyName = "Infragistics.Win.UltraWinGrid"

        Me.SerializeTag(info)

        ' These names must match the Case labels in the serialization constructor, or the
        ' values are silently dropped on load.
        Utils.SerializeProperty(info, "ComparisionOperator", Me.ComparisionOperator)
        Utils.SerializeObjectProperty(info, "CompareValue", Me.CompareValue)
    End Sub

#End Region ' Methods

#Region "Private/Internal Properties/Methods"

#Region "Internal for Designer"

    ' property for returning the Parent's Collection
    '
    Private ReadOnly Property ParentCollection() As FilterConditionsCollection
        Get
            Return Me._parentCollection
        End Get
    End Property

#End Region ' Internal for Designer

    ' reference to the column for which this condition is defined
    '
    Friend ReadOnly Property Column() As UltraGridColumn
        Get
            ' This throws NullReferenceException when the parent collection is Nothing.
            Return Me.ParentCollection.Column
        End Get
    End Property

#Region "InitializeFrom"

    ''' <summary>
    ''' Copies the tag only when the source would serialize it. The compare value is copied by
    ''' reference. The parent stays this condition's own.
    ''' </summary>
    Friend Sub InitializeFrom(ByVal source As FilterCondition)
        If source.ShouldSerializeTag() Then
            Me.tagValue = source.tagValue
        End If

        Me._comparisionOperator = source._comparisionOperator
        Me._compareValue = source._compareValue

        ' The regex cache is dropped so the next Match rebuilds it. The conversion cache is
        ' keyed on the value object and data type, so it simply misses for a new value.
        Me.cachedRegex = Nothing
        Me.cachedRegexPattern = Nothing

    End Sub
#End Region ' InitializeFrom

#Region "DoesRowPassCondition"

    ''' <summary>
    ''' Determines whether the specified row passes the condition.
    ''' </summary>
    ''' <param name="row">Row to determine whether it passes the condition</param>
    Friend Function DoesRowPassCondition(ByVal row As UltraGridRow) As Boolean
        'PERF
        Dim gridColumn As UltraGridColumn = Me.Column

        ' if the column is not defined, or in a different band then return true
        '
        If gridColumn Is Nothing Then Return True
        ' A condition only filters rows of its column's band. Rows of any other band, and
        ' conditions with no column, always pass.
        If gridColumn.Band IsNot row.Band Then Return True

        ' get the value in this row
        '
        Dim value1 As Object = UltraGridBand.GetValueForFilterComparision(row, gridColumn)
        ' get the value to compare with 
        '
        Dim value2 As Object = Me.CompareValue

        ' if the value to compare with is another column, then get its value
        '
        If (value2 IsNot Nothing AndAlso TypeOf value2 Is UltraGridColumn) Then
            ' Column-to-column compare: the other column's value in this same row becomes the
            ' right-hand side.
            value2 = UltraGridBand.GetValueForFilterComparision(row, DirectCast(value2, UltraGridColumn))
        End If

        'We will need to convert the values for all compares except for a match or like
        If FilterComparisionOperator.Match <> Me.ComparisionOperator AndAlso FilterComparisionOperator.Like <> Me.ComparisionOperator Then
            Dim doConvert As Boolean = True
            Dim editor As EmbeddableEditorBase = Column.Editor
            ' Editors that do not compare by value are compared by text. Nothing and DBNull
            ' are left as they are, so Evaluate's null handling still applies.
            If editor IsNot Nothing AndAlso _
                editor.ComparesByValue(Column.EditorOwnerInfo, Nothing) = False Then
                If value2 IsNot Nothing AndAlso TypeOf value2 Is System.DBNull = False Then
                    value2 = value2.ToString()
                End If

                If value1 IsNot Nothing AndAlso TypeOf value1 Is System.DBNull = False Then
                    value1 = value1.ToString()
                End If

                doConvert = False
            End If

            If (doConvert) Then
                ' If either of them are null OR are of the same type then there is no need to do any initial 
                ' type conversion on them. Just pass them
                ' to the Evaluate method so the proper comparision can be done. 
                '
                If value2 Is Nothing OrElse value1 Is Nothing OrElse TypeOf value2 Is System.DBNull OrElse TypeOf value1 Is System.DBNull OrElse value2.GetType() Is value1.GetType() Then
                    doConvert = False
                End If
            End If

            If (doConvert) Then

                '### CONVERT VALUES WHEN PROPER ###
                'If the data type of the CommparisonValue differs from the column's value data type,
                ' we now attempt to convert to facilitate the comparision.
                If (value2.GetType() IsNot Column.DataType) Then
                    ' A boxed constant from CompareValue is the same object on every row, so
                    ' after the first row its conversion is reused. A value read from another
                    ' column is a new object per row and always misses.
                    If lastConversionDataType Is Column.DataType AndAlso lastAttemptedValueForConversion Is value2 Then
                        ' On a cached failure the unconverted value2 is kept, the same as on
                        ' the uncached path.
                        If lastConversionSuccessfull AndAlso lastConvertedValue IsNot Nothing Then
                            value2 = lastConvertedValue
                        End If
                    Else
                        Dim newVal As Object = Column.ConvertValueToDataType(value2)
                        lastAttemptedValueForConversion = value2
                        lastConversionDataType = Column.DataType
                        ' Nothing from ConvertValueToDataType counts as failure, and the
                        ' original value is kept.
                        lastConversionSuccessfull = Nothing IsNot newVal
                        If newVal IsNot Nothing Then
                            value2 = newVal
                        End If
                        ' Stores whatever value2 ends up as, converted or not.
                        lastConvertedValue = value2
                    End If
                End If

                '(not else) Note you can have value2 set to string and value1 set to a DateTime
                '# END CONVERT VALUES WHEN PROPER # 

                If value1.GetType() IsNot Column.DataType Then
                    Dim newVal As Object = Column.ConvertValueToDataType(value1)
                    If newVal IsNot Nothing Then
                        value1 = newVal
                    End If
                End If

                ' check again
                '
                If (value2.GetType() IsNot value1.GetType()) Then
                    value2 = value2.ToString()
                    value1 = value1.ToString()
                End If
            End If 'doConvert
        End If

        Return Evaluate(value1, value2)
    End Function

#End Region ' DoesRowPassCondition

#Region "CompareValues"

    ''' <summary>
    ''' Performs a default comparision on two objects and returns a value to indicate
    ''' whether val1 is less than, equal to or greater than val2.
    ''' </summary>
    ''' <param name="val1">Object to compare</param>
    ''' <param name="val2">Object to compare with</param>
    ''' <returns>Returns a negative value if val1 is less than val2. Returns 0 if val1 equals val2. Returns a positive value if val1 is greater than val2.</returns>
    Private Function CompareValues(ByVal val1 As Object, ByVal val2 As Object) As Integer
        'PERF
        Return Infragistics.Win.UltraWinGrid.RowsCollection.DefaultCompare(val1, val2)
    End Function

#End Region ' CompareValues

#Region "CompareRows"

    ''' <summary>
    ''' Evaluates the condition to check if it is true for the given 2 values.
    ''' </summary>
    Private Function Evaluate(ByVal val1 As Object, ByVal val2 As Object) As Boolean
        ' True is the default, so an operator with no Case (the empty Case Else) lets every
        ' row pass.
        Dim returnValue As Boolean = True

        Dim regVal As System.Text.RegularExpressions.Regex

        Select Case Me.ComparisionOperator
            Case FilterComparisionOperator.Equals
                ' Two Nothing values are equal without calling CompareValues. Every other
                ' pairing, including one Nothing, is left to RowsCollection.DefaultCompare.
                returnValue = (val1 Is Nothing AndAlso val2 Is Nothing) OrElse (0 = CompareValues(val1, val2))

            Case FilterComparisionOperator.GreaterThan
                ' The ordering operators rely on DefaultCompare for where Nothing and DBNull
                ' sort.
                returnValue = (CompareValues(val1, val2) > 0)

            Case FilterComparisionOperator.GreaterThanOrEqualTo
                returnValue = (CompareValues(val1, val2) >= 0)

            Case FilterComparisionOperator.LessThan
                returnValue = (CompareValues(val1, val2) < 0)

            Case FilterComparisionOperator.LessThanOrEqualTo
                returnValue = (CompareValues(val1, val2) <= 0)

            Case FilterComparisionOperator.Like
                ' This is the VB Like operator, case-insensitive here because of Option
                ' Compare Text. Example: "Smith" Like "s*" is True. Nothing on either side
                ' fails the row.
                If val1 IsNot Nothing AndAlso val2 IsNot Nothing Then
                    returnValue = (val1.ToString() Like val2.ToString())
                Else
                    returnValue = False
                End If

            ' A Regex compare value is used directly. Anything else is turned into a pattern
            ' with ToString. A malformed pattern makes the Regex constructor throw
            ' ArgumentException out of the filter.
            Case FilterComparisionOperator.Match
                returnValue = False
                If (val1 IsNot Nothing AndAlso val2 IsNot Nothing) Then
                    ' if it is a regex instance then use it
                    regVal = TryCast(val2, System.Text.RegularExpressions.Regex)
                    If regVal Is Nothing Then
                        'Else create a new Regex object from it
                        Dim pattern As String = val2.ToString
                        If Not (pattern Is Nothing) Then
                            ' try using the cached Regex object first
                            If Not (cachedRegex Is Nothing) AndAlso Not (cachedRegexPattern Is Nothing) AndAlso cachedRegexPattern.Equals(pattern) Then
                                regVal = cachedRegex
                            Else
                                regVal = New System.Text.RegularExpressions.Regex(pattern)
                                cachedRegex = regVal
                                cachedRegexPattern = pattern
                            End If
                        End If
                    End If

                    If regVal IsNot Nothing Then
                        ' IsMatch succeeds on a match anywhere in the text unless the pattern
                        ' is anchored. Example: "ab" matches "cab", and "^ab" does not.
                        returnValue = regVal.IsMatch(val1.ToString())
                    End If
                End If

            Case FilterComparisionOperator.NotEquals
                ' When exactly one side is Nothing the row passes without calling
                ' CompareValues.
                returnValue = ((val1 Is Nothing) <> (val2 Is Nothing)) OrElse (0 <> CompareValues(val1, val2))

            Case Else
        End Select
        Return returnValue

    End Function

#End Region ' CompareRows

#End Region ' Private/Internal Properties/Methods

End Class
