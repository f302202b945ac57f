' Boolean option for whether subsection slides include their parent section. Both hooks read and
' write ContainsParentSection on the SubSectionSlideOptions of the shared TocContentOptions.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Subsection
    Public Class DisplaySubsectionParentSectionViewModel
        Inherits TocOptionViewModelBase(Of Boolean)

        Public Overrides ReadOnly Property Description As String = Common.Language.Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.DisplayParentSection

        Protected Overrides Function InnerGetValue() As Boolean
            Return TocOptions.SubSectionSlideOptions.ContainsParentSection
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            ' The flag is written directly, and this class keeps no copy of its own.
            TocOptions.SubSectionSlideOptions.ContainsParentSection = newValue
        End Sub

        Public Sub New(valueUpdateCommand As IValueUpdateCommand(Of Boolean), tocOptions As TocContentOptions)
            MyBase.New(valueUpdateCommand, tocOptions)
        End Sub
    End Class
End Namespace
