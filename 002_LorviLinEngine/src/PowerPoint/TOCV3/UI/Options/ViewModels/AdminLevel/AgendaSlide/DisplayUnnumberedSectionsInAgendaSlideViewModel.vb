' Exposes the agenda slide's unnumbered-sections flag as a Boolean option. The getter and setter
' read and write ContainsUnNumberedSections on the TocSlidesOptions of the TocContentOptions given
' to the base constructor, so anything else holding that same options object sees the change.
Imports System.ComponentModel
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.AgendaSlide
    Public Class DisplayUnnumberedSectionsInAgendaSlideViewModel
        Inherits TocOptionViewModelBase(Of Boolean)

        ''' <summary>
        ''' The initializer sets this once, when the instance is built, and does not read it again
        ''' on each access.
        ''' </summary>
        Public Overrides ReadOnly Property Description As String = Messages.PowerPoint.Toc.EditAgenda.DisplayUnnumberedSections

        Public Overrides ReadOnly Property ToolTip As String = Messages.PowerPoint.Toc.EditAgenda.DisplayUnnumberedSectionsToolTip

        Public Sub New(updateCommand As IValueUpdateCommand(Of Boolean), tocOptions As TocContentOptions)
            MyBase.New(updateCommand, tocOptions)
        End Sub

        Protected Overrides Function InnerGetValue() As Boolean
            Return TocOptions.TocSlidesOptions.ContainsUnNumberedSections
        End Function

        Protected Overrides Sub InnerSetValue(newValue As Boolean)
            TocOptions.TocSlidesOptions.ContainsUnNumberedSections = newValue
        End Sub
    End Class
End Namespace
