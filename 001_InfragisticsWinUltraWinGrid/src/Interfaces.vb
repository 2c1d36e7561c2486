Imports Infragistics.Win

' A custom summary calculation handed to SummarySettingsCollection.Add.
Public Interface ICustomSummaryCalculator
End Interface

' Supplies the value a group-by row groups its rows on.
Public Interface IGroupByEvaluator
    Function GetGroupByValue(ByVal groupByRow As UltraGridGroupByRow, ByVal row As UltraGridRow) As Object
End Interface

' Owner of a ScrollableRowCountManager (the layout, a row, a child band).
Public Interface IScrollableRowCountManagerOwner
    ReadOnly Property CanScrollChildRows() As Boolean
    ReadOnly Property Layout() As UltraGridLayout
    ReadOnly Property ScrollableRowCountManager() As ScrollableRowCountManager
    Sub OnRowCountDirtied()
End Interface

' The object a value list drops down for; the list calls back into it (members in Infragistics.Win).
Public Interface IValueListOwner
    Inherits Infragistics.Win.IValueListOwner
End Interface

' Gives access to the value lists a column can pick from.
Public Interface IValueListsCollectionProvider
    ReadOnly Property Control() As Control
    ReadOnly Property ValueLists() As ValueListsCollection
End Interface
