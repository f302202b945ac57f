' Copies slides from one PowerPoint presentation into another while keeping each slide's own
' design, color scheme and background. The source range is first put in ascending slide-index
' order. For each slide, a matching design is looked up in the destination or imported into it,
' and a temporary slide carrying that design and the slide's colors and background is inserted at
' index 1. The source slide is then pasted at index 2, directly after the temporary slide. The
' temporary slide is deleted and the pasted slide is moved to its final index. The async region
' repeats this flow and shares every helper except the paste call.
Imports System.Threading.Tasks
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Extensions.PowerPoint

Namespace Tools

Public NotInheritable Class KeepSourceFormattingCopier

    ''' <summary>
    ''' sourceSlidesCopy defaults to sourceSlides and supplies only the design of each slide, paired
    ''' by position; it is not reordered, so its i-th slide is paired with the i-th slide of the
    ''' sorted range. The return value is a range over the final slide indices in the destination.
    ''' </summary>
    Friend Shared Function CopyPasteSlidesKeepFormatting(sourceSlides As SlideRange, destPres As Presentation, Optional insertionLocation As Integer = -1, Optional sourceSlidesCopy As SlideRange = Nothing) As SlideRange

        If sourceSlidesCopy Is Nothing Then
            sourceSlidesCopy = sourceSlides
        End If

        Log.Info("Copy slides across presentations : start", , NameOf(CopyPasteSlidesKeepFormatting))

        sourceSlides = SortSlideRange(sourceSlides)

        Dim newIds As List(Of Integer) = DoCopyPasteSlidesKeepFormatting(sourceSlides, sourceSlidesCopy, destPres, insertionLocation)

        Log.Info("Copy slides across presentations : success", , NameOf(CopyPasteSlidesKeepFormatting))

        ' Example with insertionLocation -1 and 5 destination slides, copying 2: the first pasted
        ' slide ends at index 6 and the second at index 7, so Range({6, 7}) is returned.
        Return destPres.Slides.Range(newIds.ToArray())

    End Function

    Private Shared Function DoCopyPasteSlidesKeepFormatting(ByVal sourceSlides As SlideRange, ByVal sourceSlidesCopy As SlideRange, ByVal destPres As Presentation, insertionLocation As Integer) As List(Of Integer)

        Dim res As New List(Of Integer)

        For i As Integer = 1 To sourceSlides.Count

            Dim slide As Slide = sourceSlides(i)
            Dim slideCopy As Slide = sourceSlidesCopy(i)


            Dim createdSlide As SlideRange = PasteSlideWithCorrectFormat(slide, slideCopy, destPres)


            ' This runs after the temporary slide has already been deleted in
            ' PasteSlideWithCorrectFormat, so Slides.Count here does not include it.
            Dim newId As Integer = MoveSlide(destPres, insertionLocation, createdSlide)

            res.Add(newId)

            ' Advancing the target keeps the copies in source order. Example: insertionLocation 3
            ' places the slides at 3, 4, 5. With -1 each slide is simply appended after the
            ' previous one.
            If insertionLocation <> -1 Then
                insertionLocation += 1
            End If

        Next

        Return res

    End Function

    Private Shared Function PasteSlideWithCorrectFormat(ByVal sourceSlide As Slide, ByVal sourceSlideCopy As Slide, ByVal destPres As Presentation) As SlideRange

        ' The design comes from the paired copy slide, while the color scheme and background are
        ' later read from sourceSlide itself.
        Dim sourceDesign As Design = sourceSlideCopy.Design
        Dim matchingDesignInDestination As Design = GetMatchingDesignInDestination(destPres, sourceDesign)

        Dim tempSlide As Slide = Nothing

        Try

            ' Any failure while building the temporary slide still reaches the Finally below,
            ' which removes whatever slide was created.
            tempSlide = CreateTemporarySlide(sourceSlide, sourceDesign, matchingDesignInDestination, destPres)

            'copy paste : 2nd position
            Log.Info("Copy slides across presentations : paste second slide", , NameOf(PasteSlideWithCorrectFormat))
            ' Index 2 puts the pasted slide immediately after the temporary slide at index 1.
            Return CopyPasteSlideInSecondPosition(sourceSlide, destPres.Slides)

        Finally

            ' Deleting the temporary slide shifts the pasted slide from index 2 to index 1 before
            ' MoveSlide positions it; the delete also runs when the paste throws.
            If tempSlide IsNot Nothing Then
                tempSlide.Delete()
            End If

        End Try

    End Function

    ''' <summary>
    ''' A destination design matches only when both the design name and its master name equal the
    ''' source's; the first match wins. Nothing means the design must be imported.
    ''' </summary>
    Private Shared Function GetMatchingDesignInDestination(ByVal destPres As Presentation, ByVal sourceDesign As Design) As Design

        Dim sourceMaster As Master = sourceDesign.SlideMaster

        For Each designInDest As Design In destPres.Designs

            If designInDest.Name = sourceDesign.Name AndAlso designInDest.SlideMaster.Name = sourceMaster.Name Then
                Log.Info("Copy slides across presentations : design found in destination pres, apply design", , NameOf(GetMatchingDesignInDestination))
                Return designInDest
            End If

        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' The slide is always added at index 1, either with the first layout of an existing matching
    ''' design or from the first design and then re-designed by import.
    ''' </summary>
    Private Shared Function CreateTemporarySlide(ByVal sourceSlide As Slide, ByVal sourceDesign As Design, ByVal matchingDesignInDestination As Design, ByVal destPres As Presentation) As Slide

        Dim tempSlide As Slide

        If matchingDesignInDestination Is Nothing Then
            tempSlide = AddSlide(destPres)
            ImportDesignIntoSlide(destPres, sourceDesign, tempSlide)
        Else
            tempSlide = AddSlideFromDesign(destPres, matchingDesignInDestination)
        End If

        'deal with changes of the source color scheme
        Log.Info("Copy slides across presentations : apply color scheme", , NameOf(CreateTemporarySlide))
        ' The color scheme is copied from the original source slide, so per-slide color changes
        ' survive even when the design was reused.
        tempSlide.ColorScheme = sourceSlide.ColorScheme


        AdditionalProcessingForSlidesThatDontFollowMasterBackground(sourceSlide, tempSlide)

        Return tempSlide

    End Function

    ''' <summary>
    ''' Imports sourceDesign into destPres by way of tempSlide; the throwaway design exists only for
    ''' the duration of this call.
    ''' </summary>
    Private Shared Sub ImportDesignIntoSlide(ByVal destPres As Presentation, ByVal sourceDesign As Design, ByVal tempSlide As Slide)

        Log.Info("Copy slides across presentations : copy design across pres", , NameOf(ImportDesignIntoSlide))

        '0) create a temp master
        Dim destDesigns = destPres.Designs
        ' A random name keeps the throwaway design from colliding with names left behind by
        ' earlier runs.
        Dim tempDesign As Design = destDesigns.Add(GetRandomDesignName())

        Try

            '1) apply the first design on the state slide
            tempSlide.Design = tempDesign

            '2) copy the source design in place (should be the same as the first white design)
            tempSlide.Design = sourceDesign

            '3) change the name of the new master
            Dim sourceMaster = sourceDesign.SlideMaster


            ' Renaming the resulting master to the source master's name lets the master-name half
            ' of the check in GetMatchingDesignInDestination match it for later slides.
            tempSlide.Design.SlideMaster.Name = sourceMaster.Name

        Finally

            '4) delete the temp white design
            tempDesign.Delete()

        End Try

    End Sub

    ''' <summary>
    ''' Builds 16 characters, each picked independently from A–Z. A new Random is created on every
    ''' call.
    ''' </summary>
    Private Shared Function GetRandomDesignName() As String

        ' Note : method used to rename designs to avoid duplicates
        ' Randomness is needed because even if the name is removed, it is not totally cleaned
        '   That's why using the name of the design is not enough).
        Dim random As New Random()
        ' Repeat yields the alphabet 16 times; each copy contributes one randomly indexed letter.
        Dim chars = Enumerable.Repeat("ABCDEFGHIJKLMNOPQRSTUVWXYZ", 16).[Select](Function(s) s(random.[Next](s.Length))).ToArray()
        Dim result = New String(chars)
        Return result

    End Function

    Private Shared Function AddSlide(ByVal destPres As Presentation) As Slide
        ' Designs is 1-based, so this requires the destination to have at least one design.
        Dim firstDesign As Design = destPres.Designs(1)
        Return AddSlideFromDesign(destPres, firstDesign)
    End Function

    Private Shared Function AddSlideFromDesign(ByVal presentation As Presentation, ByVal design As Design) As Slide
        ' Uses the design's first custom layout. Any placeholders it carries belong to the
        ' temporary slide and are deleted with it.
        Dim customLayout As CustomLayout = design.GetLayouts()(1)
        Return presentation.Slides.AddSlide(1, customLayout)
    End Function

    ''' <summary>
    ''' With -1 the slide goes to the last index, which is the current count; otherwise it goes to
    ''' insertionLocation. The index it ends up at is returned and collected by the caller.
    ''' </summary>
    Private Shared Function MoveSlide(ByVal destPres As Presentation, insertionLocation As Integer, ByVal createdSlide As SlideRange) As Integer

        Log.Info("Copy slides across presentations : move slide", , NameOf(MoveSlide))

        If insertionLocation = -1 Then
            Dim newId As Integer = destPres.Slides.Count
            createdSlide.MoveTo(newId)
            Return newId
        Else
            createdSlide.MoveTo(insertionLocation)
            Return insertionLocation
        End If

    End Function

    ''' <summary>
    ''' Passes through to the internal call, which pastes at index 2.
    ''' </summary>
    Private Shared Function CopyPasteSlideInSecondPosition(ByVal sourceSlide As Slide, ByVal destSlides As Slides) As SlideRange
        Return InternalCopyPasteSlideInSecondPosition(sourceSlide, destSlides)
    End Function

    Private Shared Function InternalCopyPasteSlideInSecondPosition(ByVal sourceSlide As Slide, ByVal destSlides As Slides) As SlideRange
        ' The 2 is the destination index for the paste, right after the temporary slide.
        Return sourceSlide.CopyPasteFunctionToSlides(destSlides, 2)
    End Function


    ''' <summary>
    ''' Copies background settings only for source slides that do not follow their master
    ''' background. Any exception is logged and swallowed, so a background problem never aborts the
    ''' copy.
    ''' </summary>
    Private Shared Sub AdditionalProcessingForSlidesThatDontFollowMasterBackground(ByVal sourceSlide As Slide, ByVal tempSlide As Slide)

        Try

            ' Manage Slides that are not background followers
            If sourceSlide.FollowMasterBackground = MsoTriState.msoFalse Then

                ' The temporary slide must stop following its master first; otherwise its own
                ' background fill would not apply.
                tempSlide.FollowMasterBackground = MsoTriState.msoFalse

                With tempSlide.Background.Fill

                    ' Visibility and both colors are copied for every fill type before the
                    ' type-specific call below rebuilds the fill style.
                    .Visible = sourceSlide.Background.Fill.Visible
                    .ForeColor = sourceSlide.Background.Fill.ForeColor
                    .BackColor = sourceSlide.Background.Fill.BackColor

                End With

                Select Case sourceSlide.Background.Fill.Type

                    Case MsoFillType.msoFillTextured
                        Select Case sourceSlide.Background.Fill.TextureType
                            ' Only preset textures are reproduced; user-defined textures keep just
                            ' the colors copied above.
                            Case MsoTextureType.msoTexturePreset
                                tempSlide.Background.Fill.PresetTextured(sourceSlide.Background.Fill.PresetTexture)
                        End Select

                    Case MsoFillType.msoFillSolid
                        ' Transparency is reset to fully opaque before applying a solid fill with
                        ' the copied fore color.
                        tempSlide.Background.Fill.Transparency = 0.0
                        tempSlide.Background.Fill.Solid()

                    Case MsoFillType.msoFillPatterned
                        ' Fill is patterned
                        ' Set pattern
                        tempSlide.Background.Fill.Patterned(sourceSlide.Background.Fill.Pattern)

                    Case MsoFillType.msoFillGradient
                        ' Fill is gradient
                        Select Case sourceSlide.Background.Fill.GradientColorType
                            Case MsoGradientColorType.msoGradientTwoColors
                                ' Gradient has only two colors
                                ' Set the gradient style and variant
                                tempSlide.Background.Fill.TwoColorGradient(sourceSlide.Background.Fill.GradientStyle, sourceSlide.Background.Fill.GradientVariant)
                            Case MsoGradientColorType.msoGradientPresetColors
                                ' Gradient has preset colors
                                ' Set the gradient style, variant, and preset
                                tempSlide.Background.Fill.PresetGradient(sourceSlide.Background.Fill.GradientStyle, sourceSlide.Background.Fill.GradientVariant, sourceSlide.Background.Fill.PresetGradientType)
                            ' OneColorGradient needs the degree as well as the style and variant
                            ' to reproduce the tint or shade.
                            Case MsoGradientColorType.msoGradientOneColor
                                ' Gradient has one color and a color and tint or shade
                                ' Set the gradient style, variant, and degree
                                tempSlide.Background.Fill.OneColorGradient(sourceSlide.Background.Fill.GradientStyle, sourceSlide.Background.Fill.GradientVariant, sourceSlide.Background.Fill.GradientDegree)
                        End Select

                    ' A background-type fill needs no extra step. Picture and other fill types not
                    ' listed also get only the colors copied above.
                    Case MsoFillType.msoFillBackground
                        Exit Select

                End Select

            End If


        Catch ex As Exception
            Log.Error("Copy slides across presentations", ex)
        End Try


    End Sub

    ''' <summary>
    ''' Rebuilds the range in ascending slide-index order, for example a selection of {5, 2, 3}
    ''' becomes {2, 3, 5}. A range of zero or one slide is returned unchanged.
    ''' </summary>
    Private Shared Function SortSlideRange(sourceSlides As SlideRange) As SlideRange

        'Reorder slideRange
        If sourceSlides.Count > 1 Then

            Dim list As New List(Of Integer)
            For i As Integer = 1 To sourceSlides.Count
                Dim slide = sourceSlides(i)
                list.Add(slide.SlideIndex)
            Next

            'sort
            list.Sort()

            ' The range's Parent is cast to Presentation, so this expects a range taken from a
            ' presentation's Slides collection.
            Dim destSlide = DirectCast(sourceSlides.Parent, Presentation)
            sourceSlides = destSlide.Slides.Range(list.ToArray())

        End If

        Return sourceSlides

    End Function

#Region "Async"

    ''' <summary>
    ''' Same contract as CopyPasteSlidesKeepFormatting. Sorting, design lookup, temporary-slide
    ''' setup and moving stay synchronous; only the paste is awaited.
    ''' </summary>
    Friend Shared Async Function CopyPasteSlidesKeepFormattingAsync(sourceSlides As SlideRange, destPres As Presentation, Optional insertionLocation As Integer = -1,
                                                                    Optional sourceSlidesCopy As SlideRange = Nothing) As Task(Of SlideRange)

        If sourceSlidesCopy Is Nothing Then
            sourceSlidesCopy = sourceSlides
        End If

        Log.Info("Copy slides across presentations : start", , NameOf(CopyPasteSlidesKeepFormattingAsync))

        sourceSlides = SortSlideRange(sourceSlides)

        Dim newIds As List(Of Integer) = Await DoCopyPasteSlidesKeepFormattingAsync(sourceSlides, sourceSlidesCopy, destPres, insertionLocation)

        Log.Info("Copy slides across presentations : success", , NameOf(CopyPasteSlidesKeepFormattingAsync))

        Return destPres.Slides.Range(newIds.ToArray())

    End Function

    Private Shared Async Function DoCopyPasteSlidesKeepFormattingAsync(ByVal sourceSlides As SlideRange, ByVal sourceSlidesCopy As SlideRange, ByVal destPres As Presentation, insertionLocation As Integer) As Task(Of List(Of Integer))

        Dim res As New List(Of Integer)

        For i As Integer = 1 To sourceSlides.Count

            Dim slide As Slide = sourceSlides(i)
            Dim slideCopy As Slide = sourceSlidesCopy(i)


            ' Slides are processed one at a time; each paste is awaited before the next temporary
            ' slide is built, because every iteration relies on index 1 and index 2 in the
            ' destination.
            Dim createdSlide As SlideRange = Await PasteSlideWithCorrectFormatAsync(slide, slideCopy, destPres)


            Dim newId As Integer = MoveSlide(destPres, insertionLocation, createdSlide)

            res.Add(newId)

            If insertionLocation <> -1 Then
                insertionLocation += 1
            End If

        Next

        Return res

    End Function

    Private Shared Async Function PasteSlideWithCorrectFormatAsync(ByVal sourceSlide As Slide, ByVal sourceSlideCopy As Slide, ByVal destPres As Presentation) As Task(Of SlideRange)

        Dim sourceDesign As Design = sourceSlideCopy.Design
        Dim matchingDesignInDestination As Design = GetMatchingDesignInDestination(destPres, sourceDesign)

        Dim tempSlide As Slide = Nothing

        Try

            tempSlide = CreateTemporarySlide(sourceSlide, sourceDesign, matchingDesignInDestination, destPres)

            'copy paste : 2nd position
            Log.Info("Copy slides across presentations : paste second slide", , NameOf(PasteSlideWithCorrectFormatAsync))
            ' The Await sits inside the Try, so the Finally deletes the temporary slide only after
            ' the asynchronous paste has completed or failed.
            Return Await CopyPasteSlideInSecondPositionAsync(sourceSlide, destPres.Slides)

        Finally

            If tempSlide IsNot Nothing Then
                tempSlide.Delete()
            End If

        End Try

    End Function

    Private Shared Async Function CopyPasteSlideInSecondPositionAsync(ByVal sourceSlide As Slide, ByVal destSlides As Slides) As Task(Of SlideRange)
        Return Await InternalCopyPasteSlideInSecondPositionAsync(sourceSlide, destSlides)
    End Function

    Private Shared Async Function InternalCopyPasteSlideInSecondPositionAsync(ByVal sourceSlide As Slide, ByVal destSlides As Slides) As Task(Of SlideRange)
        ' Index 2 places the pasted slide right after the temporary slide, as in the synchronous
        ' path.
        Return Await sourceSlide.CopyPasteFunctionToSlidesAsync(destSlides, 2)
    End Function

#End Region

End Class

End Namespace
