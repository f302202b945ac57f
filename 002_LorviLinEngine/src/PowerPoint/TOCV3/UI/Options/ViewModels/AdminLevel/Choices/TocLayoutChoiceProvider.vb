' Offers layout view models as choices by wrapping each one in a TocLayoutChoice, and takes the
' layout list lazily so it is built only when first needed.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
    Public Class TocLayoutChoiceProvider : Inherits TocOptionChoiceProviderBase(Of Tools.UI.WPF.Layout.LayoutViewModel)

#Region " Attributes "

        Private ReadOnly _allNonTocLayoutViewModels As Lazy(Of List(Of Tools.UI.WPF.Layout.LayoutViewModel))

#End Region

#Region " Constructor "

        Public Sub New(allNonTocLayoutViewModels As Lazy(Of List(Of Tools.UI.WPF.Layout.LayoutViewModel)))
            _allNonTocLayoutViewModels = allNonTocLayoutViewModels
        End Sub

#End Region

#Region " Properties "

        Public Overrides ReadOnly Property AllChoices As List(Of ITocOptionChoice(Of Tools.UI.WPF.Layout.LayoutViewModel))
            Get
                ' The lazy list is evaluated on the first read; each read then returns a new list
                ' of new TocLayoutChoice wrappers.
                Return _allNonTocLayoutViewModels.Value.Select(Function(vm) New TocLayoutChoice(vm)).Cast(Of ITocOptionChoice(Of Tools.UI.WPF.Layout.LayoutViewModel)).ToList
            End Get
        End Property

#End Region

    End Class

End Namespace
