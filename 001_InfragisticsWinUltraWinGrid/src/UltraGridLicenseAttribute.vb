' A class-level attribute that hands a component name to its license base class and answers
' GetLicensedWithProducts from one fixed, shared array of three product descriptors. Every
' instance of the attribute returns that same array.
#Region "Namespaces"

Imports System
Imports Infragistics.Shared

#End Region


<System.AttributeUsage(AttributeTargets.Class)> _
Friend NotInheritable Class UltraGridLicenseAttribute
    Inherits Infragistics.Shared.UltraLicenseBaseAttribute

    Public Sub New(ByVal componentName As String)
        MyBase.New(componentName)


    End Sub

#Region "Overridden Methods"

''' <summary>
''' The array is built once for the type, and callers get this field's own reference, not a copy.
''' </summary>
Private Shared products As UltraProductInfoBase() = {   	  			  			
 				New UltraProductInfo( "UltraWinGrid", "Infragistics.UltraWinGrid.NET", "3301", New Guid("{9908AACF-EEC4-4D89-951D-8D8DE6339A6C}"), True, 2, 0 ),
 				New UltraProductInfo( "UltraWinSuite", "Infragistics.UltraWinSuite.NET", "8101", New Guid("{45D15D75-8828-4224-B4BB-15C6F3144D34}"), True, 2, 0 ),
 				New UltraProductInfo( "NetAdvantage Suite", "Infragistics.NET.Advantage", "8401", New Guid("{2353EDA0-6995-4113-807F-9EB2D7E31649}"), True, 2, 0 ) }

    Public Overrides Function GetLicensedWithProducts( ) As UltraProductInfoBase()

        Return products

    End Function


#End Region

End Class
