' Accordion group that collects the warnings found on one slide. It exposes a title, subtitle,
' thumbnail and focus command supplied by the caller, plus a command that selects that slide in
' the active presentation. Each group opens on construction, which collapses the siblings its
' group sequence yields at that moment.
Imports System.Collections.Generic
Imports System.Windows.Input
Imports System.Windows.Media.Imaging

Namespace PowerpointToolbox.SlideCheck.UI.ViewModel
    Friend Class WarningGroupBySlideViewModel
        Inherits WarningGroupBaseViewModel

        Private ReadOnly _slideIndex As Integer

        Public ReadOnly Property Image As BitmapImage

        Public ReadOnly Property Title As String
        Public ReadOnly Property Subtitle As String

        Public ReadOnly Property FocusCommand As ICommand
        Public ReadOnly Property GoToSlideCommand As ICommand

        Public Sub New(warningList As List(Of WarningViewModel), titleValue As String, imageValue As BitmapImage, subtitleValue As String, focusCommandValue As ICommand, group As IEnumerable(Of WarningGroupBySlideViewModel), slideIndex As Integer)
            MyBase.New(warningList, group)
            Me._Title = titleValue
            Me._Image = imageValue
            Me._Subtitle = subtitleValue
            Me._FocusCommand = focusCommandValue
            Me._GoToSlideCommand = New Tools.LorviLinTheme.Commands.ActionCommand(AddressOf GoToSlide, True, "Slide Check go to slide")
            ' Goes through the base setter, so opening this group sets IsExpanded to False on the
            ' other groups already present in the sequence.
            Me.IsExpanded = True
            Me._slideIndex = slideIndex
        End Sub

        Private Sub GoToSlide()
            ' Indexes the PowerPoint Slides collection with the stored slide index, which follows
            ' that collection's 1-based numbering.
            Engine.PowerPoint.Application.ActivePresentation.Slides(_slideIndex).Select()
        End Sub
    End Class

End Namespace
