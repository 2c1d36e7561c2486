' Stand-in for Infragistics.Shared licensing base classes. They hold what the components declare
' and check nothing: the provider grants no licence.
Namespace Infragistics.Shared

    Public Interface IUltraLicensedComponent
        ReadOnly Property License As UltraLicense
    End Interface

    Public MustInherit Class UltraLicense
        Inherits License
    End Class

    Public Class UltraLicenseProvider
        Inherits LicenseProvider

        Public Overrides Function GetLicense(context As LicenseContext, type As Type, instance As Object, allowExceptions As Boolean) As License
            Return Nothing
        End Function
    End Class

    Public MustInherit Class UltraProductInfoBase
    End Class

    ' A product whose licence covers a component; nothing reads its details here.
    Public Class UltraProductInfo
        Inherits UltraProductInfoBase

        Public Sub New(name As String, productName As String, productCode As String, productId As Guid, isSuite As Boolean, majorVersion As Integer, minorVersion As Integer)
        End Sub
    End Class

    ' Names the component and the products whose licence covers it.
    Public MustInherit Class UltraLicenseBaseAttribute
        Inherits Attribute

        Public Sub New(componentName As String)
        End Sub

        Public MustOverride Function GetLicensedWithProducts() As UltraProductInfoBase()
    End Class

End Namespace
