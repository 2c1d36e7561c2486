#Region " Imports "

Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.CodeDom
Imports System.Windows.Forms
Imports System.Globalization
Imports System.Reflection
Imports Infragistics.Shared
Imports System.Drawing
Imports System.Drawing.Design
Imports Infragistics.Win

#End Region

#Region " UltraCombo Class "

''' <summary>
''' UltraCombo is an embeddable control that fulfills a similar function to the Windows Forms ComboBox. It allows the user to select items from a dropdown list, but does not have the same spacial realestate restrictions of the ComboBox. Additionally it is fully bound. Each item in the dropdown list can contain a single value, or multiple columns of values.
''' </summary>
''' <remarks>
''' <para class="body">The Infragistics UltraWinGrid Library is necessary to use this control from within an Infragistics grid.</para>
''' </remarks>
<UltraGridLicense("UltraCombo"), _
LicenseProvider(GetType(Infragistics.Shared.UltraLicenseProvider)), _
ToolboxBitmap(GetType(UltraCombo)), _
DefaultProperty("DisplayLayout"), _
Designer("Infragistics.Win.UltraWinGrid.Design.UltraGridDesigner, Infragistics.Win.UltraWinGrid.v2.Design, Version=2.0.5001.40, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb"), _
DefaultEvent("InitializeLayout"), _
ValueList.ValueListBindable(False)> _
Public Class UltraCombo
    Inherits UltraDropDownBase
    Implements IUltraLicensedComponent, IValueListOwner

#Region " Private members "

    ' <summary>
    ' The license associated with this instance of UltraCombo. This is created using 
    ' information in the licenses.licx file.
    ' </summary>
    Private _license As Infragistics.Shared.UltraLicense
    Private _keyActionMappings As ComboKeyActionMappings
    Private _eventManager As ComboEventManager

    ' <summary>
    ' UIElement for the whole combo. This is returned from the ControlUIElement property.
    ' </summary>
    Private element As UltraComboUIElement
    ' <summary>
    ' Textbox for the combo.  Null when combo is in dropdown-list mode.
    ' </summary>
    Private _textbox As ComboTextBox

    ' <summary>
    ' Control used to display the dropdown list.
    ' </summary>
    Private dropDownControl As ComboDropDownControl

    ' <summary>
    ' Holds the appearance object to use when the combo is in non-dropdown state.
    ' </summary>
    Private _appearanceHolder As AppearanceHolder
    Private _autoSize As Boolean
    Private _dropDownStyle As UltraComboStyle
    Private _borderStyle As UIElementBorderStyle
    Private _padding As Size
    ''' <summary>
    ''' This is the row index matching the current value or text, or -1 for none. It is used as
    ''' the starting selection when the list drops down.
    ''' </summary>
    Private lastIndex As Integer
    ''' <summary>
    ''' This is the backing store for Value. It is set even while Initializing.
    ''' </summary>
    Private selectedValue As Object
    Private _autoEdit As Boolean

    ' These flags indicate whether inside the "Value" and "Text" property setters
    Private inValueSet As Boolean
    Private inSetText As Boolean

    ' This is set when setting the Value property and checking the new value.  The checking
    ' is normally skipped if the new value equals the old value.
    Private dontCheckValueBeingOldValue As Boolean

    ' Defines all the keystrokes valid for the UltraCombo
    Private _allActionsMappings As ComboKeyActionMappings

    ''' <summary>
    ''' Set in OnEnter and cleared in OnLeave. OnGotFocus forwards focus to the textbox only
    ''' while it is set, unless the parent is a UserControl.
    ''' </summary>
    Private hasOnEnterBeenCalled As Boolean
    Private inTextChangedEvent As Boolean
    Friend dontGiveFocusToTextBox As Boolean
    Private _displayStyle As EmbeddableElementDisplayStyle
    ''' <summary>
    ''' This suppresses only the ValueChanged raised at the end of the Value setter.
    ''' </summary>
    Private dontFireValueChanged As Boolean

#End Region 'Private members

#Region " Constants "

    ''' <summary>
    ''' The default for both the width and the height of Padding. It is used by ResetPadding and
    ''' ShouldSerializePadding.
    ''' </summary>
    Friend Shared DEFAULT_PADDING As Integer = 1

    ''' <summary>
    ''' Each key object identifies one handler list in Events. The add, remove and raise code
    ''' must all use the same key.
    ''' </summary>
    Private Shared ReadOnly EVENT_INTIALIZELAYOUT As New Object()
    Private Shared ReadOnly EVENT_INTIALIZEROW As New Object()
    Private Shared ReadOnly EVENT_AFTERDROPDOWN As New Object()
    Private Shared ReadOnly EVENT_AFTERCLOSEUP As New Object()
    Private Shared ReadOnly EVENT_BEFOREDROPDOWN As New Object()
    Private Shared ReadOnly EVENT_ROWSELECTED As New Object()
    Private Shared ReadOnly EVENT_VALUECHANGED As New Object()

#End Region 'Constants

#Region " Constructor "

    ' Sets the defaults that the Reset and ShouldSerialize methods name: AutoEdit and AutoSize
    ' on, DEFAULT_PADDING on each side, and no list item matching the value yet.
    Public Sub New()
        MyBase.New()
        Me._autoEdit = True
        Me._autoSize = True
        Me._padding = New Size(DEFAULT_PADDING, DEFAULT_PADDING)
        Me.lastIndex = -1
        Me.SetIdealHeight()
    End Sub

#End Region ' Constructor

