Option Strict On
Option Explicit On

Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports Infragistics.Win
Imports Infragistics.Shared
Imports System.Data
Imports System.Drawing.Printing

#Region "CellDataErrorEventArgs Class"

''' <summary>
''' <see cref="EventArgs"/> class passed to the <see cref="UltraGrid.CellDataError"/> Event of the UltraWinGrid.
''' </summary>
Public Class CellDataErrorEventArgs
    Inherits System.EventArgs

#Region "Constructor"

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Friend Sub New(ByVal forceExit As Boolean)
        ' StayInEditMode starts as the opposite of forceExit. Example: forceExit True gives
        ' StayInEditMode False, RaiseErrorEvent True and RestoreOriginalValue False. forceExit
        ' False gives StayInEditMode True.
        Me._forceExit = forceExit
        Me._stayInEditMode = Not forceExit
        Me._raiseErrorEvent = True
        Me._restoreOriginalValue = False
    End Sub

#End Region ' Constructor

#Region "Data"

    Private _forceExit As Boolean
    Private _stayInEditMode As Boolean
    Private _raiseErrorEvent As Boolean
    Private _restoreOriginalValue As Boolean

#End Region ' Data

#Region "Properties"

    ''' <summary>
    ''' Returns a boolean flag to indicate if the cell edit was coerced to exit edit mode
    ''' </summary>
    ''' <remarks>
    ''' <para class="note"><b>Note:</b> The Coerced-Exit occurs as a result of hitting Enter key or Tab key or after grid loses focus and the cell is left in invalid state and is forced to exit edit mode</para>
    ''' </remarks>
    Public ReadOnly Property ForceExit() As Boolean
        Get
            Return Me._forceExit
        End Get
    End Property

    ''' <remarks>
    ''' <p class="note"><b>Note:</b> All cancellable enter edit events are expected to honor this property. If this property is set to true, the ActiveCell will remain in edit mode even on a coerced exit.  However, this will not override <see cref="BeforeEnterEditModeEventArgs.Cancel">BeforeEnterEditModeEventArgs.Cancel</see> property. </p>
    ''' </remarks>
    Public Property StayInEditMode() As Boolean
        Get
            Return Me._stayInEditMode
        End Get
        Set(ByVal value As Boolean)
            ' Handlers may override the default chosen from forceExit in the constructor.
            Me._stayInEditMode = value
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether the error event should be raised 
    ''' </summary>
    Public Property RaiseErrorEvent() As Boolean
        Get
            Return Me._raiseErrorEvent
        End Get
        Set(ByVal Value As Boolean)
            ' True by default, so the Error event follows unless a handler clears this.
            Me._raiseErrorEvent = Value
        End Set
    End Property

    ''' <summary>
    ''' Flag property that can be set by the developer to allow outside code to force the control to reset the value of the cell if this event is raised to the original value provided by the Cell.Value property.  Otherwise, the existing value stays as is.
    ''' </summary>
    ''' <remarks>
    ''' <p class="note">This property does not apply (the original value cannot be restored) once the cell is completely exits edit mode. In that case, the BindingManager's CancelCurrentValue method can be called either in the error event or after the grid exits edit mode.</p>
    ''' </remarks>
    Public Property RestoreOriginalValue() As Boolean
        Get
            Return Me._restoreOriginalValue
        End Get
        Set(ByVal Value As Boolean)
            ' False by default, so the edited value stays unless a handler sets this.
            Me._restoreOriginalValue = Value

        End Set
    End Property

#End Region ' Properties

End Class

#End Region ' CellDataErrorEventArgs Class

#Region "CancelableAutoSizeEditEventArgs"

''' <summary>
''' <see cref="EventArgs"/> class example passed to the <see cref="UltraGrid.BeforeAutoSizeEdit"/> Event of the UltraWinGrid.
''' </summary>
Public Class CancelableAutoSizeEditEventArgs
    Inherits CancelEventArgs

    ''' <summary>
    ''' Constructor for the <see cref="CancelableAutoSizeEditEventArgs"/> class.
    ''' </summary>
    Public Sub New(ByVal autoSizeEdit As DefaultableBoolean)

        ' Only AutoSizeEdit is set here. The start and maximum sizes stay 0 until assigned.
        Me._autoSizeEdit = autoSizeEdit
    End Sub

    ''' <summary>
    ''' Gets or sets whether the cell editor is auto-sized for multi-line editing
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(EditorBrowsableState.Never), Obsolete("EditControl property is obsolete. Set the Cancel property to true to prevent the cell from performing AutoSizeEdit.")> _
    Public ReadOnly Property AutoSizeEdit() As DefaultableBoolean
        Get
            Return Me._autoSizeEdit
        End Get
    End Property
    Private _autoSizeEdit As DefaultableBoolean
    ''' <summary>
    ''' The size setters below do no range checks, so 0 or negative values are stored as given.
    ''' </summary>
    Private _startHeight As Integer = 0
    Private _maxHeight As Integer = 0
    Private _startWidth As Integer = 0
    Private _maxWidth As Integer = 0

    ''' <summary>
    ''' Gets the initial height of the cell editor.
    ''' </summary>
    Public Property StartHeight() As Integer
        Get
            Return Me._startHeight
        End Get
        Set(ByVal value As Integer)
            Me._startHeight = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the initial width of the cell editor.
    ''' </summary>
    Public Property StartWidth() As Integer
        Get
            Return Me._startWidth
        End Get
        Set(ByVal value As Integer)
            Me._startWidth = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the maximum height that the cell editor will be resized to.
    ''' </summary>
    Public Property MaxHeight() As Integer
        Get
            Return Me._maxHeight
        End Get
        Set(ByVal value As Integer)
            Me._maxHeight = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the maximum width that the cell editor will be resized to.
    ''' </summary>
    Public Property MaxWidth() As Integer
        Get
            Return Me._maxWidth
        End Get
        Set(ByVal value As Integer)
            Me._maxWidth = value
        End Set
    End Property

