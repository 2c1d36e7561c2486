' Stand-in for Infragistics.Win.UltraWinTabControl: a tab control in wizard style (no tab strip;
' only the selected tab's page is shown, filling the control).
Namespace Infragistics.Win.UltraWinTabControl

    ' The only style the wizard uses.
    Public Enum UltraTabControlStyle
        Wizard
    End Enum

    ''' <summary>
    ''' In this stub the event arguments carry no data, unlike the Infragistics class, which also
    ''' reports the tab that became selected.
    ''' </summary>
    Public Class SelectedTabChangedEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub SelectedTabChangedEventHandler(sender As Object, e As SelectedTabChangedEventArgs)

    ' The page of controls shown while its tab is selected.
    Public Class UltraTabPageControl
        Inherits Panel
    End Class

    ' Its controls are shown on whichever tab page is selected.
    Public Class UltraTabSharedControlsPage
        Inherits Panel
    End Class

    Public Class UltraTab
        Friend Owner As UltraTabsCollection

        Public Property Key As String = String.Empty
        Public Property TabPage As UltraTabPageControl

        ' Position in the owning control's Tabs; -1 when not in one.
        Public ReadOnly Property Index As Integer
            Get
                Return If(Owner Is Nothing, -1, Owner.IndexOf(Me))
            End Get
        End Property
    End Class

    Public Class UltraTabsCollection
        Private ReadOnly _control As UltraTabControl
        Private ReadOnly _tabs As New List(Of UltraTab)

        Friend Sub New(control As UltraTabControl)
            _control = control
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _tabs.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As UltraTab
            Get
                Return _tabs(index)
            End Get
        End Property

        Friend Function IndexOf(tab As UltraTab) As Integer
            Return _tabs.IndexOf(tab)
        End Function

        Public Sub AddRange(tabs As UltraTab())
            For Each tab As UltraTab In tabs
                tab.Owner = Me
                _tabs.Add(tab)
            Next
            _control.OnTabsAdded()
        End Sub
    End Class

    Public Class UltraTabControl
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly _tabs As UltraTabsCollection
        Private _selectedTab As UltraTab
        Private _sharedPage As UltraTabSharedControlsPage
        Private ReadOnly _sharedControls As New List(Of Control)
        Private _initializing As Boolean

        Public Event SelectedTabChanged As SelectedTabChangedEventHandler

        Public Sub New()
            _tabs = New UltraTabsCollection(Me)
        End Sub

        Public ReadOnly Property Tabs As UltraTabsCollection
            Get
                Return _tabs
            End Get
        End Property

        ''' <summary>
        ''' Style is stored but never read in this stub, so every value lays out as a wizard with no
        ''' tab strip, whereas the Infragistics control draws a tab strip for its other styles.
        ''' </summary>
        Public Property Style As UltraTabControlStyle

        Public Property SharedControlsPage As UltraTabSharedControlsPage
            Get
                Return _sharedPage
            End Get
            Set(value As UltraTabSharedControlsPage)
                _sharedPage = value
                Me.ShowSelectedPage()
            End Set
        End Property

        Public Property SelectedTab As UltraTab
            Get
                Return _selectedTab
            End Get
            Set(value As UltraTab)
                If value Is _selectedTab Then Return
                If value IsNot Nothing AndAlso value.Owner IsNot _tabs Then Throw New ArgumentException("The tab is not in this control's Tabs.")
                _selectedTab = value
                Me.ShowSelectedPage()
                RaiseEvent SelectedTabChanged(Me, New SelectedTabChangedEventArgs())
            End Set
        End Property

        ' The first tab added becomes the selected one.
        Friend Sub OnTabsAdded()
            If _selectedTab Is Nothing AndAlso _tabs.Count > 0 Then Me.SelectedTab = _tabs(0) Else Me.ShowSelectedPage()
        End Sub

        ' Shows the selected tab's page over the whole control, hides every other page and moves
        ' the shared controls onto the shown page.
        Private Sub ShowSelectedPage()
            If _initializing Then Return
            Dim page As UltraTabPageControl = If(_selectedTab Is Nothing, Nothing, _selectedTab.TabPage)
            If _sharedPage IsNot Nothing Then
                For Each c As Control In _sharedPage.Controls
                    If Not _sharedControls.Contains(c) Then _sharedControls.Add(c)
                Next
                _sharedPage.Visible = False
            End If
            For Each c As Control In Me.Controls
                If TypeOf c Is UltraTabPageControl Then c.Visible = c Is page
            Next
            If page IsNot Nothing Then
                If page.Parent IsNot Me Then Me.Controls.Add(page)
                page.Bounds = Me.DisplayRectangle
                For Each c As Control In _sharedControls
                    page.Controls.Add(c)
                    c.BringToFront()
                Next
            End If
        End Sub

        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            Me.ShowSelectedPage()
        End Sub

        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            If _selectedTab IsNot Nothing AndAlso _selectedTab.TabPage IsNot Nothing Then _selectedTab.TabPage.Bounds = Me.DisplayRectangle
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            _initializing = False
            Me.ShowSelectedPage()
        End Sub
    End Class

End Namespace
