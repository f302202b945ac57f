Imports System.Xml.Serialization
Imports Microsoft.Office.Core
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.CustomAlgo

Namespace PowerpointToolbox.TOCV3

    ''' <summary>
    ''' The standard table-of-contents algorithm: the three data-access objects that draw the
    ''' agenda, the dividers and the reminders. Subclasses change the DALs and the identifying
    ''' members. The algorithm in use is stored by UID in the presentation tag
    ''' TagKeys.PresentationTags.Toc.AlgoID.
    ''' </summary>
    Public Class TOCalgorithm

        Public Const StandardAlgoUID As String = "Standard"

        Public ReadOnly Property CustomReminderShapesDAL As ReminderShapesDAL
        Public ReadOnly Property CustomTocSlideDAL As SlideDAL
        Public ReadOnly Property CustomTocShapesDAL As ShapeDAL

        Public Sub New(reminderShapesDAL As ReminderShapesDAL, slideDAL As SlideDAL, shapeDAL As ShapeDAL)
            CustomReminderShapesDAL = reminderShapesDAL
            CustomTocSlideDAL = slideDAL
            CustomTocShapesDAL = shapeDAL
        End Sub

        Public Overridable ReadOnly Property UID As String
            Get
                Return StandardAlgoUID
            End Get
        End Property

        Public Overridable ReadOnly Property Name As String
            Get
                Return "Standard"
            End Get
        End Property

        Public Overridable ReadOnly Property Description As String
            Get
                Return "Base algorithm"
            End Get
        End Property

        Public Overridable ReadOnly Property DefautOptions As TocContentOptions
            Get
                Return New TocContentOptions()
            End Get
        End Property

        ''' <summary>
        ''' The UID stored on the presentation; a presentation without the tag uses the standard
        ''' algorithm.
        ''' </summary>
        Public Shared Function GetAlgoUID(pres As MsPowerPoint.Presentation) As String
            If Not IsAlgoAttachedToPres(pres) Then Return StandardAlgoUID
            Return TagKeys.PresentationTags.GetFromPres(pres, TagKeys.PresentationTags.Toc.AlgoID)
        End Function

        Public Shared Function IsAlgoAttachedToPres(pres As MsPowerPoint.Presentation) As Boolean
            Return TagKeys.PresentationTags.IsFoundOnPres(pres, TagKeys.PresentationTags.Toc.AlgoID)
        End Function

        Public Overridable Sub AttachAlgoToPres(pres As MsPowerPoint.Presentation)
            pres.Tags.Add(TagKeys.PresentationTags.Toc.AlgoID, UID)
        End Sub

        ''' <summary>
        ''' Options that only some algorithms read. Stored with TocContentOptions by the
        ''' XmlSerializer, so each subclass is named here.
        ''' </summary>
        <Serializable()>
        <XmlInclude(GetType(TocAlgoMessier.MessierpecificAlgoOptions))>
        <XmlInclude(GetType(TocAlgoScriptedShapes.ScriptedSpecificAlgoOptions))>
        Public Class SpecificAlgoOptions

            Public CustomBaseAlgoOptions As New BaseAlgoOptions

            ''' <summary>
            ''' Options of the base drawing (ShapeDAL) that every algorithm reads.
            ''' </summary>
            <Serializable()>
            Public Class BaseAlgoOptions
                Public ShowSectionNums As Boolean = True
                Public ShowSlideIndex As Boolean = True
                Public DisplayTOCOnTwocolumns As Boolean = True
                Public ForceDisplayTOCOnTwocolumns As Boolean = False
                Public UseSlideTitleAsSubSectionMarker As Boolean = False
                Public Scripts As New NumberingScripts
                Public currentItemFormat As New CurrentItemFormatting
                Public Lines As New LinesOptions
                Public nonCurrentItemAttenuation As New Attenuation
                Public myColorOfNonCurrentItems As New FixedColor
                Public ManVerticalSpacing As New ManualVerticalSpacing
                Public SlideTitleAsSectionMarker As New SlideTitleReminder

                ''' <summary>
                ''' Texts written around section, subsection and slide numbers.
                ''' </summary>
                <Serializable()>
                Public Class NumberingScripts
                    Public BeforeSecNum As String = ""
                    Public AfterSecNum As String = ""
                    Public BeforeSubSecNum As String = ""
                    Public AfterSubSecNum As String = ""
                    Public BeforeSubSecTitle As String = ""
                    Public BeforeSlideIndex As String = ""
                    Public ZeroBeforeSecNum As Boolean = False
                End Class

                ''' <summary>
                ''' How the current item stands out on a divider: a banner behind it, bold text.
                ''' </summary>
                <Serializable()>
                Public Class CurrentItemFormatting
                    Public UseBanner As Boolean = False
                    Public ForceBold As Boolean = False
                    Public ApplyToSubSections As Boolean = False
                    Public ApplyToSectionsOnSubSectionDividers As Boolean = False
                    Public BannerFillR As Integer = 242
                    Public BannerFillG As Integer = 242
                    Public BannerFillB As Integer = 242
                    Public UseSubSecSpecificBanner As Boolean = False
                    Public SubSecBannerFillR As Integer = 242
                    Public SubSecBannerFillG As Integer = 242
                    Public SubSecBannerFillB As Integer = 242
                End Class

                <Serializable()>
                Public Class LinesOptions
                    Public UseLineBelowSections As Boolean = False
                    Public LineBelowSection As New LineFormat
                End Class

                <Serializable()>
                Public Class LineFormat
                    Public R As Integer = 0
                    Public G As Integer = 0
                    Public B As Integer = 0
                    Public Weight As Single = 0.75
                    Public XOffset As Single = 0
                    Public YOffset As Single = 0

                    ''' <summary>
                    ''' Draws the line from (x1, y1) to (x2, y2) moved by the offsets, tagged as a
                    ''' TOC shape so the next refresh removes it with the others.
                    ''' </summary>
                    Public Function Insert(shapes As MsPowerPoint.Shapes, x1 As Single, y1 As Single, x2 As Single, y2 As Single) As MsPowerPoint.Shape
                        Dim line As MsPowerPoint.Shape = shapes.AddLine(x1 + XOffset, y1 + YOffset, x2 + XOffset, y2 + YOffset)
                        line.Line.ForeColor.RGB = RGB(R, G, B)
                        line.Line.Weight = Weight
                        line.Tags.Add("TOCSHAPE", "A")
                        Return line
                    End Function
                End Class

                ''' <summary>
                ''' Non-current items are faded toward white by Shading (0 keeps the color, 1 gives
                ''' white).
                ''' </summary>
                <Serializable()>
                Public Class Attenuation
                    Public Shading As Single = 0.5F

                    Public Sub FormatAsNonCurrentItem(fill As MsPowerPoint.ColorFormat, fontColor As MsPowerPoint.ColorFormat)
                        If fill IsNot Nothing Then fill.RGB = Attenuate(fill.RGB)
                        If fontColor IsNot Nothing Then fontColor.RGB = Attenuate(fontColor.RGB)
                    End Sub

                    Private Function Attenuate(rgbColor As Integer) As Integer
                        Dim r As Integer = rgbColor And &HFF
                        Dim g As Integer = (rgbColor >> 8) And &HFF
                        Dim b As Integer = (rgbColor >> 16) And &HFF
                        Return RGB(Fade(r), Fade(g), Fade(b))
                    End Function

                    Private Function Fade(component As Integer) As Integer
                        Return CInt(Math.Round(component + (255 - component) * Math.Min(Math.Max(Shading, 0), 1)))
                    End Function
                End Class

                <Serializable()>
                Public Class FixedColor
                    Public UseFixedColor As Boolean = False
                    Public R As Integer = 128
                    Public G As Integer = 128
                    Public B As Integer = 128

                    Public Function toRGB() As Integer
                        Return RGB(R, G, B)
                    End Function
                End Class

                ''' <summary>
                ''' Spaces before each kind of line of the agenda; all zero means "not set yet".
                ''' </summary>
                <Serializable()>
                Public Class VerticalSpacing
                    Public SpaceBeforeSections As Single
                    Public SpaceBeforeSubSections As Single
                    Public SpaceBeforeSlides As Single
                End Class

                <Serializable()>
                Public Class ManualVerticalSpacing
                    Public UseManualSpacing As Boolean = False
                    Public UseSpecificSpacingForSecDivider As Boolean = False
                    Public UseSpecificSpacingForSubSecDivider As Boolean = False
                    Public ManualSpacing As New VerticalSpacing
                    Public ManualSpacingSections As New VerticalSpacing
                    Public ManualSpacingSubSections As New VerticalSpacing
                End Class

                ''' <summary>
                ''' Writes a scripted reminder into each slide's title (ElbeTro).
                ''' </summary>
                <Serializable()>
                Public Class SlideTitleReminder
                    Public UseTitleAsReminder As Boolean = False
                    Public script As String = ""
                    <XmlIgnore()> <NonSerialized()> Public ScriptTool As ScriptingToolReminder
                End Class
            End Class
        End Class
    End Class
End Namespace
