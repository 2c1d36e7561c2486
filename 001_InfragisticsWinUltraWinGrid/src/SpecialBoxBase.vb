Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win

''' <summary>
''' Base of the boxes shown around the data area (the group-by box and the add-new box): a
''' prompt, an appearance and whether the box is shown.
''' </summary>
<TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Public MustInherit Class SpecialBoxBase
    Inherits SubObjectBase

    ''' <summary>
    ''' The owning layout may be Nothing, and each use below checks it before dirtying, measuring or
    ''' resolving.
    ''' </summary>
    Private layoutValue As UltraGridLayout
    Private hiddenValue As Boolean = False
    ''' <summary>
    ''' This flag separates an explicit Hidden from the default. While it is False, Hidden reads
    ''' DefaultHidden on every call, so the value follows subclass state.
    ''' </summary>
    Private hiddenSet As Boolean = False
    ''' <summary>
    ''' Nothing or an empty string both mean that Prompt falls back to DefaultPrompt.
    ''' </summary>
    Private promptValue As String = Nothing
    ''' <summary>
    ''' In the shown code this is set only by the serialization constructor or by InitializeFrom. A
    ''' box built with the layout constructor therefore has HasAppearance False.
    ''' </summary>
    Private appearanceHolder As AppearanceHolder = Nothing

    Protected Sub New(ByVal layout As UltraGridLayout)
        Me.layoutValue = layout
    End Sub

    ' Reads what GetObjectData writes.
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Entries are matched by name, and unknown names are ignored. Reading Hidden also sets
        ' hiddenSet, which mirrors GetObjectData writing Hidden only when it was set explicitly.
        For Each entry As SerializationEntry In info
            Select Case entry.Name
                Case "Hidden"
                    Me.hiddenValue = CBool(Utils.DeserializeProperty(entry, GetType(Boolean), Me.hiddenValue))
                    Me.hiddenSet = True
                Case "Prompt"
                    Me.promptValue = CStr(Utils.DeserializeProperty(entry, GetType(String), Nothing))
                Case "Appearance"
                    Me.appearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    ' The handler routes changes inside the loaded appearance to
                    ' OnSubObjectPropChanged. OnDispose and InitializeFrom remove the same handler
                    ' again.
                    If Me.appearanceHolder IsNot Nothing Then AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Case "Tag"
                    Me.DeserializeTag(entry)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Only explicit or non-default state is written, the same conditions ShouldSerialize checks. A
    ''' box with nothing set writes only what SerializeTag adds.
    ''' </summary>
    Protected Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        If Me.hiddenSet Then Utils.SerializeProperty(info, "Hidden", Me.hiddenValue)
        If Me.ShouldSerializePrompt() Then Utils.SerializeProperty(info, "Prompt", Me.promptValue)
        If Me.ShouldSerializeAppearance() Then info.AddValue("Appearance", Me.appearanceHolder)
        Me.SerializeTag(info)
    End Sub

    <Browsable(False)> _
    Public ReadOnly Property Layout() As UltraGridLayout
        Get
            Return Me.layoutValue
        End Get
    End Property

    Friend Overridable Sub OnInitLayout()
        If Me.appearanceHolder IsNot Nothing AndAlso Me.layoutValue IsNot Nothing Then
            ' This attaches a holder, for example one loaded by the serialization constructor, to
            ' the layout's Appearances collection. It does nothing when either the holder or the
            ' layout is missing.
            Me.appearanceHolder.Collection = Me.layoutValue.Appearances
        End If
    End Sub

    ''' <summary>
    ''' While Hidden has not been set explicitly, it reads this value.
    ''' </summary>
    Friend MustOverride ReadOnly Property DefaultHidden() As Boolean

    ''' <summary>
    ''' Prompt reads this value while no prompt text is set, and turns Nothing into an empty string.
    ''' </summary>
    Friend MustOverride ReadOnly Property DefaultPrompt() As String

    ' Set explicitly, or the box's default.
    Public Property Hidden() As Boolean
        Get
            If Me.hiddenSet Then Return Me.hiddenValue
            Return Me.DefaultHidden
        End Get
        Set(ByVal value As Boolean)
            ' The setter returns early only when an explicit value is unchanged. Assigning a value
            ' equal to the default still marks it explicit, so from then on it serializes and no
            ' longer follows DefaultHidden.
            If Me.hiddenSet AndAlso value = Me.hiddenValue Then Return
            Me.hiddenValue = value
            Me.hiddenSet = True
            If Me.layoutValue IsNot Nothing Then Me.layoutValue.DirtyGridElement()
            Me.NotifyPropChange(PropertyIds.Hidden)
        End Set
    End Property

    <Localizable(True)> _
    Public Property Prompt() As String
        Get
            ' Nothing and empty both fall back, so Prompt never returns Nothing. It also cannot
            ' show empty text while DefaultPrompt is non-empty.
            If Me.promptValue Is Nothing OrElse Me.promptValue.Length = 0 Then
                Dim defaultValue As String = Me.DefaultPrompt
                Return If(defaultValue Is Nothing, String.Empty, defaultValue)
            End If
            Return Me.promptValue
        End Get
        Set(ByVal value As String)
            ' String.Equals treats Nothing and "" as different. Switching between them therefore
            ' dirties the layout and notifies, although Prompt reads the same either way.
            If String.Equals(value, Me.promptValue) Then Return
            Me.promptValue = value
            If Me.layoutValue IsNot Nothing Then Me.layoutValue.DirtyGridElement()
            ' A prompt change is raised under the Caption id.
            Me.NotifyPropChange(PropertyIds.Caption)
        End Set
    End Property

    Public Function ShouldSerializePrompt() As Boolean
        Return Me.promptValue IsNot Nothing AndAlso Me.promptValue.Length > 0
    End Function

    Public Sub ResetPrompt()
        ' This goes through the property rather than the field, so the layout is dirtied and the
        ' change is raised.
        Me.Prompt = Nothing
    End Sub

    <Browsable(False)> _
    Public ReadOnly Property HasAppearance() As Boolean
        Get
            Return Me.appearanceHolder IsNot Nothing AndAlso Me.appearanceHolder.HasAppearance
        End Get
    End Property

    Public Function ShouldSerializeAppearance() As Boolean
        Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize()
    End Function

    Public Sub ResetAppearance()
        If Me.appearanceHolder IsNot Nothing Then Me.appearanceHolder.Reset()
    End Sub

    Public Overridable Function ShouldSerialize() As Boolean
        Return Me.hiddenSet OrElse Me.ShouldSerializePrompt() OrElse Me.ShouldSerializeAppearance() OrElse Me.ShouldSerializeTag()
    End Function

    Public Overridable Sub Reset()
        ' Clearing hiddenSet, rather than hiddenValue, makes Hidden follow DefaultHidden again.
        ' Unlike the setters, Reset neither dirties the layout nor raises changes.
        Me.hiddenSet = False
        Me.promptValue = Nothing
        Me.ResetAppearance()
        Me.ResetTag()
    End Sub

    Friend Overridable Sub InitializeFrom(ByVal source As SpecialBoxBase, ByVal propertyCategories As PropertyCategories)
        ' Nothing is copied unless the General category is requested.
        If (propertyCategories And PropertyCategories.General) = 0 Then Return
        Me.hiddenValue = source.hiddenValue
        Me.hiddenSet = source.hiddenSet
        Me.promptValue = source.promptValue
        ' When the source has no appearance, this box keeps its own, so copying from a plain box
        ' does not clear an existing appearance.
        If source.appearanceHolder IsNot Nothing Then
            ' The old holder is unhooked before it is replaced, so it no longer raises changes on
            ' this box, and the clone receives the handler instead.
            If Me.appearanceHolder IsNot Nothing Then RemoveHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Me.appearanceHolder = source.appearanceHolder.Clone()
            AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
        End If
        ' The tag is copied only when the source would serialize one; otherwise this box's tag
        ' stays as it is.
        If source.ShouldSerializeTag() Then Me.tagValue = source.Tag
    End Sub

    ' Handles a change of the box's own appearance; True when it was that.
    Friend Function OnSubObjectPropChangedHelper(ByVal propChange As PropChangeInfo) As Boolean
        ' The change is recognised by reference to the holder's root appearance.
        If Me.appearanceHolder IsNot Nothing AndAlso propChange.Source Is Me.appearanceHolder.RootAppearance Then
            Me.NotifyPropChange(PropertyIds.Appearance, propChange)
            Return True
        End If
        Return False
    End Function

    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
        ' Both outcomes raise the same Appearance notification carrying propChange, so every
        ' sub-object change is reported as an appearance change.
        If Not Me.OnSubObjectPropChangedHelper(propChange) Then Me.NotifyPropChange(PropertyIds.Appearance, propChange)
    End Sub

    ' The box's appearance first, then the layout's.
    Public Sub ResolveAppearance(ByRef appData As AppearanceData, ByVal requestedProps As AppearancePropFlags)
        ' The context tracks which requested properties remain unresolved. The box's appearance
        ' merges first, so for any property it sets, its value wins over the layout's.
        Dim context As New ResolveAppearanceContext(GetType(SpecialBoxBase), requestedProps)
        If Me.HasAppearance Then Me.appearanceHolder.Appearance.MergeData(appData, context.UnresolvedProps)
        If Me.layoutValue IsNot Nothing Then Me.layoutValue.ResolveAppearance(appData, context)
    End Sub

    ''' <summary>
    ''' This is an overridable hook for how the prompt's appearance is resolved; the base version
    ''' uses the box's appearance and then the layout's.
    ''' </summary>
    Friend Overridable Sub InternalResolvePromptAppearance(ByRef appData As AppearanceData, ByVal flags As AppearancePropFlags)
        Me.ResolveAppearance(appData, flags)
    End Sub

    ' Size of the prompt text in the prompt's font.
    Friend ReadOnly Property PromptSize() As Size
        Get
            If Me.layoutValue Is Nothing Then Return Size.Empty
            Dim appData As New AppearanceData()
            Me.InternalResolvePromptAppearance(appData, AppearancePropFlags.FontData)
            Dim text As String = Me.Prompt
            ' An empty prompt is measured as "W", so it still yields a one-line height.
            Return Me.layoutValue.CalculateFontSize(appData, If(text.Length = 0, "W", text))
        End Get
    End Property

    Protected Overrides Sub OnDispose()
        If Me.appearanceHolder IsNot Nothing Then
            RemoveHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Me.appearanceHolder = Nothing
        End If
        MyBase.OnDispose()
    End Sub

End Class

''' <summary>
''' The box below the data area with one button per band that can take new rows; a click adds
''' a row to that band. It shows when some shown band can add rows.
''' </summary>
<Serializable(), TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Public NotInheritable Class AddNewBox
    Inherits SpecialBoxBase
    Implements ISerializable

    ' Spacing around and between the prompt and the buttons.
    Friend Const BUTTON_SPACING As Integer = 6
    Friend Const BUTTON_SPACING_COMPACT As Integer = 3

    ''' <summary>
    ''' Full is the default and is never written by serialization.
    ''' </summary>
    Private styleValue As AddNewBoxStyle = AddNewBoxStyle.Full

    Friend Sub New(ByVal layout As UltraGridLayout)
        MyBase.New(layout)
    End Sub

    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        For Each entry As SerializationEntry In info
            ' The base constructor has already read the other entries of the same info; this loop
            ' looks only for Style.
            If entry.Name = "Style" Then Me.styleValue = CType(Utils.DeserializeProperty(entry, GetType(AddNewBoxStyle), Me.styleValue), AddNewBoxStyle)
        Next
    End Sub

    Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
        ' The assembly name recorded in the stream is used when the object is deserialized.
        info.AssemblyName = "Infragistics.Win.UltraWinGrid"
        Me.GetObjectData(info, context)
        ' Style is written only when it is not Full, matching ShouldSerialize.
        If Me.styleValue <> AddNewBoxStyle.Full Then Utils.SerializeProperty(info, "Style", Me.styleValue)
    End Sub

    Public Property Style() As AddNewBoxStyle
        Get
            Return Me.styleValue
        End Get
        Set(ByVal value As AddNewBoxStyle)
            If value <> Me.styleValue Then
                Me.styleValue = value
                If Me.Layout IsNot Nothing Then Me.Layout.DirtyGridElement()
                Me.NotifyPropChange(PropertyIds.Style)
            End If
        End Set
    End Property

    Public Overrides Function ShouldSerialize() As Boolean
        Return MyBase.ShouldSerialize() OrElse Me.styleValue <> AddNewBoxStyle.Full
    End Function

    Public Overrides Sub Reset()
        MyBase.Reset()
        Me.styleValue = AddNewBoxStyle.Full
    End Sub

    Friend Overrides Sub InitializeFrom(ByVal source As SpecialBoxBase, ByVal propertyCategories As PropertyCategories)
        MyBase.InitializeFrom(source, propertyCategories)
        Dim other As AddNewBox = TryCast(source, AddNewBox)
        ' The style is copied only when the source is an AddNewBox and the General category is
        ' requested.
        If other IsNot Nothing AndAlso (propertyCategories And PropertyCategories.General) <> 0 Then Me.styleValue = other.styleValue
    End Sub

    ' Hidden unless a shown band can take new rows.
    Friend Overrides ReadOnly Property DefaultHidden() As Boolean
        Get
            ' Because this is evaluated on every read while Hidden is unset, the box appears or
            ' disappears as bands are hidden or their lists start or stop allowing new rows.
            Return Me.GetBands().Length = 0
        End Get
    End Property

    Friend Overrides ReadOnly Property DefaultPrompt() As String
        Get
            Return String.Empty
        End Get
    End Property

    ' The shown bands whose data takes new rows, in band order.
    Friend Function GetBands() As UltraGridBand()
        Dim bands As New ArrayList()
        If Me.Layout IsNot Nothing Then
            For i As Integer = 0 To Me.Layout.Bands.Count - 1
                Dim band As UltraGridBand = Me.Layout.Bands(i)
                If band.HiddenResolved OrElse band.AllowAddNewResolved = AllowAddNew.No Then Continue For
                ' A band whose BindingList is not an IBindingList, or whose AllowNew is False,
                ' gets no button.
                Dim list As System.ComponentModel.IBindingList = TryCast(band.BindingList, System.ComponentModel.IBindingList)
                If list IsNot Nothing AndAlso list.AllowNew Then bands.Add(band)
            Next
        End If
        Return CType(bands.ToArray(GetType(UltraGridBand)), UltraGridBand())
    End Function

    ' A child band takes rows only under an active row of its parent band.
    Friend Function CanAddRow(ByVal band As UltraGridBand) As Boolean
        ' A root band can always take a new row.
        If band.ParentBand Is Nothing Then Return True
        Dim row As UltraGridRow = Me.Layout.ActiveRow
        Do While row IsNot Nothing
            ' The loop walks up from the active row. For example, if the active row is in band C
            ' and its parent row is a data row of band B, a C row can be added. Group-by rows of B
            ' do not count, and with no active row the result is False.
            If row.Band Is band.ParentBand AndAlso Not TypeOf row Is UltraGridGroupByRow Then Return True
            row = row.ParentRow
        Loop
        Return False
    End Function

    Friend ReadOnly Property Spacing() As Integer
        Get
            Return If(Me.styleValue = AddNewBoxStyle.Compact, BUTTON_SPACING_COMPACT, BUTTON_SPACING)
        End Get
    End Property

    ' Size of the button of a band: its caption plus borders and padding.
    Friend Function GetButtonSize(ByVal band As UltraGridBand) As Size
        Dim appData As New AppearanceData()
        Me.ResolveAppearance(appData, AppearancePropFlags.FontData)
        Dim caption As String = band.AddButtonCaptionResolved
        Dim textSize As Size = Me.Layout.CalculateFontSize(appData, If(caption Is Nothing OrElse caption.Length = 0, "W", caption))
        ' The caption gets 16 pixels of horizontal padding and 8 of vertical padding, with a width
        ' of at least 50. For example, a 30×13 caption gives max(50, 46) = 50 by 21.
        Return New Size(Math.Max(50, textSize.Width + 16), textSize.Height + 8)
    End Function

    ' Height the box needs: the prompt over the buttons (beside them when compact).
    Friend ReadOnly Property IdealHeight() As Integer
        Get
            If Me.Layout Is Nothing Then Return 0
            Dim buttonHeight As Integer = 0
            For Each band As UltraGridBand In Me.GetBands()
                buttonHeight = Math.Max(buttonHeight, Me.GetButtonSize(band).Height)
            Next
            Dim promptHeight As Integer = If(Me.Prompt.Length > 0, Me.PromptSize.Height, 0)
            Dim borders As Integer = 2 * Me.Layout.GetBorderThickness(UIElementBorderStyle.Solid)
            If Me.styleValue = AddNewBoxStyle.Compact Then
                ' In compact mode the taller of the prompt and the buttons gets spacing above and
                ' below. For example, with a prompt 13 high, buttons 21 high and a border
                ' thickness of 1, that is max(13, 21) + 2·3 + 2 = 29.
                Return Math.Max(promptHeight, buttonHeight) + 2 * Me.Spacing + borders
            End If
            ' In full mode the prompt and buttons are stacked with spacing above, between and
            ' below, so the same example gives 13 + 21 + 3·6 + 2 = 54.
            Return promptHeight + buttonHeight + 3 * Me.Spacing + borders
        End Get
    End Property

End Class