End Class
#End Region  ' CancelableAutoSizeEditEventArgs

#Region "CancelableLogicalPrintPageEventArgs"

''' <summary>
''' The <see cref="EventArgs"/> class passed to events that can be used to specify the information that the <see cref="UltraGridPrintDocument"/> will need to properly render a logical page of printed output. Objects of this type are passed to <see cref="PrintDocument.PrintPage"/> event handlers.
''' </summary>
''' <remarks>
''' <p class="note">This class is similar in behavior to the .Net Framework's <seealso cref="System.Drawing.Printing.PrintController"/> class.
''' The <b>UltraGridPrintDocument</b> calls the <b>PrintXXX</b> events 
''' for each single page of a logical page of Print Preview. 
''' In case the <see cref="LogicalPageLayoutInfo.PrintLayout" /> 
''' property is set to AutoLayoutHorizontal|Vertical, breaks occur every 'n' rows, where 'n' is the row count times number of pages that 
''' are printed across the logical page. Improper cancellation of these events can cause the grid to print non-uniform data.</p>
''' <seealso cref="System.Drawing.Printing.PrintController"/>
''' <seealso cref="System.Drawing.Printing.PrintDocument"/>
''' <seealso cref="System.Drawing.Printing.PrintEventArgs"/>
'''  <seealso cref="PrintDocument"/>
''' </remarks>
Public Class CancelableLogicalPrintPageEventArgs
    Inherits CancelEventArgs


#Region "Constructor"
    ''' <summary>
    ''' Internal-use constructor
    ''' </summary>
    Public Sub New(ByVal printDocument As System.Drawing.Printing.PrintDocument, ByVal logicalPageLayoutInfo As LogicalPageLayoutInfo, ByVal logicalPageNumber As Integer)
        ' logicalPageLayoutInfo must be non-null. Its flag is set below, after the fields are
        ' assigned, so a Nothing argument throws only at that point.
        Me._logicalPageLayoutInfo = logicalPageLayoutInfo
        Me._logicalPageNumber = logicalPageNumber

        ' The printer and page properties below read live through this document rather than a
        ' snapshot. They reflect settings at the moment they are read.
        Me.printDocument = printDocument

        ' This marks the shared layout object as being inside the print page event.
        ' CancelablePrintEventArgs clears the same flag, so the last of the two constructed
        ' decides its value.
        Me._logicalPageLayoutInfo.InInitializePrintPageEvent = True
    End Sub

#End Region ' Constructor

#Region "Instance variables"

    Private _logicalPageNumber As Integer
    Private _logicalPageLayoutInfo As LogicalPageLayoutInfo
#End Region  'Instance variables

    Private printDocument As PrintDocument

