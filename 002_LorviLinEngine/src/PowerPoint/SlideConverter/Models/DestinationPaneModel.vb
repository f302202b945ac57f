' Backs the slide-converter destination pane. It lists the target presentation's layouts with
' previews and holds four conversion options seeded from stored user settings. On ReRunMigration
' it saves those options and each source-to-target layout choice, then asks the rerunner to
' convert again, all inside one InvokeWithEngine call, and hides the pane if any step throws.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Config
Imports LorviLin.Engine.PowerPoint.SlideConverter.Converters
Imports LorviLin.Engine.PowerPoint.SlideConverter.MigrationOperations
Imports LorviLin.Engine.PowerPoint.SlideConverter.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.SlideConverter.Models
Public Class DestinationPaneModel
    Private ReadOnly _converterReRunner As ISlideConverterReRunner
    Private ReadOnly _targetPresentation As Presentation
    Private ReadOnly _layoutConversionPreferenceRepository As ILayoutConversionPreferenceRepository
    
    ''' <summary>
    ''' Each option starts from the matching stored setting; UpdateUserSettings writes the current
    ''' Selected values back.
    ''' </summary>
    Public Property ConvertThemeColors As IOptionModel
    
    Public Property AutoFillPlaceholders As IOptionModel
    
    Public Property ResetFooters As IOptionModel
    
    Public Property ConvertFonts As IOptionModel
    
    Public ReadOnly Property TargetLayouts As List(Of LayoutModel)
    
    Public ReadOnly Property DestinationPreviewLoader As LayoutsPreviewLoader
    
    ''' <summary>
    ''' Held by reference, not copied, so target choices changed on these models are what
    ''' ReRunMigration saves.
    ''' </summary>
    Public ReadOnly Property LayoutConversions As List(Of LayoutConversionModel)
    
    Public ReadOnly Property SourcePreviewLoader As LayoutsPreviewLoader
    
    Public Sub New(presentation As Presentation, layoutConversionsList As List(Of LayoutConversionModel), layoutsPreviewLoader As LayoutsPreviewLoader, 
        slideConverterReRunner As ISlideConverterReRunner, layoutConversionPreferenceRepository As ILayoutConversionPreferenceRepository)
        MyBase.New
        Me._targetPresentation = presentation
        Me._TargetLayouts = presentation.LayoutsList(True).Select(Function(layout As CustomLayout) New LayoutModel(layout)).ToList
        ' Previews are built from the same models mapped back to CustomLayout objects; a model
        ' whose layout is not found in the presentation yields Nothing in the preview list.
        Me._DestinationPreviewLoader = CreatePreviewLoader(presentation, Me.TargetLayouts)
        Dim slideConverterOptions As SlideConverterOptions = LocalSettings.UserSettings.Instance.SlideConverterOptions
        Me.ConvertThemeColors = New OptionModel(slideConverterOptions.ConvertThemeColors)
        Me.ResetFooters = New OptionModel(slideConverterOptions.ResetFooters)
        Me.AutoFillPlaceholders = New OptionModel(slideConverterOptions.AutoFillPlaceHolders)
        Me.ConvertFonts = New OptionModel(slideConverterOptions.ConvertFont)
        Me._LayoutConversions = layoutConversionsList
        Me._SourcePreviewLoader = layoutsPreviewLoader
        Me._converterReRunner = slideConverterReRunner
        Me._layoutConversionPreferenceRepository = layoutConversionPreferenceRepository
    End Sub
    
    Public Sub ReRunMigration()
        Dim powerpointEngineCheckList As PowerpointEngineCheckList = New PowerpointEngineCheckList(True, True)
        ' Settings and preferences are written before ReRun, so code that reads them during the
        ' rerun sees the pane's current choices, such as a
        ' SerializedMigrationOperationSequenceProvider built with its default constructor.
        Engine.PowerPoint.InvokeWithEngine(Sub()
                                               Try
                                                   UpdateUserSettings()
                                                   ' Stores one preference per conversion, keyed by the
                                                   ' source layout's full name and naming the chosen
                                                   ' target's full name.
                                                   LayoutConversions.ForEach(Sub(layoutConversionModel As LayoutConversionModel) _layoutConversionPreferenceRepository.SetPreferedTargetLayoutFullName(layoutConversionModel.Source.FullName, layoutConversionModel.Target.FullName))
                                                   _converterReRunner.ReRun()
                                               Catch exception As Exception
                                                   ' Hides the pane on the active window, and Throw
                                                   ' keeps the original exception propagating out of
                                                   ' the lambda.
                                                   Dim slideConverterPaneHostForm As Microsoft.Office.Tools.CustomTaskPane = UI.SlideConverterPaneHostForm.TryGetPane(_targetPresentation.TryGetActiveWindow)
                                                   slideConverterPaneHostForm.Visible = False
                                                   Throw
                                               End Try
                                           End Sub, powerpointEngineCheckList, Nothing, "InvokeWithEngine", Nothing)
        Engine.Instance.DoEvents(True)
    End Sub
    
    Private Sub UpdateUserSettings()
        ' Replaces the stored options object as a whole; the arguments follow the constructor
        ' order of theme colors, footers, placeholder filling and fonts.
        LocalSettings.UserSettings.Instance.SlideConverterOptions = New SlideConverterOptions(ConvertThemeColors.Selected, ResetFooters.Selected, AutoFillPlaceholders.Selected, ConvertFonts.Selected)
    End Sub
    
    Private Shared Function CreatePreviewLoader(presentation As Presentation, layouts As List(Of LayoutModel)) As LayoutsPreviewLoader
        Return New LayoutsPreviewLoader(presentation, layouts.Select(Function(layout As LayoutModel) layout.FindCustomLayoutOrNothing(presentation)).ToList)
    End Function
End Class
End Namespace
