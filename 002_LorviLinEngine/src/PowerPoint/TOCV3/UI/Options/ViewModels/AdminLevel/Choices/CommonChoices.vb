' Provides two Boolean choice lists for admin option pickers, each holding one True and one False
' localized choice and returning them in a fixed order.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
    Public Class SectionOrSpecificLayoutForAppendixProvider : Inherits TocOptionChoiceProviderBase(Of Boolean)

#Region " Properties "

        ''' <summary>
        ''' Builds a new list on each read, with the True choice first; the choice objects in it are
        ''' the same instances every time.
        ''' </summary>
        Public Overrides ReadOnly Property AllChoices As List(Of ITocOptionChoice(Of Boolean))
            Get
                Dim output = New List(Of ITocOptionChoice(Of Boolean))
                output.Add(_sectionLayout)
                output.Add(_otherLayout)
                Return output
            End Get
        End Property

#End Region

#Region " Attributes "
        ''' <summary>
        ''' Without an As clause these fields are typed Object, and AllChoices converts them when
        ''' adding them to its list.
        ''' </summary>
        Private ReadOnly _sectionLayout = New BooleanChoice(Common.Language.Messages.PowerPoint.Toc.EditAgenda.AppendixOptions.UseSectionDividerLayout, True)
        Private ReadOnly _otherLayout = New BooleanChoice(Common.Language.Messages.PowerPoint.Toc.EditAgenda.AppendixOptions.UseSpecificLayout, False)
#End Region

    End Class

    Public Class AllowOptionChoiceProvider : Inherits TocOptionChoiceProviderBase(Of Boolean)
#Region " Properties "

        ''' <summary>
        ''' Builds a new list on each read, with the True choice first and the same choice instances
        ''' each time.
        ''' </summary>
        Public Overrides ReadOnly Property AllChoices As List(Of ITocOptionChoice(Of Boolean))
            Get
                Dim output = New List(Of ITocOptionChoice(Of Boolean))
                output.Add(_yesButCanBeDeactivatedByUser)
                output.Add(_no)
                Return output
            End Get
        End Property

#End Region

#Region " Attributes "
        Private ReadOnly _yesButCanBeDeactivatedByUser = New BooleanChoice(Common.Language.Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.YesButCanBeDeactivatedByUser, True)
        Private ReadOnly _no = New BooleanChoice(Common.Language.Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.No, False)
#End Region

    End Class

End Namespace
