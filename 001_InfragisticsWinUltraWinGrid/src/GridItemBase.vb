Imports Infragistics.Shared
Imports Infragistics.Win

''' <summary>
''' Base class of the grid's selectable items (headers, rows and cells).
''' </summary>
Public MustInherit Class GridItemBase
    Inherits SubObjectBase
    Implements ISelectableItem

    ''' <summary>
    ''' Backing flag for Selected. InternalSelect is the only code here that writes it, so a change
    ''' through that path also raises the Selected property notification.
    ''' </summary>
    Friend selectedValue As Boolean = False

    Friend Sub New()
    End Sub

    ''' <summary>
    ''' The base item has no band. ItemLayout therefore yields Nothing, and GetUIElement() and every
    ''' InvalidateItem overload do nothing until a derived item overrides this.
    ''' </summary>
    Public Overridable ReadOnly Property Band() As UltraGridBand
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' AllowEdit by default, so IsDisabled stays False for any item that does not override this.
    ''' </summary>
    Friend Overridable ReadOnly Property ActivationResolved() As Activation
        Get
            Return Activation.AllowEdit
        End Get
    End Property

    ''' <summary>
    ''' True only when the resolved activation is exactly Disabled. GroupHeader.Draggable and the
    ''' group columns' first and last selectable lookups depend on this.
    ''' </summary>
    Friend Overridable ReadOnly Property IsDisabled() As Boolean
        Get
            Return Me.ActivationResolved = Activation.Disabled
        End Get
    End Property

    Public Overridable ReadOnly Property IsTabStop() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Friend Overridable ReadOnly Property Draggable() As Boolean
        Get
            Return False
        End Get
    End Property

    Friend Overridable ReadOnly Property PivotOnRowScrollRegion() As Boolean
        Get
            Return False
        End Get
    End Property

    Friend Overridable ReadOnly Property PivotOnColScrollRegion() As Boolean
        Get
            Return False
        End Get
    End Property

    Friend Overridable ReadOnly Property SelectChangeType() As SelectChange
        Get
            Return SelectChange.Row
        End Get
    End Property

    Friend Overridable ReadOnly Property SelectionStrategyDefault() As ISelectionStrategy
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable Property Selected() As Boolean
        Get
            Return Me.selectedValue
        End Get
        Set(ByVal value As Boolean)
            Me.InternalSelect(value)
        End Set
    End Property

    ''' <summary>
    ''' Compares before writing, so setting the same value twice raises no second Selected
    ''' notification.
    ''' </summary>
    Friend Overridable Sub InternalSelect(ByVal value As Boolean)
        If Me.selectedValue <> value Then
            Me.selectedValue = value
            Me.NotifyPropChange(PropertyIds.Selected, Nothing)
        End If
    End Sub

    Friend Overridable Function GetRow() As UltraGridRow
        Return Nothing
    End Function

    Friend Overridable Function GetColumn() As UltraGridColumn
        Return Nothing
    End Function

    Friend Overridable Sub AddToCollection(ByVal selection As Selected)
    End Sub

    Friend Overridable Sub RemoveFromCollection(ByVal selection As Selected)
    End Sub

    Friend Overridable Sub SetInitialSelection(ByVal currentSelection As Selected, ByVal initialSelection As Selected)
    End Sub

    ''' <summary>
    ''' The base ignores clearExistingSelection and initialSelection and always starts from a fresh
    ''' Selected. It adds only this item, through AddToCollection, which does nothing at this level,
    ''' so the base result is empty unless a derived item overrides one of them.
    ''' </summary>
    Friend Overridable Sub CalcSelectionRange(ByRef newSelection As Selected, ByVal clearExistingSelection As Boolean, ByVal [select] As Boolean, ByVal initialSelection As Selected)
        newSelection = New Selected()
        If [select] Then Me.AddToCollection(newSelection)
    End Sub

    ''' <summary>
    ''' The base has no element, so each invalidation below stops at its Nothing check unless a
    ''' derived item overrides this.
    ''' </summary>
    Public Overridable Overloads Function GetUIElement(ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion, ByVal verifyElements As Boolean) As UIElement
        Return Nothing
    End Function

    ' The element of the item in the active scroll regions.
    Public Overloads Function GetUIElement() As UIElement
        Dim layout As UltraGridLayout = Me.ItemLayout
        If layout Is Nothing OrElse layout.Grid Is Nothing Then Return Nothing
        ' Asks for the element with verifyElements True, while the InvalidateItem overloads pass
        ' False.
        Return Me.GetUIElement(layout.Grid.ActiveRowScrollRegion, layout.Grid.ActiveColScrollRegion, True)
    End Function

    Private ReadOnly Property ItemLayout() As UltraGridLayout
        Get
            Dim itemBand As UltraGridBand = Me.Band
            If itemBand Is Nothing Then Return Nothing
            Return itemBand.Layout
        End Get
    End Property

    Public Sub InvalidateItem()
        Dim layout As UltraGridLayout = Me.ItemLayout
        If layout Is Nothing OrElse layout.Grid Is Nothing Then Return
        ' Active regions only, and without re-positioning child elements.
        Me.InvalidateItem(layout.Grid.ActiveRowScrollRegion, layout.Grid.ActiveColScrollRegion, False)
    End Sub

    Public Sub InvalidateItem(ByVal rsr As RowScrollRegion)
        Dim layout As UltraGridLayout = Me.ItemLayout
        ' Unlike the other overloads, this checks only the layout and not the grid. It walks every
        ' column region of the layout for the one given row region.
        If layout Is Nothing Then Return
        Dim csrs As ColScrollRegionsCollection = layout.ColScrollRegions
        For i As Integer = 0 To csrs.Count - 1
            Me.InvalidateItem(rsr, csrs(i), False)
        Next
    End Sub

    ' Invalidates the item's element in the given regions; dirtyChildren also makes the
    ' element re-position its children.
    Public Sub InvalidateItem(ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion, ByVal dirtyChildren As Boolean)
        ' Either region may be missing, and then there is nothing to invalidate.
        If rsr Is Nothing OrElse csr Is Nothing Then Return
        Dim element As UIElement = Me.GetUIElement(rsr, csr, False)
        If element Is Nothing Then Return
        ' Children are dirtied before the invalidate so that the repaint also re-positions them.
        If dirtyChildren Then element.DirtyChildElements()
        element.Invalidate()
    End Sub

    Public Sub InvalidateItemAllRegions()
        Me.InvalidateItemAllRegions(False)
    End Sub

    Public Sub InvalidateItemAllRegions(ByVal dirtyChildren As Boolean)
        Dim layout As UltraGridLayout = Me.ItemLayout
        If layout Is Nothing OrElse layout.Grid Is Nothing Then Return
        Dim rsrs As RowScrollRegionsCollection = layout.RowScrollRegions
        Dim csrs As ColScrollRegionsCollection = layout.ColScrollRegions
        ' Visits every row region and column region pair. For example, 2 row regions and 3 column
        ' regions give 6 InvalidateItem calls.
        For i As Integer = 0 To rsrs.Count - 1
            For j As Integer = 0 To csrs.Count - 1
                Me.InvalidateItem(rsrs(i), csrs(j), dirtyChildren)
            Next
        Next
    End Sub

End Class

''' <summary>
''' Base class of the items that can be activated (rows and cells).
''' </summary>
Public MustInherit Class ActivateableGridItemBase
    Inherits GridItemBase

    Friend Sub New()
    End Sub

    ''' <summary>
    ''' The base is never activated and ignores the setter. Activation exists only in derived items.
    ''' </summary>
    Public Overridable Property Activated() As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' These shorter overloads fill each missing flag with False and end in the four-argument form.
    ''' </summary>
    Friend Overridable Function SetFocusAndActivate() As Boolean
        Return Me.SetFocusAndActivate(False, False, False)
    End Function

    Friend Overridable Function SetFocusAndActivate(ByVal byMouse As Boolean) As Boolean
        Return Me.SetFocusAndActivate(byMouse, False, False)
    End Function

    Friend Overridable Function SetFocusAndActivate(ByVal byMouse As Boolean, ByVal enterEditMode As Boolean) As Boolean
        Return Me.SetFocusAndActivate(byMouse, enterEditMode, False)
    End Function

    ' Activates the item; False when it could not be activated.
    Friend Overridable Function SetFocusAndActivate(ByVal byMouse As Boolean, ByVal enterEditMode As Boolean, ByVal byTabKey As Boolean) As Boolean
        ' Reads Activated back after setting it, so the result reports whether the activation
        ' took. With the base Activated, this is always False.
        Me.Activated = True
        Return Me.Activated
    End Function

End Class
