' Stand-in for Infragistics.Shared.Serialization: helpers that write and read property values
' through SerializationInfo, and a binder that finds types among the loaded assemblies.
Imports System.Globalization
Imports System.Reflection

Namespace Infragistics.Shared.Serialization

    Public NotInheritable Class Utils
        Private Sub New()
        End Sub

        Public Shared Sub SerializeProperty(info As SerializationInfo, name As String, value As Object)
            info.AddValue(name, value)
        End Sub

        ' The entry's value as propType; defaultValue when it is missing or cannot be converted.
        Public Shared Function DeserializeProperty(entry As SerializationEntry, propType As Type, defaultValue As Object) As Object
            Dim value As Object = entry.Value
            If value Is Nothing Then Return If(propType.IsValueType, defaultValue, Nothing)
            If propType.IsInstanceOfType(value) Then Return value
            Try
                If propType.IsEnum Then
                    If TypeOf value Is String Then Return [Enum].Parse(propType, CStr(value))
                    Return [Enum].ToObject(propType, value)
                End If
                Return Convert.ChangeType(value, propType, CultureInfo.InvariantCulture)
            Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is OverflowException
                Return defaultValue
            End Try
        End Function

        ' Writes value only when it can be serialized.
        Public Shared Sub SerializeObjectProperty(info As SerializationInfo, name As String, value As Object)
            If IsSafelySerializable(value) Then info.AddValue(name, value)
        End Sub

        Public Shared Function DeserializeObjectProperty(entry As SerializationEntry) As Object
            Return entry.Value
        End Function

        Public Shared Function IsSafelySerializable(value As Object) As Boolean
            Return value IsNot Nothing AndAlso value.GetType().IsSerializable
        End Function
    End Class

    ' Resolves a serialized type by the simple name of its assembly among the loaded assemblies,
    ' then by type name alone, so a stream written under another assembly name still loads.
    Public Class Binder
        Inherits SerializationBinder

        Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
            Dim simpleName As String = New AssemblyName(assemblyName).Name
            Dim found As Type = Nothing
            For Each asm As Assembly In AppDomain.CurrentDomain.GetAssemblies()
                Dim t As Type = asm.GetType(typeName, False)
                If t Is Nothing Then Continue For
                If String.Equals(asm.GetName().Name, simpleName, StringComparison.OrdinalIgnoreCase) Then Return t
                If found Is Nothing Then found = t
            Next
            Return If(found, Type.GetType(typeName & ", " & assemblyName, False))
        End Function
    End Class

End Namespace
