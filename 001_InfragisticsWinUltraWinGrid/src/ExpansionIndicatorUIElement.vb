Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports System.Security.Permissions


Imports Infragistics.Win

''' <summary>
''' UIElement for the expansion indicator of a row.
''' </summary>
Public Class ExpansionIndicatorUIElement
    Inherits Infragistics.Win.ExpansionIndicatorUIElement

    ''' <summary>
    ''' Initializes a new <see cref="ExpansionIndicatorUIElement"/>
    ''' </summary>
    ''' <param name="parent">The parent <see cref="UIElement"/></param>
    Public Sub New(ByVal parent As UIElement)
        MyBase.New(parent)
    End Sub

    ''' <summary>
    ''' Indicates if the element represents an open item
    ''' </summary>
    Public Overrides ReadOnly Property IsOpen() As Boolean
        Get
            ' The row is looked up through the parent's context on every read, so this always
            ' reflects the current displayed expansion state.
            Return Me.Row.ShowAsExpanded
        End Get
    End Property

    ''' <summary>
    ''' Expands or collapses the row
    ''' </summary>
    Protected Overrides Sub Toggle()
        Dim gridRow As UltraGridRow = Me.Row
        ' Clicks do nothing when the element is disabled or the band does not allow expansion.
        If Me.Enabled AndAlso gridRow.Band.Expandable Then
            If gridRow.Layout.ActiveCell IsNot Nothing Then
                ' Editing of the active cell is ended before the expansion state changes.
                gridRow.Layout.ActiveCell.ExitEditMode()
            End If

            ' The new state is the opposite of what is displayed. Example: a row shown
            ' expanded gets Expanded = False.
            gridRow.Expanded = Not gridRow.ShowAsExpanded
        End If
    End Sub

    ''' <summary>
    ''' Indicates if the row is expandable
    ''' </summary>
    Protected Overrides ReadOnly Property CanExpand() As Boolean
        Get
            Return Me.Row.Band.Expandable
        End Get
    End Property

    ''' <summary>
    ''' Providers access for custom appearance settings
    ''' </summary>
    ''' <param name="appearance">The appearance object - passed by reference</param>
    ''' <param name="requestedProps">Structure containing Boolean flags to indicate which properties to resolve</param>
    Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
        ' Rows in a band that cannot expand get greyed control colors. These colors are
        ' written only when requestedProps asks for them.
        If Me.Row.Band.Expandable Then
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then appearance.BackColor = System.Drawing.SystemColors.Window
            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 Then appearance.ForeColor = System.Drawing.SystemColors.WindowText
        Else
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then appearance.BackColor = System.Drawing.SystemColors.Control
            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 Then appearance.ForeColor = System.Drawing.SystemColors.ControlDark
        End If
        requestedProps = requestedProps And Not (AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor)

        If (requestedProps And AppearancePropFlags.BorderColor) <> 0 Then
            Select Case Me.Row.Layout.RowConnectorStyle
                ' Inset and Raised connectors draw with ControlDark. Every other style uses the
                ' layout's RowConnectorColor.
                Case RowConnectorStyle.Inset, RowConnectorStyle.Raised
                    appearance.BorderColor = SystemColors.ControlDark
                Case Else
                    appearance.BorderColor = Me.Row.Layout.RowConnectorColor
            End Select
            requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
        End If
    End Sub

    ''' <summary>
    ''' The <see cref="UltraGridRow"/> associated with this element or an ancestor of it.
    ''' </summary>
    Public ReadOnly Property Row() As UltraGridRow
        Get
            ' The members above dereference this without a check, so the element must sit
            ' under an element that supplies an UltraGridRow context.
            Return DirectCast(MyBase.Parent.GetContext(GetType(UltraGridRow)), UltraGridRow)
        End Get
    End Property
End Class
