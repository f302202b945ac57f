Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Extensions.PowerPoint
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace PowerpointToolbox.TOCV3
    Public Class TocShapes
        Private ReadOnly _parentToc As IPresentationAsTocItem

        Public Sub New(ByRef algo As TOCalgorithm, ByRef parentToc As IPresentationAsTocItem)
            Me._parentToc = parentToc
            For Each kvp In algo.CustomTocShapesDAL.NecessaryTocShapes
                ShapesForTocSlide.Add(kvp.Key, New TocTemplateShape(kvp.Key, TocTemplateShape.TemplateUseType.Toc, kvp.Value, Me))
            Next

            For Each kvp In algo.CustomTocShapesDAL.NecessarySecDividerShapes
                ShapesForSectionDivider.Add(kvp.Key, New TocTemplateShape(kvp.Key, TocTemplateShape.TemplateUseType.SectionDivider, kvp.Value, Me))
            Next

            For Each kvp In algo.CustomTocShapesDAL.NecessarySubSecDividerShapes
                ShapesForSubSectionDivider.Add(kvp.Key, New TocTemplateShape(kvp.Key, TocTemplateShape.TemplateUseType.SubSectionDivider, kvp.Value, Me))
            Next

            _TocLayout = New TocLayoutHelper(Me._parentToc)
        End Sub


        Public ReadOnly Property ShapesForTocSlide As New Dictionary(Of String, TocTemplateShape)
        Public ReadOnly Property ShapesForSubSectionDivider As New Dictionary(Of String, TocTemplateShape)
        Public ReadOnly Property ShapesForSectionDivider As New Dictionary(Of String, TocTemplateShape)
        Private _ReminderShapes As Dictionary(Of String, ReminderShape)
        Public ReadOnly Property ReminderShapes As Dictionary(Of String, ReminderShape)
            Get
                If _ReminderShapes Is Nothing Then
                    _ReminderShapes = New Dictionary(Of String, ReminderShape)
                    If _parentToc.tocOptions Is Nothing Then Return _ReminderShapes
                    Dim ZeroBeforeSecNum As Boolean = _parentToc.tocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.ZeroBeforeSecNum
                    For Each scriptToUse As String In _parentToc.tocOptions.ActiveReminders.ReminderScriptList.Keys
                        _ReminderShapes.Add(scriptToUse, New ReminderShape(scriptToUse, TocTemplateShape.TemplateShapeType.CannotBeDeleted, Me, New ScriptingToolReminder(ZeroBeforeSecNum)))
                    Next
                End If
                Return _ReminderShapes
            End Get
        End Property

        Public ReadOnly Property BreadcrumbShapes As Dictionary(Of BreadcrumbShapeType, BreadcrumbShape)
            Get
                If Not TocLayout.HasBreadcrumbShapes(TocTemplateShape.TemplateUseType.Breadcrumb) Then Return Nothing
                Dim res As New Dictionary(Of BreadcrumbShapeType, BreadcrumbShape)
                res.Add(BreadcrumbShapeType.CurrentSection, New BreadcrumbShape(Me, BreadcrumbShapeType.CurrentSection))
                res.Add(BreadcrumbShapeType.OthersSections, New BreadcrumbShape(Me, BreadcrumbShapeType.OthersSections))

                Return res
            End Get
        End Property
        Public ReadOnly Property BreadcrumbState As Breadcrumb.BreadcrumbStates
            Get
                If TocLayout.HasBreadcrumbShapes(TocTemplateShape.TemplateUseType.Breadcrumb) Then Return Breadcrumb.BreadcrumbStates.Active
                If TocLayout.HasBreadcrumbShapes(TocTemplateShape.TemplateUseType.DisabledBreadcrumb) Then Return Breadcrumb.BreadcrumbStates.Disabled
                Return Breadcrumb.BreadcrumbStates.NotConfigured
            End Get
        End Property

        Public Const TocStorageSlideMasterName As String = "LorviLin Table Of Content Master (do not edit)"


        Public ReadOnly Property TocLayout As TocLayoutHelper

        Public Sub UnloadShapes()
            For Each tocTemplateShape In Me.ShapesForSectionDivider.Values
                tocTemplateShape.UnloadTemplate()
            Next

            For Each tocTemplateShape In Me.ShapesForSubSectionDivider.Values
                tocTemplateShape.UnloadTemplate()
            Next

            For Each tocTemplateShape In Me.ShapesForTocSlide.Values
                tocTemplateShape.UnloadTemplate()
            Next

            For Each tocTemplateShape In Me.ReminderShapes.Values
                tocTemplateShape.UnloadTemplate()
            Next
        End Sub

        Friend Function IsTocDataFoundInPres() As Boolean
            Log.Info("Checking for usable toc storage master : start")
            Dim layoutSecDiv As Microsoft.Office.Interop.PowerPoint.CustomLayout = _TocLayout.GetStorageLayout(TocTemplateShape.TemplateUseType.SectionDivider, False)
            Dim layoutSubSecDiv As Microsoft.Office.Interop.PowerPoint.CustomLayout = _TocLayout.GetStorageLayout(TocTemplateShape.TemplateUseType.SubSectionDivider, False)
            Dim layoutToc As Microsoft.Office.Interop.PowerPoint.CustomLayout = _TocLayout.GetStorageLayout(TocTemplateShape.TemplateUseType.Toc, False)
            Dim layoutReminder As Microsoft.Office.Interop.PowerPoint.CustomLayout = _TocLayout.GetStorageLayout(TocTemplateShape.TemplateUseType.Reminder, False)
            If layoutSecDiv Is Nothing OrElse layoutSubSecDiv Is Nothing OrElse layoutToc Is Nothing OrElse layoutReminder Is Nothing Then
                Log.Info("Checking for usable toc storage master : failure, customlayout missing")
                Return False
            End If

            If TocTemplateShape.FoundInCustomLayout(Me.ShapesForTocSlide, layoutToc) = False Then
                Log.Info("Checking for usable toc storage master : failure, shapes missing on toc layout")
                Return False
            End If

            If _parentToc.RemindersMigrationWasDone() = False AndAlso TocTemplateShape.FoundInCustomLayout(Me.ReminderShapes, layoutReminder, True) = False Then
                Log.Info("Checking for usable toc storage master : failure, shapes missing on reminder layout")
                Return False
            End If

            If TocTemplateShape.FoundInCustomLayout(Me.ShapesForSectionDivider, layoutSecDiv) = False Then
                Log.Info("Checking for usable toc storage master : failure, shapes missing on section divider layout")
                Return False
            End If

            If TocTemplateShape.FoundInCustomLayout(Me.ShapesForSubSectionDivider, layoutSubSecDiv) = False Then
                Log.Info("Checking for usable toc storage master : failure, shapes missing on subsection divider layout")
                Return False
            End If

            Log.Info("Checking for usable toc storage master : success")
            Return True
        End Function

        ''' <summary>
        ''' Copy all toc shapes from a presentation to another
        ''' Use the same toc design
        ''' Create new layouts or replace shapes
        ''' </summary>
        ''' <param name="sourcePres"> Source presentation with shapes to copy</param>
        ''' <param name="destPres"> Destination presentation with toc design existing or not</param>
        Friend Shared Sub CopyAcrossPresentations(ByVal sourcePres As Presentation, ByVal destPres As Presentation)
            Try
                Dim sourceDesign = sourcePres.TocDesigns().First
                Dim sourceLayouts = sourceDesign.GetLayouts()
                Dim sourceLayoutSecDiv = TocLayoutHelper.GetStorageLayout(TocTemplateShape.TemplateUseType.SectionDivider, sourceLayouts)
                Dim sourceLayoutSubSecDiv = TocLayoutHelper.GetStorageLayout(TocTemplateShape.TemplateUseType.SubSectionDivider, sourceLayouts)
                Dim sourceLayoutToc = TocLayoutHelper.GetStorageLayout(TocTemplateShape.TemplateUseType.Toc, sourceLayouts)
                Dim sourceLayoutReminder = TocLayoutHelper.GetStorageLayout(TocTemplateShape.TemplateUseType.Reminder, sourceLayouts)

                If sourceLayoutSecDiv Is Nothing OrElse sourceLayoutSubSecDiv Is Nothing OrElse sourceLayoutToc Is Nothing OrElse sourceLayoutReminder Is Nothing Then
                    Log.Error("Copying tocShapes across presentation : failure, storage master not found in the source presentation :" & sourcePres.Name)
                    Throw New TocException(LorviLin.Common.Language.Messages.PowerPoint.Toc.TocSystemUnexpectedBehavior)
                End If

                Dim destinationDesigns = destPres.Designs
                Dim destinationDesign As Design = Nothing

                Try
                    destinationDesign = destPres.TocDesigns.First()
                    Dim destinationLayouts = destinationDesign.GetLayouts()
                    If destinationLayouts.Count = 0 Then
                        ReplaceWholeDesign(destinationDesigns, destinationDesign, sourceDesign)
                    Else
                        PasteNewLayoutOrReplaceShapes(destinationLayouts, sourceLayoutSecDiv, TocTemplateShape.TemplateUseType.SectionDivider)
                        PasteNewLayoutOrReplaceShapes(destinationLayouts, sourceLayoutSubSecDiv, TocTemplateShape.TemplateUseType.SubSectionDivider)
                        PasteNewLayoutOrReplaceShapes(destinationLayouts, sourceLayoutToc, TocTemplateShape.TemplateUseType.Toc)
                        PasteNewLayoutOrReplaceShapes(destinationLayouts, sourceLayoutReminder, TocTemplateShape.TemplateUseType.Reminder)
                    End If
                Catch
                    ReplaceWholeDesign(destinationDesigns, destinationDesign, sourceDesign)
                End Try
            Catch ex As TocException
                Throw
            Catch ex As Exception
                Log.Fatal("Copying tocShapes accross presentation : failure, storage master not found in the source presentation :" & sourcePres.Name, ex)
                Throw New TocException(LorviLin.Common.Language.Messages.PowerPoint.Toc.TocSystemUnexpectedBehavior, ex)
            End Try
        End Sub

        ''' <summary>
        ''' Delete the existing design of the destination presentation then copy the design of the source presentation
        ''' </summary>
        ''' <param name="targetDesigns">Designs of the destination presentation</param>
        ''' <param name="destinationDesign">Design to delete</param>
        ''' <param name="sourceDesign">Design to copy</param>
        Private Shared Sub ReplaceWholeDesign(ByRef targetDesigns As Designs, ByRef destinationDesign As Design, sourceDesign As Design)
            destinationDesign?.Delete()
            Dim design = targetDesigns.Clone(sourceDesign)
            design.Preserved = MsoTriState.msoTrue
        End Sub

        ''' <summary>
        ''' Check if the layout of destination is not found
        ''' if it's not found copy the entire layout from the source presentation
        ''' else copy the shapes from the source layout to the layout of the destination presentation
        ''' </summary>
        ''' <param name="layouts">Layouts collection of the destination presentation</param>
        ''' <param name="sourceLayout">Source layout</param>
        ''' <param name="destinationLayoutType">Destination layout type</param>
        Private Shared Sub PasteNewLayoutOrReplaceShapes(ByVal layouts As CustomLayouts,
                                                        ByVal sourceLayout As CustomLayout,
                                                        ByVal destinationLayoutType As TocTemplateShape.TemplateUseType)
            Dim destinationLayout = TocLayoutHelper.GetStorageLayout(destinationLayoutType, layouts)

            If destinationLayout Is Nothing Then
                ClipboardAPI.ClipboardWrapper.CopyPasteAction(Sub()
                                                                  sourceLayout.Copy()
                                                                  layouts.Paste()
                                                              End Sub)
            Else
                DeleteAllShapesFrom(destinationLayout)
                CopyAllShapes(sourceLayout, destinationLayout)
            End If
        End Sub

        ''' <summary>
        ''' Delete all tocshapes from a layout and paste all tocshapes from the source layout
        ''' </summary>
        ''' <param name="layouts">Layouts collection</param>
        ''' <param name="sourceLayoutType">Type of layout to copy</param>
        ''' <param name="destinationLayoutType">Type of layout to delete its tocshapes</param>
        Public Shared Sub ReplaceTocShapes(ByVal layouts As Microsoft.Office.Interop.PowerPoint.CustomLayouts,
                                           ByVal sourceLayoutType As TocTemplateShape.TemplateUseType,
                                           ByVal destinationLayoutType As TocTemplateShape.TemplateUseType)

            If sourceLayoutType = destinationLayoutType Then Exit Sub

            Dim sourceLayout = TocLayoutHelper.GetStorageLayout(sourceLayoutType, layouts)
            Dim destinationLayout = TocLayoutHelper.GetStorageLayout(destinationLayoutType, layouts)

            If sourceLayout Is Nothing Then
                Dim msg As String = String.Format("{0} layout not found.", sourceLayoutType)
                Throw New ErrorMessageException(msg)
            End If
            If destinationLayout Is Nothing Then
                Dim msg As String = String.Format("{0} layout not found.", destinationLayoutType)
                Throw New ErrorMessageException(msg)
            End If

            DeleteTocShapesFrom(destinationLayout)
            CopyTocShapes(sourceLayout, destinationLayout)
        End Sub

        Private Shared Sub CopyAllShapes(ByVal sourceLayout As CustomLayout,
                                         ByVal destinationLayout As CustomLayout)
            sourceLayout.Shapes.Range().CopyPasteActionToShapes(destinationLayout.Shapes)
        End Sub

        Private Shared Sub CopyTocShapes(ByVal sourceLayout As CustomLayout,
                                         ByVal destinationLayout As CustomLayout)
            Dim tocShapes = ToolsPpt.GetShapeListFromTag(sourceLayout.Shapes.ToList(), "NAME", Nothing)
            For Each item In tocShapes
                item.CopyPasteFunctionToShapes(destinationLayout.Shapes)
            Next
        End Sub

        Private Shared Sub DeleteAllShapesFrom(ByVal layout As CustomLayout)
            If layout.Shapes.Count > 0 Then
                layout.Shapes.Range().Delete()
            End If
        End Sub


        Private Shared Sub DeleteTocShapesFrom(ByVal layout As CustomLayout)
            Dim tocShapes = ToolsPpt.GetShapeListFromTag(layout.Shapes.ToList(), "NAME", Nothing)
            For Each item In tocShapes
                item.Delete()
            Next
        End Sub

    End Class

End Namespace
