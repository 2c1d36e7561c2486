' Stand-in for the grid vendor's Infragistics.Win base library: appearances (resolved appearance
' data with "has been set" flags, appearance objects that notify their listeners, holders).
Imports System.Drawing.Drawing2D

Namespace Infragistics.Win

    ' Font settings of an appearance; every part left unset is taken from the base font.
    <Serializable>
    Public Class FontData
        Private _name As String
        Private _size As Single
        Private _bold, _italic, _underline, _strikeout As DefaultableBoolean

        ''' <summary>
        ''' Only SizeInPoints is exposed here, and it is read-only, unlike the Infragistics
        ''' FontData, which also has settable Name, SizeInPoints, Bold, Italic, Underline and
        ''' Strikeout properties; in this stub a font part can only come from another FontData
        ''' through Copy or MergedWith.
        ''' </summary>
        Public ReadOnly Property SizeInPoints As Single
            Get
                Return _size
            End Get
        End Property

        Friend ReadOnly Property HasSettings As Boolean
            Get
                Return Not String.IsNullOrEmpty(_name) OrElse _size > 0 OrElse _bold <> DefaultableBoolean.Default OrElse
                    _italic <> DefaultableBoolean.Default OrElse _underline <> DefaultableBoolean.Default OrElse _strikeout <> DefaultableBoolean.Default
            End Get
        End Property

        Friend ReadOnly Property IsComplete As Boolean
            Get
                Return Not String.IsNullOrEmpty(_name) AndAlso _size > 0 AndAlso _bold <> DefaultableBoolean.Default AndAlso
                    _italic <> DefaultableBoolean.Default AndAlso _underline <> DefaultableBoolean.Default AndAlso _strikeout <> DefaultableBoolean.Default
            End Get
        End Property

        Friend Function Copy() As FontData
            Dim c As New FontData()
            c._name = _name : c._size = _size : c._bold = _bold : c._italic = _italic : c._underline = _underline : c._strikeout = _strikeout
            Return c
        End Function

        ' A copy of Me with the parts Me leaves unset taken from source.
        Friend Function MergedWith(source As FontData) As FontData
            Dim c As FontData = Copy()
            If String.IsNullOrEmpty(c._name) Then c._name = source._name
            If c._size <= 0 Then c._size = source._size
            If c._bold = DefaultableBoolean.Default Then c._bold = source._bold
            If c._italic = DefaultableBoolean.Default Then c._italic = source._italic
            If c._underline = DefaultableBoolean.Default Then c._underline = source._underline
            If c._strikeout = DefaultableBoolean.Default Then c._strikeout = source._strikeout
            Return c
        End Function

        Private Shared Function Apply(style As FontStyle, flag As FontStyle, setting As DefaultableBoolean) As FontStyle
            If setting = DefaultableBoolean.True Then Return style Or flag
            If setting = DefaultableBoolean.False Then Return style And Not flag
            Return style
        End Function

        Friend Function CreateFont(baseFont As Font) As Font
            If baseFont Is Nothing Then baseFont = Control.DefaultFont
            Dim style As FontStyle = Apply(baseFont.Style, FontStyle.Bold, _bold)
            style = Apply(style, FontStyle.Italic, _italic)
            style = Apply(style, FontStyle.Underline, _underline)
            style = Apply(style, FontStyle.Strikeout, _strikeout)
            Return New Font(If(String.IsNullOrEmpty(_name), baseFont.Name, _name), If(_size > 0, _size, baseFont.SizeInPoints), style, GraphicsUnit.Point)
        End Function
    End Class

    ' Resolved appearance values plus the set of properties that have been given a value.
    <Serializable>
    Public Structure AppearanceData
        Private setProps As AppearancePropFlags
        Private _backColor, _backColor2, _backColorDisabled, _borderColor, _borderColor3DBase, _foreColor, _foreColorDisabled As Color
        Private _gradient As GradientStyle
        Private _cursor As Cursor
        Private _fontData As FontData
        Private _image As Object
        Private _imageBackground As Image
        Private _imageBackgroundOrigin As ImageBackgroundOrigin
        Private _imageBackgroundStyle As ImageBackgroundStyle
        Private _imageHAlign, _textHAlign As HAlign
        Private _imageVAlign, _textVAlign As VAlign

        Public Function HasPropertyBeenSet(prop As AppearancePropFlags) As Boolean
            Return (setProps And prop) <> 0
        End Function

        Private Sub MarkSet(prop As AppearancePropFlags, isSet As Boolean)
            If isSet Then setProps = setProps Or prop Else setProps = setProps And Not prop
        End Sub

        Public Property BackColor As Color
            Get
                Return _backColor
            End Get
            Set(value As Color)
                _backColor = value : MarkSet(AppearancePropFlags.BackColor, Not value.IsEmpty)
            End Set
        End Property

        Public Property BackColor2 As Color
            Get
                Return _backColor2
            End Get
            Set(value As Color)
                _backColor2 = value : MarkSet(AppearancePropFlags.BackColor2, Not value.IsEmpty)
            End Set
        End Property

        Public Property BackColorDisabled As Color
            Get
                Return _backColorDisabled
            End Get
            Set(value As Color)
                _backColorDisabled = value : MarkSet(AppearancePropFlags.BackColorDisabled, Not value.IsEmpty)
            End Set
        End Property

        Public Property BackGradientStyle As GradientStyle
            Get
                Return _gradient
            End Get
            Set(value As GradientStyle)
                _gradient = value : MarkSet(AppearancePropFlags.BackGradientStyle, True)
            End Set
        End Property

        Public Property BorderColor As Color
            Get
                Return _borderColor
            End Get
            Set(value As Color)
                _borderColor = value : MarkSet(AppearancePropFlags.BorderColor, Not value.IsEmpty)
            End Set
        End Property

        Public Property BorderColor3DBase As Color
            Get
                Return _borderColor3DBase
            End Get
            Set(value As Color)
                _borderColor3DBase = value : MarkSet(AppearancePropFlags.BorderColor3DBase, Not value.IsEmpty)
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return _foreColor
            End Get
            Set(value As Color)
                _foreColor = value : MarkSet(AppearancePropFlags.ForeColor, Not value.IsEmpty)
            End Set
        End Property

        Public Property ForeColorDisabled As Color
            Get
                Return _foreColorDisabled
            End Get
            Set(value As Color)
                _foreColorDisabled = value : MarkSet(AppearancePropFlags.ForeColorDisabled, Not value.IsEmpty)
            End Set
        End Property

        Public Property Cursor As Cursor
            Get
                Return _cursor
            End Get
            Set(value As Cursor)
                _cursor = value : MarkSet(AppearancePropFlags.Cursor, value IsNot Nothing)
            End Set
        End Property

        Public Property FontData As FontData
            Get
                Return _fontData
            End Get
            Set(value As FontData)
                _fontData = value : MarkSet(AppearancePropFlags.FontData, value IsNot Nothing AndAlso value.HasSettings)
            End Set
        End Property

        Public ReadOnly Property HasFontData As Boolean
            Get
                Return _fontData IsNot Nothing AndAlso _fontData.HasSettings
            End Get
        End Property

        ' An Image, or the index of an image in the owner's ImageList.
        Public Property Image As Object
            Get
                Return _image
            End Get
            Set(value As Object)
                _image = value : MarkSet(AppearancePropFlags.Image, value IsNot Nothing)
            End Set
        End Property

        Public Property ImageBackground As Image
            Get
                Return _imageBackground
            End Get
            Set(value As Image)
                _imageBackground = value : MarkSet(AppearancePropFlags.ImageBackground, value IsNot Nothing)
            End Set
        End Property

        Public Property ImageBackgroundOrigin As ImageBackgroundOrigin
            Get
                Return _imageBackgroundOrigin
            End Get
            Set(value As ImageBackgroundOrigin)
                _imageBackgroundOrigin = value : MarkSet(AppearancePropFlags.ImageBackgroundOrigin, value <> ImageBackgroundOrigin.Default)
            End Set
        End Property

        Public Property ImageBackgroundStyle As ImageBackgroundStyle
            Get
                Return _imageBackgroundStyle
            End Get
            Set(value As ImageBackgroundStyle)
                _imageBackgroundStyle = value : MarkSet(AppearancePropFlags.ImageBackgroundStyle, value <> ImageBackgroundStyle.Default)
            End Set
        End Property

        Public Property ImageHAlign As HAlign
            Get
                Return _imageHAlign
            End Get
            Set(value As HAlign)
                _imageHAlign = value : MarkSet(AppearancePropFlags.ImageHAlign, value <> HAlign.Default)
            End Set
        End Property

        Public Property ImageVAlign As VAlign
            Get
                Return _imageVAlign
            End Get
            Set(value As VAlign)
                _imageVAlign = value : MarkSet(AppearancePropFlags.ImageVAlign, value <> VAlign.Default)
            End Set
        End Property

        Public Property TextHAlign As HAlign
            Get
                Return _textHAlign
            End Get
            Set(value As HAlign)
                _textHAlign = value : MarkSet(AppearancePropFlags.TextHAlign, value <> HAlign.Default)
            End Set
        End Property

        Public Property TextVAlign As VAlign
            Get
                Return _textVAlign
            End Get
            Set(value As VAlign)
                _textVAlign = value : MarkSet(AppearancePropFlags.TextVAlign, value <> VAlign.Default)
            End Set
        End Property

        ' The Image itself, or the image the index picks from imageList.
        Public Function GetImage(imageList As ImageList) As Image
            If TypeOf _image Is Image Then Return DirectCast(_image, Image)
            If imageList IsNot Nothing AndAlso _image IsNot Nothing AndAlso IsNumeric(_image) Then
                Dim index As Integer = CInt(_image)
                If index >= 0 AndAlso index < imageList.Images.Count Then Return imageList.Images(index)
            End If
            Return Nothing
        End Function

        ' A new font (the caller disposes it) from baseFont and the font data, or Nothing without font data.
        Public Function CreateFont(baseFont As Font) As Font
            If Not Me.HasFontData Then Return Nothing
            Return _fontData.CreateFont(baseFont)
        End Function

        ' Whether the font this appearance makes of baseFont looks the same as font.
        Public Function IsSameFont(baseFont As Font, font As Font) As Boolean
            Dim created As Font = Me.CreateFont(baseFont)
            Dim f As Font = If(created, baseFont)
            Dim same As Boolean = f IsNot Nothing AndAlso font IsNot Nothing AndAlso
                String.Equals(f.Name, font.Name, StringComparison.OrdinalIgnoreCase) AndAlso f.SizeInPoints = font.SizeInPoints AndAlso f.Style = font.Style
            If created IsNot Nothing Then created.Dispose()
            Return same
        End Function

        ' Copies into target each requested property that source has set, and takes the copied
        ' properties out of requestedProps (font data parts merge until every part is known).
        Public Shared Sub Merge(ByRef target As AppearanceData, ByRef source As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim take As AppearancePropFlags = requestedProps And source.setProps
            If take = AppearancePropFlags.None Then Return
            If (take And AppearancePropFlags.BackColor) <> 0 Then target.BackColor = source._backColor
            If (take And AppearancePropFlags.BackColor2) <> 0 Then target.BackColor2 = source._backColor2
            If (take And AppearancePropFlags.BackColorDisabled) <> 0 Then target.BackColorDisabled = source._backColorDisabled
            If (take And AppearancePropFlags.BackGradientStyle) <> 0 Then target.BackGradientStyle = source._gradient
            If (take And AppearancePropFlags.BorderColor) <> 0 Then target.BorderColor = source._borderColor
            If (take And AppearancePropFlags.BorderColor3DBase) <> 0 Then target.BorderColor3DBase = source._borderColor3DBase
            If (take And AppearancePropFlags.ForeColor) <> 0 Then target.ForeColor = source._foreColor
            If (take And AppearancePropFlags.ForeColorDisabled) <> 0 Then target.ForeColorDisabled = source._foreColorDisabled
            If (take And AppearancePropFlags.Cursor) <> 0 Then target.Cursor = source._cursor
            If (take And AppearancePropFlags.Image) <> 0 Then target.Image = source._image
            If (take And AppearancePropFlags.ImageBackground) <> 0 Then target.ImageBackground = source._imageBackground
            If (take And AppearancePropFlags.ImageBackgroundOrigin) <> 0 Then target.ImageBackgroundOrigin = source._imageBackgroundOrigin
            If (take And AppearancePropFlags.ImageBackgroundStyle) <> 0 Then target.ImageBackgroundStyle = source._imageBackgroundStyle
            If (take And AppearancePropFlags.ImageHAlign) <> 0 Then target.ImageHAlign = source._imageHAlign
            If (take And AppearancePropFlags.ImageVAlign) <> 0 Then target.ImageVAlign = source._imageVAlign
            If (take And AppearancePropFlags.TextHAlign) <> 0 Then target.TextHAlign = source._textHAlign
            If (take And AppearancePropFlags.TextVAlign) <> 0 Then target.TextVAlign = source._textVAlign
            If (take And AppearancePropFlags.FontData) <> 0 Then
                target.FontData = If(target._fontData Is Nothing, source._fontData.Copy(), target._fontData.MergedWith(source._fontData))
                If Not target._fontData.IsComplete Then take = take And Not AppearancePropFlags.FontData
            End If
            requestedProps = requestedProps And Not take
        End Sub

        Friend Function Copy() As AppearanceData
            Dim c As AppearanceData = Me
            If _fontData IsNot Nothing Then c._fontData = _fontData.Copy()
            Return c
        End Function

        Friend ReadOnly Property IsEmpty As Boolean
            Get
                Return setProps = AppearancePropFlags.None
            End Get
        End Property
    End Structure

    ' An object holding appearance settings; each change is reported with its AppearancePropIds.
    <Serializable>
    Public MustInherit Class AppearanceBase
        Inherits SubObjectBase
        Private data As New AppearanceData()

        ''' <summary>
        ''' This stub's appearance exposes only Image and TextHAlign as public properties, unlike
        ''' the Infragistics Appearance, which also exposes BackColor, ForeColor, BorderColor,
        ''' FontData and the other appearance settings directly.
        ''' </summary>
        Public Property Image As Object
            Get
                Return data.Image
            End Get
            Set(value As Object)
                data.Image = value : NotifyPropChange(AppearancePropIds.Image)
            End Set
        End Property

        Public Property TextHAlign As HAlign
            Get
                Return data.TextHAlign
            End Get
            Set(value As HAlign)
                data.TextHAlign = value : NotifyPropChange(AppearancePropIds.TextHAlign)
            End Set
        End Property

        ' Merges the requested properties this appearance has set into appData and takes them out
        ' of requestedProps.
        Public Sub MergeData(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            AppearanceData.Merge(appData, data, requestedProps)
        End Sub

        Public Function ShouldSerialize() As Boolean
            Return Not data.IsEmpty
        End Function

        Public Function Clone() As Object
            ' A fresh instance of the same type, so the copy starts without listeners.
            Dim c As AppearanceBase = DirectCast(Activator.CreateInstance(Me.GetType()), AppearanceBase)
            c.data = data.Copy()
            c.tagValue = Me.tagValue
            Return c
        End Function
    End Class

    <Serializable>
    Public Class Appearance
        Inherits AppearanceBase
    End Class

    ' The appearances a layout shares between its objects.
    <Serializable>
    Public Class AppearancesCollection
        Inherits SubObjectsCollectionBase

        Protected Overrides ReadOnly Property InitialCapacity As Integer
            Get
                Return 4
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

    ' Holds an object's appearance (created on first use) and passes on its change notifications
    ' unchanged, so listeners can compare propChange.Source with RootAppearance.
    <Serializable>
    Public Class AppearanceHolder
        Private _appearance As AppearanceBase
        <NonSerialized> Private _collection As AppearancesCollection
        <NonSerialized> Private _handler As SubObjectPropChangeEventHandler

        <NonSerialized> Public Event SubObjectPropChanged As SubObjectPropChangeEventHandler

        Public Property Collection As AppearancesCollection
            Get
                Return _collection
            End Get
            Set(value As AppearancesCollection)
                _collection = value
            End Set
        End Property

        Public ReadOnly Property HasAppearance As Boolean
            Get
                Return _appearance IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property RootAppearance As AppearanceBase
            Get
                Return _appearance
            End Get
        End Property

        Public Property Appearance As AppearanceBase
            Get
                If _appearance Is Nothing Then Hook(New Appearance())
                Return _appearance
            End Get
            Set(value As AppearanceBase)
                If value Is _appearance Then Return
                Unhook()
                If value IsNot Nothing Then Hook(value)
            End Set
        End Property

        Private Sub Hook(value As AppearanceBase)
            _appearance = value
            If _handler Is Nothing Then _handler = AddressOf OnAppearanceChanged
            AddHandler _appearance.SubObjectPropChanged, _handler
        End Sub

        Private Sub Unhook()
            If _appearance IsNot Nothing AndAlso _handler IsNot Nothing Then RemoveHandler _appearance.SubObjectPropChanged, _handler
            _appearance = Nothing
        End Sub

        Private Sub OnAppearanceChanged(propChange As PropChangeInfo)
            RaiseEvent SubObjectPropChanged(propChange)
        End Sub

        <OnDeserialized>
        Private Sub OnDeserialized(context As StreamingContext)
            Dim app As AppearanceBase = _appearance
            _appearance = Nothing
            If app IsNot Nothing Then Hook(app)
        End Sub

        Public Sub Reset()
            Unhook()
        End Sub

        Public Function ShouldSerialize() As Boolean
            Return _appearance IsNot Nothing AndAlso _appearance.ShouldSerialize()
        End Function

        ' Takes a copy of source's appearance (none if it has none).
        Public Sub InitializeFrom(source As AppearanceHolder)
            Unhook()
            If source Is Nothing Then Return
            _collection = source._collection
            If source._appearance IsNot Nothing Then Hook(DirectCast(source._appearance.Clone(), AppearanceBase))
        End Sub

        Public Function Clone() As AppearanceHolder
            Dim c As New AppearanceHolder()
            c.InitializeFrom(Me)
            Return c
        End Function
    End Class

End Namespace
