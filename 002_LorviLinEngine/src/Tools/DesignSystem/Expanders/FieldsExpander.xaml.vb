' Code-behind that exposes fixed sample data for the field controls: a three-string drop-down
' list, a number selector view model and three selectable searchable items. Each property is set
' by its initializer when the instance is created. The properties are public so the markup can
' bind to them.
Imports System.Collections.Generic
Imports LorviLin.Common
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ContentSources.Filters

Namespace Tools.DesignSystem.Expanders
Partial Public Class FieldsExpander

    Public Property TextBoxWithDropDownItems As List(Of String) = New List(Of String) From {"Item 1", "Item 2", "Item 3"}

    ''' <summary>
    ''' The property is typed as the interface, so bindings rely only on INumberSelectorViewModel,
    ''' and the concrete model is built with the argument 1.
    ''' </summary>
    Public Property NumberSelectorViewModel As INumberSelectorViewModel = New NumberSelectorViewModel(1)

    ''' <summary>
    ''' Each item pairs a display string with Nothing as its second constructor argument. Each one
    ''' is constructed separately, so the three entries are distinct objects.
    ''' </summary>
    Public Property SampleSearchableMultiComboBoxItemsSource As List(Of SelectableSearchableViewModel(Of Object)) = New List(Of SelectableSearchableViewModel(Of Object)) From {New SelectableSearchableViewModel(Of Object)("Value 1", Nothing),
                                                                                                                                                                                  New SelectableSearchableViewModel(Of Object)("Value 2", Nothing),
                                                                                                                                                                                  New SelectableSearchableViewModel(Of Object)("Value 3", Nothing)}
End Class
End Namespace
