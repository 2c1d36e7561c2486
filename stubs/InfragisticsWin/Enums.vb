' Stand-in for the grid vendor's Infragistics.Win base library: the enumerations the grid uses.
Namespace Infragistics.Win

    Public Enum DefaultableBoolean
        [Default] = 0
        [True] = 1
        [False] = 2
    End Enum

    Public Enum HAlign
        [Default] = 0
        Left = 1
        Center = 2
        Right = 3
    End Enum

    Public Enum VAlign
        [Default] = 0
        Top = 1
        Middle = 2
        Bottom = 3
    End Enum

    ' Border thickness: None 0; Solid, Dotted, InsetSoft, RaisedSoft 1; Inset, Raised 2.
    Public Enum UIElementBorderStyle
        [Default] = 0
        None = 1
        Solid = 2
        Dotted = 3
        Inset = 4
        Raised = 5
        InsetSoft = 6
        RaisedSoft = 7
    End Enum

    ' Bit 1 = the mouse is over the button, bit 2 = it is pressed; ActiveAndPressed = both.
    <Flags>
    Public Enum UIElementButtonState
        None = 0
        Pushed = 2
        ActiveAndPressed = 3
        Normal = 4
    End Enum

    Public Enum UIElementButtonStyle
        [Default] = 0
        Button3D = 1
        Flat = 2
        ComboBox = 3
    End Enum

    Public Enum UIElementButtonType
        Normal = 0
        DropDown = 1
    End Enum

    Public Enum AlphaBlendMode
        Disabled = 0
        Optimized = 1
    End Enum

    Public Enum GradientStyle
        None = 0
        Vertical = 1
    End Enum

    Public Enum ImageBackgroundStyle
        [Default] = 0
        Stretched = 1
        Tiled = 2
        Centered = 3
    End Enum

    ' What an image background is laid out relative to: the element itself or, when printing,
    ' the print layout, the page or the row.
    Public Enum ImageBackgroundOrigin
        [Default] = 0
        PrintLayout = 1
        PrintLayoutPage = 2
        PrintLayoutRow = 3
    End Enum

    ' Coordinate origins for positions: the whole data (Absolute), relative to a region's scroll
    ' position (Relative), within the control (OnScreen), or from zero (Normalized).
    Public Enum DimOriginBase
        Absolute = 0
        Relative = 1
        OnScreen = 2
        Normalized = 3
    End Enum

    Public Enum EmbeddableElementDisplayStyle
        [Default] = 0
        Standard = 1
        Office2000 = 2
        OfficeXP = 3
        Office2003 = 4
    End Enum

    <Flags>
    Public Enum SpecialKeys
        Shift = 1
        Ctrl = 2
        Alt = 4
    End Enum

    Public Enum ValueListDisplayStyle
        DisplayText = 0
        DataValue = 1
        DisplayTextAndDataValue = 2
    End Enum

    ' Which appearance properties a request asks for, or an AppearanceData has set.
    <Flags>
    Public Enum AppearancePropFlags As Long
        None = 0
        BackColor = &H1L
        ForeColor = &H2L
        BorderColor = &H4L
        FontData = &H8L
        TextHAlign = &H10L
        TextVAlign = &H20L
        ImageHAlign = &H40L
        ImageVAlign = &H80L
        Image = &H100L
        BackColorDisabled = &H200L
        ForeColorDisabled = &H400L
        BorderColor3DBase = &H800L
        ImageBackground = &H1000L
        ImageBackgroundStyle = &H2000L
        ImageBackgroundOrigin = &H4000L
        Cursor = &H8000L
        BackColor2 = &H100000L
        BackGradientStyle = &H10000000L
        ThemedElementAlpha = &H1000000000L
        AllRender = &H3FFFFFFFFL
        AllRenderingRelated = AllRender
        AllCellAppearances = AllRender
        AllRowAppearances = AllRender
    End Enum

    ' Property ids an Appearance reports in its change notifications. FontData (4) and Image (9)
    ' change sizes; BackColor (5) only colours.
    Public Enum AppearancePropIds
        TextHAlign = 0
        FontData = 4
        BackColor = 5
        Image = 9
    End Enum

End Namespace
