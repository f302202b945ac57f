Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.Windows.Controls
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.TOCV3.Objects.TitleSlide
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Scripting
Imports LorviLin.Engine.Tools.UI.WPF.Toasters
Imports LorviLin.Stats.Tracking

Namespace PowerpointToolbox.TOCV3

#Region "Data class"

    ''' <summary>
    ''' Class to handle the global header/footer in table of contents :
    ''' - Content ones will be usable as tag variables
    ''' - Automatic ones will be evaluated at generation
    ''' </summary>
    ''' <remarks></remarks>
    Public Class FooterWrapper

#Region "Properties"

#Region "Static auto content keys"

        ''' <summary>
        ''' Keys for the auto temporal elements in the footers (they use relative date & time so have to be handled specifically)
        ''' </summary>
        ''' <remarks>They are set in the footer just as the others (content shape) but will be instantly evaluated and their value will be :
        ''' the one corresponding when creating on the OS</remarks>
        <System.Reflection.Obfuscation(Exclude:=True)> Public Enum AutoContentScripts
            FrenchDate = 1 'These are not translatable (should not as well as being setup fixed references)
        End Enum

        ''' <summary>
        ''' For each AutoContent item of design language, the corresponding item key in the scripting tool
        ''' </summary>
        ''' <remarks>As we are not able to localise the date format in C#, we specifically have to handle the French date
        ''' To add a new language, add a specific date formatting to the "FillAutoContentTextVariables" method</remarks>
        Public Shared ReadOnly Property AutoContentScriptKeys() As Dictionary(Of AutoContentScripts, String)
            Get
                If _AutoContentScriptKeys Is Nothing Then
                    'BE CAREFUL : the value is a localizable script -> should be handled in the language settings
                    _AutoContentScriptKeys = New Dictionary(Of AutoContentScripts, String) From {
                        {AutoContentScripts.FrenchDate, "AutoText: Full date fr"}}
                End If

                Return _AutoContentScriptKeys
            End Get
        End Property

        Private Shared _AutoContentScriptKeys As Dictionary(Of AutoContentScripts, String)

#End Region

