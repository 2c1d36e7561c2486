' Stand-in for Infragistics.Shared design-time types named in attributes ([TypeConverter], [Editor],
' property pages); the framework base classes do the work.
Namespace Infragistics.Shared

    Public Class PrimitiveTypeConverter
        Inherits TypeConverter
    End Class

    Public Class PrimitiveTypeUITypeEditor
        Inherits System.Drawing.Design.UITypeEditor
    End Class

    Public Class AboutDialogEditor
        Inherits System.Drawing.Design.UITypeEditor
    End Class

    ' Names a property page (by type or type name) and the caption of its tab.
    Public Class UltraPropertyPageAttribute
        Inherits Attribute
        Private ReadOnly _tabCaption As String, _pageTypeName As String

        Public Sub New(tabCaption As String, pageType As Type)
            Me.New(tabCaption, pageType.AssemblyQualifiedName)
        End Sub

        Public Sub New(tabCaption As String, pageTypeName As String)
            _tabCaption = tabCaption : _pageTypeName = pageTypeName
        End Sub

        Public Overridable ReadOnly Property TabCaption As String
            Get
                Return _tabCaption
            End Get
        End Property

        Public ReadOnly Property PageTypeName As String
            Get
                Return _pageTypeName
            End Get
        End Property
    End Class

End Namespace
