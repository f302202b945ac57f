' Scans an open PowerPoint presentation and drafts a ConfigurationDTO with a variable stub for
' every dynamic part it finds. Build runs the fill steps in a fixed order. First it records slides
' that are library slide parts or clone slide parts. It then excludes those slide ids from the
' text and shape scans, so their text is not also reported as variables. Every generated variable
' gets placeholder logic or an empty content provider from ConfigurationSamples for the user to
' complete.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.DynamicParts.ShapeParts
Imports LorviLin.Engine.PowerPoint.DynamicParts.TextParts
Imports LorviLin.Engine.PowerPoint.TemplateWizard
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs
Imports LorviLin.Engine.PowerPoint.TemplateWizard.PresentationGeneration.SlideEdition
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ShapeVariables
Imports LorviLin.Engine.PowerPoint.TemplateWizard.SlideDeckFromLibraryVariables
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields
Imports System.Reflection
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.Templates.DynamicTemplates.Creator
    Public Class DynamicTemplateConfigurationFromPresentation
        ReadOnly _presentation As Presentation
        ReadOnly _configuration As ConfigurationDTO

        Public Sub New(presentation As Presentation)
            _presentation = presentation
            _configuration = New ConfigurationDTO()
        End Sub

        Public Function Build() As ConfigurationDTO
            Me.FillTitle()
            Me.FillVersion()
            Me.FillWizardFields()
            ' ToList materialises the lazy query, so the slides are scanned once even though each
            ' list is used twice below.
            Dim slidePartsFromLibrary As List(Of SlidePart) = GetSlideParts(SlidePartType.SlideFromLibrary).ToList()
            Dim slidePartsFromClones As List(Of SlidePart) = GetSlideParts(SlidePartType.SlideClone).ToList()
            ' Union removes duplicates when a slide counts as both a library part and a clone
            ' part.
            Dim slideIdsToIgnore As List(Of Integer) = GetSlideIds(slidePartsFromLibrary).Union(GetSlideIds(slidePartsFromClones)).ToList()
            Me.FillTextVariables(slideIdsToIgnore)
            Me.FillShapeVariables(slideIdsToIgnore)
            Me.FillSlideLibraryVariables(slidePartsFromLibrary)
            Me.FillSlideCloneVariables(slidePartsFromClones)
            Return Me._configuration
        End Function

        Private Sub FillTitle()
            _configuration.WizardTitle = "Wizard title 🚀"
        End Sub

        Private Sub FillVersion()
            ' Writes a human-readable range ending at the running assembly's version, not a
            ' parseable version number.
            _configuration.MinimumLorviLinVersion = $"0.0.0.0 (no minimum required) to {Assembly.GetExecutingAssembly().GetName().Version} (your current LorviLin version)."
        End Sub

        Private Sub FillWizardFields()
            _configuration.WizardFields = New List(Of WizardFieldDTO)({ConfigurationSamples.CreateSampleWizardField()})
        End Sub

        Private Function GetSlideParts(slidePartType As SlidePartType) As IEnumerable(Of SlidePart)
            Dim slidePartFinder As SlidePartFinder = New SlidePartFinder(slidePartType)
            ' The finder returns Nothing for slides that don't match the requested part type, so
            ' those slides are filtered out.
            Dim slideParts As IEnumerable(Of SlidePart) = _presentation.SlideList().Select(AddressOf slidePartFinder.GetSlidePartIfMatch).Where(Function(part) part IsNot Nothing)
            Return slideParts
        End Function

        Private Shared Function GetSlideIds(slideParts As IEnumerable(Of SlidePart)) As IEnumerable(Of Integer)
            Return slideParts.Select(Function(slidePart) slidePart.Slide.SlideID)
        End Function

        Private Sub FillTextVariables(slidesToIgnore As IEnumerable(Of Integer))
            Dim dynamicPartsRetriever As DynamicPartsRetrieverFromShapesText = New DynamicPartsRetrieverFromShapesText(_presentation, slidesToIgnore, New TextPartFinder(New Dictionary(Of String, String)()))
            ' Distinct compares the raw strings and is case-sensitive, so differently cased
            ' spellings both reach the loop and are merged later by the lowercased key.
            Dim textPartsFound As IEnumerable(Of String) = dynamicPartsRetriever.GetDynamicParts().Distinct()
            Dim textVariables = New Dictionary(Of String, InputDTO)

            For Each textPart As String In textPartsFound
                ' A part is split on '.': the first segment becomes the variable id and the second
                ' segment becomes a member. For example, "Client.Name" and "client" both map to
                ' the input "client", which gets the member "name". Any segments after the second
                ' are ignored.
                Dim splitted As String() = textPart.Split(New Char() {"."c})
                Dim textVariableName As String = splitted(0).ToLower()

                If Not textVariables.ContainsKey(textVariableName) Then
                    textVariables.Add(textVariableName, New InputDTO() With {
                        .Id = textVariableName,
                        .ContentProvider = ConfigurationSamples.CreateEmptyContentProvider()
                    })
                End If

                Dim isMemberOfContentProvider As Boolean = splitted.Count() > 1

                ' A member is appended each time it appears, so variants differing only in case
                ' add the same lowercased member again.
                If isMemberOfContentProvider Then AddMember(textVariables(textVariableName), splitted(1).ToLower())
            Next

            Me._configuration.TextVariables = textVariables.Select(Function(kvp) kvp.Value).ToList()
        End Sub

        Private Sub FillShapeVariables(slidesToIgnore As IEnumerable(Of Integer))
            Dim dynamicPartsRetriever As New DynamicPartsRetrieverFromShapesText(Me._presentation, slidesToIgnore, New ShapePartBuilder)
            Dim shapeParts As IEnumerable(Of String) = dynamicPartsRetriever.GetDynamicParts()
            ' Only the text before the first comma identifies the shape variable. For example,
            ' "Logo,1" and "logo,2" both give the id "logo".
            Dim shapePartsIds = shapeParts.Select(Function(shapePart) shapePart.Split(","c)(0).ToLower()).Distinct()
            Me._configuration.ShapeVariables = shapePartsIds.Select(Function(shapePartId) New ShapeVariableDTO() With {
                                                                    .Id = shapePartId,
                                                                    .ContentProvider = ConfigurationSamples.CreateEmptyContentProvider()
                                                                }).ToList()
        End Sub

        Private Sub FillSlideLibraryVariables(slideLibraryParts As IEnumerable(Of SlidePart))
            ' The computation is created once, so every library variable built here refers to the
            ' same VariableComputationDTO instance.
            Dim variableComputation As VariableComputationDTO = ConfigurationSamples.CreateEmptyVariableComputation()
            _configuration.SlideDeckFromLibraryVariables = slideLibraryParts.Select(Function(slidePart) New SlideDeckFromLibraryVariableDTO() With {
                    .Id = slidePart.Id,
                    .Inputs = New List(Of InputDTO)(),
                    .Logic = variableComputation
                }).ToList()
        End Sub

        Private Sub FillSlideCloneVariables(slideCloneParts As IEnumerable(Of SlidePart))
            _configuration.SlideCloneVariables = slideCloneParts.Select(Function(slidePart) New SlideCloneVariableDTO() With {
                    .Id = slidePart.Id,
                    .ContentProvider = ConfigurationSamples.CreateEmptyContentProvider()
                }).ToList()
        End Sub

        ''' <summary>
        ''' Creates the Members list on the first member, so inputs without members keep Members as
        ''' Nothing.
        ''' </summary>
        Private Shared Sub AddMember(textVariable As InputDTO, member As String)
            If textVariable.Members Is Nothing Then
                textVariable.Members = New List(Of String)({member})
            Else
                textVariable.Members.Add(member)
            End If
        End Sub
    End Class
End Namespace