#Region "Script"

        ''' <summary>
        ''' The wrapped presentation
        ''' </summary>
        Protected _pres As Microsoft.Office.Interop.PowerPoint.Presentation

        ''' <summary>
        ''' Script for footers text
        ''' </summary>
        ''' <remarks>Their values can be used as tag variables if we find available ones on the slide we are building the TOC around</remarks>
        Protected _footerScript As String

        Public Property FooterScript() As String
            Get
                Return _footerScript
            End Get
            Set(value As String)
                _footerScript = value
                _pres.Tags.Add("FooterScript", value)
                _FootersScriptingTool.InitializeScriptKeysFromText(_footerScript)
            End Set
        End Property

        ''' <summary>
        ''' Scripting tool for footers : contains also automatic general repeating elements such as dates (common to all sorts of TOC though)
        ''' </summary>
        ''' <remarks>Will not be verbose</remarks>
        Protected _FootersScriptingTool As ScriptingTool

        Protected _DateScript As String

        Public Property DateScript() As String
            Get
                Return _DateScript
            End Get
            Set(value As String)
                _DateScript = value
                _pres.Tags.Add("DateScript", value)
                _DateScriptTool.InitializeScriptKeysFromText(_DateScript)
            End Set
        End Property

        ''' <summary>
        ''' Scripting tool for footers : contains also automatic general repeating elements such as dates (common to all sorts of TOC though)
        ''' </summary>
        ''' <remarks>Will not be verbose</remarks>
        Protected _DateScriptTool As ScriptingTool

#End Region

        Private ReadOnly _footerRepairHelper As FooterRepairHelper

#End Region

#Region "Build"

        ''' <summary>
        ''' Create a class copying the settings from a given presentation
        ''' </summary>
        ''' <param name="pres">The presentation to copy the settings from</param>
        ''' <remarks></remarks>
        Private Sub New(pres As Microsoft.Office.Interop.PowerPoint.Presentation, footerRepairHelper As FooterRepairHelper)
            _pres = pres
            _footerRepairHelper = footerRepairHelper
            '-------------------------------------------------------------------------------------------------------------------
            'Initialize tool keys (not verbose)
            _FootersScriptingTool = New ScriptingTool(False)
            _DateScriptTool = New ScriptingTool(False)
            '-------------------------------------------------------------------------------------------------------------------

        End Sub

        ''' <summary>
        ''' Create a class from a given presentation (=storing the tool keys from the existing script)
        ''' </summary>
        ''' <param name="pres">Presentation to copy settings from</param>
        ''' <param name="toasterDisplayer"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function BuildFromPres(pres As Microsoft.Office.Interop.PowerPoint.Presentation, toasterDisplayer As IToasterDisplayer) As FooterWrapper
            Dim footerRepairHelper = New FooterRepairHelper(toasterDisplayer)

            Dim wrapper As New FooterWrapper(pres, footerRepairHelper)
            wrapper.CopyFromPres(pres)
            wrapper._FootersScriptingTool.InitializeScriptKeysFromText(wrapper._footerScript)
            wrapper._DateScriptTool.InitializeScriptKeysFromText(wrapper._DateScript)
            Return wrapper
        End Function

        ''' <summary>
        ''' Create a wrapper from a script formated the way as it would be stored in PowerPoint
        ''' </summary>
        ''' <param name="pres">The presentation that will be wrapped after the creation</param>
        ''' <param name="script">The script ready to be put in py2000 Informations</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function BuildFromPresWithGivenScript(pres As Microsoft.Office.Interop.PowerPoint.Presentation, script As String) As FooterWrapper
            Dim wrapper As New FooterWrapper(pres, Nothing)
            '-------------------------------------------------------------------------------------------------------------------
            'Initialize tool keys
            wrapper._FootersScriptingTool.InitializeScriptKeysFromText(script)
            '-------------------------------------------------------------------------------------------------------------------

            'Set the script in the wrapper
            wrapper._footerScript = script
            '-------------------------------------------------------------------------------------------------------------------

            Return wrapper
        End Function

#End Region