#Region "Public Methods and Properties"

    ''' <summary>
    ''' This property indicates whether to collate the logical page when printing multiple copies.
    ''' </summary>
    ''' <remarks>
    ''' <p>This property may be useful when only the constructor has been called. It is recommended that you not set this property specifically; instead, the value of this property gets set as a result of invoking the PrintPage delegate.</p>
    ''' </remarks>
    Public ReadOnly Property Collate() As Boolean
        Get
            ' Collate, Copies, PrintRange, SupportsColor and PrinterName come from
            ' PrinterSettings. Margins, orientation and paper size come from
            ' DefaultPageSettings, so changes made for a single page are not reflected.
            Return Me.printDocument.PrinterSettings.Collate
        End Get
    End Property

    ''' <summary>
    ''' This property indicates the number of copies to print.
    ''' </summary>
    ''' <remarks>
    ''' <p>This property may be useful when only the constructor has been called.</p>
    ''' </remarks>
    Public ReadOnly Property Copies() As Short
        Get
            Return Me.printDocument.PrinterSettings.Copies
        End Get
    End Property


    ''' <summary>
    ''' Specifies the name to use when displaying messages about the page.
    ''' </summary>
    Public ReadOnly Property DocumentName() As String
        Get
            Return Me.printDocument.DocumentName
        End Get
    End Property

    ''' <summary>
    ''' Property to get the top margin in hundredths of an inch.
    ''' </summary>
    Public ReadOnly Property MarginTop() As Integer
        Get
            ' Margins are in hundredths of an inch. Example: 100 is one inch.
            Return Me.printDocument.DefaultPageSettings.Margins.Top
        End Get
    End Property

    ''' <summary>
    ''' Property to get the bottom margin in hundredths of an inch.
    ''' </summary>
    Public ReadOnly Property MarginBottom() As Integer
        Get
            Return Me.printDocument.DefaultPageSettings.Margins.Bottom
        End Get
    End Property

    ''' <summary>
    ''' Property to get the left margin in hundredths of an inch.
    ''' </summary>
    Public ReadOnly Property MarginLeft() As Integer
        Get
            Return Me.printDocument.DefaultPageSettings.Margins.Left
        End Get
    End Property

    ''' <summary>
    ''' Property to get the right margin in hundredths of an inch.
    ''' </summary>
    Public ReadOnly Property MarginRight() As Integer
        Get
            Return Me.printDocument.DefaultPageSettings.Margins.Right
        End Get
    End Property


    ''' <summary>
    ''' Property to get whether the page is printed in landscape orientation.
    ''' </summary>
    Public ReadOnly Property Landscape() As Boolean
        Get
            Return Me.printDocument.DefaultPageSettings.Landscape
        End Get
    End Property

    ''' <summary>
    ''' This property indicates which pages are to be printed.
    ''' </summary>
    ''' <remarks>
    ''' <p>This property may be useful when only the constructor has been called.</p>
    ''' </remarks>
    Public ReadOnly Property PrintRange() As System.Drawing.Printing.PrintRange
        Get
            Return Me.printDocument.PrinterSettings.PrintRange
        End Get
    End Property

    ''' <summary>
    ''' Property to Get the width of the Paper 
    ''' </summary>
    Public ReadOnly Property PaperWidth() As Integer
        Get
            ' PaperSize is in hundredths of an inch, for example 850 by 1100 for letter paper.
            ' Width and Height are not swapped when Landscape is True.
            Return Me.printDocument.DefaultPageSettings.PaperSize.Width
        End Get
    End Property

    ''' <summary>
    ''' Property to Get the height of the Paper 
    ''' </summary>
    Public ReadOnly Property PaperHeight() As Integer
        Get
            Return Me.printDocument.DefaultPageSettings.PaperSize.Height
        End Get
    End Property


    ''' <summary>
    ''' Indicates whether the printer prints color.
    ''' </summary>
    Public ReadOnly Property PrintColors() As Boolean
        Get
            ' SupportsColor reports what the printer can do, not whether this job prints in
            ' color.
            Return Me.printDocument.PrinterSettings.SupportsColor
        End Get
    End Property

    ''' <summary>
    ''' The name of the printer
    ''' </summary>
    Public ReadOnly Property PrinterName() As String
        Get
            Return Me.printDocument.PrinterSettings.PrinterName
        End Get
    End Property


#End Region

