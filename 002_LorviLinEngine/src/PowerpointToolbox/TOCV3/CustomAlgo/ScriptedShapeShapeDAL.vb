' Fills section and subsection divider slides with up to three template text shapes, each taking
' its text from its own script whose placeholder keys are filled in for each divider. Each refresh
' builds one scripting tool per enabled shape, then walks the divider items in order. For each
' item it sets the slide title, deletes existing TOC shapes, pastes the template shape, refills
' the tool's rules through the matching FillScriptingTool overload and writes the substituted
' script into the pasted shape. GetTitleShapes works the other way: it finds which shape key holds
' only the name placeholder and returns the slide shapes tagged with that key. The Shape1–Shape3
' keys tie the template dictionaries, the per-shape options and the tag lookup together.
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.Scripting
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.Helper
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.TOCV3.CustomAlgo

    Public Class ScriptedShapeShapeDAL : Inherits ShapeDAL

        ''' <summary>
        ''' Hands the presentation wrapper to ShapeDAL, which provides the Presentation and
        ''' PresentationAsTocItem members used by the refresh methods.
        ''' </summary>
        Public Sub New(ByVal presentationAsTocItem As IPresentationAsTocItem)
            MyBase.New(presentationAsTocItem)
        End Sub

        ''' <summary>
        ''' These strings serve three purposes. They are keys into the template shape dictionaries
        ''' given to the refresh methods, results of GetShapeNameMatchingScript, and ids searched by
        ''' GetShapesByIdInTags, so a change to one value must hold for all three uses.
        ''' </summary>
        Protected Structure ScriptedAlgoNecessaryShapes
            Public Const Shape1 = "Shape1"
            Public Const Shape2 = "Shape2"
            Public Const Shape3 = "Shape3"
        End Structure

        Public Overrides ReadOnly Property NecessarySecDividerShapes As Dictionary(Of String, TocTemplateShape.TemplateShapeType)
            Get
                ' Built on first read and cached in the backing field, so later reads return the
                ' same instance. All three keys are text containers because each one receives
                ' script output through TextFrame.TextRange.Text.
                If _NecessarySecDividerShapes Is Nothing Then _NecessarySecDividerShapes =
                New Dictionary(Of String, TocTemplateShape.TemplateShapeType) From {
                    {ScriptedAlgoNecessaryShapes.Shape1, TocTemplateShape.TemplateShapeType.TextContainer},
                    {ScriptedAlgoNecessaryShapes.Shape2, TocTemplateShape.TemplateShapeType.TextContainer},
                    {ScriptedAlgoNecessaryShapes.Shape3, TocTemplateShape.TemplateShapeType.TextContainer}
                }
                Return _NecessarySecDividerShapes
            End Get
        End Property

        Public Overrides ReadOnly Property NecessarySubSecDividerShapes As Dictionary(Of String, TocTemplateShape.TemplateShapeType)
            Get
                ' Has the same three text-container keys as the section set but is cached in its
                ' own backing field, so the two dictionaries are separate instances.
                If _NecessarySubSecDividerShapes Is Nothing Then _NecessarySubSecDividerShapes =
                                New Dictionary(Of String, TocTemplateShape.TemplateShapeType) From {
                                    {ScriptedAlgoNecessaryShapes.Shape1, TocTemplateShape.TemplateShapeType.TextContainer},
                                    {ScriptedAlgoNecessaryShapes.Shape2, TocTemplateShape.TemplateShapeType.TextContainer},
                                    {ScriptedAlgoNecessaryShapes.Shape3, TocTemplateShape.TemplateShapeType.TextContainer}
                                }
                Return _NecessarySubSecDividerShapes
            End Get
        End Property

        Public Overrides Sub RefreshSectionDividers(sectionShapes As Dictionary(Of String, TocTemplateShape), statusDisplay As IStatusDisplay, Optional forceUpdate As Boolean = False, Optional displayWarningMessages As Boolean = True)
            Dim slides = Presentation.Slides
            Dim secs As List(Of TocItem) = PresentationAsTocItem.GetElementsOfType(TocItem.TocItemType.Section)

            ' With no sections, no tool is built and no slide is changed.
            If secs.Count = 0 Then Exit Sub
            Dim zerobefore = PresentationAsTocItem.tocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.ZeroBeforeSecNum
            ' CType throws InvalidCastException if the configured algorithm options are not the
            ' scripted kind; unlike GetTitleShapes, this method has no fallback.
            Dim ScriptedCustomAlgoOptions = CType(PresentationAsTocItem.tocOptions.CustomAlgoOptions, TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions)

            ' Each enabled shape's tool is built once per refresh and reused for every section.
            ' Its rule keys come from the placeholders in the script text, and FillScriptingTool
            ' overwrites their values for each section. A disabled shape's ScriptTool is never
            ' read below.
            If ScriptedCustomAlgoOptions.Sh1SecDividerOptions.UseShapeInDividers Then
                ScriptedCustomAlgoOptions.Sh1SecDividerOptions.ScriptTool = New ScriptingToolReminder(zerobefore)
                ScriptedCustomAlgoOptions.Sh1SecDividerOptions.ScriptTool.InitializeScriptKeysFromText(ScriptedCustomAlgoOptions.Sh1SecDividerOptions.script)
            End If
            If ScriptedCustomAlgoOptions.Sh2SecDividerOptions.UseShapeInDividers Then
                ScriptedCustomAlgoOptions.Sh2SecDividerOptions.ScriptTool = New ScriptingToolReminder(zerobefore)
                ScriptedCustomAlgoOptions.Sh2SecDividerOptions.ScriptTool.InitializeScriptKeysFromText(ScriptedCustomAlgoOptions.Sh2SecDividerOptions.script)
            End If
            If ScriptedCustomAlgoOptions.Sh3SecDividerOptions.UseShapeInDividers Then
                ScriptedCustomAlgoOptions.Sh3SecDividerOptions.ScriptTool = New ScriptingToolReminder(zerobefore)
                ScriptedCustomAlgoOptions.Sh3SecDividerOptions.ScriptTool.InitializeScriptKeysFromText(ScriptedCustomAlgoOptions.Sh3SecDividerOptions.script)
            End If

            ' Declaring the loop variable as Section selects the Section overload of
            ' FillScriptingTool for every pasted shape.
            For Each sec As Section In secs
                ReminderShapesDAL.SetSlideTitle(slides(sec.currentSlideIndex), PresentationAsTocItem.tocOptions.SectionSlideOptions.SlideTitle)
                ' Old TOC shapes are removed before any template shape is pasted, so this deletion
                ' cannot reach the shapes added in this pass.
                DeleteExistingTocShapes(slides(sec.currentSlideIndex))
                'displays section number and name in the status window
                SetStatusDisplayDetailsToSection(statusDisplay, sec)
                Dim slide = slides(sec.currentSlideIndex)
                If ScriptedCustomAlgoOptions.Sh1SecDividerOptions.UseShapeInDividers Then
                    ' The dictionary indexer throws KeyNotFoundException if the template set lacks
                    ' this key, so sectionShapes must hold every key whose shape is enabled. The
                    ' tool is filled after pasting and before Replace, so the text carries this
                    ' section's values.
                    Dim shape = sectionShapes(ScriptedAlgoNecessaryShapes.Shape1).PasteShape(slide, True)
                    FillScriptingTool(sec, ScriptedCustomAlgoOptions.Sh1SecDividerOptions.ScriptTool)
                    shape.TextFrame.TextRange.Text = ScriptedCustomAlgoOptions.Sh1SecDividerOptions.ScriptTool.Replace(ScriptedCustomAlgoOptions.Sh1SecDividerOptions.script)
                End If

                If ScriptedCustomAlgoOptions.Sh2SecDividerOptions.UseShapeInDividers Then
                    Dim shape = sectionShapes(ScriptedAlgoNecessaryShapes.Shape2).PasteShape(slide, True)
                    FillScriptingTool(sec, ScriptedCustomAlgoOptions.Sh2SecDividerOptions.ScriptTool)
                    shape.TextFrame.TextRange.Text = ScriptedCustomAlgoOptions.Sh2SecDividerOptions.ScriptTool.Replace(ScriptedCustomAlgoOptions.Sh2SecDividerOptions.script)
                End If

                If ScriptedCustomAlgoOptions.Sh3SecDividerOptions.UseShapeInDividers Then
                    Dim shape = sectionShapes(ScriptedAlgoNecessaryShapes.Shape3).PasteShape(slide, True)
                    FillScriptingTool(sec, ScriptedCustomAlgoOptions.Sh3SecDividerOptions.ScriptTool)
                    shape.TextFrame.TextRange.Text = ScriptedCustomAlgoOptions.Sh3SecDividerOptions.ScriptTool.Replace(ScriptedCustomAlgoOptions.Sh3SecDividerOptions.script)
                End If

            Next
            ' Clears only the local reference; the tools built above stay attached to the options
            ' object.
            ScriptedCustomAlgoOptions = Nothing
        End Sub

        ''' <summary>
        ''' Injects in a scripting tool key values related to a specific section to be displayed in TOC
        ''' </summary>
        ''' <param name="sec">The section</param>
        ''' <param name="stool"></param>
        Protected Sub FillScriptingTool(ByVal sec As Section, ByVal stool As ScriptingTool)
            ' Walks the rule keys by index and rewrites each recognised placeholder for this
            ' section; keys that no case matches keep the value the tool was initialised with. The
            ' SubSec…Else… keys fall back to section values, and the dot and space keys depend
            ' only on IsNumbered. For example, DotIfSecNum gives "." and SpaceIfSecNum gives " "
            ' for a numbered section, and both give "" for an unnumbered one.
            For i = 0 To stool.Rules.Count - 1
                Select Case (stool.Rules.Keys(i))
                    Case "<%SectionName%>"
                        stool.Rules(stool.Rules.Keys(i)) = sec.Name

                    Case "<%SubSecNameElseSecName%>"
                        stool.Rules(stool.Rules.Keys(i)) = sec.Name

                    Case "<%SectionNum%>"
                        ' The zero-padding flag is read from the tool, which received
                        ' ZeroBeforeSecNum when the refresh method built it.
                        stool.Rules(stool.Rules.Keys(i)) = sec.GetSectionNumberWithZeroIfNeeded(stool.ZeroBeforeSecNum)

                    Case "<%SubSecNumElseSecNum%>"
                        stool.Rules(stool.Rules.Keys(i)) = sec.GetSectionNumberWithZeroIfNeeded(stool.ZeroBeforeSecNum)

                    Case "<%DotIfSubSecOrSecNum%>"
                        If sec.IsNumbered Then stool.Rules(stool.Rules.Keys(i)) = "." Else stool.Rules(stool.Rules.Keys(i)) = ""

                    Case "<%DotIfSubSecNum%>"
                        If sec.IsNumbered Then stool.Rules(stool.Rules.Keys(i)) = "." Else stool.Rules(stool.Rules.Keys(i)) = ""

                    Case "<%DotIfSecNum%>"
                        If sec.IsNumbered Then stool.Rules(stool.Rules.Keys(i)) = "." Else stool.Rules(stool.Rules.Keys(i)) = ""

                    Case "<%SpaceIfSubSecOrSecNum%>"
                        If sec.IsNumbered Then stool.Rules(stool.Rules.Keys(i)) = " " Else stool.Rules(stool.Rules.Keys(i)) = ""

                    Case "<%SpaceIfSubSecNum%>"
                        If sec.IsNumbered Then stool.Rules(stool.Rules.Keys(i)) = " " Else stool.Rules(stool.Rules.Keys(i)) = ""

                    Case "<%SpaceIfSecNum%>"
                        If sec.IsNumbered Then stool.Rules(stool.Rules.Keys(i)) = " " Else stool.Rules(stool.Rules.Keys(i)) = ""

                    ' A section divider has no subsection, so these four keys are blanked,
                    ' dropping the subsection name, number, dash and space from a script.
                    Case "<%SubSectionName%>"
                        stool.Rules(stool.Rules.Keys(i)) = ""

                    Case "<%SubSectionNum%>"
                        stool.Rules(stool.Rules.Keys(i)) = ""

                    Case "<%TiretIfInSubSec%>"
                        stool.Rules(stool.Rules.Keys(i)) = ""

                    Case "<%SpaceIfInSubSec%>"
                        stool.Rules(stool.Rules.Keys(i)) = ""
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Injects in a scripting tool key values related to a specific subsection to be displayed in TOC
        ''' </summary>
        ''' <param name="Sec">The subsection</param>
        ''' <param name="stool"></param>
        Private Sub FillScriptingTool(ByVal Sec As SubSection, ByVal stool As ScriptingTool)
            ' Uses the same walk as the Section overload, but values come from the subsection and
            ' its ParentSection. A missing parent gives an empty section name, number and
            ' section-based separators instead of throwing.
            For i = 0 To stool.Rules.Count - 1
                Select Case (stool.Rules.Keys(i))

                    Case "<%SectionName%>"
                        If Sec.ParentSection IsNot Nothing Then stool.Rules(stool.Rules.Keys(i)) = Sec.ParentSection.Name Else stool.Rules(stool.Rules.Keys(i)) = ""

                    Case "<%SectionNum%>"
                        ' The parent's number comes from SectionNumberString, not
                        ' GetSectionNumberWithZeroIfNeeded, so stool.ZeroBeforeSecNum is not
                        ' consulted in this overload.
                        If Sec.ParentSection IsNot Nothing AndAlso Sec.ParentSection.IsNumbered Then stool.Rules(stool.Rules.Keys(i)) = Sec.ParentSection.SectionNumberString Else stool.Rules(stool.Rules.Keys(i)) = ""

                    Case "<%SubSectionName%>"
                        stool.Rules(stool.Rules.Keys(i)) = Sec.Name

                    Case "<%SubSecNameElseSecName%>"
                        stool.Rules(stool.Rules.Keys(i)) = Sec.Name

                    Case "<%SubSectionNum%>"
                        stool.Rules(stool.Rules.Keys(i)) = Sec.SectionNumberString

                    Case "<%SubSecNumElseSecNum%>"
                        stool.Rules(stool.Rules.Keys(i)) = Sec.SectionNumberString

                    Case "<%SpaceIfSecNum%>"
                        If Sec.ParentSection IsNot Nothing AndAlso Sec.ParentSection.IsNumbered Then stool.Rules(stool.Rules.Keys(i)) = " " Else stool.Rules(stool.Rules.Keys(i)) = ""

                    Case "<%DotIfSecNum%>"
                        If Sec.ParentSection IsNot Nothing AndAlso Sec.ParentSection.IsNumbered Then stool.Rules(stool.Rules.Keys(i)) = "." Else stool.Rules(stool.Rules.Keys(i)) = ""

                    Case "<%SpaceIfSubSecNum%>"
                        ' The subsection separators depend on a non-empty SectionNumberString, not
                        ' on an IsNumbered flag.
                        If Not String.IsNullOrEmpty(Sec.SectionNumberString) Then stool.Rules(stool.Rules.Keys(i)) = " " Else stool.Rules(stool.Rules.Keys(i)) = ""

                    Case "<%DotIfSubSecNum%>"
                        If Not String.IsNullOrEmpty(Sec.SectionNumberString) Then stool.Rules(stool.Rules.Keys(i)) = "." Else stool.Rules(stool.Rules.Keys(i)) = ""

                    Case "<%SpaceIfSubSecOrSecNum%>"
                        ' Gives a space when either level carries a number. For example, an
                        ' unnumbered parent with an empty SectionNumberString gives "", while a
                        ' numbered parent alone, or a non-empty subsection number alone, gives "
                        ' ".
                        If (Sec.ParentSection IsNot Nothing AndAlso Sec.ParentSection.IsNumbered) _
                            OrElse Not String.IsNullOrEmpty(Sec.SectionNumberString) Then stool.Rules(stool.Rules.Keys(i)) = " " Else stool.Rules(stool.Rules.Keys(i)) = ""

                    Case "<%DotIfSubSecOrSecNum%>"
                        If (Sec.ParentSection IsNot Nothing AndAlso Sec.ParentSection.IsNumbered) _
                            OrElse Not String.IsNullOrEmpty(Sec.SectionNumberString) Then stool.Rules(stool.Rules.Keys(i)) = "." Else stool.Rules(stool.Rules.Keys(i)) = ""

                    Case "<%TiretIfInSubSec%>"
                        ' These two keys are non-empty only on subsection dividers, so one script
                        ' can add a dash and a space that appear only there.
                        stool.Rules(stool.Rules.Keys(i)) = "—"

                    Case "<%SpaceIfInSubSec%>"
                        stool.Rules(stool.Rules.Keys(i)) = " "
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Mirrors RefreshSectionDividers for SubSection items, reading the SubSec divider options
        ''' and the subSectionShapes templates in the same order of steps.
        ''' </summary>
        Public Overrides Sub RefreshSubSectionDividers(subSectionShapes As Dictionary(Of String, TocTemplateShape), statusDisplay As IStatusDisplay, Optional forceUpdate As Boolean = False, Optional displayWarningMessages As Boolean = True)
            Dim slides = Presentation.Slides
            Dim secs As List(Of TocItem) = PresentationAsTocItem.GetElementsOfType(TocItem.TocItemType.SubSection)

            ' With no subsections, no tool is built and no slide is changed.
            If secs.Count = 0 Then Exit Sub
            Dim zerobefore = PresentationAsTocItem.tocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.ZeroBeforeSecNum
            ' CType throws InvalidCastException here too if the options are not the scripted kind.
            Dim ScriptedCustomAlgoOptions = CType(PresentationAsTocItem.tocOptions.CustomAlgoOptions, TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions)

            If ScriptedCustomAlgoOptions.Sh1SubSecDividerOptions.UseShapeInDividers Then
                ScriptedCustomAlgoOptions.Sh1SubSecDividerOptions.ScriptTool = New ScriptingToolReminder(zerobefore)
                ScriptedCustomAlgoOptions.Sh1SubSecDividerOptions.ScriptTool.InitializeScriptKeysFromText(ScriptedCustomAlgoOptions.Sh1SubSecDividerOptions.script)
            End If
            If ScriptedCustomAlgoOptions.Sh2SubSecDividerOptions.UseShapeInDividers Then
                ScriptedCustomAlgoOptions.Sh2SubSecDividerOptions.ScriptTool = New ScriptingToolReminder(zerobefore)
                ScriptedCustomAlgoOptions.Sh2SubSecDividerOptions.ScriptTool.InitializeScriptKeysFromText(ScriptedCustomAlgoOptions.Sh2SubSecDividerOptions.script)
            End If
            If ScriptedCustomAlgoOptions.Sh3SubSecDividerOptions.UseShapeInDividers Then
                ScriptedCustomAlgoOptions.Sh3SubSecDividerOptions.ScriptTool = New ScriptingToolReminder(zerobefore)
                ScriptedCustomAlgoOptions.Sh3SubSecDividerOptions.ScriptTool.InitializeScriptKeysFromText(ScriptedCustomAlgoOptions.Sh3SubSecDividerOptions.script)
            End If

            ' Declaring the loop variable as SubSection selects the SubSection overload of
            ' FillScriptingTool, so parent-section values and subsection separators are filled.
            For Each sec As SubSection In secs
                ReminderShapesDAL.SetSlideTitle(slides(sec.currentSlideIndex), PresentationAsTocItem.tocOptions.SectionSlideOptions.SlideTitle)
                DeleteExistingTocShapes(slides(sec.currentSlideIndex))
                'displays section number and name in the status window
                SetStatusDisplayDetailsToSection(statusDisplay, sec)
                Dim slide = slides(sec.currentSlideIndex)
                If ScriptedCustomAlgoOptions.Sh1SubSecDividerOptions.UseShapeInDividers Then
                    ' Throws KeyNotFoundException if subSectionShapes lacks the key of an enabled
                    ' shape. The tool is refilled for this subsection before Replace builds the
                    ' text.
                    Dim shape = subSectionShapes(ScriptedAlgoNecessaryShapes.Shape1).PasteShape(slide, True)
                    FillScriptingTool(sec, ScriptedCustomAlgoOptions.Sh1SubSecDividerOptions.ScriptTool)
                    shape.TextFrame.TextRange.Text = ScriptedCustomAlgoOptions.Sh1SubSecDividerOptions.ScriptTool.Replace(ScriptedCustomAlgoOptions.Sh1SubSecDividerOptions.script)
                End If

                If ScriptedCustomAlgoOptions.Sh2SubSecDividerOptions.UseShapeInDividers Then
                    Dim shape = subSectionShapes(ScriptedAlgoNecessaryShapes.Shape2).PasteShape(slide, True)
                    FillScriptingTool(sec, ScriptedCustomAlgoOptions.Sh2SubSecDividerOptions.ScriptTool)
                    shape.TextFrame.TextRange.Text = ScriptedCustomAlgoOptions.Sh2SubSecDividerOptions.ScriptTool.Replace(ScriptedCustomAlgoOptions.Sh2SubSecDividerOptions.script)
                End If

                If ScriptedCustomAlgoOptions.Sh3SubSecDividerOptions.UseShapeInDividers Then
                    Dim shape = subSectionShapes(ScriptedAlgoNecessaryShapes.Shape3).PasteShape(slide, True)
                    FillScriptingTool(sec, ScriptedCustomAlgoOptions.Sh3SubSecDividerOptions.ScriptTool)
                    shape.TextFrame.TextRange.Text = ScriptedCustomAlgoOptions.Sh3SubSecDividerOptions.ScriptTool.Replace(ScriptedCustomAlgoOptions.Sh3SubSecDividerOptions.script)
                End If

            Next
            ScriptedCustomAlgoOptions = Nothing
        End Sub

        ''' <summary>
        ''' Get All title shapes (defined by settings) on the current <paramref name="slide"/>
        ''' </summary>
        ''' <param name="tocOptions"></param>
        ''' <param name="slide">The target slide.</param>
        ''' <returns>All the shape identified as a title</returns>
        Public Overrides Function GetTitleShapes(tocOptions As TocContentOptions, slide As MsPowerPoint.Slide) As List(Of MsPowerPoint.Shape)
            ' TryCast yields Nothing for other option types, in which case an empty list is
            ' returned rather than an error.
            Dim scriptedSpecificAlgoOptions = TryCast(tocOptions.CustomAlgoOptions, TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions)

            If scriptedSpecificAlgoOptions Is Nothing Then Return New List(Of MsPowerPoint.Shape)

            Dim shapeName = GetSectionNameShapeId(scriptedSpecificAlgoOptions, slide)

            ' The returned key (Shape1, Shape2 or Shape3) is the id searched for in the tags of
            ' the slide's shapes.
            Return slide.GetShapesByIdInTags(shapeName).ToList
        End Function

        Private Shared Function GetSectionNameShapeId(options As TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions, slide As MsPowerPoint.Slide) As String
            Dim shapeName As String
            ' The section divider check runs first, so a slide reporting both kinds is treated as
            ' a section divider; any other slide gives Nothing.
            If slide.IsSectionDivider() Then
                shapeName = GetShapeNameMatchingScript(options.Sh1SecDividerOptions, options.Sh2SecDividerOptions, options.Sh3SecDividerOptions, "<%SectionName%>")
            ElseIf slide.IsSubsectionDivider() Then
                shapeName = GetShapeNameMatchingScript(options.Sh1SubSecDividerOptions, options.Sh2SubSecDividerOptions, options.Sh3SubSecDividerOptions, "<%SubSectionName%>")
            Else
                shapeName = Nothing
            End If

            Return shapeName
        End Function

        Private Shared Function GetShapeNameMatchingScript(shape1 As TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions.ShapeScriptingParameters,
                                                           shape2 As TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions.ShapeScriptingParameters,
                                                           shape3 As TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions.ShapeScriptingParameters,
                                                           script As String) As String
            ' Checks shapes 1, 2 and 3 in order and returns the first enabled one whose whole
            ' script equals the placeholder, or Nothing if none does. For example, an Sh1 script
            ' of "<%SectionNum%> <%SectionName%>" and an enabled Sh2 script of "<%sectionname%>"
            ' return Shape2: Sh1 holds more than the placeholder, and case is ignored.
            If ShapeIsUsedAndMatchesScript(shape1, script) Then
                Return ScriptedAlgoNecessaryShapes.Shape1
            ElseIf ShapeIsUsedAndMatchesScript(shape2, script) Then
                Return ScriptedAlgoNecessaryShapes.Shape2
            ElseIf ShapeIsUsedAndMatchesScript(shape3, script) Then
                Return ScriptedAlgoNecessaryShapes.Shape3
            End If
            Return Nothing
        End Function

        Private Shared Function ShapeIsUsedAndMatchesScript(
                                                            shape1 As TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions.ShapeScriptingParameters,
                                                            script As String) As Boolean
            ' Equals is called on the placeholder literal, so a Nothing script in the options
            ' compares as False instead of throwing. A disabled shape never matches, even with the
            ' right script.
            Return shape1.UseShapeInDividers AndAlso script.Equals(shape1.script, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class
End Namespace
