' Builds a choice whose label is not a fixed string but a sample of the numbering type's output,
' made by joining up to three sample labels with commas.
Imports LorviLin.Engine.PowerPoint.TOCV3.Options.NumberingTypes

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
    Public Class NumberingTypeChoice
        Inherits TocOptionChoiceBase(Of INumberingType)

        Public Sub New(value As INumberingType, tooltip As String)
            MyBase.New(value, tooltip)
        End Sub

        Protected Overrides Function GetDisplayName() As String
            Dim labels As List(Of String) = New List(Of String)()

            ' Three samples are taken, with arguments 1, then (1, 1), then (1, 2). Each null or
            ' empty sample is dropped, so a type producing none gets an empty display name. The
            ' name is recomputed on every read of DisplayName.
            Dim sectionLabel = Value.GetSectionAloneLabel(1)
            If Not String.IsNullOrEmpty(sectionLabel) Then
                labels.Add(sectionLabel)
            End If

            Dim subsectionLabel = Value.GetWholeSubsectionLabel(1, 1)
            If Not String.IsNullOrEmpty(subsectionLabel) Then
                labels.Add(subsectionLabel)
            End If

            Dim sectionNumberedLabel = Value.GetWholeSubsectionLabel(1, 2)
            If Not String.IsNullOrEmpty(sectionNumberedLabel) Then
                labels.Add(sectionNumberedLabel)
            End If

            Return String.Join(", ", labels)
        End Function
    End Class
End Namespace