#Region "Read and build"

        ''' <summary>
        ''' Initialize a wrapper from a presentation
        ''' </summary>
        ''' <param name="sourcePres">The given presentation as a source</param>
        ''' <remarks></remarks>
        Public Sub CopyFromPres(sourcePres As Microsoft.Office.Interop.PowerPoint.Presentation)
            '-------------------------------------------------------------------------------------------------------------------
            'Copy scripts
            FooterScript = TagKeys.PresentationTags.GetFromPres(sourcePres, "FooterScript")
            DateScript = TagKeys.PresentationTags.GetFromPres(sourcePres, "DateScript")
            '-------------------------------------------------------------------------------------------------------------------
        End Sub

#End Region

#Region "Update"

        ''' <summary>
        ''' Get shape of the title footers
        ''' </summary>
        ''' <param name="slideTitle">The given slide to get footer from</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Shared Function GetAllTitleShapes(slideTitle As Microsoft.Office.Interop.PowerPoint.Slide) As Dictionary(Of String, Microsoft.Office.Interop.PowerPoint.Shape)

            Dim footerScriptSource As New Dictionary(Of String, Microsoft.Office.Interop.PowerPoint.Shape)
            '-------------------------------------------------------------------------------------------------------------------
            'Check slide existence
            If slideTitle Is Nothing Then Return footerScriptSource
            '-------------------------------------------------------------------------------------------------------------------

            'Get shape list from title slide
            Dim titleShapes = slideTitle.ShapeList
            '-------------------------------------------------------------------------------------------------------------------

            'Get shapes containing footer texts that can be used
            Dim sourceShapeFooters = ToolsPpt.GetShapeListFromTag(titleShapes, "NAME", Nothing)
            '-------------------------------------------------------------------------------------------------------------------

            'Get all constant footers
            For Each footerShape As Microsoft.Office.Interop.PowerPoint.Shape In sourceShapeFooters

                'Get shape footer's name
                Dim shapeFooterName As String = footerShape.Tags.Item("NAME")

                'Avoid duplicates in name
                If String.IsNullOrEmpty(shapeFooterName) _
                    OrElse
                        footerScriptSource.ContainsKey(shapeFooterName) Then Continue For

                'All good : add to list of footer to replace afterwards
                footerScriptSource.Add(shapeFooterName, footerShape)

            Next
            '-------------------------------------------------------------------------------------------------------------------

            Return footerScriptSource
        End Function

        Public Function FootersAreBroken(presentationAsTocItem As IPresentationAsTocItem) As Boolean
            Return Not ValidateFooters(presentationAsTocItem).IsValid
        End Function

        Public Function ValidateFooters(presentationAsTocItem As IPresentationAsTocItem) As ValidationResult
            If FooterScript = "" AndAlso DateScript = "" Then
                Return New ValidationResult(True, Nothing)
            End If

            Dim footerSourceShapeIds = GetFooterSourceShapeIds()

            If Not footerSourceShapeIds.Any() Then 'no text variable to replace.
                Return New ValidationResult(True, Nothing)
            End If

            Dim titleSlideWrapper = presentationAsTocItem.GetTitleSlideWrapper(footerSourceShapeIds)

            If titleSlideWrapper Is Nothing Then
                Return New ValidationResult(False, Messages.PowerPoint.Toc.Footers.NoTitleSlideFound)
            End If

            Dim foundSourceShapes = titleSlideWrapper.GetFooterSourceShapes(footerSourceShapeIds)

            Dim missingElementIds = footerSourceShapeIds.Where(Function(id) Not foundSourceShapes.ContainsKey(id) OrElse foundSourceShapes(id) Is Nothing).ToArray()

            If missingElementIds.Any() Then
                Dim missingElementNames = missingElementIds.Select(Function(s) $"""{s}""")
                Dim displayedText = If(missingElementIds.Length = 1,
                                        String.Format(Messages.PowerPoint.Toc.Footers.ShapeNameNotInTitleSlide, missingElementNames(0)),
                                        String.Format(Messages.PowerPoint.Toc.Footers.ShapeNamesNotInTitleSlide, String.Join(", ", missingElementNames)))
                Return New ValidationResult(False, displayedText)
            End If

            Return New ValidationResult(True, Nothing)
        End Function

        ''' <summary>
        ''' Update footers in the presentation (from the title slide)
        ''' </summary>
        ''' <param name="presentationAsTocItem">The presentation to update</param>
        ''' <remarks></remarks>
        Public Sub UpdateFooters(presentationAsTocItem As IPresentationAsTocItem, suggestFootersRepair As Boolean)
            Logging.Log.Info("Update footers : start", memberName:="UpdateFooters")
            '-------------------------------------------------------------------------------------------------------------------
            'Exit if no footer
            If FooterScript = "" AndAlso DateScript = "" Then
                Logging.Log.Info("Update footers : ended because no footer scripts found on slide", memberName:="UpdateFooters")
                Exit Sub
            End If
            '-------------------------------------------------------------------------------------------------------------------

            '-------------------------------------------------------------------------------------------------------------------
            'Get shapes from source slide
            Logging.Log.Info("Update footers : build list of necessary shapes on title shape", memberName:="UpdateFooters")
            Dim footerScriptSource As Dictionary(Of String, Microsoft.Office.Interop.PowerPoint.Shape) = GetFooterSourceShapes(presentationAsTocItem, suggestFootersRepair)
            '-------------------------------------------------------------------------------------------------------------------

            '-------------------------------------------------------------------------------------------------------------------
            'Fill the content variables thanks to the shapes found
            '(merge the part in the same table to avoid using footerscript sources)
            If footerScriptSource.Any() Then FillContentTextVariables(footerScriptSource)
            '-------------------------------------------------------------------------------------------------------------------

            '-------------------------------------------------------------------------------------------------------------------
            'Fill the automatic content (dependant on locale which the keys are set to be)
            FillAutoContentTextVariables()
            '-------------------------------------------------------------------------------------------------------------------

            '-------------------------------------------------------------------------------------------------------------------
            'Replace texts in the footers with new ones
            Me.ReplaceFooterTexts(presentationAsTocItem.Pres)
            '-------------------------------------------------------------------------------------------------------------------
            Logging.Log.Info("Update footers : success.", memberName:="UpdateFooters")
        End Sub

        Private Function GetFooterSourceShapes(presentationAsTocItem As IPresentationAsTocItem, suggestFootersRepair As Boolean) As Dictionary(Of String, Microsoft.Office.Interop.PowerPoint.Shape)
            '-------------------------------------------------------------------------------------------------------------------
            'Get shape name used more than once in the script
            ' -> to be able to retrieve it and avoid duplicates in constants
            Dim footerSourceShapeIds = GetFooterSourceShapeIds()

            If Not footerSourceShapeIds.Any() Then 'no text variable to replace.
                Logging.Log.Info("Update footers : no text variable to replace.", memberName:="GetFooterSourceShapes")
                Return New Dictionary(Of String, Microsoft.Office.Interop.PowerPoint.Shape)
            End If

            Logging.Log.Info("Update footers : get title slide", memberName:="GetFooterSourceShapes")
            Dim titleSlideWrapper = presentationAsTocItem.GetTitleSlideWrapper(footerSourceShapeIds)

            If titleSlideWrapper Is Nothing Then
                StatsTracker.TrackSingleAction(LorviLinActions.PPTFooterIssueDetectedSlideMissing)
                HandleMissingFooterSources(suggestFootersRepair, Messages.PowerPoint.Toc.Footers.NoTitleSlideFound, "no title slide found")
                Logging.Log.Info("Update footers : title slide found.", memberName:="GetFooterSourceShapes")
                Return New Dictionary(Of String, Microsoft.Office.Interop.PowerPoint.Shape)
            End If

            Logging.Log.Info("Update footers : get shapes from title slide", memberName:="GetFooterSourceShapes")
            Dim footerSourceShapes = titleSlideWrapper.GetFooterSourceShapes(footerSourceShapeIds)

            Dim hasMissingElementInTitleSlide = footerSourceShapeIds.Any(Function(id) Not footerSourceShapes.ContainsKey(id) OrElse footerSourceShapes(id) Is Nothing)

            If hasMissingElementInTitleSlide Then
                StatsTracker.TrackSingleAction(LorviLinActions.PPTFooterIssueDetectedShapeMissing)
                HandleMissingFooterSources(suggestFootersRepair, Messages.PowerPoint.Toc.Footers.ShapesNotFoundOnTitleSlide, "shapes are missing from title slide")
                Return New Dictionary(Of String, Microsoft.Office.Interop.PowerPoint.Shape)
            End If

            Logging.Log.Info("Update footers : all shapes found.", memberName:="GetFooterSourceShapes")
            Return footerSourceShapes
            '-------------------------------------------------------------------------------------------------------------------
        End Function

        Private Sub FillContentTextVariables(sourceShapes As Dictionary(Of String, Microsoft.Office.Interop.PowerPoint.Shape))

            '-------------------------------------------------------------------------------------------------------------------
            'Assign all fixed texts to the new TOC shape
            Logging.Log.Info("Update footers : loop on title slide shapes and retrieve text.", memberName:="FillContentTextVariables")
            For Each shapeName As String In sourceShapes.Keys
                'Contruct key from shape name
                Dim keyConstant As String = ScriptingTool.ItemNameToKey(shapeName)

                '-------------------------------------------------------------------------------------------------------------------
                'Assign text in the shape to the corresponding key in the scripting tool
                If _DateScriptTool.Rules.ContainsKey(keyConstant) Then
                    _DateScriptTool.Rules(keyConstant) = sourceShapes(shapeName).Text
                End If
                If _FootersScriptingTool.Rules.ContainsKey(keyConstant) Then
                    _FootersScriptingTool.Rules(keyConstant) = sourceShapes(shapeName).Text.TrimSpacesAndNewLines
                End If
                '-------------------------------------------------------------------------------------------------------------------


            Next
            '-------------------------------------------------------------------------------------------------------------------

        End Sub

        ''' <summary>
        ''' Fill the automatic content (dependant on locale which the keys are set to be)
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub FillAutoContentTextVariables()
            Logging.Log.Info("Update footers : build auto texts.", memberName:="FillAutoContentTextVariables")
            For Each autoContentScriptPair As KeyValuePair(Of AutoContentScripts, String) In AutoContentScriptKeys
                'Contruct key from corresponding script
                Dim keyConstant As String = ScriptingTool.ItemNameToKey(autoContentScriptPair.Value)

                '-------------------------------------------------------------------------------------------------------------------
                'If the key is used in the date script
                If _DateScriptTool.Rules.ContainsKey(keyConstant) Then
                    'Then select the value to be set based upon the resource (locale dependant)
                    Select Case autoContentScriptPair.Key
                        Case AutoContentScripts.FrenchDate
                            'Then set it to be the date corresponding to French one (shortly displayed : Day Month Year)
                            _DateScriptTool.Rules(keyConstant) = Date.Now.ToString("d MMMM yyyy", New CultureInfo("fr-FR"))
                    End Select
                End If
                '-------------------------------------------------------------------------------------------------------------------

                '-------------------------------------------------------------------------------------------------------------------
                'If the key is used in the footer script
                If _FootersScriptingTool.Rules.ContainsKey(keyConstant) Then
                    'Then select the value to be set based upon the resource (locale dependant)
                    Select Case autoContentScriptPair.Key
                        Case AutoContentScripts.FrenchDate
                            'Then set it to be the date corresponding to French one (shortly displayed : Day Month Year)
                            _FootersScriptingTool.Rules(keyConstant) = Date.Now.ToString("d MMMM yyyy", New CultureInfo("fr-FR"))
                    End Select
                End If
                '-------------------------------------------------------------------------------------------------------------------
            Next
        End Sub

        Private Sub ReplaceFooterTexts(presentation As Microsoft.Office.Interop.PowerPoint.Presentation)
            '-------------------------------------------------------------------------------------------------------------------
            'First determine the text for the footers
            Logging.Log.Info("Update footers : determine text.", memberName:="ReplaceFooterTexts")
            Dim resolvedFooter As String = _FootersScriptingTool.Replace(_footerScript)
            Dim resolvedDate As String = _DateScriptTool.Replace(_DateScript)
            '-------------------------------------------------------------------------------------------------------------------

            '-------------------------------------------------------------------------------------------------------------------
            'Assign to every single slide, then to masters and layouts
            Logging.Log.Info("Update footers : loop on all layouts and master.", memberName:="ReplaceFooterTexts")
            For Each curSlide As Microsoft.Office.Interop.PowerPoint.Slide In presentation.Slides
                TryReplaceText(curSlide.HeadersFooters, resolvedFooter, resolvedDate)
            Next
            TryReplaceTextInMastersAndLayoutsExceptToc(presentation, resolvedFooter, resolvedDate)
            '-------------------------------------------------------------------------------------------------------------------
            Logging.Log.Info("Update footers : success.", memberName:="ReplaceFooterTexts")
        End Sub

        Private Sub HandleMissingFooterSources(suggestFootersRepair As Boolean, userMessage As String, logMessage As String)
            Dim message = $"Update footers : {logMessage}"

            Logging.Log.Info(message, memberName:="HandleMissingFooterSources")

            If Not suggestFootersRepair Then
                Logging.Log.Info($"{message} and pres is linked to template. Do not suggest footers repair.", memberName:="HandleMissingFooterSources")
                Return
            End If

            Logging.Log.Info($"{message} and pres is linked to template. Suggest footers repair.", memberName:="HandleMissingFooterSources")
            _footerRepairHelper.DisplayFooterRepairToaster(userMessage)
        End Sub

