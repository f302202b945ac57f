' Lets the user choose, through a multi-select combo box, which content layouts of a presentation
' carry the marker that turns off breadcrumbs and reminders. Combo items and layouts are matched
' by their FullName text. The constructor ticks the items for the layouts in the current value.
' SaveOption turns the ticked texts back into layout objects and assigns them to Value.
' InnerSetValue clears the marker shape from every content layout and then adds it to each chosen
' one.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.SlideOptions
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI.WPF
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel
    Public Class SelectContentLayoutsWithNoBreadcrumbNorReminderViewModel
        Inherits TocOptionViewModelBase(Of List(Of CustomLayout))
        Implements ITocOptionMultiComboBoxViewModel

#Region "Properties"
        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.ReminderOptions.LayoutsWithNoBreadcrumbNorReminder Implements ITocOptionMultiComboBoxViewModel.Description

        Public ReadOnly Property MultiComboBoxItems As ObservableCollection(Of IMultiComboBoxItem) Implements ITocOptionMultiComboBoxViewModel.MultiComboBoxItems

        Public ReadOnly Property ApplyOptionCommand As ICommand = New ActionCommand(AddressOf SaveOption, True, "Save option") Implements ITocOptionMultiComboBoxViewModel.ApplyOptionCommand

        Private ReadOnly _presentation As Presentation
        
#End Region

        Public Sub New(presentation As Presentation, updateValueCommand As IValueUpdateCommand(Of List(Of CustomLayout)), tocOptions As TocContentOptions)
            MyBase.New(updateValueCommand, tocOptions)
            ' This must be set before GetContentLayouts runs, because building the items below
            ' depends on it.
            Me._presentation = presentation
            Dim enableLayouts = Value.Select(Function(l) l.FullName()).ToList()
            Dim items = GetContentLayouts().Select(Function(layout) New MultiComboBoxItem() With {
                .Text = layout.FullName(),
                .IsSelected = enableLayouts.Contains(layout.FullName())
            })
            MultiComboBoxItems = New ObservableCollection(Of IMultiComboBoxItem)(items)
        End Sub

#Region "Methods"
        Protected Overrides Function InnerGetValue() As List(Of CustomLayout)
            Dim layouts = GetContentLayouts()

            Return layouts.Where(Function(l)
                                     Dim layoutOptions = SlideLayoutOptionHelper.GetOptions(l)
                                     ' A layout counts as selected if it has either flag, so
                                     ' layouts carrying only the NoBreadcrumb flag also appear
                                     ' ticked.
                                     Return layoutOptions.NoBreadcrumbNorReminder OrElse layoutOptions.NoBreadcrumb
                                 End Function).ToList()
        End Function

        Protected Overrides Sub InnerSetValue(newValue As List(Of CustomLayout))

            ' All content layouts are cleared first, so any layout left out of newValue loses the
            ' shape, and an empty list leaves none marked.
            GetContentLayouts().ForEach(Sub(layout)
                                            SlideLayoutOptionHelper.RemoveShapeFromLayout(layout)
                                        End Sub)

            newValue.ForEach(Sub(layout)
                                 SlideLayoutOptionHelper.AddShapeToDisableRemindersAndBreadcrumbs(layout)
                             End Sub)
        End Sub

        Private Sub SaveOption()
            Dim enableLayouts = MultiComboBoxItems.Where(Function(i) i.IsSelected).Select(Function(i) i.Text).ToList()
            ' Names are compared as text, so if two layouts share a FullName, both are chosen when
            ' that name is ticked.
            Dim newEnableLayouts As List(Of CustomLayout) = GetContentLayouts().Where(Function(l) enableLayouts.Contains(l.FullName())).ToList()
            Value = newEnableLayouts
        End Sub

        Private Function GetContentLayouts() As List(Of CustomLayout)
            Return _presentation.LayoutsList(True)
        End Function

        Friend Sub MigrateLorviLinOptionsShapes()
            Dim currentLayouts = InnerGetValue()

            ' All returns True on an empty list, so nothing happens when no layout is selected.
            ' Suppose layout A has the property and layout B has only NoBreadcrumb: All is False,
            ' and the same list is passed to ForceValue.
            If Not currentLayouts.All(Function(l) SlideLayoutOptionHelper.HasNoBreadcrumbNorReminderProperty(l)) Then
                ForceValue(currentLayouts)
            End If
        End Sub

#End Region
    End Class
End Namespace
