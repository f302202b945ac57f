Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Core
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions.PowerPoint

Namespace Tools.Extensions.PowerPoint

    Public Module PptDesignExtensions

        ''' <summary>
        ''' Gets the major (for titles) and minor (for contents) fonts defined in the presentation theme.
        ''' </summary>
        ''' <param name="design">The design to get principal font names from.</param>
        ''' <returns>The font names of titles and contents fonts.</returns>
        ''' <remarks>Other theme font such as Asian, Cyrillic, etc... may be added there if needed.</remarks>
        <System.Runtime.CompilerServices.Extension()>
        Public Function GetMajorAndMinorFontNames(design As Design) As (titlesFontName As String, contentsFontName As String)
            ' Any failure along the master, theme and font chain is logged and gives Nothing, here
            ' a tuple whose two names are both Nothing.
            Try
                Dim master As Master = design.SlideMaster
                Dim officeTheme As OfficeTheme = master.Theme
                Dim themeFontScheme As ThemeFontScheme = officeTheme.ThemeFontScheme
                Dim titlesFont As ThemeFonts = themeFontScheme.MajorFont
                Dim contentsFont As ThemeFonts = themeFontScheme.MinorFont
                ' Only the Latin script face is read; East Asian and complex-script theme fonts
                ' are ignored.
                Return (titlesFont.Item(MsoFontLanguageIndex.msoThemeLatin).Name,
                    contentsFont.Item(MsoFontLanguageIndex.msoThemeLatin).Name)
            Catch ex As Exception
                Log.Error("Couldn't retrieve the theme's default font name from design.", ex)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Gets the custom layouts of the design's slide master.
        ''' </summary>
        ''' <param name="design">The design to get the layouts from.</param>
        ''' <returns>The custom layouts of the design's slide master.</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function GetLayouts(design As Design) As CustomLayouts
            Return design.SlideMaster.CustomLayouts
        End Function

        ''' <summary>
        ''' Clones the design into its parent presentation.
        ''' </summary>
        ''' <param name="sourceDesign">The design to clone.</param>
        ''' <returns>The cloned design, or Nothing if the parent presentation can't be found.</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function Clone(sourceDesign As Design) As Design
            Dim sourcePresentation As Presentation = FindParentPresentation(sourceDesign)
            ' -1 is the parameter's default, which adds the clone at the end of the Designs
            ' collection. Nothing when no parent presentation is found, so callers must check.
            Return If(sourcePresentation IsNot Nothing, sourcePresentation.Designs.Clone(sourceDesign, -1), Nothing)
        End Function

        ''' <summary>
        ''' Finds the parent Presentation of a given Design object.
        ''' </summary>
        ''' <param name="design">The design object from which to find the parent presentation.</param>
        ''' <returns>The parent presentation.</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function FindParentPresentation(ByVal design As Design) As Presentation
            ' Only a Master or Slide parent is followed, one level up; any other parent, or a
            ' grandparent that isn't a Presentation, gives Nothing.
            Dim parentMaster As Master = TryCast(design.Parent, Master)
            If parentMaster IsNot Nothing Then
                Return TryCast(parentMaster.Parent, Presentation)
            End If
            Dim parentSlide As Slide = TryCast(design.Parent, Slide)
            If parentSlide IsNot Nothing Then
                Return TryCast(parentSlide.Parent, Presentation)
            End If
            Return Nothing
        End Function
    End Module
End Namespace
