' Stand-in for the grid vendor's resource customizer (global namespace): strings an application
' replaced for the library's own resource strings.

' Holds the replacement strings, by resource name.
Public Class ResourceCustomizer
    Private ReadOnly strings As New Dictionary(Of String, String)(StringComparer.Ordinal)

    Friend Sub New()
    End Sub

    ' The replacement for the named resource string, or Nothing when it was not customized.
    Public Function GetCustomizedString(name As String) As String
        Dim value As String = Nothing
        If name IsNot Nothing Then strings.TryGetValue(name, value)
        Return value
    End Function
End Class

Public NotInheritable Class ResourceCustomizerLocator
    Private Shared ReadOnly customizerValue As New ResourceCustomizer()

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Customizer As ResourceCustomizer
        Get
            Return customizerValue
        End Get
    End Property
End Class
