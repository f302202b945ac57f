Imports Ninject
Imports LorviLin.Engine.Tools.NinjectHelpers

Namespace SearchBar
    ''' <summary>
    ''' Opens the feature search bar over every <see cref="ISearchFeature"/> bound in the kernel.
    ''' </summary>
    Public Class SearchBarDisplayer

        Public Sub Show()
            Dim searchFeatureViewModels As List(Of SearchFeatureViewModel) = ResolutionExtensions.GetAll(Of ISearchFeature)(NinjectKernel.Kernel).Select(Function(feature) New SearchFeatureViewModel(feature)).ToList()
            Dim window As New SearchBarWindow With {.DataContext = New SearchBarViewModel(searchFeatureViewModels, String.Empty, String.Empty)}
            window.Show()
            window.Activate()
        End Sub

    End Class
End Namespace
