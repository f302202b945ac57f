' Fixer view model for outdated library content. It exposes the fixer's preview image source,
' copied once when it is constructed, next to what FixerViewModel provides.
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Fixers

Namespace PowerpointToolbox.SlideCheck.UI.ViewModel
    Friend Class PreviewFixerViewModel
        Inherits FixerViewModel

        Public ReadOnly Property ImageSource As String

        Public Sub New(fixer As ILibraryOutdatedFixer, invalidComObjecthandler As IInvalidComObjectHandler)
            MyBase.New(fixer, invalidComObjecthandler)
            Me._ImageSource = fixer.ImageSource
        End Sub
    End Class
End Namespace
