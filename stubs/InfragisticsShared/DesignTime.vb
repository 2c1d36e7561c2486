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

    ' Names a property page (by type or type name) and the caption of its tab; only the caption is read.
    Public Class UltraPropertyPageAttribute
        Inherits Attribute
        Private ReadOnly _tabCaption As String

        Public Sub New(tabCaption As String, pageType As Type)
            _tabCaption = tabCaption
        End Sub

        Public Sub New(tabCaption As String, pageTypeName As String)
            _tabCaption = tabCaption
        End Sub

        Public Overridable ReadOnly Property TabCaption As String
            Get
                Return _tabCaption
            End Get
        End Property
    End Class

End Namespace
