Imports System.Threading
Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings.FontStyleWarnings

Namespace PowerpointToolbox.SlideCheck.UI.ViewModel
    ''' <summary>
    ''' The pane's main page: one entry a slide with warnings; opening one shows its warnings by
    ''' type on the detail page.
    ''' </summary>
    Friend Class MainViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _showDetail As Action(Of DetailViewModel)
        Private ReadOnly _backCommand As ICommand
        Private ReadOnly _invalidComObjectHandler As IInvalidComObjectHandler

        Public ReadOnly Property CheckPresentationCommand As ICommand
        Public Property Slides As New List(Of SlideViewModel)

        Public ReadOnly Property HasWarnings As Boolean
            Get
                Return Slides.Any()
            End Get
        End Property

        Public Sub New(showDetail As Action(Of DetailViewModel), showMain As Action, checkPresentationCommand As ICommand, invalidComObjectHandler As IInvalidComObjectHandler)
            _showDetail = showDetail
            _backCommand = New Tools.LorviLinTheme.Commands.ActionCommand(Sub(parameter) showMain(), True, "Slide check back")
            Me.CheckPresentationCommand = checkPresentationCommand
            _invalidComObjectHandler = invalidComObjectHandler
        End Sub

        Public Sub UpdateWarnings(warnings As List(Of IWarning(Of ILocation)), cancellationToken As CancellationToken)
            Dim slides As New List(Of SlideViewModel)
            For Each slideWarnings In warnings.GroupBy(Function(warning) warning.Location.Slide.Index).OrderBy(Function(group) group.Key)
                cancellationToken.ThrowIfCancellationRequested()
                Dim slide = slideWarnings.First().Location.Slide
                Dim slideWarningList = slideWarnings.ToList()
                Dim showSlideDetail = New Tools.LorviLinTheme.Commands.ActionCommand(Sub(parameter) _showDetail(BuildSlideDetail(slide.Number, slideWarningList)), True, "Slide check slide detail")
                slides.Add(New SlideViewModel(slide.Number, slide.Preview, CreateWarningViewModels(slideWarningList), showSlideDetail, slides))
            Next
            Me.Slides = slides
            NotifyPropertiesChanged(NameOf(Me.Slides), NameOf(HasWarnings))
        End Sub

        Private Function BuildSlideDetail(slideNumber As Integer, warnings As List(Of IWarning(Of ILocation))) As DetailViewModel
            Dim groups As New List(Of WarningGroupByTypeViewModel)
            For Each sameType In warnings.GroupBy(Function(warning) warning.Type)
                groups.Add(New WarningGroupByTypeViewModel(CreateWarningViewModels(sameType.ToList()), sameType.Key, sameType.First().Description, groups))
            Next
            Return New DetailViewModel($"{Messages.PowerPoint.SlideCheck.FilterBySlide} {slideNumber}", _backCommand, groups, True, CheckPresentationCommand)
        End Function

        Private Function CreateWarningViewModels(warnings As List(Of IWarning(Of ILocation))) As List(Of WarningViewModel)
            Dim viewModels As New List(Of WarningViewModel)
            For Each warning In warnings
                Dim grouped = TryCast(warning, IGroupedWarning)
                If grouped IsNot Nothing Then
                    viewModels.Add(New GroupedWarningViewModel(grouped, _invalidComObjectHandler, viewModels, Messages.PowerPoint.SlideCheck.WarningType.NonCompliantFontPlaceHolder))
                Else
                    viewModels.Add(New WarningViewModel(warning, _invalidComObjectHandler, viewModels))
                End If
            Next
            Return viewModels
        End Function
    End Class
End Namespace
