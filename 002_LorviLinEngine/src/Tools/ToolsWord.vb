' Static helpers around an automated Word instance: they bring its window forward, group actions
' into one undo entry, read co-authoring locks, walk fields and shapes across every story range,
' work out which fields a selection touches, attach to a single running Word process and prompt a
' Save As dialog. The undo helpers work as a pair: CustomRecordWrapper starts a named record, runs
' the action and then ends only a record with that same name. LoopOnFields and GetSelectedFields
' both send shapes through LoopOnShapeFields, which recurses into groups. GetSelectedFields tries
' several lookups in turn and returns the first one that finds something.
Imports System.Runtime.InteropServices.Marshal
Imports System.Text.RegularExpressions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions.Word
Imports Word = Microsoft.Office.Interop.Word

Namespace Tools
#Region ""

    Partial Public Class ToolsWord
        ''' <summary>
        ''' The private constructor blocks instances, since every member is Shared.
        ''' </summary>
        Private Sub New()

        End Sub

#Region "Window Focus"
        ''' <summary>
        ''' Activation goes through the active window's caption with AppActivate, so the window must
        ''' exist and carry a caption; any failure on the way is swallowed.
        ''' </summary>
        Public Shared Sub SetFocus(appW As MsWord.Application)
            Try
                If appW Is Nothing Then Return
                Dim appW_WDw As MsWord.Window = appW.ActiveWindow
                ' A minimized window is maximized rather than restored to its earlier size, since
                ' activating it while minimized would leave it out of view.
                If appW_WDw.WindowState = MsWord.WdWindowState.wdWindowStateMinimize Then

                    appW_WDw.WindowState = MsWord.WdWindowState.wdWindowStateMaximize

                End If
                AppActivate(appW_WDw.Caption)
            Catch
                'pas toujours possible
            End Try
        End Sub
#End Region

        Public Shared Function IsValidBookMarkName(name As String) As Boolean
            ' Accepts 1 to 40 word characters that do not start with a digit: "Intro_1" passes,
            ' while "1Intro" and a 41-character name both fail.
            Return Regex.IsMatch(name, "^(?!\d)\w{1,40}$")
        End Function

#Region "UndoRecord"

        Public Shared Sub TryToStartCustomRecord(wordApp As MsWord.Application, name As String)
            If wordApp Is Nothing Then Return
            ' Reflection checks that the interop Application type exposes UndoRecord; without that
            ' property the call does nothing.
            If wordApp.GetType().GetProperty("UndoRecord") Is Nothing Then
                Return
            End If
            ' A record that is already running is left alone, so the new name is not applied and
            ' the outer record keeps collecting the changes.
            If wordApp.UndoRecord.IsRecordingCustomRecord Then Return
            wordApp.UndoRecord.StartCustomRecord(name)
        End Sub

        Public Shared Sub TryToEndCustomRecord(wordApp As MsWord.Application, Optional clearStackOnFail As Boolean = False, Optional nameMatch As String = "")
            If wordApp Is Nothing Then Return
            If wordApp.GetType().GetProperty("UndoRecord") Is Nothing Then

                ' When UndoRecord is unavailable, clearStackOnFail empties the active document's
                ' undo stack instead of grouping it.
                If clearStackOnFail Then
                    wordApp.ActiveDocument.UndoClear()
                End If
                Return
            End If
            If Not wordApp.UndoRecord.IsRecordingCustomRecord Then Return
            ' A non-empty nameMatch stops the method from closing a record started under another
            ' name. For example, with outer "Insert" running, an inner wrapper "Link" skips both
            ' start and end, so "Insert" goes on recording.
            If (Not String.IsNullOrEmpty(nameMatch) AndAlso wordApp.UndoRecord.CustomRecordName <> nameMatch) Then Return
            wordApp.UndoRecord.EndCustomRecord()
        End Sub

        ''' <summary>
        ''' The Finally block tries to end the record even if the action throws. A failure while
        ''' ending is only logged, so it never replaces the action's own exception.
        ''' </summary>
        Public Shared Sub CustomRecordWrapper(actionName As String, action As Action)
            Dim app As MsWord.Application = Engine.Word.Application
            Try
                TryToStartCustomRecord(app, actionName)
                action.Invoke()
            Finally
                Try
                    TryToEndCustomRecord(app, False, actionName)
                Catch ex As Exception
                    Log.Error("TryToEndCustomRecord failed", ex)
                End Try
            End Try
        End Sub
#End Region

        Private Shared Function IsRangeSelection(sel As MsWord.Selection) As Boolean
            Select Case sel.Type
                ' An insertion point counts as a range selection, so a caret sitting inside a
                ' field's result can still resolve to that field.
                Case MsWord.WdSelectionType.wdSelectionNormal, MsWord.WdSelectionType.wdSelectionIP
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Returns True when either range contains the other, or when r1's start or end point lies
        ''' inside r2. For example, r1 = 5–15 and r2 = 10–20: neither contains the other, but r1
        ''' collapsed to its end (15) lies in r2, so the result is True. Duplicates are collapsed so
        ''' r1 itself is not changed.
        ''' </summary>
        Private Shared Function RangesIntersect(r1 As MsWord.Range, r2 As MsWord.Range) As Boolean
            Dim startRange = r1.Duplicate
            Dim endRange = r1.Duplicate
            startRange.Collapse(MsWord.WdCollapseDirection.wdCollapseStart)
            endRange.Collapse(MsWord.WdCollapseDirection.wdCollapseEnd)

            If r1.InRange(r2) OrElse r2.InRange(r1) OrElse startRange.InRange(r2) OrElse endRange.InRange(r2) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Shared Function GetOtherAuthorsOnDocument(doc As MsWord.Document) As ICollection(Of String)
            Dim otherAuthorsOnDocument As New HashSet(Of String)
            ' Locks are late-bound Objects. Locks held by the current user are skipped, and the
            ' HashSet reduces an author who holds several locks to one name.
            For Each lock As Object In doc.CoAuthoring.Locks
                If Not CBool(lock.Owner.IsMe) Then
                    otherAuthorsOnDocument.Add(lock.Owner.Name)
                End If
            Next
            Return otherAuthorsOnDocument
        End Function

        Public Shared Function GetOtherAuthorsLockingRangeOrShapes(doc As MsWord.Document, rng As MsWord.Range, shRng As MsWord.ShapeRange) As ICollection(Of String)
            Dim otherAuthorsLockingRangeOrShapes As New HashSet(Of String)
            ' With neither a range nor shapes, an empty set comes back without the locks being
            ' read.
            If rng Is Nothing AndAlso shRng Is Nothing Then Return otherAuthorsLockingRangeOrShapes
            For Each lock As Object In doc.CoAuthoring.Locks
                If Not rng Is Nothing AndAlso RangesIntersect(lock.Range, rng) AndAlso Not CBool(lock.Owner.IsMe) Then
                    otherAuthorsLockingRangeOrShapes.Add(lock.Owner.Name)
                End If

                If Not shRng Is Nothing Then
                    ' A shape is tested through its anchor range, so a lock counts against the
                    ' shape when it covers the spot where the shape is anchored.
                    For Each shp As MsWord.Shape In shRng
                        If RangesIntersect(lock.Range, shp.Anchor) AndAlso Not CBool(lock.Owner.IsMe) Then
                            otherAuthorsLockingRangeOrShapes.Add(lock.Owner.Name)
                        End If
                    Next
                End If
            Next
            Return otherAuthorsLockingRangeOrShapes
        End Function


        ''' <summary>
        ''' Allow enumerate and change field content
        ''' </summary>
        ''' <param name="doc"></param>
        ''' <param name="act">Action to do on a field</param>
        Public Shared Sub LoopOnFields(doc As MsWord.Document, act As Action(Of MsWord.Field))
            ' StoryRanges yields the first range of each story; NextStoryRange follows the chain
            ' to the further ranges of the same story type until it returns Nothing.
            For Each _rngStory As MsWord.Range In doc.StoryRanges
                ' The chain is walked through a separate local, so the For Each variable is never
                ' reassigned.
                Dim rngStory As MsWord.Range = _rngStory ' vs Copie Bug

                While rngStory IsNot Nothing 'Browse each object both in the body and in headers/footers

                    For Each objField As MsWord.Field In rngStory.Fields
                        act.Invoke(objField)

                    Next

                    ' Shape text is scanned here only in header and footer stories; in other
                    ' stories only the story's own Fields are handed to act.
                    If RangeStoryTypeIsHeaderOrFooter(rngStory.StoryType) Then

                        For Each smShape As MsWord.Shape In rngStory.ShapeRange
                            LoopOnShapeFields(smShape, Sub(f) act.Invoke(f))
                        Next
                    End If

                    rngStory = rngStory.NextStoryRange
                End While
            Next
        End Sub

        ''' <summary>
        ''' Allow enumerate and change shapes in body/container & header footers.
        ''' </summary>
        ''' <param name="doc"></param>
        ''' <param name="shapeAction">action for the shapes</param>
        ''' <param name="inlineShapeAction">action for the inline shapes</param>
        Public Shared Sub LoopOnShapes(doc As MsWord.Document, shapeAction As Action(Of MsWord.Shape), inlineShapeAction As Action(Of MsWord.InlineShape))
            For Each _rngStory As MsWord.Range In doc.StoryRanges
                Dim rngStory As MsWord.Range = _rngStory ' vs Copie Bug
                While rngStory IsNot Nothing 'Browse each object both in the body and in headers/footers

                    ' Each story in the chain gives both its floating shapes and its inline
                    ' shapes, and each item is passed once to the matching action.
                    Dim cn As MsWord.ShapeRange = rngStory.ShapeRange
                    For Each obj In cn
                        shapeAction.Invoke(obj)
                    Next
                    Dim inlineShapes As MsWord.InlineShapes = rngStory.InlineShapes
                    ' Inline shapes are enumerated as Object and converted implicitly to
                    ' InlineShape when passed to the action.
                    For Each obj As Object In inlineShapes
                        inlineShapeAction.Invoke(obj)
                    Next

                    rngStory = rngStory.NextStoryRange
                End While
            Next
        End Sub

        ''' <summary>
        ''' Hands each field of the shape's text to act; a group hands on those of its members.
        ''' </summary>
        Private Shared Sub LoopOnShapeFields(shape As MsWord.Shape, act As Action(Of MsWord.Field))
            ' Groups are walked member by member, recursing into nested groups. Non-group shapes
            ' whose frame has no text add nothing.
            If shape.Type = Microsoft.Office.Core.MsoShapeType.msoGroup Then
                For Each member As MsWord.Shape In shape.GroupItems
                    LoopOnShapeFields(member, act)
                Next
            ElseIf shape.TextFrame.HasText Then
                For Each objField As MsWord.Field In shape.TextFrame.TextRange.Fields
                    act.Invoke(objField)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Only the six header and footer story types give True; main text, footnotes, comments and
        ''' text frames give False.
        ''' </summary>
        Public Shared Function RangeStoryTypeIsHeaderOrFooter(type As MsWord.WdStoryType) As Boolean
            Return type = MsWord.WdStoryType.wdPrimaryHeaderStory OrElse
                    type = MsWord.WdStoryType.wdEvenPagesHeaderStory OrElse
                    type = MsWord.WdStoryType.wdFirstPageHeaderStory OrElse
                    type = MsWord.WdStoryType.wdEvenPagesFooterStory OrElse
                    type = MsWord.WdStoryType.wdPrimaryFooterStory OrElse
                    type = MsWord.WdStoryType.wdFirstPageFooterStory
        End Function

        ''' <summary>
        ''' Return selected object :
        ''' Doesn't care if field is selected fully or partially
        ''' </summary>
        ''' <param name="selection">Word selection</param>
        ''' <returns>must be not nothing but empty list if there's no selection</returns>
        Public Shared Function GetSelectedFields(selection As MsWord.Selection) As List(Of MsWord.Field)
            Dim listOfFields = New List(Of MsWord.Field)
            Select Case selection.Type
                Case MsWord.WdSelectionType.wdSelectionNormal,
                     MsWord.WdSelectionType.wdSelectionColumn,
                     MsWord.WdSelectionType.wdSelectionRow,
                     MsWord.WdSelectionType.wdSelectionBlock,
                     MsWord.WdSelectionType.wdSelectionIP
                    ' First lookup: fields lying in the selection itself plus fields inside shapes
                    ' found in the selection's range.
                    Dim selectedShapes As MsWord.ShapeRange = selection.TryGetShapesInRange()
                    Dim selectedFieldsWithSelectionFields As List(Of MsWord.Field) = GetFields(selection.Fields)
                    Dim selectedFieldsShapes As List(Of MsWord.Field) = GetFieldsInShapes(selectedShapes)
                    listOfFields.AddRange(selectedFieldsWithSelectionFields)
                    listOfFields.AddRange(selectedFieldsShapes)
                    ' When the first lookup finds anything, it is returned at once and the
                    ' fallbacks below are skipped.
                    If listOfFields.Any Then
                        Return listOfFields
                    End If
                    'Two cases, fields entirely selected
                    Dim thisRange As MsWord.Range = selection.Range
                    ' For a caret, the range is stretched one character to the right, so a field
                    ' starting exactly at the caret is caught. A caret at 12 becomes 12–13, which
                    ' takes in a field starting at 12.
                    If selection.Type = MsWord.WdSelectionType.wdSelectionIP Then
                        Dim duplicatedRange As MsWord.Range = thisRange.Duplicate
                        duplicatedRange.MoveEnd(MsWord.WdUnits.wdCharacter, 1)
                        listOfFields = GetFields(duplicatedRange.Fields)
                        If listOfFields.Any Then
                            Return listOfFields
                        End If
                    End If
                    ' Last fallback: a field in the selection's first paragraph whose result
                    ' encloses the whole selection. If that also fails, the empty list is
                    ' returned.
                    Dim field = GetContainingField(selection)
                    If field IsNot Nothing Then
                        listOfFields.Add(field)
                        Return listOfFields
                    End If
                    'If field is partially selected, we don't know where to put the link in this case we cancel.
                    'Fields in headers/footers or body!
                Case MsWord.WdSelectionType.wdSelectionInlineShape, MsWord.WdSelectionType.wdSelectionShape
                    ' For a shape selection, only fields inside the selected shapes are gathered.
                    ' A ShapeRange that cannot be read comes back as Nothing and yields an empty
                    ' list.
                    Dim selectedShapeRange = TryGetShapeRange(selection)
                    Dim selectedFieldShapes As List(Of MsWord.Field) = GetFieldsInShapes(selectedShapeRange)
                    listOfFields.AddRange(selectedFieldShapes)
                ' Any other selection type leaves the list empty, so callers always receive a
                ' list, never Nothing.
                Case Else
            End Select
            Return listOfFields
        End Function

        Public Shared Function GetSelectedFieldsAsArray(sel As MsWord.Selection) As MsWord.Field()
            Return GetSelectedFields(sel).ToArray()
        End Function

        Public Shared Function TryGetShapeRange(sel As MsWord.Selection) As MsWord.ShapeRange
            Try
                Return sel.ShapeRange
            Catch ex As Exception
                ' The failure is logged at info level and turned into Nothing, so callers must
                ' check for Nothing.
                Log.Info("Couldn't get ShapeRange in ToolsWord.TryGetShapeRange. Should only happen with .doc or on an inline Object.", ex)
                Return Nothing
            End Try
        End Function

        Private Shared Function GetFields(fs As MsWord.Fields) As List(Of MsWord.Field)
            Dim list = New List(Of MsWord.Field)
            If fs.Count <= 0 Then Return list
            For Each field As MsWord.Field In fs
                list.Add(field)
            Next
            Return list
        End Function

        Private Shared Function GetFieldsInShapes(shapeRange As MsWord.ShapeRange) As List(Of MsWord.Field)
            Dim fieldList = New List(Of MsWord.Field)
            ' Both Nothing and an empty shape range give an empty list.
            If shapeRange Is Nothing OrElse shapeRange.Count <= 0 Then Return fieldList
            For Each shape As MsWord.Shape In shapeRange
                LoopOnShapeFields(shape, Sub(f) fieldList.Add(f))
            Next
            Return fieldList
        End Function

        Public Shared Function GetContainingField(sel As MsWord.Selection) As MsWord.Field
            'Different approach, check which fields are in the paragraph.
            If Not IsRangeSelection(sel) Then Return Nothing
            Dim selRng As MsWord.Range = sel.Range
            ' Only the first paragraph of the selection is searched, so a selection spanning
            ' several paragraphs can match only fields in its first paragraph.
            Dim foundPara = selRng.Paragraphs(1)
            Dim paraRngFields As MsWord.Fields = foundPara.Range.Fields
            If paraRngFields.Count > 0 Then
                For Each field As MsWord.Field In paraRngFields
                    Dim fRng = field.Result
                    ' The selection must fall inside the field's result, not its code. The first
                    ' match in the collection's order is returned, so where fields are nested the
                    ' outer one may win.
                    If selRng.InRange(fRng) Then
                        Return field
                    End If
                Next
            End If

            Return Nothing
        End Function


        ''' <summary>
        ''' Values start at 1, so the default value 0 of the enum stands for no defined result.
        ''' </summary>
        Friend Enum GetApplicationResult
            Ok = 1
            ErrorNotFound = 2
            ErrorMoreThanOneInstance = 3
            ErrorModalWindows = 4
            ErrorNoDocumentOpened = 5
        End Enum

        ''' <summary>
        ''' Checks run in a fixed order: no process, then more than one, then a modal window, and
        ''' only then a connection attempt. The Application is returned only with Ok.
        ''' </summary>
        Friend Shared Function GetApplicationAndStatus() As (Microsoft.Office.Interop.Word.Application, GetApplicationResult)
            Dim wordProcesses = Common.Processes.OfficeProcesses.GetOfficeProcesses(Common.Enums.OfficeAppType.Word, True, True)
            If wordProcesses.Count = 0 Then
                Return (Nothing, GetApplicationResult.ErrorNotFound)
            End If
            If wordProcesses.Count > 1 Then
                Return (Nothing, GetApplicationResult.ErrorMoreThanOneInstance)
            End If
            Dim proc = wordProcesses.First()
            Log.Info("Word process found")
            If WindowsAPI.ManagedWindow.HasModalWindows(proc) Then
                Return (Nothing, GetApplicationResult.ErrorModalWindows)
            End If
            Log.Info("Connecting to word process")
            Dim app As MsWord.Application = WordAppFinder.Connect(proc.MainWindowHandle.ToInt32)
            ' A connection that yields Nothing is reported as no document opened.
            If app Is Nothing Then
                Return (Nothing, GetApplicationResult.ErrorNoDocumentOpened)
            End If
            Return (app, GetApplicationResult.Ok)
        End Function

        Friend Shared Function PromptSaveAsIfNeverSaved(doc As MsWord.Document) As Boolean
            ' An empty Path means the document has never been saved, so the Save As dialog opens.
            ' A document already saved returns True without being saved again.
            If String.IsNullOrEmpty(doc.Path) Then
                Return SaveAs(doc)
            End If
            Return True
        End Function

        Friend Shared Function SaveAs(doc As MsWord.Document, Optional newFileFullName As String = Nothing) As Boolean
            If newFileFullName Is Nothing Then
                ' With no name given, the dialog proposes the desktop folder joined with the
                ' document's current name.
                newFileFullName = IO.Path.Combine(Common.Config.FileSystem.DesktopPath, doc.Name)
            End If

            Dim objWord = doc.Application
            With objWord.FileDialog(Microsoft.Office.Core.MsoFileDialogType.msoFileDialogSaveAs)
                .AllowMultiSelect = False
                .Title = Common.Language.Messages.PowerPoint.Print.SaveBeforeContinue
                .InitialFileName = newFileFullName

                ' Show returns 0 on Cancel, which equals False, so cancelling returns False. Any
                ' other result goes on to Execute, which performs the save under the chosen name.
                If .Show() = False Then Return False

                .Execute()
            End With
            Return True
        End Function

    End Class

#End Region

End Namespace