#Region "Logical Page Members"

    ''' <summary>
    ''' This returns the instance passed to the constructor, so changes made through it are seen
    ''' by every holder of that object.
    ''' </summary>
    Public ReadOnly Property LogicalPageLayoutInfo() As LogicalPageLayoutInfo
        Get
            Return Me._logicalPageLayoutInfo

        End Get

    End Property

    ''' <summary>
    ''' The page number is returned as the caller supplied it, with no range check.
    ''' </summary>
    Public ReadOnly Property LogicalPageNumber() As Integer
        Get
            Return Me._logicalPageNumber
        End Get
    End Property

#End Region ' Logical Page Members

End Class

#End Region  ' CancelableLogicalPrintPageEventArgs

#Region "CancelablePrintEventArgs"

''' <summary>
''' <see cref="EventArgs"/> class passed to the <see cref="UltraGridPrintDocument.PrintPage"/>  Event of the UltraWinGridPrintDocument.
''' </summary>
Public Class CancelablePrintEventArgs
    Inherits CancelEventArgs

    ''' <summary>
    ''' Internal-use constructor
    ''' </summary>
    Public Sub New(ByVal printDocument As System.Drawing.Printing.PrintDocument, ByVal logicalPageLayoutInfo As LogicalPageLayoutInfo)
        Me._printDocument = printDocument
        Me.logicalPageLayoutInfo = logicalPageLayoutInfo
        ' Clears the flag that CancelableLogicalPrintPageEventArgs sets on the same object.
        ' logicalPageLayoutInfo must be non-null.
        Me.logicalPageLayoutInfo.InInitializePrintPageEvent = False
    End Sub

#Region "DefaultLogicalPageLayoutInfo"

    ''' <summary>
    ''' Returns a <see cref="LogicalPageLayoutInfo"/> instance that has the 
    ''' default values set. This instance is to be used when calling various
    ''' methods that set various print related properties.
    ''' </summary>
    Public ReadOnly Property DefaultLogicalPageLayoutInfo() As LogicalPageLayoutInfo
        Get
            ' Despite the name, this is the instance passed to the constructor, not a freshly
            ' defaulted one.
            Return Me.logicalPageLayoutInfo
        End Get
    End Property

#End Region ' DefaultLogicalPageLayoutInfo

#Region "PrintDocument"

    Private _printDocument As System.Drawing.Printing.PrintDocument

    ''' <summary>
    ''' Returns the <see cref="UltraGridPrintDocument"/> instance used to print.
    ''' </summary>
    ''' <remarks>
    ''' <p class="note"><b>Note:</b>This methods returns the UltraGridPrintDocument object so that
    ''' it can be passed to PrintPreviewDialog.Document property for displaying
    ''' the Print preview dialog.</p>
    ''' </remarks>
    Public ReadOnly Property PrintDocument() As System.Drawing.Printing.PrintDocument
        Get
            Return Me._printDocument
        End Get
    End Property

#End Region ' PrintDocument

    Private logicalPageLayoutInfo As LogicalPageLayoutInfo

End Class

#End Region  ' CancelablePrintEventArgs

#Region "CancelablePrintPreviewEventArgs"

''' <summary>
''' <see cref="EventArgs"/> class passed to the <see cref="UltraGridPrintDocument.PrintPreview"/>  Event of the UltraWinGridPrintDocument.
''' </summary>
Public Class CancelablePrintPreviewEventArgs
    Inherits CancelablePrintEventArgs

#Region "Constructor and CannedPrintPreview"

    ''' <summary>
    ''' Constructor for a new <see cref="CancelablePrintPreviewEventArgs"/> class.
    ''' </summary>
    Public Sub New(ByVal printDocument As System.Drawing.Printing.PrintDocument, ByVal logicalPageLayoutInfo As LogicalPageLayoutInfo, ByVal printPreviewSettings As PrintPreviewSettings)
        ' The base constructor runs first, so the layout flag is already cleared before the
        ' preview settings are stored.
        MyBase.New(printDocument, logicalPageLayoutInfo)
        Me._printPreviewSettings = printPreviewSettings
    End Sub

#End Region ' Constructor and CannedPrintPreview

#Region "PrintPreviewSettings"

    Private _printPreviewSettings As PrintPreviewSettings = Nothing

    ''' <summary>
    ''' Returns print preview settings.
    ''' </summary>
    Public ReadOnly Property PrintPreviewSettings() As PrintPreviewSettings
        Get
            Return Me._printPreviewSettings
        End Get
    End Property
#End Region ' PrintPreviewSettings
End Class

#End Region  ' CancelablePrintPreviewEventArgs


#Region "CellEventArgs"

''' <summary>
''' Parameters to event dealing with cells
''' </summary>
Public Class CellEventArgs
    Inherits System.EventArgs

    ''' <summary>
    ''' Constructor for the <see cref="CellEventArgs"/> class
    ''' </summary>
    Public Sub New(ByVal cell As UltraGridCell)

        Me._cell = cell
    End Sub

    Private _cell As UltraGridCell

    ''' <summary>
    ''' Gets or sets the <see cref="UltraGridCell"/>.
    ''' </summary>
    Public ReadOnly Property Cell() As UltraGridCell
        Get
            Return Me._cell
        End Get
    End Property


End Class ' CellEventArgs

#End Region ' CellEventArgs

#Region "CancelableCellEventArgs"