#Region "Events"

    ''' <summary>
    ''' Occurs when the UltraGrid is initializing its layout based on the DataSource.
    ''' </summary>
    <LocalizedDescription("LD_UltraCombo_E_InitializeLayout")> _
    Public Custom Event InitializeLayout As InitializeLayoutEventHandler
        AddHandler(ByVal value As InitializeLayoutEventHandler)
            MyBase.Events.AddHandler(EVENT_INTIALIZELAYOUT, value)
        End AddHandler
        RemoveHandler(ByVal value As InitializeLayoutEventHandler)
            MyBase.Events.RemoveHandler(EVENT_INTIALIZELAYOUT, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As InitializeLayoutEventArgs)
            Dim handler As InitializeLayoutEventHandler = CType(MyBase.Events(EVENT_INTIALIZELAYOUT), InitializeLayoutEventHandler)
            If handler IsNot Nothing Then
                handler(sender, e)
            End If
        End RaiseEvent
    End Event

    ''' <summary>
    ''' Occurs whenever a row is initialized.
    ''' </summary>
    <LocalizedDescription("LD_UltraCombo_E_InitializeRow")> _
    Public Custom Event InitializeRow As InitializeRowEventHandler
        AddHandler(ByVal value As InitializeRowEventHandler)
            MyBase.Events.AddHandler(EVENT_INTIALIZEROW, value)
        End AddHandler
        RemoveHandler(ByVal value As InitializeRowEventHandler)
            MyBase.Events.RemoveHandler(EVENT_INTIALIZEROW, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As InitializeRowEventArgs)
            Dim handler As InitializeRowEventHandler = CType(MyBase.Events(EVENT_INTIALIZEROW), InitializeRowEventHandler)
            If handler IsNot Nothing Then
                handler(sender, e)
            End If
        End RaiseEvent
    End Event

    ''' <summary>
    ''' AfterDropDown event is fired after the Combo's DropDown window is displayed.
    ''' </summary>
    <LocalizedDescription("LD_UltraCombo_E_AfterDropDown")> _
    Public Custom Event AfterDropDown As EventHandler
        AddHandler(ByVal value As EventHandler)
            MyBase.Events.AddHandler(EVENT_AFTERDROPDOWN, value)
        End AddHandler
        RemoveHandler(ByVal value As EventHandler)
            MyBase.Events.RemoveHandler(EVENT_AFTERDROPDOWN, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
            Dim handler As EventHandler = CType(MyBase.Events(EVENT_AFTERDROPDOWN), EventHandler)
            If handler IsNot Nothing Then
                handler(sender, e)
            End If
        End RaiseEvent
    End Event

    ''' <summary>
    ''' AfterCloseUp event is fired after the Combo's DropDown window goes away.
    ''' </summary>
    <LocalizedDescription("LD_UltraCombo_E_AfterCloseUp")> _
    Public Custom Event AfterCloseUp As EventHandler
        AddHandler(ByVal value As EventHandler)
            MyBase.Events.AddHandler(EVENT_AFTERCLOSEUP, value)
        End AddHandler
        RemoveHandler(ByVal value As EventHandler)
            MyBase.Events.RemoveHandler(EVENT_AFTERCLOSEUP, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
            Dim handler As EventHandler = CType(MyBase.Events(EVENT_AFTERCLOSEUP), EventHandler)
            If handler IsNot Nothing Then
                handler(sender, e)
            End If
        End RaiseEvent
    End Event

    ''' <summary>
    ''' BeforeDropDown event is fired before Combo's DropDown window gets displayed. This event is cancelable so developers can stop DropDown window from getting displayed.
    ''' </summary>
    <LocalizedDescription("LD_UltraCombo_E_BeforeDropDown")> _
    Public Custom Event BeforeDropDown As System.ComponentModel.CancelEventHandler
        AddHandler(ByVal value As System.ComponentModel.CancelEventHandler)
            MyBase.Events.AddHandler(EVENT_BEFOREDROPDOWN, value)
        End AddHandler
        RemoveHandler(ByVal value As System.ComponentModel.CancelEventHandler)
            MyBase.Events.RemoveHandler(EVENT_BEFOREDROPDOWN, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
            Dim handler As System.ComponentModel.CancelEventHandler = CType(MyBase.Events(EVENT_BEFOREDROPDOWN), System.ComponentModel.CancelEventHandler)
            If handler IsNot Nothing Then
                handler(sender, e)
            End If
        End RaiseEvent
    End Event

    ''' <summary>
    ''' Event generated after a new row is selected in the dropdown.
    ''' </summary>
    <LocalizedDescription("LD_UltraCombo_E_RowSelected")> _
    Public Custom Event RowSelected As RowSelectedEventHandler
        AddHandler(ByVal value As RowSelectedEventHandler)
            MyBase.Events.AddHandler(EVENT_ROWSELECTED, value)
        End AddHandler
        RemoveHandler(ByVal value As RowSelectedEventHandler)
            MyBase.Events.RemoveHandler(EVENT_ROWSELECTED, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As RowSelectedEventArgs)
            Dim handler As RowSelectedEventHandler = CType(MyBase.Events(EVENT_ROWSELECTED), RowSelectedEventHandler)
            If handler IsNot Nothing Then
                handler(sender, e)
            End If
        End RaiseEvent
    End Event

    ''' <summary>
    ''' Occurs after the value has changed.
    ''' </summary>
    ''' <remarks>
    ''' <para class="body">
    ''' The ValueChanged event is fired after the value has changed. If you need to cancel a value from being applied, it is recommended that you set or manipulate your data source.
    ''' </para>
    ''' </remarks>
    <LocalizedDescription("LD_UltraCombo_E_ValueChanged")> _
    Public Custom Event ValueChanged As EventHandler
        AddHandler(ByVal value As EventHandler)
            MyBase.Events.AddHandler(EVENT_VALUECHANGED, value)
        End AddHandler
        RemoveHandler(ByVal value As EventHandler)
            MyBase.Events.RemoveHandler(EVENT_VALUECHANGED, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
            Dim handler As EventHandler = CType(MyBase.Events(EVENT_VALUECHANGED), EventHandler)
            If handler IsNot Nothing Then
                handler(sender, e)
            End If
        End RaiseEvent
    End Event

#End Region 'Events

#Region "FireEvent"

    ''' <summary>
    ''' This is the single dispatch point for combo events. An id already in progress is
    ''' skipped, which stops a handler that triggers its own event from recursing. The counter
    ''' is decremented in Finally, so a throwing handler does not block that event from then on.
    ''' </summary>
    Friend Sub FireEvent(ByVal id As ComboEventIds, ByVal e As EventArgs)

        ' Don't fire the event if it is already being fired.
        '
        If Not Me.EventManager.CanFireEvent(id) Then
            Return
        End If

        ' Undefined ids return before the in-progress counter is touched, so they can never
        ' leave a count behind.
        If Not System.Enum.IsDefined(GetType(ComboEventIds), id) Then
            Return
        End If

        Me.EventManager.IncrementInProgress(id)

        Try
            Select Case id

                Case ComboEventIds.AfterDropDown
                    Me.OnAfterDropDown(e)
                Case ComboEventIds.AfterCloseUp
                    Me.OnAfterCloseUp(e)
                Case ComboEventIds.BeforeDropDown
                    ' TryCast gives Nothing when the caller passed a different argument type.
                    ' OnBeforeDropDown hands that Nothing to the handlers as it is.
                    Dim cancelArgs As CancelEventArgs = TryCast(e, CancelEventArgs)
                    Me.OnBeforeDropDown(cancelArgs)
                Case ComboEventIds.InitializeLayout
                    Me.OnInitializeLayout(TryCast(e, InitializeLayoutEventArgs))

                Case ComboEventIds.InitializeRow
                    Me.OnInitializeRow(TryCast(e, InitializeRowEventArgs))

                Case ComboEventIds.RowSelected
                    Me.OnRowSelected(TryCast(e, RowSelectedEventArgs))

                Case ComboEventIds.ValueChanged
                    Me.OnValueChanged(e)

            End Select
        Finally
            Me.EventManager.DecrementInProgress(id)
        End Try

    End Sub

    ''' <summary>
    ''' The handler is checked before the EventArgs is allocated. With no subscribers, FireEvent
    ''' is never entered and the in-progress count is not touched.
    ''' </summary>
    Protected Overrides Sub FireAfterCloseUp()
        Dim handler As EventHandler = CType(Me.Events(UltraCombo.EVENT_AFTERCLOSEUP), EventHandler)

        If Not handler Is Nothing Then
            Me.FireEvent(ComboEventIds.AfterCloseUp, New EventArgs)
        End If
    End Sub

    Protected Overrides Sub FireAfterDropDown()
        Dim handler As EventHandler = CType(Me.Events(UltraCombo.EVENT_AFTERDROPDOWN), EventHandler)

        If Not handler Is Nothing Then
            Me.FireEvent(ComboEventIds.AfterDropDown, New EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' This returns True to cancel the drop-down. With no handlers it never cancels. It also
    ''' does not cancel when BeforeDropDown is already in progress: FireEvent skips the nested
    ''' call, so Cancel stays False.
    ''' </summary>
    Protected Overrides Function FireBeforeDropDown() As Boolean
        Dim handler As System.ComponentModel.CancelEventHandler = CType(Me.Events.Item(UltraCombo.EVENT_BEFOREDROPDOWN), System.ComponentModel.CancelEventHandler)

        If Not handler Is Nothing Then
            Dim cancelArgs As New CancelEventArgs

            Me.FireEvent(ComboEventIds.BeforeDropDown, cancelArgs)
            Return cancelArgs.Cancel
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' This uses the same re-entry guard as FireEvent. A nested enter while one is in progress
    ''' is dropped. The count is decremented both in Catch, before rethrowing, and on normal
    ''' exit, so each path decrements exactly once.
    ''' </summary>
    Protected Overrides Sub OnMouseEnterElement(ByVal e As UIElementEventArgs)

        If Not Me.EventManager.CanFireEvent(ComboEventIds.MouseEnterElement) Then
            Return
        End If

        Me.EventManager.IncrementInProgress(ComboEventIds.MouseEnterElement)

        Try
            MyBase.OnMouseEnterElement(e)
        Catch
            Me.EventManager.DecrementInProgress(ComboEventIds.MouseEnterElement)
            Throw
        End Try

        Me.EventManager.DecrementInProgress(ComboEventIds.MouseEnterElement)
    End Sub

    ''' <summary>
    ''' This is the same guarded pattern for MouseLeaveElement, with its own in-progress id.
    ''' </summary>
    Protected Overrides Sub OnMouseLeaveElement(ByVal e As UIElementEventArgs)
        If Not Me.EventManager.CanFireEvent(ComboEventIds.MouseLeaveElement) Then
            Return
        End If

        Me.EventManager.IncrementInProgress(ComboEventIds.MouseLeaveElement)

        Try
            MyBase.OnMouseLeaveElement(e)
        Catch
            Me.EventManager.DecrementInProgress(ComboEventIds.MouseLeaveElement)
            Throw
        End Try

        Me.EventManager.DecrementInProgress(ComboEventIds.MouseLeaveElement)
    End Sub

#End Region 'FireEvent

#Region "Dispose"

    ''' <summary>
    ''' Disposes the combo box and releases any resources it might have allocated.
    ''' </summary>
    ''' <param name="disposing">Set to true to release both managed and unmanaged resources, set to false to release only unmanaged resources.</param>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' DeActivate removes the combo from the open value lists before its drop-down control
        ' is disposed, so the list no longer refers to a disposed control.
        If disposing Then
            ' Remove from list of open valuelists
            CType(Me, IValueList).DeActivate(Me)

            If Not Me._license Is Nothing Then
                CType(Me._license, IDisposable).Dispose()
                Me._license = Nothing
            End If

            ' Dispose the dropdown control.
            '
            If Not Me.dropDownControl Is Nothing Then
                CType(Me.dropDownControl, IDisposable).Dispose()
                Me.dropDownControl = Nothing
            End If

            Me.FreeTextBox()


            If Not Me._appearanceHolder Is Nothing Then
                RemoveHandler Me._appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me._appearanceHolder.Reset()
                Me._appearanceHolder = Nothing
            End If
        End If ' disposing

        ' The event manager is cleared only after MyBase.Dispose, so in-progress checks made
        ' during base disposal still see the current counts. Reading EventManager after this
        ' point creates a new, empty manager.
        MyBase.Dispose(disposing)

        If disposing Then
            Me._eventManager = Nothing
        End If
    End Sub

    ' <summary>
    ' Removes and disposes the textbox control, if one exists
    ' </summary>
    Private Sub FreeTextBox()

        ' Only call this if the textbox exists
        If Not Me._textbox Is Nothing Then

            ' Unhook the events
            RemoveHandler Me._textbox.Click, AddressOf Me.TextBox_Click
            ' This list must match the handlers added in the Textbox getter one for one. A
            ' handler added there and not removed here keeps the disposed textbox raising into
            ' the combo.
            RemoveHandler Me._textbox.DoubleClick, AddressOf Me.TextBox_DoubleClick
            RemoveHandler Me._textbox.MouseDown, AddressOf Me.TextBox_MouseDown
            RemoveHandler Me._textbox.MouseMove, AddressOf Me.TextBox_MouseMove
            RemoveHandler Me._textbox.MouseUp, AddressOf Me.TextBox_MouseUp
            RemoveHandler Me._textbox.MouseWheel, AddressOf Me.TextBox_MouseWheel
            RemoveHandler Me._textbox.MouseHover, AddressOf Me.TextBox_MouseHover
            RemoveHandler Me._textbox.MouseEnter, AddressOf Me.TextBox_MouseEnter
            RemoveHandler Me._textbox.MouseLeave, AddressOf Me.TextBox_MouseLeave
            RemoveHandler Me._textbox.GotFocus, AddressOf Me.TextBox_GotFocus
            RemoveHandler Me._textbox.LostFocus, AddressOf Me.TextBox_LostFocus

            ' Dispose the textbox control
            CType(Me._textbox, IDisposable).Dispose()
            Me._textbox = Nothing

            ' Remove the dirty flag
            If Not element Is Nothing Then
                ' The element is dirtied so the edit area is laid out and painted without a
                ' textbox.
                element.DirtyChildElements(False)
            End If
        End If

    End Sub

#End Region 'Dispose

#Region " UltraCombo Properties"

#Region " Non-Browsable"

#Region "About"
    ''' <summary>
    ''' About
    ''' </summary>
    ''' <remarks>This property is needed so we can tag it as 'DesignOnly'.</remarks>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Editor(GetType(Infragistics.Shared.AboutDialogEditor), GetType(UITypeEditor)), _
    DesignOnly(True), _
    LocalizedDescription("LD_UltraCombo_P_About"), _
    LocalizedCategory("LC_Design"), _
    EditorBrowsable(EditorBrowsableState.Never), _
    ParenthesizePropertyName(True)> _
    Public ReadOnly Property About() As Object
        Get
            ' This is a design-time placeholder and always reads as Nothing.
            Return Nothing
        End Get
    End Property

#End Region 'About

#End Region 'Non-Browsable

#Region " Browsable"

#Region "License"

    ' <summary>
    ' The license associated with this instance of UltraCombo. This is created using 
    ' information in the licenses.licx file.
    ' </summary>
    Private ReadOnly Property IUltraLicensedComponent_License() As Infragistics.Shared.UltraLicense Implements Infragistics.Shared.IUltraLicensedComponent.License
        Get
            Return Me._license
        End Get
    End Property

#End Region 'License

    Protected Friend Overrides ReadOnly Property ControlForGridDisplay() As Control
        Get
            ' Created on first use and disposed in Dispose.
            If Me.dropDownControl Is Nothing Then
                Me.dropDownControl = New ComboDropDownControl(Me)
            End If

            Return Me.dropDownControl
        End Get
    End Property

#Region "Appearance"

    ''' <summary>
    ''' Returns or sets the object that the control uses to customize the settings for the element.
    ''' </summary>
    <Description("Default appearance for the control."), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
    Category("Appearance")> _
    Public Property Appearance() As AppearanceBase
        Get
            ' The holder is created on first read and its change handler is hooked once.
            ' Dispose unhooks it.
            If Me._appearanceHolder Is Nothing Then
                Me._appearanceHolder = New AppearanceHolder
                AddHandler Me._appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Not Me.DisplayLayout Is Nothing Then
                ' The collection is rebound on every read because DisplayLayout can be
                ' replaced.
                Me._appearanceHolder.Collection = Me.DisplayLayout.Appearances
            End If

            Return Me._appearanceHolder.Appearance
        End Get

        Set(ByVal Value As AppearanceBase)
            ' Assigning the same appearance object that is already held does nothing.
            ' Otherwise the holder is created if needed before it is assigned.
            If Me._appearanceHolder Is Nothing OrElse Not Me._appearanceHolder.HasAppearance OrElse Value IsNot Me._appearanceHolder.Appearance Then
                If Me._appearanceHolder Is Nothing Then
                    Me._appearanceHolder = New AppearanceHolder
                    AddHandler Me._appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.DisplayLayout Is Nothing Then
                    Me._appearanceHolder.Collection = Me.DisplayLayout.Appearances
                End If

                Me._appearanceHolder.Appearance = Value

                Me.NotifyPropChange(PropertyIds.Appearance)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns true if the control has an Appearance associated with it.
    ''' </summary>
    ''' <remarks>
    ''' <P>The HasAppearance property can be used to determine whether assigning to the control's Appearance property will result in the creation of a new Appearance object.</P>
    ''' </remarks>
    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property HasAppearance() As Boolean
        Get
            Return Not Me._appearanceHolder Is Nothing AndAlso Me._appearanceHolder.HasAppearance
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Protected Friend Function ShouldSerializeAppearance() As Boolean
        Return Me.HasAppearance AndAlso Me.Appearance.ShouldSerialize()
    End Function

    ''' <summary>
    ''' Resets Appearance to its default values. Removes the Appearance from the Collection and causes HasAppearance to return false.
    ''' </summary>
    Public Sub ResetAppearance()
        If Me.HasAppearance Then
            Me._appearanceHolder.Reset()
            Me.NotifyPropChange(PropertyIds.Appearance)
        End If
    End Sub

#End Region 'Appearance

#Region "BorderStyle"

    ''' <summary>
    ''' Returns or sets the border style of the UltraCombo.
    ''' </summary>
    <LocalizedDescription("LD_UltraCombo_P_BorderStyle")> _
    <LocalizedCategory("LC_Appearance")> _
    Public Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
        Get
            Return Me._borderStyle
        End Get

        Set(ByVal Value As UIElementBorderStyle)
            ' An undefined value throws before anything is compared or stored.
            If Not System.Enum.IsDefined(GetType(UIElementBorderStyle), Value) Then
                Throw New InvalidEnumArgumentException(Infragistics.Shared.SR.GetString("LER_Exception_307"), CType(Value, Integer), GetType(UIElementBorderStyle))
            End If

            If Value <> Me._borderStyle Then
                Me._borderStyle = Value
                ' The ideal height depends on the border widths, so it is recomputed before
                ' the children are dirtied.
                Me.SetIdealHeight()

                If Not Me.UIElement Is Nothing Then
                    Me.UIElement.DirtyChildElements()
                End If
                Me.NotifyPropChange(PropertyIds.BorderStyle)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns whether the BorderStyle property should be serialized by the designer.
    ''' </summary>
    ''' <returns>true if the value of BorderStyle is not the default.</returns>
    Protected Friend Function ShouldSerializeBorderStyle() As Boolean
        ' If the BorderStyle is the default, then don't serialize
        '
        Return Not (UIElementBorderStyle.Default = Me._borderStyle)
    End Function

    Public Sub ResetBorderStyle()
        Me.BorderStyle = UIElementBorderStyle.Default
    End Sub

#End Region 'BorderStyle

#Region "ContextMenu"

    ''' <summary>
    ''' Specifies a pop-up menu for the control to display (if any). (contextMenu) will be displayed if the user clicks the right mouse button while the control has focus.
    ''' </summary> 
    Public Overrides Property ContextMenu() As System.Windows.Forms.ContextMenu
        Get
            Return MyBase.ContextMenu
        End Get
        Set(ByVal Value As System.Windows.Forms.ContextMenu)
            MyBase.ContextMenu = Value
            ' The menu is copied to the textbox so right-clicking over the edit area shows the
            ' same menu.
            If Not Me._textbox Is Nothing Then
                Me._textbox.ContextMenu = Value
            End If
        End Set
    End Property

#End Region 'ContextMenu


#Region "DropDownStyle"

    ''' <remarks>
    ''' <p class="body">The DropDownStyle property returns or sets an enumerated value that specifies the behavior of the combo box as well as the appearance of its edit area. A combo box can be in an editable or a drop-down mode. 
    ''' </p>
    ''' </remarks>
    <LocalizedDescription("LD_UltraCombo_P_DropDownStyle"), _
    DefaultValue(UltraComboStyle.DropDown), _
    LocalizedCategory("LC_Appearance")> _
    Public Property DropDownStyle() As Infragistics.Win.UltraWinGrid.UltraComboStyle
        Get
            Return Me._dropDownStyle
        End Get
        Set(ByVal Value As UltraComboStyle)

            ' Validation sits inside the change check, so assigning the current style never
            ' throws.
            If Value <> Me._dropDownStyle Then
                ' Verify the value
                If Not System.Enum.IsDefined(GetType(UltraComboStyle), Value) Then
                    Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_270"))
                End If

                Me._dropDownStyle = Value

                ' If setting to dropdownlist mode, get rid of the textbox
                If Me._dropDownStyle = UltraComboStyle.DropDownList Then
                    ' Switching to DropDownList discards the textbox. Switching back recreates
                    ' it on the next Textbox read.
                    Me.FreeTextBox()
                End If

                ' Redo the layout now
                Me.UIElement.DirtyChildElements()
                Me.NotifyPropChange(PropertyIds.DropDownStyle)
            End If
        End Set
    End Property

#End Region 'DropDownStyle

#Region "UIElement"

    ''' <summary>
    ''' Returns a reference to the top level UIElement for the UltraCombo.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public ReadOnly Property UIElement() As UltraComboUIElement
        Get
            If Me.element Is Nothing Then
                Me.element = New UltraComboUIElement(Me)
            End If

            Return Me.element
        End Get
    End Property

#End Region 'UIElement

#Region "OnCreateControl"

    ''' <summary>
    ''' Called when the control is first created.
    ''' </summary>
    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
    End Sub

#End Region 'OnCreateControl

#End Region 'Browsable

#End Region 'UltraCombo Properties

#Region " UltraCombo events"

#Region "OnTextChanged"

    ''' <summary>
    ''' This override sets the edit area text to the text supplied.
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        Dim beforeText As String = Me.Text
        Dim afterText As String = ""

        ' Set this flag so we can tell whether we are setting the text in response to 
        ' the OnTextChanged (and vice versa)  Surrounded with a try/finally so we
        ' can be sure to clear the flag.
        '
        Try
            Me.inTextChangedEvent = True

            ' Call base method to fire the TextChanged event
            MyBase.OnTextChanged(e)
        Finally
            Me.inTextChangedEvent = False
            afterText = Me.Text
        End Try

        ' Now set the text in the edit area if needed
        '
        If Not Me.Textbox Is Nothing AndAlso _
            (Not beforeText.Equals(afterText) OrElse Not Me.Textbox.InAutoEdit) Then
            Me.Textbox.SetText(Me.Text)
        End If

        If Me.DesignMode OrElse Me._textbox Is Nothing OrElse Not Me._textbox.Visible Then
            Me.UIElement.DirtyChildElements()
        End If

    End Sub

#End Region 'OnTextChanged

#Region " OnValueChanged "

    ''' <summary>
    ''' Fires the ValueChanged event which occurs after the value has changed.
    ''' </summary>
    ''' <param name="e">Event arguments.</param>
    ''' <seealso cref="ValueChanged"></seealso>
    ''' <remarks>
    ''' The ValueChanged event is fired after the value has changed. If you need to cancel a value from being applied, it is recommended that you set or manipulate your data source.
    ''' </remarks>
    Protected Overridable Sub OnValueChanged(ByVal e As EventArgs)
        Dim eh As EventHandler = CType(Me.Events(UltraCombo.EVENT_VALUECHANGED), EventHandler)

        If eh IsNot Nothing Then
            eh(Me, e)
        End If

    End Sub

#End Region 'OnValueChanged

#End Region 'UltraCombo events 

#Region " UltraCombo Methods "

#Region "Textbox"
    ''' <summary>
    ''' Returns a reference to the textbox, if one exists.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Textbox() As ComboTextBox
        Get

            ' First, see if we can use a textbox at all
            ' If not, get rid of the textbox if we have one and return null
            '
            If Me._dropDownStyle = UltraComboStyle.DropDownList OrElse _
                Me.DesignMode = True Then
                ' In DropDownList style or design mode, any existing textbox is freed on every
                ' read and Nothing is returned. Callers must handle Nothing.
                Me.FreeTextBox()

                Return Nothing
            End If

            Dim sp As System.Security.Permissions.SecurityPermission

            ' If this property is called, create a textbox if it doesn't exist
            '
            If Me._textbox Is Nothing Then

                ' Create the textbox, with permission to subclass
                ' ------------------------------------------------
                Try
                    ' The unmanaged-code permission is asserted to create ComboTextBoxEx. If
                    ' the assert or the construction throws, a plain ComboTextBox is used
                    ' instead, so a textbox always exists after this block.
                    sp = New System.Security.Permissions.SecurityPermission( _
                        System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)

                    sp.Assert()

                    Me._textbox = New ComboTextBoxEx(Me)

                Catch
                    Me._textbox = New ComboTextBox(Me)
                End Try

                ' so tabbing goes from the combo to the rest of the form
                Me._textbox.TabStop = False

                ' set properties from combo into the textbox
                Me.SynchTextBoxProperties()

                ' Add the control
                Me.Controls.Add(Me._textbox)

                ' Hook its events
                AddHandler Me._textbox.Click, AddressOf Me.TextBox_Click
                AddHandler Me._textbox.DoubleClick, AddressOf Me.TextBox_DoubleClick
                AddHandler Me._textbox.MouseDown, AddressOf Me.TextBox_MouseDown
                AddHandler Me._textbox.MouseMove, AddressOf Me.TextBox_MouseMove
                AddHandler Me._textbox.MouseUp, AddressOf Me.TextBox_MouseUp
                AddHandler Me._textbox.MouseWheel, AddressOf Me.TextBox_MouseWheel
                AddHandler Me._textbox.MouseHover, AddressOf Me.TextBox_MouseHover
                AddHandler Me._textbox.MouseEnter, AddressOf Me.TextBox_MouseEnter
                AddHandler Me._textbox.MouseLeave, AddressOf Me.TextBox_MouseLeave
                AddHandler Me._textbox.GotFocus, AddressOf Me.TextBox_GotFocus
                AddHandler Me._textbox.LostFocus, AddressOf Me.TextBox_LostFocus

                ' The new textbox starts with the combo's current text.
                Me._textbox.Text = Me.Text
            End If

            ' Call VerifyChildElements to re-position the text box because otherwise the
            ' text box does not get repositioned correctly when dropped down.
            Me.UIElement.VerifyChildElements(False)
            ' VerifyChildElements is called first so TextElement.Rect is current. The textbox
            ' is then fitted inside it, inset by Padding. For example, a text rect at (0,0) of
            ' 100×20 with Padding (1,1) puts the textbox at (1,1) with size 98×18. Every read
            ' repositions it.
            Dim textRect As Rectangle = Me.UIElement.TextElement.Rect
            textRect.Inflate(-Me.Padding.Width, -Me.Padding.Height)

            Me._textbox.Location = textRect.Location
            Me._textbox.Size = textRect.Size
            Return Me._textbox
        End Get
    End Property

    Friend ReadOnly Property [ReadOnly]() As Boolean
        Get
            ' With no textbox, as in DropDownList style, the combo reports itself as not
            ' read-only.
            Return Not Me._textbox Is Nothing AndAlso Me._textbox.ReadOnly
        End Get
    End Property

#End Region 'Textbox

#Region "IValueListOwner"

    Private ReadOnly Property IValueListOwner_Control() As System.Windows.Forms.Control Implements Infragistics.Win.UltraWinGrid.IValueListOwner.Control
        Get
            Return Me
        End Get
    End Property

    Private ReadOnly Property IValueListOwner_EditControl() As System.Windows.Forms.Control Implements Infragistics.Win.UltraWinGrid.IValueListOwner.EditControl
        Get
            Return Me.Textbox
        End Get
    End Property

    Private ReadOnly Property IValueListOwner_ImageList() As System.Windows.Forms.ImageList Implements Infragistics.Win.UltraWinGrid.IValueListOwner.ImageList
        Get
            Return Me.ImageList
        End Get
    End Property

    Private Sub IValueListOwner_ResolveValueListAppearance(ByRef appData As Infragistics.Win.AppearanceData, ByVal requestedProps As Infragistics.Win.AppearancePropFlags) Implements Infragistics.Win.UltraWinGrid.IValueListOwner.ResolveValueListAppearance

    End Sub

    Private ReadOnly Property IValueListOwner_SizeOfImages() As System.Drawing.Size Implements Infragistics.Win.UltraWinGrid.IValueListOwner.SizeOfImages
        Get
            Return Me.DisplayLayout.SizeOfImages
        End Get
    End Property

    Private ReadOnly Property IValueListOwner_IsDropDownList() As Boolean Implements Infragistics.Win.UltraWinGrid.IValueListOwner.IsDropDownList
        Get
            Return Me._dropDownStyle = UltraComboStyle.DropDownList
        End Get
    End Property

    Private Sub IValueListOwner_OnCloseUp() Implements Infragistics.Win.UltraWinGrid.IValueListOwner.OnCloseUp
        ' In DropDownList style only the painted text area needs a repaint. In the editable
        ' style, focus goes back to the visible textbox, but only when the combo itself still
        ' holds focus.
        If Me.DropDownStyle = UltraComboStyle.DropDownList Then
            Me.UIElement.Combo.Invalidate()
        Else
            If Me.Focused Then
                If Not Me._textbox Is Nothing AndAlso Me._textbox.Visible Then
                    Me._textbox.Focus()
                End If
            End If
        End If
    End Sub

    Private ReadOnly Property IValueListOwner_ValueLists() As ValueListsCollection Implements Infragistics.Win.UltraWinGrid.IValueListOwner.ValueLists
        Get
            Return Nothing
        End Get
    End Property

    Private Sub IValueListOwner_OnSelectedItemChanged() Implements Infragistics.Win.UltraWinGrid.IValueListOwner.OnSelectedItemChanged
        Dim index As Integer = CType(Me, IValueList).SelectedItemIndex

        ' A negative index clears ActiveRow. Otherwise the value-list index is used directly
        ' as an index into Rows, so the two must stay in the same order.
        If index >= 0 Then
            Me.ActiveRow = Me.Rows(index)
        Else
            Me.ActiveRow = Nothing
        End If

    End Sub

    Private Sub IValueListOwner_OnSelectionChangeCommitted() Implements Infragistics.Win.UltraWinGrid.IValueListOwner.OnSelectionChangeCommitted

    End Sub

    Private Sub IValueListOwner_OnListGotFocus() Implements Infragistics.Win.UltraWinGrid.IValueListOwner.OnListGotFocus

    End Sub

#End Region 'IValueListOwner

#Region "UpdateDisplayText"

    Friend Sub UpdateDisplayText(ByVal displayString As String)
        ' Don't overwrite the user's entry in the text box while in autoedit mode.
        ' 
        If Not Me._textbox Is Nothing AndAlso Me._textbox.InAutoEdit Then
            Return
        End If

        Me.Text = displayString

        ' lastIndex follows the selection so the next drop-down opens on this item.
        lastIndex = CType(Me, IValueList).SelectedItemIndex

        ' Without a visible textbox the element paints the text, so it is invalidated.
        ' Otherwise the new text is selected, but only while the combo has focus.
        If Me.DropDownStyle = UltraComboStyle.DropDownList OrElse Me.Textbox Is Nothing OrElse Not Me.Textbox.Visible Then
            Me.UIElement.TextElement.Invalidate()
        ElseIf Not Me.Textbox Is Nothing AndAlso Me.ContainsFocus Then
            Me.Textbox.SelectAll()
        End If
    End Sub

#End Region 'UpdateDisplayText

#Region "Dropdown Related Methods"

#Region "ToggleDropdown"

    ''' <summary>
    ''' Toggles the dropdown list between being dropdown and closed-up
    ''' </summary>
    ''' <remarks>
    ''' <para class="body">ToggleDropdown method toggles the dropdown list between being dropdown and closed-up</para>
    ''' </remarks>
    Public Sub ToggleDropdown()
        If Me.IsDroppedDown Then
            Me.CloseUpList()
        Else
            Me.DropDownList()
        End If
    End Sub

#End Region 'ToggleDropdown

#Region "CloseUpList"

    ''' <summary>
    ''' This closes the list
    ''' </summary>
    Friend Sub CloseUpList()
        CType(Me, IValueList).CloseUp()
    End Sub

#End Region 'CloseUpList

#Region "DropDownList"

    ''' <summary>
    ''' This drops down the list.
    ''' </summary>
    Friend Sub DropDownList()

        ' the screen rect we want to use for the dropdown is the entire rect of the combo
        ' except the width is based on the rect of the dropdown button
        Dim r As Rectangle = Me.UIElement.Rect
        ' The drop-down spans from the element's left edge to the button's right edge. For
        ' example, Left 0 and button Right 120 give a width of 121.
        r.Width = Me.UIElement.DropDownButtonElement.Rect.Right + 1 - r.Left

        ' Get the valuelist
        Dim valueList As IValueList = CType(Me, IValueList)

        ' make sure it exists
        If Not valueList Is Nothing Then
            ' Activate registers the combo as an open value list. Dispose undoes this with
            ' DeActivate.
            valueList.Activate(Me)
        End If

        ' Drop the list
        CType(Me, IValueList).DropDown(Me.RectangleToScreen(r), Me.lastIndex, Me.Text)

        If UltraComboStyle.DropDownList = Me.DropDownStyle Then
            ' invalidate the edit area
            Me.UIElement.TextElement.Invalidate()
        End If

    End Sub

#End Region 'DropDownList

#End Region 'Dropdown Related Methods

#Region "OnResize"

    ''' <summary>
    ''' Method which is fired when the control is resized.
    ''' </summary>
    ''' <param name="eventArgs">Arguments used to create event.</param>
    ''' <seealso cref="Resize"></seealso>
    Protected Overrides Sub OnResize(ByVal eventArgs As EventArgs)

        ' The height is fixed before the base raises Resize. With AutoSize, setting Height
        ' here triggers another resize, but that pass computes the same height, so it stops.
        Me.SetIdealHeight()

        ' Call the base class (which fires events)
        MyBase.OnResize(eventArgs)

        ' The top element always covers the full client area at (0,0). Its children, including
        ' the textbox, are positioned from this rect.
        Me.UIElement.Rect = New Rectangle(New Point(0, 0), Me.Size)

        ' and then re-position the children
        Me.UIElement.VerifyChildElements(True)

        ' refresh the editor control appearance
        Me.SynchTextBoxProperties()
    End Sub

#End Region 'OnResize

#Region "OnEnabledChanged"

    ''' <summary>
    ''' Method which is fired when the Enabled property has changed.
    ''' </summary>
    ''' <param name="e">Arguments used to create event.</param>
    ''' <seealso cref="EnabledChanged"></seealso>
    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        Me.SynchTextBoxProperties()
    End Sub

#End Region 'OnEnabledChanged

#Region "IsInputKey"

    ''' <summary>
    ''' Designates command keys and regular input keys.
    ''' </summary>
    ''' <param name="keyData">A <see cref="Keys"></see> value that designates a keyboard key.</param>
    ''' <returns>Returns true if the specified key is a input key.</returns>
    ''' <remarks>
    ''' <p class="body">Overrides <b>Control.IsInputKey</b>. Returns true if the specified key is a regular input key. Otherwise, passes the information to the base control.</p>
    ''' </remarks>
    Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean

        ' By returning true for the arrow keys the keydown event is fired so we can
        ' close up the dropdown and handle those keys in the keydown event

        Select Case keyData And System.Windows.Forms.Keys.KeyCode
            ' Arrow keys are claimed as input keys. Otherwise Windows Forms treats them as
            ' focus navigation and OnKeyDown never receives them.
            Case System.Windows.Forms.Keys.Down
                Return True

            Case System.Windows.Forms.Keys.Up
                Return True

            Case System.Windows.Forms.Keys.Left
                Return True

            Case System.Windows.Forms.Keys.Right
                Return True

            Case Else
                If MyBase.IsInputKey(keyData) Then
                    Return True
                End If

                ' Any other key counts as input only if a key-action mapping exists for it in
                ' the current state. For example, a key mapped only for DroppedDown is ignored
                ' while the list is closed.
                Return Me.KeyActionMappings.IsKeyMapped(keyData, CLng(CInt(Me.CurrentState)))
        End Select
    End Function


#End Region 'IsInputKey

#Region " Text "

    ''' <summary>
    ''' Specifies the text associated with this control.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">This property specifies the text associated with this control. Will set the ValueList.SelectedItemIndex appropriately when Text is applied to the combo edit area. If applying a new Text, ValueChanged event will be fired.</p>
    ''' </remarks>
    Public Overrides Property Text() As String
        Get
            ' In DropDownList style the text is empty in design mode or when nothing is
            ' selected, even if the base text still holds an earlier value.
            If Me.DropDownStyle = UltraComboStyle.DropDownList Then
                If Me.DesignMode Then
                    Return String.Empty
                End If

                If CType(Me, IValueList).SelectedItemIndex < 0 Then
                    Return String.Empty
                End If
            End If

            Return MyBase.Text
        End Get

        Set(ByVal Value As String)

            ' only bother setting if new value is different
            If Value <> MyBase.Text Then
                ' Don't reselect dropdown item when setting text through code while the user
                ' is typing in (Text changed event).
                '
                If Not Me.inSetText OrElse Me.inTextChangedEvent Then
                    Me.inSetText = True

                    Try
                        ' The ValueChanged event should be fired only once below, so suppress it
                        ' while the Value property is being set.
                        If Me.inValueSet = False Then
                            ' GetValue receives a copy of lastIndex, so the lookup cannot move
                            ' lastIndex itself. The Value setter updates lastIndex from the
                            ' value it is given.
                            Dim tempLastIndex As Integer = lastIndex
                            Dim tempValue As Object = CType(Me, IValueList).GetValue(Value, tempLastIndex)

                            Try
                                ' This suppresses the ValueChanged event the Value setter
                                ' would raise. Finally clears the flag even if the setter
                                ' throws, so later value changes are not left silent.
                                Me.dontFireValueChanged = True
                                Me.Value = tempValue
                            Finally
                                Me.dontFireValueChanged = False
                            End Try
                        End If

                        MyBase.Text = Value

                        ' ValueChanged is raised here only when Text is the outermost setter.
                        ' When the Value setter is outer, it raises the event itself.
                        If Me.inValueSet = False Then
                            Me.FireEvent(ComboEventIds.ValueChanged, New EventArgs)
                        End If
                    Finally
                        Me.inSetText = False
                    End Try
                End If
            End If
        End Set
    End Property

#End Region 'Text

#Region "OnKeyPress"

    ''' <summary>
    ''' This event is raised when the control receives a KeyPress event.
    ''' </summary>
    ''' <param name="e">Arguments used to create event.</param>
    ''' <seealso cref="KeyPress"></seealso>
    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        ' call the base class to fire the event
        MyBase.OnKeyPress(e)

        ' this method provides keyboard navigation among items in the dropdown list
        ' when the list is closed.

        ' if the event hasn't been handled and we are in dropdown list mode
        If Not e.Handled AndAlso UltraComboStyle.DropDownList = Me.DropDownStyle Then

            ' the KeyPress event passes a character, let's lower it
            Dim keyChar As Char = Char.ToLower(e.KeyChar, System.Globalization.CultureInfo.CurrentCulture)

            ' get the ValueList, we will be searching
            ' its collection of items
            Dim valueList As IValueList = CType(Me, IValueList)

            ' to start searching, we need to know our current selected
            ' item.  We will be starting our search with the next item.
            Dim startSearch As Integer = Math.Max(0, 1 + valueList.SelectedItemIndex)

            ' to start searching, we will set an 'impossible' result, -1
            Dim result As Integer = -1

            ' the following loop terminates when either the result is found, or
            ' we search to the end of the list. 
            Dim i As Integer = startSearch
            ' The search starts after the current item and stops at the first match. Texts
            ' that are Nothing or empty are skipped. For example, with "Apple", "Banana",
            ' "Avocado" and item 0 selected, pressing 'a' picks item 2, and pressing 'a' again
            ' wraps around to item 0.
            Do While i < Me.Rows.Count
                Dim item As String = valueList.GetText(i)

                ' if we have a non empty string
                If Not item Is Nothing AndAlso item.Length > 0 Then

                    ' compare the first character to the character pressed (KeyChar)
                    If Char.ToLower(item.Chars(0), System.Globalization.CultureInfo.CurrentCulture) = keyChar Then ' same, we are done
                        result = i ' set the result
                        Exit Do
                    End If
                End If

                i += 1
            Loop

            ' if the result wasn't found AND we didn't start searching at the beginning, let's
            ' search again from the beginning
            If result < 0 AndAlso startSearch > 0 Then
                ' This second pass scans from 0 through the end, including the current item. A
                ' lone match is therefore reselected instead of being missed.
                i = 0 ' start searching at the beginning
                Do While i < Me.Rows.Count
                    Dim item As String = valueList.GetText(i)

                    ' if we have a non empty string
                    If Not item Is Nothing AndAlso item.Length > 0 Then

                        ' compare the first character to the character pressed (KeyChar)
                        If Char.ToLower(item.Chars(0), System.Globalization.CultureInfo.CurrentCulture) = keyChar Then ' same, we are done
                            result = i ' set the result
                            Exit Do
                        End If
                    End If

                    i += 1
                Loop
            End If

            ' if a match was found, set the new selected index
            If 0 <= result Then
                ' With no match, the selection is left as it was.
                valueList.SelectedItemIndex = result
            End If
        End If ' Not e.Handled
    End Sub

#End Region 'OnKeyPress

#Region "OnKeyDown()"

    ''' <summary>
    ''' This event is raised when the control receives a KeyDown event.
    ''' </summary>
    ''' <param name="e">Arguments used to create event.</param>
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        ' call the base class (fires the event)
        MyBase.OnKeyDown(e)

        ' Only plain Tab and Shift+Tab are matched. Ctrl+Tab and other modifiers fall through.
        ' Exceptions from moving focus are swallowed so a key press never throws.
        If Keys.Tab = e.KeyData OrElse (Keys.Shift Or Keys.Tab) = e.KeyData Then
            Try
                ' select the next control
                MyBase.SetFocusToNextControl(Not e.Shift)
            Catch
            End Try

        ElseIf e.KeyCode = Keys.Enter Then
            ' Enter commits only when a textbox exists and it is not in auto-edit mode. In
            ' DropDownList style Textbox is Nothing, so Enter does nothing here.
            If Not Me.Textbox Is Nothing AndAlso Not Me.Textbox.InAutoEditMode Then
                ' Close up the list (if dropped down)
                Dim index As Integer = CType(Me, IValueList).SelectedItemIndex

                If index >= 0 Then
                    ' The order is: close the list, make the row active, then write its
                    ' display text. Writing the text last keeps it matching the committed row.
                    CType(Me, IValueList).CloseUp()

                    CType(Me, IValueListOwner).OnSelectedItemChanged()

                    ' Update the edit area with the display text of the selected item.
                    Dim displayText As String = CType(Me, IValueList).GetText(index)
                    Me.UpdateDisplayText(displayText)
                End If
            End If
        End If

    End Sub

#End Region 'OnKeyDown()

#Region "Focus"

    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
        MyBase.OnGotFocus(e)

        ' When dontGiveFocusToTextBox is set, focus stays on the combo and is not forwarded to
        ' the textbox.
        If Not Me.dontGiveFocusToTextBox Then
            ' Focus is forwarded only after OnEnter has run, or when the combo sits directly
            ' on a UserControl.
            If (Not Me.Parent Is Nothing AndAlso TypeOf Me.Parent Is UserControl) OrElse Me.hasOnEnterBeenCalled Then
                If Me.DropDownStyle = UltraComboStyle.DropDownList Then
                    Me.UIElement.TextElement.Invalidate()
                End If

                If Not Me.Textbox Is Nothing Then
                    Try
                        ' The UI permission is asserted only for a textbox type carrying the
                        ' same public key. Any failure to focus is swallowed and focus stays
                        ' on the combo.
                        If Infragistics.Shared.DisposableObject.HasSamePublicKey(Me.Textbox.GetType()) Then
                            Dim uiPermission As New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.AllWindows)
                            uiPermission.Assert()
                        End If

                        Me.Textbox.Focus()
                    Catch
                    End Try
                End If
            End If
        End If

        If Not Me.element Is Nothing Then
            Me.element.DirtyChildElements()
        End If
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        ' The flag is set before the base raises Enter, so OnGotFocus, which checks it,
        ' forwards focus to the textbox.
        Me.hasOnEnterBeenCalled = True

        If Not Me._textbox Is Nothing AndAlso Me._textbox.Visible Then
            Me._textbox.SelectAll()
        End If

        MyBase.OnEnter(e)

        If Me.DropDownStyle = UltraComboStyle.DropDownList Then
            Me.UIElement.TextElement.Invalidate()
        End If

        If Not Me.dontGiveFocusToTextBox AndAlso Not Me.Textbox Is Nothing Then
            Try
                Dim uiPermission As System.Security.Permissions.UIPermission

                If Infragistics.Shared.DisposableObject.HasSamePublicKey(Me.Textbox.GetType()) Then
                    uiPermission = New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.AllWindows)
                    uiPermission.Assert()
                End If

                ' Preserve the selection across the focus change
                Dim selectionStart As Integer = Me.Textbox.SelectionStart
                ' The selection is saved before Focus and restored after it, so the SelectAll
                ' done above survives the focus change.
                Dim selectionLength As Integer = Me.Textbox.SelectionLength
                Me.Textbox.Focus()
                Me.Textbox.SelectionStart = selectionStart
                Me.Textbox.SelectionLength = selectionLength
            Catch
            End Try
        End If

        If Not Me.element Is Nothing Then
            Me.element.DirtyChildElements()
        End If
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        ' The flag is cleared so a later GotFocus without a new Enter does not forward focus.
        Me.hasOnEnterBeenCalled = False

        MyBase.OnLeave(e)

        If Me.IsDroppedDown Then
            ' An open list is closed whenever focus leaves the combo.
            Me.CloseUpList()
        End If

        If Me.DropDownStyle = UltraComboStyle.DropDownList Then
            Me.UIElement.TextElement.Invalidate()
        ElseIf Not Me._textbox Is Nothing AndAlso Me._textbox.Visible AndAlso Me._textbox.Text.Length > 0 Then
            ' The selection is collapsed and scrolled to the start, so a long text shows its
            ' beginning while unfocused. An empty text is skipped.
            Me._textbox.SelectionLength = 0
            Me._textbox.SelectionStart = 0
            Me._textbox.ScrollToCaret()
        End If

        If Not Me.element Is Nothing Then
            Me.element.DirtyChildElements()
        End If
    End Sub

    ''' <summary>
    ''' This event is raised when the control receives a LostFocus event.
    ''' </summary>
    ''' <param name="e">Arguments used to create event.</param>
    ''' <remarks>
    ''' Raised when the control loses the input focus.
    ''' </remarks>
    ''' <seealso cref="LostFocus"></seealso>
    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)

        If Not Me.element Is Nothing Then
            Me.element.DirtyChildElements()
        End If

        MyBase.OnLostFocus(e)
    End Sub

#End Region 'Focus

#End Region 'UltraCombo Methods

#Region "Public Methods"

#Region "PerformAction"

    ' Made the PerformAction method delegate the execution to the selection strategy
    ' of the selectable item if the action code is for item selection.
    ' ---------------------------------------------------------------------------
    Public Overloads Overridable Function PerformAction(ByVal actionCode As UltraComboAction) As Boolean

        Return Me.PerformAction(actionCode, False, False)
    End Function

    Public Overloads Overridable Function PerformAction(ByVal actionCode As UltraComboAction, ByVal shift As Boolean, ByVal control As Boolean) As Boolean

        Return Me.PerformAction(actionCode, shift, control, False)
    End Function

    ' Contains the mappings for all the actions regardless of the keys mapped by the user.
    '
    Friend ReadOnly Property AllActionsMappings() As ComboKeyActionMappings
        Get
            ' This is built once with every action loaded, regardless of the user's key
            ' mappings.
            If Me._allActionsMappings Is Nothing Then
                Me._allActionsMappings = New ComboKeyActionMappings
                Me._allActionsMappings.InternalLoadAllActions()
            End If
            Return Me._allActionsMappings
        End Get
    End Property

    Friend Overloads Function PerformAction(ByVal actionCode As UltraComboAction, _
                ByVal shift As Boolean, _
                ByVal control As Boolean, _
                ByVal checkIfActionIsAllowed As Boolean) As Boolean

        ' The three drop-down actions skip the allowed check and always return True.
        Select Case actionCode
            Case UltraComboAction.ToggleDropdown
                ' Handle the combo specific actions in the combo owning control
                '
                Me.ToggleDropdown()
                Return True

            Case UltraComboAction.Dropdown
                ' Handle the combo specific actions in the combo owning control
                '
                Me.DropDownList()
                Return True

            Case UltraComboAction.CloseDropdown
                ' Handle the combo specific actions in the combo owning control
                '
                Me.CloseUpList()
                Return True

            Case Else
                Dim processAction As Boolean = True

                ' If the checkIfActionIsAllowed parameter is true, check the action
                ' against the key action mappings, otherwise against all the actions.
                '
                If checkIfActionIsAllowed Then
                    ' PerformKeyAction passes True here, so key presses are limited to the
                    ' user-editable mappings. Code calls are checked against
                    ' AllActionsMappings, which holds every action.
                    processAction = Me.KeyActionMappings.IsActionAllowed(actionCode, Me.CurrentState)
                Else
                    processAction = Me.AllActionsMappings.IsActionAllowed(actionCode, Me.CurrentState)
                End If

                If processAction Then
                    ' Call the appropriate selection strategy's ProcessKeyBoardItem method
                    ' on the selectable item determined based on the action code passed in.
                    ' MapToGridAction maps combo actions to grid actions.
                    '
                    Dim actionItem As GridItemBase = Me.DisplayLayout.GetSelectableItem(Me.MapToGridAction(actionCode), shift, control)

                    If Not actionItem Is Nothing Then

                        Dim selectionStrategy As ISelectionStrategy = CType(Me, ISelectionManager).GetSelectionStrategy(actionItem)

                        If Not selectionStrategy Is Nothing Then
                            Dim readAction As Boolean = selectionStrategy.ProcessKeyBoardItem(actionItem, shift, control)

                            ' Make the selection change effective by calling OnSelectedItemChanged.
                            '
                            If readAction Then
                                CType(Me, IValueListOwner).OnSelectedItemChanged()

                                ' if the dropdown is dropped down, scroll the new active row into view
                                If Me.IsDroppedDown Then
                                    ' Only the first row scroll region is scrolled. actionItem
                                    ' is passed as a row, or as Nothing if it is not a row.
                                    Me.DisplayLayout.RowScrollRegions(0).ScrollRowIntoView(TryCast(actionItem, UltraGridRow))
                                End If
                                ' The control is repainted right away so the new active row
                                ' shows before the next key is processed.
                                Me.Update()
                            End If

                            ' The result is what the selection strategy reported. False is
                            ' returned when no item or no strategy is found.
                            Return readAction
                        End If
                    End If
                End If
        End Select
        Return False

    End Function

    Private Function MapToGridAction(ByVal comboAction As UltraComboAction) As UltraGridAction
        ' Only the six row-movement actions map to grid actions. Any other action throws
        ' ArgumentException, so new combo actions need a case here.
        Dim gridAction As UltraGridAction = UltraGridAction.NextRow

        Select Case comboAction
            Case UltraComboAction.FirstRow
                gridAction = UltraGridAction.FirstRowInGrid
            Case UltraComboAction.LastRow
                gridAction = UltraGridAction.LastRowInGrid
            Case UltraComboAction.NextRow
                gridAction = UltraGridAction.NextRow
            Case UltraComboAction.PrevRow
                gridAction = UltraGridAction.PrevRow
            Case UltraComboAction.PageDown
                gridAction = UltraGridAction.PageDownRow
            Case UltraComboAction.PageUp
                gridAction = UltraGridAction.PageUpRow
            Case Else
                Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_271"), Infragistics.Shared.SR.GetString("LE_ArgumentException_362"))
        End Select

        Return gridAction
    End Function

#End Region 'PerformAction

#Region " UltraCombo Internal Properties"

    Protected Overrides ReadOnly Property ControlUIElement() As Infragistics.Win.ControlUIElementBase
        Get
            Return Me.UIElement
        End Get
    End Property

    Protected Friend Overrides Function GetCurrentState() As Long
        ' The state flags fit in an Integer and are widened to Long for the key-mapping
        ' lookup.
        Return CInt(Me.CurrentState)
    End Function

    Protected Friend Overrides Function GetKeyActionMappings() As KeyActionMappingsBase
        Return Me.KeyActionMappings
    End Function

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Browsable(False)> _
    Public ReadOnly Property KeyActionMappings() As ComboKeyActionMappings
        Get
            ' This is created on first read and shared by IsInputKey, GetKeyActionMappings and
            ' PerformAction.
            If _keyActionMappings Is Nothing Then
                _keyActionMappings = New ComboKeyActionMappings
            End If

            Return _keyActionMappings
        End Get
    End Property

    Protected Friend Overrides ReadOnly Property InInitializeLayout() As Boolean
        Get
            Return Me.EventManager.InProgress(ComboEventIds.InitializeLayout)
        End Get
    End Property

    Protected Friend Overrides Function IsEventInProgress(ByVal eventId As System.Enum) As Boolean

        Dim id As ComboEventIds = CType(eventId, ComboEventIds)
        Return Me.EventManager.InProgress(id)

    End Function

#End Region 'UltraCombo Internal Properties

#End Region 'Public Methods

#Region " Associated Appearance Handling Methods "

    Public Sub ResolveAppearance(ByRef appData As AppearanceData, ByVal requestedProps As AppearancePropFlags)
        ' Merge the appearance on the UltraCombo first.
        '
        If Me.HasAppearance Then
            ' The combo's own appearance is merged first, so its settings win. The system
            ' colors below only fill properties still unset.
            Me._appearanceHolder.Appearance.MergeData(appData, requestedProps)
        End If


        'Set disabled appearance as appropriate
        If (requestedProps And AppearancePropFlags.BackColorDisabled) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColorDisabled) Then
            appData.BackColorDisabled = SystemColors.Control
            ' Each default that is filled is removed from requestedProps. When every requested
            ' color is satisfied, the check below returns early.
            requestedProps = requestedProps And Not AppearancePropFlags.BackColorDisabled
        End If

        If (requestedProps And AppearancePropFlags.ForeColorDisabled) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColorDisabled) Then
            appData.ForeColorDisabled = SystemColors.GrayText
            requestedProps = requestedProps And Not AppearancePropFlags.ForeColorDisabled
        End If

        If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
            appData.BackColor = SystemColors.Window

            requestedProps = requestedProps And Not AppearancePropFlags.BackColor
        End If

        If (requestedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
            appData.BorderColor = SystemColors.WindowFrame

            requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
        End If

        If (requestedProps And AppearancePropFlags.BorderColor3DBase) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase) Then
            appData.BorderColor3DBase = SystemColors.Control
            requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
        End If

        If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
            appData.ForeColor = SystemColors.WindowText
            requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
        End If


        If requestedProps = 0 Then
            Return
        End If

        ' set the defaults
        If (requestedProps And AppearancePropFlags.ImageHAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign) Then
            appData.ImageHAlign = HAlign.Left
            ' The bit is known to be set at this point, so Xor clears it just like And Not.
            requestedProps = requestedProps Xor AppearancePropFlags.ImageHAlign
        End If

        If (requestedProps And AppearancePropFlags.ImageVAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ImageVAlign) Then
            appData.ImageVAlign = VAlign.Middle
            requestedProps = requestedProps Xor AppearancePropFlags.ImageVAlign
        End If

        If (requestedProps And AppearancePropFlags.TextHAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
            appData.TextHAlign = HAlign.Left
            requestedProps = requestedProps Xor AppearancePropFlags.TextHAlign
        End If

        If (requestedProps And AppearancePropFlags.TextVAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
            appData.TextVAlign = VAlign.Middle
            requestedProps = requestedProps Xor AppearancePropFlags.TextVAlign
        End If


        If (requestedProps And AppearancePropFlags.ImageBackgroundStyle) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ImageBackgroundStyle) Then
            appData.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Centered

            requestedProps = requestedProps Xor AppearancePropFlags.ImageBackgroundStyle
        End If

    End Sub

#End Region 'Associated Appearance Handling Methods

#Region "SynchTextBoxProperties"

    ' <summary>
    ' This methods synchs the ComboTextBox object properties with the same properties in the Combo
    ' </summary>
    Friend Sub SynchTextBoxProperties()

        ' Set all the appropriate properties from the combo to the textbox
        '
        If Me._textbox Is Nothing Then
            Exit Sub
        End If

        Dim allData As New AppearanceData()

        ' resolve the colors, using the combo as the control
        '
        ResolveAppearance(allData, AppearancePropFlags.AllRender)

        ' don't show the textbox if the control is disabled.
        Me.Textbox.Visible = Me.Enabled

        ' Disabled colors replace the normal ones only when an appearance actually set them.
        If Not Me.Enabled AndAlso allData.HasPropertyBeenSet(AppearancePropFlags.BackColorDisabled) Then
            ' Honor the BackColorDisabled property.
            Me.Textbox.BackColor = allData.BackColorDisabled
        Else
            Me.Textbox.BackColor = allData.BackColor
        End If

        If Not Me.Enabled AndAlso allData.HasPropertyBeenSet(AppearancePropFlags.ForeColorDisabled) Then
            ' Honor the ForeColorDisabled property.
            Me._textbox.ForeColor = allData.ForeColorDisabled
        Else
            Me._textbox.ForeColor = allData.ForeColor
        End If

        ' Set the horizontal text alignment of the textbox
        Dim textAlignment As System.Windows.Forms.HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Left

        ' Default and any unlisted alignment map to Left.
        Select Case allData.TextHAlign
            Case HAlign.Default, HAlign.Left
                textAlignment = System.Windows.Forms.HorizontalAlignment.Left
            Case HAlign.Right
                textAlignment = System.Windows.Forms.HorizontalAlignment.Right
            Case HAlign.Center
                textAlignment = System.Windows.Forms.HorizontalAlignment.Center
        End Select

        Me._textbox.TextAlign = textAlignment

        ' Set the font from the associated appearances.
        ' ----------------------------------------------------------------------------------
        If Not allData.IsSameFont(Me.Font, Me._textbox.Font) Then
            Dim newFont As Font = Me.Font

            Dim resolvedFont As Font = allData.CreateFont(Me.Font)

            ' If there is no font set on the appearances then resolvedFont will be null
            ' in which case set the combo's font on the text box.
            '
            If Not resolvedFont Is Nothing Then
                newFont = resolvedFont
            End If

            ' The textbox may keep its own font instance. The resolved font is disposed only
            ' when the textbox did not keep that exact object, and the combo's Font is never
            ' disposed here.
            Me.Textbox.Font = newFont

            If Not resolvedFont Is Nothing AndAlso _
                Not Object.ReferenceEquals(Me.Textbox.Font, resolvedFont) Then

                resolvedFont.Dispose()
            End If

            resolvedFont = Nothing
        End If

        ' Set the textbox's contextmenu to the ContextMenu property of the combo
        Me.Textbox.ContextMenu = Me.ContextMenu

    End Sub

#End Region 'SynchTextBoxProperties

#Region "OnPropertyChanged"

    Protected Overrides Sub OnPropertyChanged(ByVal e As Infragistics.Shared.PropertyChangedEventArgs)
        ' An Appearance change is laid out before the height is recomputed, because
        ' SetIdealHeight reads the resolved font.
        If e.ChangeInfo IsNot Nothing AndAlso TypeOf e.ChangeInfo.PropId Is PropertyIds AndAlso PropertyIds.Appearance = CType(e.ChangeInfo.PropId, PropertyIds) Then
            ' Dirty the elements and re-calculate their sizes.
            '
            Me.UIElement.DirtyChildElements(True)
            Me.UIElement.VerifyChildElements(True)
            Me.SetIdealHeight()
        End If

        Me.UIElement.DirtyChildElements()

        MyBase.OnPropertyChanged(e)
    End Sub

#End Region 'OnPropertyChanged

#Region "OnBasePropChanged"

    ''' <summary>
    ''' Called when a property of a sub object has changed.
    ''' </summary>
    ''' <param name="propChange">Object that contains information about the change.</param>
    ''' <seealso cref="PropChangeInfo"></seealso>
    Protected Overrides Sub OnBasePropChanged(ByVal propChange As PropChangeInfo)
        Try
            ' MyBase.OnBasePropChanged runs in Finally, so the base is notified even if
            ' handling here throws.
            If Me.HasAppearance AndAlso propChange.Source Is Me._appearanceHolder.RootAppearance Then
                ' If appearance has changed, we need to dirty the element as well,
                ' otherwise, the text box may not be using the appropriate appearance
                '
                Me.UIElement.DirtyChildElements(True)
                Me.UIElement.VerifyChildElements(True)

                ' Resize the combo if the font changes.
                Me.SetIdealHeight()

                Me.NotifyPropChange(PropertyIds.Appearance, propChange)

            ElseIf propChange.Source Is Me.DisplayLayout Then

                ' The cached caption height is cleared before the layout is told about the new
                ' base font.
                If propChange.FindPropId(AppearancePropIds.FontData) IsNot Nothing Then
                    Me.DisplayLayout.ClearCachedCaptionHeight()

                    ' Notify the displaylayout of the base font change.
                    Me.DisplayLayout.OnBaseFontChanged()

                    ' Dirty the grid element to reposition components (like scrollbars)
                    Me.DisplayLayout.DirtyGridElement()
                    Me.SetIdealHeight()

                Else

                    Select Case CType(propChange.PropId, PropertyIds)
                        Case PropertyIds.Appearance, _
                             PropertyIds.CaptionAppearance
                            Dim dirtyEditorControl As Boolean = True

                            ' if the trigger is null, notify the layout of the new base font
                            '
                            If propChange.Trigger Is Nothing Then
                                Me.DisplayLayout.ClearCachedCaptionHeight()

                                Me.DisplayLayout.OnBaseFontChanged()
                            End If

                            ' A change that involves only BackColor repaints without a
                            ' relayout.
                            If Not propChange.FindPropId(AppearancePropIds.BackColor) Is Nothing Then
                                dirtyEditorControl = False
                            End If

                            If dirtyEditorControl Then
                                Me.DisplayLayout.DirtyGridElement(False)
                            Else
                                Me.Invalidate()
                            End If

                        Case PropertyIds.AlphaBlendEnabled, _
                             PropertyIds.RowConnectorColor, _
                             PropertyIds.RowConnectorStyle
                            ' Only the grid's element must be redrawn in some cases
                            Dim dirtyEditorControl As Boolean = True

                            If Not propChange.FindPropId(AppearancePropIds.BackColor) Is Nothing Then
                                dirtyEditorControl = False
                            End If

                            If dirtyEditorControl Then
                                Me.DisplayLayout.DirtyGridElement(False)
                            Else
                                Me.Invalidate()
                            End If

                        ' need to reposition the scroll bars correctly
                        Case PropertyIds.Scrollbars
                            Me.DisplayLayout.UIElement.DirtyChildElements()

                        Case PropertyIds.Caption
                            Me.DisplayLayout.DirtyGridElement()

                        Case PropertyIds.BorderStyle
                            Me.DisplayLayout.DirtyGridElement()

                        Case PropertyIds.ColScrollRegions, _
                             PropertyIds.RowScrollRegions
                            ' dirty the grid if headers are hidden or shown, a scrollbar
                            ' changes or a region is removed
                            If Not propChange.FindPropId(PropertyIds.Hidden) Is Nothing OrElse _
                                Not propChange.FindPropId(PropertyIds.Scrollbar) Is Nothing OrElse _
                                Not propChange.FindPropId(PropertyIds.Remove) Is Nothing Then
                                Me.DisplayLayout.DirtyGridElement()
                            Else
                                Me.Invalidate()
                            End If
                    End Select

                End If

            End If
        Finally
            MyBase.OnBasePropChanged(propChange)
        End Try
    End Sub

#End Region 'OnBasePropChanged

#Region " ActionProcessor Methods"

    Protected Friend Overrides Function PerformKeyAction(ByVal actionCode As System.Enum, ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
        Return Me.PerformAction(CType(actionCode, UltraComboAction), shiftKeyDown, ctlKeyDown, True)
    End Function

#End Region 'ActionProcessor methods

#Region "CurrentState"

    ''' <summary>
    ''' Returns the current state of the combo.
    ''' </summary>
    ''' <remarks>
    ''' <P>The CurrentState property returns a value representing the current user interface state of the combo.
    ''' The following table lists the states that are currently handled.
    ''' </P> 
    ''' <list type="table">
    ''' <listheader>
    ''' <term>Constant</term>
    ''' <description>Value</description>
    ''' </listheader>
    ''' <item>
    ''' <term>DroppedDown</term>
    ''' <description>This bit is set when the dropdown is open</description>
    ''' </item>
    ''' <item>
    ''' <term>HasActiveRow</term>
    ''' <description>This bit is set when there is an active row</description>
    ''' </item>
    ''' <item>
    ''' <term>EditMode</term>
    ''' <description>This bit is set when the combo is not in DropDownList mode</description>
    ''' </item>
    ''' </list>
    ''' </remarks>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property CurrentState() As UltraComboState
        Get
            ' The flags are combined. For example, an open list with an active row in DropDown
            ' style gives HasActiveRow, DroppedDown and EditMode together. The key mappings
            ' are matched against this value.
            Dim ctlState As Long = 0

            ' set the active_row bit
            If Not Me.ActiveRow Is Nothing Then
                ctlState = ctlState Or CLng(UltraComboState.HasActiveRow)
            End If

            ' drop down window is currently open
            If Me.IsDroppedDown Then
                ctlState = ctlState Or CLng(UltraComboState.DroppedDown)
            End If

            If Me.DropDownStyle <> UltraComboStyle.DropDownList Then
                ctlState = ctlState Or CLng(UltraComboState.EditMode)
            End If

            Return CType(CInt(ctlState), UltraComboState)
        End Get
    End Property

#End Region 'CurrentState

#Region "SelectDropDownItemFromText"

    Friend Function SelectDropDownItemFromText(ByVal searchText As String) As String
        Me.InitializeValueMemberIfToFirstColumn()

        Dim displayMember As String = Me.DisplayMemberResolved

        ' With no resolved display member, this returns Nothing and leaves the selection
        ' untouched.
        If displayMember.Length < 1 Then
            Return Nothing
        End If

        If searchText Is Nothing Then
            searchText = String.Empty
        End If

        Dim index As Integer = -1

        ' AutoEdit switches the lookup overload. Both overloads fill index through the
        ' reference argument.
        If Me._autoEdit Then
            CType(Me, IValueList).GetValue(searchText, index, 0, True)
        Else
            CType(Me, IValueList).GetValue(searchText, index)
        End If

        ' The index is assigned even when it is -1, so an unmatched text clears the selection.
        CType(Me, IValueList).SelectedItemIndex = index

        ' GetText is called only for an index inside the item range. Otherwise the result is
        ' Nothing.
        If index >= 0 AndAlso index < CType(Me, IValueList).ItemCount Then
            Return CType(Me, IValueList).GetText(index)
        End If

        Return Nothing
    End Function

#End Region 'SelectDropDownItemFromText

#Region "AutoEdit"

    ''' <summary>
    ''' Specifies whether autoedit behavior should be used within the control.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">AutoEdit property returns whether autoedit behavior is being used.</p>
    ''' </remarks>
    <LocalizedDescription("LD_UltraCombo_P_AutoEdit")> _
    <LocalizedCategory("LC_Behavior")> _
    Public Property AutoEdit() As Boolean
        Get
            Return Me._autoEdit
        End Get
        Set(ByVal Value As Boolean)
            If Me._autoEdit <> Value Then
                Me._autoEdit = Value
                Me.NotifyPropChange(PropertyIds.AutoEdit)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Determines whether the property is to be serialized.
    ''' This method is called by the Form designer to determine whether to  
    ''' persist the property. 
    ''' </summary>
    ''' <returns> true if the property is persisted, false if not.</returns>
    Protected Function ShouldSerializeAutoEdit() As Boolean
        ' autoedit defaults to true
        Return Not Me._autoEdit
    End Function

    ''' <summary>
    ''' Resets AutoEdit property to its default value.
    ''' </summary>
    Public Sub ResetAutoEdit()
        Me.AutoEdit = True
    End Sub

#End Region 'AutoEdit

#Region " EventManager "

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property EventManager() As ComboEventManager
        Get

            ' The manager is created on first read. Because Dispose clears it, a read after
            ' disposal creates a fresh manager.
            If Me._eventManager Is Nothing Then
                Me._eventManager = New ComboEventManager(Me)
            End If

            Return Me._eventManager
        End Get
    End Property

#End Region ' EventManager

#Region "Value"

    Friend Sub InternalDataSourceInitialized()

        ' Set the display text from the selectedValue if the display text has not
        ' been set.
        If Not Me.selectedValue Is Nothing Then
            ' Only an empty Text is filled, so text set before the data source was ready is
            ' kept.
            If Me.Text Is Nothing OrElse Me.Text.Length <= 0 Then
                CType(Me, IValueList).GetText(Me.selectedValue, Me.lastIndex)
                CType(Me, IValueList).SelectedItemIndex = Me.lastIndex

                ' Use the display text from the dropdown if possible
                Dim displayText As String = ""
                If Me.lastIndex >= 0 Then
                    displayText = CType(Me, IValueList).GetText(Me.lastIndex)
                End If

                ' A Text assignment here goes through the Text setter, which maps the text
                ' back to a value and raises ValueChanged.
                Me.Text = If(displayText IsNot Nothing, displayText, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Specifies the associated value.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">Value property returns or sets the associated value. When applying a new value, ValueChanged will be fired. Will set the ValueList.SelectedItemIndex appropriately when Value property is applied.</p>
    ''' </remarks>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False), DefaultValue(CType(Nothing, String)), Bindable(True)> _
    Public Property Value() As Object
        Get

            ' In design mode Value reads as Nothing.
            If Me.DesignMode Then
                Return Nothing
            End If

            Return Me.selectedValue

        End Get
        Set(ByVal Value As Object)

            ' Equal non-null values return here, so assigning the same value again does
            ' nothing. OnActiveRowChange sets dontCheckValueBeingOldValue to get past this
            ' check. That way picking a row whose value equals the current one still resyncs
            ' the index, the text and ValueChanged.
            If Not Me.dontCheckValueBeingOldValue AndAlso Not Value Is Nothing AndAlso Not Me.selectedValue Is Nothing AndAlso Value.Equals(Me.selectedValue) Then
                Return
            End If

            ' After the Equals check, the main case left out here is Nothing assigned over
            ' Nothing. That is ignored unless dontCheckValueBeingOldValue is set.
            If Me.dontCheckValueBeingOldValue OrElse Value IsNot Me.selectedValue Then

                ' prevent recursion when setting this property
                If Not Me.inValueSet Then
                    ' inValueSet marks the Value setter as the outer call. Text assignments
                    ' made below reach the Text setter, which sees the flag. It then neither
                    ' maps the text back to a value nor fires ValueChanged, so the event fires
                    ' once, from the end of this setter.
                    Me.inValueSet = True

                    Try
                        Me.selectedValue = Value

                        ' While Initializing, only selectedValue is stored: no text, no index
                        ' and no event. InternalDataSourceInitialized later derives the
                        ' display text from the stored value, but only if Text is still empty.
                        If Not Me.Initializing Then
                            If Me.selectedValue Is Nothing Then
                                Me.lastIndex = -1
                                Me.Text = String.Empty
                                CType(Me, IValueList).SelectedItemIndex = Me.lastIndex
                            Else
                                ' Set the selected index based on the value so that the dropdown's
                                ' selection gets updated with the corresponding row.
                                CType(Me, IValueList).GetText(Me.selectedValue, Me.lastIndex)

                                ' GetText fills lastIndex through its reference argument. The
                                ' code below treats a negative lastIndex as no matching row.
                                CType(Me, IValueList).SelectedItemIndex = Me.lastIndex

                                ' Use the display text from the dropdown if possible
                                Dim displayText As String = Nothing
                                If Me.lastIndex >= 0 Then
                                    displayText = CType(Me, IValueList).GetText(Me.lastIndex)
                                End If

                                ' A Nothing display text means the value matched no row. In
                                ' that case the text is cleared and the index is forced to -1,
                                ' so the list selection never points at a row whose value
                                ' differs from Value.
                                If Nothing IsNot displayText Then

                                    ' Reading Textbox is not passive. It creates the textbox
                                    ' when none exists, and frees it in DropDownList style or
                                    ' design mode.
                                    Dim inAutoEditMode As Boolean = False
                                    If Not Me.Textbox Is Nothing Then
                                        inAutoEditMode = Me.Textbox.InAutoEditMode
                                    End If

                                    ' Outside auto-edit mode, UpdateDisplayText also records
                                    ' lastIndex and repaints or selects the text.
                                    ' UpdateDisplayText returns without writing while the
                                    ' textbox is in auto-edit, so Text is assigned directly on
                                    ' that path.
                                    If Not inAutoEditMode AndAlso Not Me.Text.Equals(displayText) Then
                                        Me.UpdateDisplayText(displayText)
                                    ElseIf Not Me.Text.Equals(displayText) Then
                                        Me.Text = displayText
                                    End If
                                Else
                                    Me.Text = String.Empty

                                    ' The value is not in the dropdown, so set the selected index to -1
                                    ' to keep it consistent with the value.
                                    '
                                    Me.lastIndex = -1

                                    CType(Me, IValueList).SelectedItemIndex = Me.lastIndex
                                End If
                            End If

                            ' Invalidate the UIElement to reflect the new value.
                            '
                            Me.UIElement.Invalidate()

                            ' The Text setter sets dontFireValueChanged while it routes
                            ' through Value. It then fires ValueChanged itself, after
                            ' MyBase.Text holds the new text, so handlers see both the new
                            ' value and the new text.
                            If Not Me.dontFireValueChanged Then
                                Me.FireEvent(ComboEventIds.ValueChanged, New EventArgs)
                            End If
                        End If
                    Finally
                        ' reset the flag
                        Me.inValueSet = False
                    End Try
                End If
            End If

        End Set
    End Property

#End Region 'Value

#Region "Event Firing"

    Protected Friend Overrides Sub FireInitializeLayout(ByVal e As InitializeLayoutEventArgs)
        ' The base runs its own handling before the combo's InitializeLayout event fires.
        MyBase.FireInitializeLayout(e)
        Me.FireEvent(ComboEventIds.InitializeLayout, e)
    End Sub

    Protected Overridable Sub OnInitializeLayout(ByVal e As InitializeLayoutEventArgs)
        Dim handler As InitializeLayoutEventHandler = CType(Me.Events(UltraCombo.EVENT_INTIALIZELAYOUT), InitializeLayoutEventHandler)

        If handler IsNot Nothing Then
            handler(Me, e)
        End If
    End Sub

    Protected Overridable Sub OnAfterDropDown(ByVal e As EventArgs)
        Dim handler As EventHandler = CType(Me.Events(UltraCombo.EVENT_AFTERDROPDOWN), EventHandler)

        If handler IsNot Nothing Then
            handler(Me, e)
        End If
    End Sub

    Protected Overridable Sub OnAfterCloseUp(ByVal e As EventArgs)
        Dim handler As EventHandler = CType(Me.Events(UltraCombo.EVENT_AFTERCLOSEUP), EventHandler)

        If handler IsNot Nothing Then
            handler(Me, e)
        End If
    End Sub

    Protected Overridable Sub OnBeforeDropDown(ByVal e As System.ComponentModel.CancelEventArgs)
        Dim handler As System.ComponentModel.CancelEventHandler = CType(Me.Events(UltraCombo.EVENT_BEFOREDROPDOWN), System.ComponentModel.CancelEventHandler)

        If handler IsNot Nothing Then
            handler(Me, e)
        End If
    End Sub

    Protected Overrides Sub FireRowSelected(ByVal e As RowSelectedEventArgs)
        Dim handler As RowSelectedEventHandler = CType(Me.Events(UltraCombo.EVENT_ROWSELECTED), RowSelectedEventHandler)

        If handler IsNot Nothing Then
            Me.FireEvent(ComboEventIds.RowSelected, e)
        End If
    End Sub

    Protected Overridable Sub OnRowSelected(ByVal e As RowSelectedEventArgs)
        Dim handler As RowSelectedEventHandler = CType(Me.Events(UltraCombo.EVENT_ROWSELECTED), RowSelectedEventHandler)

        If handler IsNot Nothing Then
            handler(Me, e)
        End If
    End Sub

    Protected Friend Overrides Sub FireInitializeRow(ByVal e As InitializeRowEventArgs)
        Dim handler As InitializeRowEventHandler = CType(Me.Events(UltraCombo.EVENT_INTIALIZEROW), InitializeRowEventHandler)

        If handler IsNot Nothing Then
            Me.FireEvent(ComboEventIds.InitializeRow, e)
        End If
    End Sub

    Protected Friend Overrides Sub OnSelectingNextControl()
        ' The open list is closed before focus moves to the next control.
        If Me.IsDroppedDown Then
            Me.CloseUpList()
        End If
    End Sub

    Protected Overridable Sub OnInitializeRow(ByVal e As InitializeRowEventArgs)
        Dim handler As InitializeRowEventHandler = CType(Me.Events(UltraCombo.EVENT_INTIALIZEROW), InitializeRowEventHandler)

        If handler IsNot Nothing Then
            handler(Me, e)
        End If
    End Sub

#End Region 'Event Firing

#Region "Active Row"

    Protected Friend Overrides Function OnActiveRowChange(ByVal newActiveRow As UltraGridRow, ByVal scrollIntoView As Boolean) As Boolean
        ' A Nothing row clears the value and the text and returns False.
        If newActiveRow Is Nothing Then
            Me.Value = Nothing
            Me.UpdateDisplayText(String.Empty)
            Return False
        End If

        Me.currentActiveRow = newActiveRow
        Me.lastIndex = Me.currentActiveRow.Index

        ' The Value setter below makes the row active again from within; only this outer call
        ' raises RowSelected.
        Dim nested As Boolean = Me.dontCheckValueBeingOldValue

        ' This forces the Value setter past its same-value checks, so selecting a row always
        ' resyncs the text and index and raises ValueChanged.
        Me.dontCheckValueBeingOldValue = True

        Try
            Me.Value = CType(Me, IValueList).GetValue(Me.lastIndex)
        Finally
            Me.dontCheckValueBeingOldValue = False
        End Try

        If Not nested Then
            Me.FireRowSelected(New RowSelectedEventArgs(newActiveRow))
        End If

        Return True
    End Function

    Protected Friend Overrides Function OnActiveRowCleared(ByVal update As Boolean) As Boolean
        Me.currentActiveRow = Nothing
        Return True
    End Function

#End Region 'Active Row

#Region "ComboTextBox"

    Private Sub TextBox_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.OnClick(e)
    End Sub

    Private Sub TextBox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.OnDoubleClick(e)
    End Sub

    Private Sub MapPointFromText(ByRef point As Point)
        ' With no textbox, the point is left unchanged.
        If Me._textbox Is Nothing Then
            Return
        End If

        ' The point goes from textbox client coordinates to screen to combo client
        ' coordinates, so the combo's mouse handlers see their own coordinates.
        point = Me._textbox.PointToScreen(point)
        point = Me.PointToClient(point)
    End Sub

    Private Sub TextBox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim p As New Point(e.X, e.Y)

        Me.MapPointFromText(p)

        Dim mea As New MouseEventArgs(e.Button, e.Clicks, p.X, p.Y, e.Delta)

        Me.OnMouseDown(mea)
    End Sub

    Private Sub TextBox_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim p As New Point(e.X, e.Y)

        Me.MapPointFromText(p)

        Dim mea As New MouseEventArgs(e.Button, e.Clicks, p.X, p.Y, e.Delta)

        Me.OnMouseMove(mea)
    End Sub

    Private Sub TextBox_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim p As New Point(e.X, e.Y)

        Me.MapPointFromText(p)

        Dim mea As New MouseEventArgs(e.Button, e.Clicks, p.X, p.Y, e.Delta)

        Me.OnMouseUp(mea)
    End Sub

    Private Sub TextBox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' These textbox hover and focus handlers only dirty the element so it redraws.
        If Not Me.element Is Nothing Then
            Me.element.DirtyChildElements()
        End If
    End Sub

    Private Sub TextBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Me.element Is Nothing Then
            Me.element.DirtyChildElements()
        End If
    End Sub

    Private Sub TextBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Me.element Is Nothing Then
            Me.element.DirtyChildElements()
        End If
    End Sub

    Private Sub TextBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Me.element Is Nothing Then
            Me.element.DirtyChildElements()
        End If
    End Sub

    Private Sub TextBox_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.OnMouseHover(e)
    End Sub

    Private Sub TextBox_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim p As New Point(e.X, e.Y)

        Me.MapPointFromText(p)

        Dim mea As New MouseEventArgs(e.Button, e.Clicks, p.X, p.Y, e.Delta)

        MyBase.OnMouseWheel(mea)
    End Sub

#End Region 'ComboTextBox

#Region "IdealHeight"

    Friend ReadOnly Property TextHeight() As Integer
        Get

            Dim origState As AppearanceData = New AppearanceData

            Dim propFlags As AppearancePropFlags = AppearancePropFlags.FontData
            Me.ResolveAppearance(origState, propFlags)

            Dim useFont As Font = Me.Font
            Dim resolvedFont As Font = Nothing

            ' CreateFont returns Nothing when no font data was resolved, and the control font
            ' is used instead. A font created here is disposed after measuring.
            resolvedFont = origState.CreateFont(Me.Font)

            If Not resolvedFont Is Nothing Then
                useFont = resolvedFont
            End If

            Dim cHeight As Integer = useFont.Height

            If Not resolvedFont Is Nothing Then
                resolvedFont.Dispose()
            End If
            resolvedFont = Nothing

            Return cHeight
        End Get
    End Property


    Private ReadOnly Property IdealHeight() As Integer
        Get
            ' determine the ideal height by adding the textheight to the combo's padding
            ' and the top and bottom borders
            '
            Dim height As Integer = Me.TextHeight

            Dim borders As UIElementBorderWidths = Me.UIElement.GetBorderWidths(Me.UIElement.BorderStyle, Me.UIElement.BorderSides)

            Dim borderWidth As Integer

            Select Case Me.DisplayStyle

                Case EmbeddableElementDisplayStyle.Standard
                    borderWidth = 2
                    borders.Bottom = borderWidth
                    borders.Top = borderWidth

                Case EmbeddableElementDisplayStyle.Office2000, EmbeddableElementDisplayStyle.OfficeXP
                    borderWidth = 2
                    borders.Bottom = borderWidth
                    borders.Top = borderWidth
            End Select

            ' For example, a text height of 13, Padding height 1 and 2-pixel borders give 13 +
            ' 2 + 2 + 2 + 2 = 21.
            height += 2 * Me.Padding.Height + borders.Top + borders.Bottom + 2


            Return height
        End Get
    End Property

    Private Sub SetIdealHeight()
        ' The textbox is synchronized even when AutoSize is off. Only the height change
        ' depends on AutoSize.
        Me.SynchTextBoxProperties()
        If Me.AutoSize Then
            Me.Height = Me.IdealHeight
        End If
    End Sub

#Region " AutoSize "

    ''' <summary>
    ''' This property defines whether or not the control automatically sizes itself 
    ''' to fit the font size set.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">The AutoSize property returns or sets whether the UltraCombo adjusts its height to its font.</p>
    ''' </remarks>
    <LocalizedDescription("LD_UltraCombo_P_AutoSize"), _
    LocalizedCategory("LC_Behavior")> _
    Public Property AutoSize() As Boolean
        Get
            Return Me._autoSize
        End Get
        Set(ByVal Value As Boolean)
            If Value <> Me._autoSize Then
                Me._autoSize = Value
                ' Turning AutoSize off keeps the current height and does not restore an
                ' earlier one.
                If Me._autoSize Then
                    Me.SetIdealHeight()
                End If
                Me.NotifyPropChange(PropertyIds.AutoSize)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Determines whether the property is to be serialized.
    ''' This method is called by the Form designer to determine whether to  
    ''' persist the property. 
    ''' </summary>
    ''' <returns> true if the property is persisted, false if not.</returns>
    ''' <remarks>
    ''' <p class="body">Is used to persist the non-default setting of the property to the InitializeComponent method.</p>
    ''' </remarks>
    Protected Friend Function ShouldSerializeAutoSize() As Boolean
        ' Only False is serialized, since ResetAutoSize treats True as the default.
        Return Not Me._autoSize
    End Function

    ''' <summary>
    ''' Resets AutoSize property to its default value.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">Resets AutoSize property to its default value.</p>
    ''' </remarks>
    Public Function ResetAutoSize() As Boolean
        Me.AutoSize = True
        Return True
    End Function

#End Region 'AutoSize

#Region "Padding"

    ''' <summary>
    ''' Sets/returns the amount of space between the cell edge and cell text.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">The Padding property returns or sets the amount of space between the cell edge and cell text. Specifies the Width (left and right sides) and Height (top and bottom sides) of blank space to maintain between the edge of the cell and the text area.</p>
    ''' </remarks>
    <LocalizedDescription("LD_UltraCombo_P_Padding"), _
    LocalizedCategory("LC_Appearance")> _
    Public Property Padding() As Size
        Get
            Return Me._padding
        End Get

        Set(ByVal Value As Size)

            If Value <> Me._padding Then
                ' A negative width or height throws, and the stored padding is left unchanged.
                ' Assigning the current value never throws.
                If Value.Width < 0 OrElse Value.Height < 0 Then
                    Throw New ArgumentOutOfRangeException(Infragistics.Shared.SR.GetString("LER_Exception_326"), Value, Infragistics.Shared.SR.GetString("LER_Exception_327"))
                End If
                Me._padding = Value

                Me.SetIdealHeight()

                Me.NotifyPropChange(PropertyIds.Padding)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns whether the Padding amount differs from the default.
    ''' </summary>
    ''' <returns>True if the padding amount has been changed and the value differs from the default values.</returns>
    ''' <remarks>
    ''' <p class="body">ShouldSerializePadding is used to persist the non-default setting of the property to the InitializeComponent method.</p>
    ''' </remarks>
    Protected Function ShouldSerializePadding() As Boolean
        ' Serialized when either side differs from DEFAULT_PADDING.
        Return DEFAULT_PADDING <> Me._padding.Width OrElse Not (DEFAULT_PADDING = Me._padding.Height)
    End Function

    ''' <summary>
    ''' Resets the padding amount to the default value which is 1 pixels for the width (left and right sides) and 1 pixels for the height (top and bottom sides).
    ''' </summary>
    Public Sub ResetPadding()
        Me.Padding = New Size(UltraCombo.DEFAULT_PADDING, UltraCombo.DEFAULT_PADDING)
    End Sub

#End Region 'Padding

    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)

        MyBase.OnFontChanged(e)

        Me.SetIdealHeight()
        Me.UIElement.DirtyChildElements(False)
    End Sub

#End Region 'IdealHeight

#Region "DisplayStyle"

    <LocalizedCategory("LC_Appearance")> _
    <LocalizedDescription("LDR_UltraCombo_P_DisplayMode")> _
    Public Property DisplayStyle() As EmbeddableElementDisplayStyle
        Get
            Return Me._displayStyle
        End Get

        Set(ByVal value As EmbeddableElementDisplayStyle)

            If value <> Me._displayStyle Then
                Me._displayStyle = value

                ' SetIdealHeight runs before the dirty, so the layout uses the new height.
                If Not Me.UIElement Is Nothing Then
                    Me.SetIdealHeight()
                    Me.UIElement.DirtyChildElements()
                End If

                Me.NotifyPropChange(Infragistics.Win.UltraWinMaskedEdit.PropertyIds.DisplayStyle)
            End If

        End Set
    End Property

    ''' <summary>
    ''' Returns whether the DisplayStyle property should be serialized by the designer.
    ''' </summary>
    ''' <returns>true if the value of DisplayStyle is not the default.</returns>
    Protected Function ShouldSerializeDisplayStyle() As Boolean
        ' If the DisplayStyle is the default, then don't serialize
        '
        Return Not (EmbeddableElementDisplayStyle.Default = Me._displayStyle)
    End Function

    ''' <summary>
    ''' Resets the DisplayStyle property to its default value.
    ''' </summary>
    Public Sub ResetDisplayStyle()
        Me.DisplayStyle = EmbeddableElementDisplayStyle.Default
    End Sub

#End Region ' DisplayStyle

End Class 'UltraCombo

#End Region 'UltraCombo Class
