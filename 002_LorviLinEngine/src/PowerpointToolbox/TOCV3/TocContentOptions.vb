' Holds the table-of-contents settings of a presentation and moves them to and from a presentation
' tag as XML. Template-level capabilities are serialized fields: what TOC, section and subsection
' slides may contain, the numbering schemes, layouts and reminders. The user's per-presentation
' choices live in UserPresentationOptions, and the XmlIgnore properties combine the two, so a user
' choice takes effect only when the matching capability allows it. GetFromPres and FromXml rebuild
' an instance, while SaveOnPres and ToXml write one. AreOptionsAttachedPres lets a caller check
' for the tag first, because GetFromPres throws when the tag is missing.
Option Explicit On
Option Infer Off
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Runtime.Serialization
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Attributes
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

Namespace PowerpointToolbox.TOCV3

    ''' <summary>
    ''' Stored as XML under the presentation tag "LorviLinTocOptions". Members marked XmlIgnore are
    ''' not written and are read from UserPresentationOptions instead.
    ''' </summary>
    <System.Serializable(), SerializedIn("TocContentOptions", Method.XmlSerializer, "Stored in the Presentation Tags")>
    Public Class TocContentOptions

        ''' <summary>
        ''' The Can flags on these three option objects gate the user choices exposed by the
        ''' properties below.
        ''' </summary>
        Public TocSlidesOptions As LorviLin.Engine.PowerpointToolbox.TOCV3.Options.TocSlideContentOptions

        Public SectionSlideOptions As LorviLin.Engine.PowerpointToolbox.TOCV3.Options.SectionContentOptions

        Public SubSectionSlideOptions As LorviLin.Engine.PowerpointToolbox.TOCV3.Options.SubSectionContentOptions

        ''' <summary>
        ''' Two backing fields feed SubSectionsCanHaveSlide. The setter keeps them equal, and the
        ''' getter ORs them, so either field set to True reads as True.
        ''' </summary>
        Dim _subSectionhaveSlide As Boolean

        Dim _subSectionsCanHaveSlide As Boolean
        ''' <summary>
        ''' The XML element name is XmlSubSectionsHaveSlide rather than the property name. Renaming
        ''' that element would stop existing tags from supplying this value.
        ''' </summary>
        <ComponentModel.Description("If set to true, subsections *can* have a divider slide. Users will choose to have them or not."), XmlElement("XmlSubSectionsHaveSlide"), ComponentModel.Browsable(False)> Public Property SubSectionsCanHaveSlide As Boolean
            Get
                Return _subSectionhaveSlide OrElse _subSectionsCanHaveSlide
            End Get
            Set(value As Boolean)
                _subSectionhaveSlide = value
                _subSectionsCanHaveSlide = value
            End Set
        End Property

        ''' <summary>
        ''' True only when subsections can have a slide and the user's nullable choice passes
        ''' IsNullOr(True). The setter stores only the user's choice, so assigning True while
        ''' SubSectionsCanHaveSlide is False still reads back as False.
        ''' </summary>
        <ComponentModel.Browsable(False), XmlIgnoreAttribute> Public Property SubSectionsHaveSlide As Boolean
            Get
                Return SubSectionsCanHaveSlide AndAlso UserPresentationOptions.SubSectionsHaveSlide.IsNullOr(True)
            End Get
            Set(ByVal value As Boolean)
                UserPresentationOptions.SubSectionsHaveSlide = New Nullable(Of Boolean)(value)
            End Set
        End Property

        ''' <summary>
        ''' Unlike the other XmlIgnore properties, this one has no capability flag gating it; it
        ''' reads and writes the user option directly.
        ''' </summary>
        <ComponentModel.Browsable(False), XmlIgnoreAttribute> Public Property SectionsHaveSlide As Boolean
            Get
                Return UserPresentationOptions.SectionsHaveSlide
            End Get
            Set(value As Boolean)
                UserPresentationOptions.SectionsHaveSlide = value
            End Set
        End Property

        ''' <summary>
        ''' This follows the same pattern: the capability on TocSlidesOptions is ANDed with the
        ''' user's choice, and only the choice is written.
        ''' </summary>
        <ComponentModel.Browsable(False), XmlIgnoreAttribute> Public Property TOCSlidesContainSubsectionTitles As Boolean
            Get
                Return TocSlidesOptions.CanContainSubSectionTitles AndAlso UserPresentationOptions.TOCSlidesContainSubsectionTitles.IsNullOr(True)
            End Get
            Set(ByVal value As Boolean)
                UserPresentationOptions.TOCSlidesContainSubsectionTitles = New Nullable(Of Boolean)(value)
            End Set
        End Property

        <ComponentModel.Description("If set to false, consecutive slides with the same title will not be repeated in the TOC.")>
        Public Property AllowDuplicateTitleSlides As Boolean

        <ComponentModel.Description("If set to false, slides with empty titles will not appear in the TOC.")>
        Public Property ShowEmptySlideTitles As Boolean

        ''' <summary>
        ''' OnDeserializing is honored by formatter-based deserialization, not by XmlSerializer, so
        ''' this default of True applies only on that path. The constructor sets False.
        ''' </summary>
        <OnDeserializing()>
        Private Sub InitializeOptionalMembers(ByVal context As StreamingContext)
            ShowEmptySlideTitles = True
        End Sub

        <ComponentModel.Browsable(False), XmlIgnoreAttribute> Public Property TOCSlidesContainSlideTitles As Boolean
            Get
                Return TocSlidesOptions.CanContainSlideTitles AndAlso UserPresentationOptions.TOCSlidesContainSlideTitles.IsNullOr(True)
            End Get
            Set(ByVal value As Boolean)
                UserPresentationOptions.TOCSlidesContainSlideTitles = New Nullable(Of Boolean)(value)
            End Set
        End Property

        ''' <summary>
        ''' These two properties are gated by SectionSlideOptions capabilities. The next one is
        ''' gated by SubSectionSlideOptions.
        ''' </summary>
        <ComponentModel.Browsable(False), XmlIgnoreAttribute> Public Property SectionDividersContainOwnSubSections As Boolean
            Get
                Return SectionSlideOptions.CanContainOwnSubSections AndAlso UserPresentationOptions.SectionDividersContainOwnSubSections.IsNullOr(True)
            End Get
            Set(ByVal value As Boolean)
                UserPresentationOptions.SectionDividersContainOwnSubSections = New Nullable(Of Boolean)(value)
            End Set
        End Property

        <ComponentModel.Browsable(False), XmlIgnoreAttribute> Public Property SectionDividersContainOwnSlideTitles As Boolean
            Get
                Return SectionSlideOptions.CanContainOwnSlideTitles AndAlso UserPresentationOptions.SectionDividersContainOwnSlideTitles.IsNullOr(True)
            End Get
            Set(ByVal value As Boolean)
                UserPresentationOptions.SectionDividersContainOwnSlideTitles = New Nullable(Of Boolean)(value)
            End Set
        End Property
        <ComponentModel.Browsable(False), XmlIgnoreAttribute> Public Property SubSectionDividersContainOwnSlideTitles As Boolean
            Get
                Return SubSectionSlideOptions.CanContainOwnSlideTitles AndAlso UserPresentationOptions.SubSectionDividersContainOwnSlideTitles.IsNullOr(True)
            End Get
            Set(ByVal value As Boolean)
                UserPresentationOptions.SubSectionDividersContainOwnSlideTitles = New Nullable(Of Boolean)(value)
            End Set
        End Property
        ''' <summary>
        ''' The constructor sets this option to FullArabic and the appendix option to
        ''' RomanAndLetters. The two schemes are independent of each other.
        ''' </summary>
        <ComponentModel.Description("Defines the way sections are numbered."), ComponentModel.Browsable(False)>
        Public Property NumberingOption As NumberingOptions
        <ComponentModel.Description("Defines the way appendices are numbered."), ComponentModel.Browsable(False)>
        Public Property NumberingOptionForAppendix As NumberingOptions

        Public UsedSlideLayouts As LorviLin.Engine.PowerpointToolbox.TOCV3.Options.UsedLayouts

        Public ActiveReminders As LorviLin.Engine.PowerpointToolbox.TOCV3.Options.ReminderScripts

        ''' <summary>
        ''' OptionalField lets formatter-based deserialization accept data written without these
        ''' fields instead of failing.
        ''' </summary>
        <OptionalField()> Public HardRefreshRequired As Boolean

        <OptionalField()> Public CustomAlgoOptions As TOCalgorithm.SpecificAlgoOptions

        ''' <summary>
        ''' The XmlIgnore getters and setters read and write this object. The constructor creates a
        ''' fresh instance so they have something to use.
        ''' </summary>
        <NonSerialized()> Public UserPresentationOptions As UserPresentationOptions

        ''' <summary>
        ''' The defaults turn every content capability on except parentless slide titles on TOC
        ''' slides. They also allow subsection slides and duplicate titles, hide empty titles, and
        ''' set all three slide titles to "Table of contents".
        ''' </summary>
        Friend Sub New()
            HardRefreshRequired = False
            SubSectionsCanHaveSlide = True
            AllowDuplicateTitleSlides = True
            ShowEmptySlideTitles = False

            TocSlidesOptions = New Options.TocSlideContentOptions() With {
                .CanContainSlideTitles = True,
                .CanContainSubSectionTitles = True,
                .ContainsParentLessSlidesTitles = False,
                .ContainsParentlessSubsections = True,
                .ContainsAppendix = True,
                .ContainsUnNumberedSections = True,
                .SlideTitle = "Table of contents"
            }
            SectionSlideOptions = New Options.SectionContentOptions() With {
                .ContainsOtherSections = True,
                .ContainsOthersSubsection = True,
                .CanContainOwnSlideTitles = True,
                .CanContainOwnSubSections = True,
                .containsAppendix = True,
                .containsUnnumberedSections = True,
                .SlideTitle = "Table of contents"
            }
            SubSectionSlideOptions = New Options.SubSectionContentOptions() With {
                .ContainsOtherSections = True,
                .ContainsOtherSubsections = True,
                .CanContainOwnSlideTitles = True,
                .ContainsParentSection = True,
                .containsAppendix = True,
                .containsUnnumberedSections = True,
                .SlideTitle = "Table of contents"
            }
            CustomAlgoOptions = New TOCalgorithm.SpecificAlgoOptions
            ActiveReminders = New Options.ReminderScripts
            NumberingOption = New NumberingOptions(NumberingOptions.NumberingTypes.FullArabic)
            NumberingOptionForAppendix = New NumberingOptions(NumberingOptions.NumberingTypes.RomanAndLetters)
            UsedSlideLayouts = New Options.UsedLayouts
            UserPresentationOptions = New UserPresentationOptions
        End Sub

        ''' <summary>
        ''' Concatenates, in list order, each item's SlideId, Name, runtime type name and, for
        ''' sections and subsections, SectionNumberString. An empty list gives an empty string. A
        ''' change in any of these values, or in the item order, usually changes the result.
        ''' </summary>
        Public Function ContentToString(content As List(Of TocItem)) As String
            Dim result As String = ""
            For Each contentItem As TocItem In content
                result = result & contentItem.SlideId & contentItem.Name & contentItem.GetType.ToString
                If contentItem.Type = TocItem.TocItemType.Section OrElse contentItem.Type = TocItem.TocItemType.SubSection Then
                    ' Subsection items are cast to Section here too, so they must be castable to
                    ' Section or DirectCast throws.
                    result = result & DirectCast(contentItem, Section).SectionNumberString
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Checks that options are stored on the presentation
        ''' </summary>
        ''' <param name="pres"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Shared Function AreOptionsAttachedPres(pres As MsPowerPoint.Presentation) As Boolean
            ' Checks only that the tag is present, not that its XML can be parsed, so GetFromPres
            ' can still throw afterwards.
            Return TagKeys.PresentationTags.IsFoundOnPres(pres, "LorviLinTocOptions")
        End Function


        ''' <summary>
        ''' Load Toc options from presentation
        ''' </summary>
        ''' <param name="pres"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Shared Function GetFromPres(pres As MsPowerPoint.Presentation) As TocContentOptions
            Log.Info($"Retrieving Toc Option from presentation {pres.Name}")
            ' A missing tag and an unreadable one both end in the same TocException with a generic
            ' message. The original exception is logged but not attached.
            If TagKeys.PresentationTags.IsFoundOnPres(pres, "LorviLinTocOptions") Then
                Dim tocoptionsStr As String = TagKeys.PresentationTags.GetFromPres(pres, "LorviLinTocOptions")
                Dim options As TocContentOptions
                Try
                    options = FromXml(tocoptionsStr)
                    Log.Info($"Retrieving toc options : success")
                Catch ex As Exception
                    Log.Fatal("Retrieving toc options : failure with exception", ex)
                    Throw New TocException(LorviLin.Common.Language.Messages.PowerPoint.Toc.TocSystemUnexpectedBehavior)
                End Try
                Return options
            Else
                Log.Fatal("Retrieving toc options : failed because no option tag was found")
                Throw New TocException(LorviLin.Common.Language.Messages.PowerPoint.Toc.TocSystemUnexpectedBehavior)
            End If
        End Function

        ''' <summary>
        ''' Rebuild Options from string
        ''' </summary>
        ''' <param name="optionString">For example : Dim opt as string = TagKeys.PresentationTags.GetFromPres("LorviLinTocOptions")</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Shared Function FromXml(ByVal optionString As String) As TocContentOptions
            ' A new XmlSerializer is built on each call. The text must be XML written by ToXml for
            ' this type. XmlIgnore members are not in the text, so they are not restored from it.
            Dim x As New Xml.Serialization.XmlSerializer(GetType(TocContentOptions))
            Using reader As StringReader = New StringReader(optionString)
                Return DirectCast(x.Deserialize(reader), TocContentOptions)
            End Using
        End Function

        ''' <summary>
        ''' Store options in a presentation
        ''' </summary>
        ''' <param name="pres"></param>
        ''' <remarks></remarks>
        Friend Sub SaveOnPres(pres As MsPowerPoint.Presentation)
            ' Writes under the same key that AreOptionsAttachedPres and GetFromPres read. User
            ' choices behind the XmlIgnore properties are not part of this tag.
            Log.Info($"Serializing Toc Option to presentation {pres.Name}")
            Dim TocOptionsStr As String
            TocOptionsStr = ToXml()
            pres.Tags.Add("LorviLinTocOptions", TocOptionsStr)
            Log.Info($"Storing toc options : success")
        End Sub


        ''' <summary>
        ''' Produces a string that can be store in tags from current options
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function ToXml() As String
            ' Uses the same serializer type as FromXml, so text written here can be read back
            ' there.
            Dim ser As New Xml.Serialization.XmlSerializer(GetType(TocContentOptions))
            Using stringWrite As New StringWriter()
                ser.Serialize(stringWrite, Me)
                Dim xml As String = stringWrite.ToString()
                Log.Info($"Serialize toc options : success")
                Return xml
            End Using
        End Function

    End Class
End Namespace