''' <summary>
''' Parameters to events dealing with cells
''' </summary>
Public Class CancelableCellEventArgs
    Inherits CancelEventArgs

    ''' <summary>
    ''' Constructor for the <see cref="CancelableCellEventArgs"/> class.
    ''' </summary>
    Public Sub New(ByVal cell As UltraGridCell)

        Me._cell = cell
    End Sub

    Private _cell As UltraGridCell

    ''' <summary>
    ''' Gets or sets the <see cref="UltraGridCell"/>.
    ''' </summary>
    Public ReadOnly Property Cell() As UltraGridCell
        Get
            Return Me._cell
        End Get
    End Property

End Class ' CancelableCellEventArgs

#End Region ' CancelableCellEventArgs

#Region "InitializeLayoutEventArgs"

''' <summary>
''' Subclass for the InitializeLayout Event.
''' </summary>
Public Class InitializeLayoutEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Constructor for the <see cref="InitializeLayoutEventArgs"/> class.
    ''' </summary>
    Public Sub New(ByVal layout As UltraGridLayout)
        ' Set the fields based on the parameters passed in
        If layout Is Nothing Then
            ' A Nothing layout is rejected before any field is assigned.
            Throw New ArgumentNullException(SR.GetString("LE_System.ArgumentNullException_125"))
        End If

        ' Layout is mandatory 
        '
        Me._layout = layout
    End Sub

    Private _layout As UltraGridLayout

    ''' <summary>
    ''' Returns <see cref="UltraGridLayout"/> object for event
    ''' </summary>
    Public ReadOnly Property Layout() As UltraGridLayout
        Get
            Return Me._layout
        End Get
    End Property

End Class

#End Region ' IntializeLayoutEventArgs

#Region "InitializeRowEventArgs"

''' <summary>
''' Subclass for the InitializeRow Event of the UltraWinGrid
''' </summary>
Public Class InitializeRowEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Constructor for the <see cref="InitializeRowEventArgs"/> Class.
    ''' </summary>
    ''' <param name="row">The <see cref="UltraGridRow"/> associated with this event.</param>
    Public Sub New(ByVal row As UltraGridRow, ByVal reInitialize As Boolean)
        ' Set the fields based on the parameters passed in
        If row Is Nothing Then
            ' A Nothing row is rejected before any field is assigned.
            Throw New ArgumentNullException(SR.GetString("LE_System.ArgumentNullException_126"))
        End If

        ' Row is mandatory
        ' 
        Me._row = row
        ' reInitialize is True when the row's data changed after its first initialization.
        Me._reInitialize = reInitialize
    End Sub

    Private _row As UltraGridRow
    Private _reInitialize As Boolean

    ''' <summary>
    ''' Returns the <see cref="UltraGridRow"/> object associated with this event.
    ''' </summary>
    Public ReadOnly Property Row() As UltraGridRow
        Get
            Return Me._row
        End Get
    End Property

    ''' <summary>
    ''' Used to indicate that the row data has changed.  Check this property to determine if you should reset any values that are to be added to the row's cells.
    ''' </summary>
    Public ReadOnly Property ReInitialize() As Boolean
        Get
            Return Me._reInitialize
        End Get
    End Property

End Class

#End Region ' InitializeRowEventArgs

#Region "InitializeGroupByRowEventArgs"
''' <summary>
''' Subclass for the InitializeGroupByRow Event of the UltraWinGrid
''' </summary>
Public Class InitializeGroupByRowEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Constructor for the <see cref="InitializeGroupByRowEventArgs"/> class.
    ''' </summary>
    Public Sub New(ByVal row As UltraGridGroupByRow, ByVal reInitialize As Boolean)
        ' Set the fields based on the parameters passed in
        If row Is Nothing Then
            ' A Nothing row is rejected before any field is assigned.
            Throw New ArgumentNullException(SR.GetString("LE_System.ArgumentNullException_126"))
        End If

        ' Row is mandatory
        ' 
        Me._row = row
        ' reInitialize is True when the group-by row's data changed after its first
        ' initialization.
        Me._reInitialize = reInitialize
    End Sub

    Private _row As UltraGridGroupByRow
    Private _reInitialize As Boolean

    ''' <summary>
    ''' Returns the <see cref="UltraGridGroupByRow"/> object associated with this event.
    ''' </summary>
    Public ReadOnly Property Row() As UltraGridGroupByRow
        Get
            Return Me._row
        End Get
    End Property

    ''' <summary>
    ''' Returns true if the group by row data has changed.  Check this property to determine if you should reset any values that are to be added to the row's cells.
    ''' </summary>
    Public ReadOnly Property ReInitialize() As Boolean
        Get
            Return Me._reInitialize
        End Get
    End Property

End Class


#End Region
