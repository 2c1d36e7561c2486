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

    Public Class UltraProductInfo
        Inherits UltraProductInfoBase
        Public ReadOnly Name As String, ProductName As String, ProductCode As String, ProductId As Guid
        Public ReadOnly IsSuite As Boolean, MajorVersion As Integer, MinorVersion As Integer

        Public Sub New(name As String, productName As String, productCode As String, productId As Guid, isSuite As Boolean, majorVersion As Integer, minorVersion As Integer)
            Me.Name = name : Me.ProductName = productName : Me.ProductCode = productCode : Me.ProductId = productId
            Me.IsSuite = isSuite : Me.MajorVersion = majorVersion : Me.MinorVersion = minorVersion
        End Sub
    End Class

    ' Names the component and the products whose licence covers it.
    Public MustInherit Class UltraLicenseBaseAttribute
        Inherits Attribute
        Private ReadOnly _componentName As String

        Public Sub New(componentName As String)
            _componentName = componentName
        End Sub

        Public ReadOnly Property ComponentName As String
            Get
                Return _componentName
            End Get
        End Property

        Public MustOverride Function GetLicensedWithProducts() As UltraProductInfoBase()
    End Class

End Namespace
