' Asynchronously picks the CustomLayout from availableLayouts that matches a source layout.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.SlideConverter.Models
Public Interface ILayoutMatchingStrategy
    Function MatchLayoutAsync(sourceLayout As CustomLayout, availableLayouts As IEnumerable(Of CustomLayout)) As Threading.Tasks.Task(Of CustomLayout)
End Interface
End Namespace