#End Region

        Friend Function GetFooterSourceShapeIds() As List(Of String)
            Dim shapeIds = _FootersScriptingTool.Rules.Keys.ToList()
            shapeIds.AddRange(_DateScriptTool.Rules.Keys)
            shapeIds = shapeIds.Distinct().ToList()

            For index As Integer = 0 To shapeIds.Count - 1
                shapeIds(index) = ScriptingTool.KeyToItemName(shapeIds(index))
            Next

            shapeIds = shapeIds.Except(AutoContentScriptKeys.Values).ToList()

            Return shapeIds
        End Function

#Region "TryReplaceText"

        Private Shared Sub TryReplaceTextInMastersAndLayoutsExceptToc(presentation As Microsoft.Office.Interop.PowerPoint.Presentation, footerText As String, dateText As String)
            TryReplaceTextInMastersExceptToc(presentation, footerText, dateText)
            TryReplaceTextInLayoutsExceptToc(presentation, footerText, dateText)
        End Sub


        <DebuggerNonUserCode>
        Private Shared Sub TryReplaceTextInLayoutsExceptToc(presentation As Microsoft.Office.Interop.PowerPoint.Presentation, footerText As String, dateText As String)

            Dim LayoutsToCheck As List(Of Microsoft.Office.Interop.PowerPoint.CustomLayout)

            Try
                LayoutsToCheck = presentation.LayoutsList(True)
            Catch
                Exit Sub
            End Try

            'all Footer
            For Each Layout As Microsoft.Office.Interop.PowerPoint.CustomLayout In LayoutsToCheck
                Try
                    Layout.HeadersFooters.Footer.Text = footerText
                Catch
                End Try
            Next

            'Date and time
            For Each Layout As Microsoft.Office.Interop.PowerPoint.CustomLayout In LayoutsToCheck
                Try
                    Layout.HeadersFooters.DateAndTime.Text = dateText
                Catch
                End Try
            Next


        End Sub

        <DebuggerNonUserCode>
        Private Shared Sub TryReplaceTextInMastersExceptToc(presentation As Microsoft.Office.Interop.PowerPoint.Presentation, footerText As String, dateText As String)

            Dim MastersToCheck As List(Of Microsoft.Office.Interop.PowerPoint.Master)

            Try
                MastersToCheck = presentation.MastersList(True)
            Catch
                Exit Sub
            End Try
            For Each Master As Microsoft.Office.Interop.PowerPoint.Master In MastersToCheck
                TryReplaceText(Master.HeadersFooters, footerText, dateText)
            Next


        End Sub

        ''' <summary>
        ''' Attempt to inject footer text and date text. This function should never crash.
        ''' </summary>
        ''' <param name="headersFooters">HeadersFooters object (representing the headers/footers of a slide, a layout, a master or a handout)</param>
        ''' <param name="footerText">The footer text</param>
        ''' <param name="dateText">The date text</param>
        <DebuggerNonUserCode>
        Private Shared Sub TryReplaceText(headersFooters As Microsoft.Office.Interop.PowerPoint.HeadersFooters, footerText As String, dateText As String)
            'footer
            Try
                headersFooters.Footer.Text = footerText
            Catch
            End Try

            'Date and time
            Try
                headersFooters.DateAndTime.Text = dateText
            Catch
            End Try
        End Sub

#End Region

    End Class

#End Region

End Namespace
