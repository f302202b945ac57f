' Keeps an ordered list of autofill options for a Word template, ties each option's occurrences
' and choices to bookmarks in the document, and stores the whole set as XML in a custom XML part.
' LoadDocument must run before any member that touches bookmarks, because it creates the bookmark
' manager; TryLoad calls it right after deserializing. Each option occurrence and each choice gets
' a generated id, and BookmarkManager.GetBookmarkIdFrom turns that id into the bookmark name.
' Choice ids start with their option's id. SaveTo writes the set back by replacing the existing
' part and saving the document.
Imports System.IO
Imports System.Xml.Serialization
Imports LorviLin.Common
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.Tools.Extensions.Word
Imports Word = Microsoft.Office.Interop.Word

Namespace WordToolbox.Template

    <SerializedInAttribute("AutoFillOptionSet", Method.CustomXmlPart, "In Word documents custom XML part")>
    Public Class AutoFillOptionSet
        ''' <summary>
        ''' The stored part is recognised by a substring test on its XML text, not by namespace or
        ''' root element; the serialized AutoFillOptions element name already contains this string.
        ''' </summary>
        Private Const AutoFillOptionTag As String = "AutoFillOption"

        ''' <summary>
        ''' Not serialized, being private; it stays Nothing until LoadDocument runs, so
        ''' bookmark-based members fail on a freshly deserialized or freshly constructed set.
        ''' </summary>
        Private templateBookmarkManager As BookmarkManager
        ''' <summary>
        ''' List order is meaningful: AddOption inserts new options so that options of the same
        ''' group stay next to each other.
        ''' </summary>
        Public AutoFillOptions As List(Of AutoFillOption)
        Public TemplatePath As String
        ''' <summary>
        ''' Marked obsolete as an error, so code can't reference it, but as a public field
        ''' XmlSerializer still reads and writes its element.
        ''' </summary>
        <Obsolete("serialization only", True)> Public GeneratePdfOnly As Boolean ' deprecated, do not reuse
        ''' <summary>
        ''' Not persisted; set by LoadDocument and used for selection ranges and by
        ''' UpdateTemplatePath.
        ''' </summary>
        <XmlIgnore> Public AssociatedDocument As MsWord.Document
        <XmlIgnore> Public IsReopened As Boolean

        ''' <summary>
        ''' XmlSerializer needs this parameterless constructor; the list is created here so an empty
        ''' set is never Nothing.
        ''' </summary>
        Public Sub New()
            AutoFillOptions = New List(Of AutoFillOption)
        End Sub

        Public Sub LoadDocument(document As MsWord.Document)
            Me.templateBookmarkManager = New BookmarkManager(document)
            AssociatedDocument = document
        End Sub

        ''' <summary>
        ''' Stops at the first option with a missing occurrence bookmark; an empty option list
        ''' counts as intact.
        ''' </summary>
        Public Function VerifyBookmarkIntegrity() As Boolean

            For Each currentOption As AutoFillOption In Me.AutoFillOptions
                If Not Me.VerifyOptionBookmark(currentOption) Then
                    Return False
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Only occurrence bookmarks are checked here; choice bookmarks are not.
        ''' </summary>
        Public Function VerifyOptionBookmark(AutoFillOption As AutoFillOption) As Boolean

            For Each occurrenceId In AutoFillOption.OccurrenceIds
                If Not Me.templateBookmarkManager.VerifyBookmarkExistence(BookmarkManager.GetBookmarkIdFrom(occurrenceId)) Then
                    Return False
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' For non-text options every choice bookmark must exist exactly once: a count of 0 or 2
        ''' fails. An option with no choices passes, because All is true on an empty sequence.
        ''' </summary>
        Public Function VerifyOptionIndependancy(AutoFillOption As AutoFillOption) As Boolean
            'return true if is a text type option e.g. project name
            If Not AutoFillOption.Type = AutoFillOptionType.Text Then
                ' look for each choice if they are bookmarked in many parts of the template
                Return AutoFillOption.Choices.All(
                    Function(c) Me.templateBookmarkManager.GetBookmarkCount(BookmarkManager.GetBookmarkIdFrom(c.Id)) = 1
                )
            End If

            Return True
        End Function

#Region "---> Identifiers"

        ''' <summary>
        ''' A GUID with dashes removed, in upper case, is 32 hex characters, so an option id is 35
        ''' characters and a choice id 70 (35 for the option id, then 32 more plus "CHC").
        ''' </summary>
        Private Shared Function GenerateIdKernal() As String
            Return System.Guid.NewGuid.ToString.Replace("-", "").ToUpper()
        End Function

        Public Shared Function GenerateOptionId() As String
            Return GenerateIdKernal() & "OCC"
        End Function

        Public Shared Function GenerateChoiceId(optionId As String) As String
            Return optionId & GenerateIdKernal() & "CHC"
        End Function

        ''' <summary>
        ''' Works only because GenerateChoiceId puts the option id at the front of the choice id.
        ''' </summary>
        Public Shared Function VerifyChoiceBelongsToOption(optionId As String, choiceId As String) As Boolean
            Return choiceId.StartsWith(optionId)
        End Function

#End Region

        ''' <summary>
        ''' Returns Nothing without changing anything when the range falls inside an existing
        ''' bookmark. The new option's id is the id of its first occurrence, so later lookups of the
        ''' option's bookmark use that first occurrence's bookmark. The bookmark text is replaced by
        ''' the option name.
        ''' </summary>
        Public Function AddOption(optionName As String, range As MsWord.Range, type As AutoFillOptionType, Optional group As String = "", Optional comment As String = Nothing) As AutoFillOption

            ' check that the optionSet do not have a nested issue
            If Not templateBookmarkManager.NewOccurrenceRangeIsValidWithinTheBookmarks(range) Then
                Return Nothing ' range is within an other bookmark range
            End If

            Dim occurrenceId As String = GenerateOptionId()
            Dim bookmarkId As String = BookmarkManager.GetBookmarkIdFrom(occurrenceId)
            templateBookmarkManager.CreateBookmark(bookmarkId, range)
            templateBookmarkManager.SetBookmarkContent(bookmarkId, optionName)

            Dim newOption = New AutoFillOption(occurrenceId)
            newOption.AddOccurrence(occurrenceId)
            newOption.Name = optionName
            newOption.Group = group
            newOption.Type = type
            newOption.Comment2 = comment

            ' Insert at the end of the similar group...
            Dim indexInsert As Integer = AutoFillOptions.FindLastIndex(Function(o) o.Group = group)
            ' Example: groups [g1, g2, g1] plus a new g1 option give last index 2, so it goes to
            ' index 3; a new g2 option then lands at index 2, right after the existing g2. The
            ' default empty group is matched like any other group.
            If Not indexInsert = -1 Then
                ' just after the last occurrence of the in the same group
                AutoFillOptions.Insert(indexInsert + 1, newOption)
            Else
                ' ... or at the end
                AutoFillOptions.Add(newOption)
            End If

            Return newOption
        End Function

        ''' <summary>
        ''' Returns the new occurrence id, or Nothing when the range is nested. The nesting check
        ''' happens before the lookup, and an unknown option id throws from GetOptionDirectlyFrom.
        ''' The new bookmark shows the option's current name.
        ''' </summary>
        Public Function AddOccurrence(optionId As String, range As MsWord.Range) As String

            ' check that the optionSet do not have a nested issue
            If Not templateBookmarkManager.NewOccurrenceRangeIsValidWithinTheBookmarks(range) Then
                Return Nothing ' range is within an other bookmark range
            End If

            Dim AutoFillOption As AutoFillOption = Me.GetOptionDirectlyFrom(optionId)

            Dim occurrenceId As String = GenerateOptionId()
            Dim bookmarkId As String = BookmarkManager.GetBookmarkIdFrom(occurrenceId)
            templateBookmarkManager.CreateBookmark(bookmarkId, range)
            templateBookmarkManager.SetBookmarkContent(bookmarkId, AutoFillOption.Name)
            AutoFillOption.AddOccurrence(occurrenceId)

            Return occurrenceId
        End Function

        ''' <summary>
        ''' The bookmark is removed before the id is dropped from the option; List.Remove returns
        ''' False without error when the id is not in the list.
        ''' </summary>
        Public Sub RemoveOccurrence(optionId As String, occurrenceId As String)
            Dim AutoFillOption As AutoFillOption = Me.GetOptionDirectlyFrom(optionId)
            templateBookmarkManager.RemoveBookmark(BookmarkManager.GetBookmarkIdFrom(occurrenceId), True)
            AutoFillOption.OccurrenceIds.Remove(occurrenceId)
        End Sub

        ''' <summary>
        ''' Only the model's name changes; text already written into occurrence bookmarks stays as
        ''' it was.
        ''' </summary>
        Public Sub RenameOption(optionId As String, newOptionName As String)
            Dim AutoFillOption As AutoFillOption = Me.GetOptionDirectlyFrom(optionId)
            AutoFillOption.Name = newOptionName
        End Sub

        ''' <summary>
        ''' Does nothing when OptionInterpreter finds no further choice range inside the option's
        ''' bookmark. Otherwise it bookmarks that range as a new choice, saves its text, overwrites
        ''' it with the formatted choice name, and reinserts the saved text after it. The new choice
        ''' is then added to the model and the option is reselected.
        ''' </summary>
        Public Sub CreateOptionChoiceRange(choiceName As String, document As MsWord.Document, AutoFillOption As AutoFillOption, choiceRange As MsWord.Range)
            Dim optionContentRange As MsWord.Range = Me.templateBookmarkManager.GetBookmarkContent(BookmarkManager.GetBookmarkIdFrom(AutoFillOption.Id))
            Dim choiceRangeToBeSplitted As MsWord.Range = OptionInterpreter.FindNextChoiceRangeOfOption(AutoFillOption.Id, optionContentRange)

            ' if there is still a default or a choice...
            If Not choiceRangeToBeSplitted Is Nothing Then

                ' finally identify the choice and store it
                Dim choiceId As String = GenerateChoiceId(AutoFillOption.Id)
                Dim choiceBookmarkId As String = BookmarkManager.GetBookmarkIdFrom(choiceId)
                templateBookmarkManager.CreateBookmark(choiceBookmarkId, choiceRangeToBeSplitted)

                ' Captured before the bookmark content is overwritten, because this is the text
                ' that gets reinserted after the choice name.
                Dim choiceRangeTextBeforeProcessing As String = templateBookmarkManager.GetBookmarkContent(choiceBookmarkId).Text

                ' An empty or missing selection gives a choice with only its name; otherwise the
                ' selected content is copied in after the name.
                If choiceRange Is Nothing OrElse choiceRange.Start = choiceRange.End Then

                    ' settings in bookmarks
                    templateBookmarkManager.SetBookmarkContent(choiceBookmarkId, OptionInterpreter.FormatChoiceText(choiceName, False))

                    ' insert the default content after
                    Dim choiceContentPosition As Object = choiceRangeToBeSplitted.End + 2 + choiceName.Length
                    ' Example: with the split range ending at 100 and choice name "Yes", the text
                    ' is reinserted at position 105 (100 + 2 + 3).
                    document.Range(choiceContentPosition, choiceContentPosition).InsertAfter(choiceRangeTextBeforeProcessing)
                Else
                    ' Here the choice text is formatted with the True flag, and its length sets
                    ' both the append offset and the reinsertion point.
                    Dim concatenatedChoiceName As String = OptionInterpreter.FormatChoiceText(choiceName, True)
                    templateBookmarkManager.SetBookmarkContent(choiceBookmarkId, concatenatedChoiceName)

                    ' append the selected content after the choice name
                    templateBookmarkManager.AppendBeforeBookmarkContent(choiceBookmarkId, choiceRange, concatenatedChoiceName.Length - 1) ' minus one to truncate the unwanted carriage return...

                    ' insert the default content after 
                    Dim choiceContentPosition As Object = choiceRangeToBeSplitted.End + concatenatedChoiceName.Length + choiceRange.Text.Length
                    ' Example: range end 100, formatted name of 6 characters and 10 selected
                    ' characters put the reinsertion at 116.
                    document.Range(choiceContentPosition, choiceContentPosition).InsertAfter(choiceRangeTextBeforeProcessing)
                End If

                AutoFillOption.AddChoice(choiceId, choiceName)

                ' Keep the option selected
                SelectOption(AutoFillOption.Id)

            End If
        End Sub

        ''' <summary>
        ''' Selects from the start of the option's bookmark to the furthest end among that bookmark
        ''' and its choice bookmarks. Example: option 50–60 with choices ending at 80 and 120
        ''' selects 50–120. First throws if no option has this id.
        ''' </summary>
        Public Sub SelectOption(optionId As String)
            Dim AutoFillOption As AutoFillOption = Me.AutoFillOptions.First(Function(o) o.Id = optionId)
            Dim range As MsWord.Range = Me.templateBookmarkManager.GetBookmarkContent(BookmarkManager.GetBookmarkIdFrom(AutoFillOption.Id))
            Dim start As Object = range.Start
            Dim [end] As Integer = range.End
            For Each choice In AutoFillOption.Choices
                Dim choiceRangeMax As MsWord.Range = Me.templateBookmarkManager.GetBookmarkContent(BookmarkManager.GetBookmarkIdFrom(choice.Id))
                If [end] < choiceRangeMax.End Then
                    [end] = choiceRangeMax.End
                End If
            Next
            Dim selectionRange As MsWord.Range = Me.AssociatedDocument.Range(start, [end])
            selectionRange.Select()
        End Sub

        ''' <summary>
        ''' Works on the application's current selection rather than AssociatedDocument, so it
        ''' affects whichever document is active.
        ''' </summary>
        Public Sub DeselectOptions()
            Dim app As MsWord.Application = Engine.Word.Application
            app.Selection.Move()
            app.Selection.MoveLeft()
        End Sub

        ''' <summary>
        ''' A deleted bookmark is ignored silently.
        ''' </summary>
        Public Sub SelectOccurrence(occurrenceId As String)
            Dim range As MsWord.Range = Me.templateBookmarkManager.GetBookmarkContent(BookmarkManager.GetBookmarkIdFrom(occurrenceId))
            If Not range Is Nothing Then
                range.Select()
            End If
        End Sub

        ''' <summary>
        ''' Returns the localized "manually deleted" message when the bookmark is gone. Otherwise
        ''' the range is collapsed to its start, so the page and line describe the first character,
        ''' and both values are passed through the PageLine format.
        ''' </summary>
        Public Function GetOptionDocumentOutline(occurrenceId As String) As String
            'little function that gets the page and line number of an occurence comment
            Dim range As MsWord.Range = templateBookmarkManager.GetBookmarkContent(BookmarkManager.GetBookmarkIdFrom(occurrenceId))
            If range Is Nothing Then
                Return Language.Messages.Instance.Word.Template.AutoDoc.ManuallyDeletedOccurrence
            End If

            range.Collapse(MsWord.WdCollapseDirection.wdCollapseStart)
            Return String.Format(Language.Messages.Instance.Word.Template.AutoDoc.PageLine,
                                 range(MsWord.WdInformation.wdActiveEndPageNumber),
                                 range(MsWord.WdInformation.wdFirstCharacterLineNumber))
        End Function

        ''' <summary>
        ''' Choice bookmarks are removed and cleared first, and then the option leaves the list. The
        ''' occurrence loop still works after that, since it reads the removed object's own
        ''' OccurrenceIds.
        ''' </summary>
        Public Sub RemoveOption(optionId As String)
            Dim AutoFillOption As AutoFillOption = Me.GetOptionDirectlyFrom(optionId)
            If Not AutoFillOption Is Nothing Then
                For Each choice In AutoFillOption.Choices
                    Me.templateBookmarkManager.RemoveBookmark(BookmarkManager.GetBookmarkIdFrom(choice.Id), True)
                Next
                AutoFillOption.Choices.Clear()
                AutoFillOptions.Remove(AutoFillOption)
                For Each occurence In AutoFillOption.OccurrenceIds
                    Me.templateBookmarkManager.RemoveBookmark(BookmarkManager.GetBookmarkIdFrom(occurence), True)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Returns an empty list for an unknown group; the result is built with ToList, so later
        ''' changes to AutoFillOptions don't alter it.
        ''' </summary>
        Public Function TryGetOptionIdsOfGroup(groupName As String) As IEnumerable(Of String)
            Return AutoFillOptions _
                .Where(Function(o) o.Group = groupName) _
                .Select(Function(o) o.Id) _
                .ToList()
        End Function

        ''' <summary>
        ''' Single throws when no option, or more than one option, has this id; callers rely on ids
        ''' being unique.
        ''' </summary>
        Private Function GetOptionDirectlyFrom(optionId As String) As AutoFillOption
            Return Me.AutoFillOptions.Single(Function(o) o.Id = optionId)
        End Function


        ''' <summary>
        ''' Linear scan returning the first option that lists the occurrence, or Nothing when none
        ''' does.
        ''' </summary>
        Public Function GetOptionFromOccurrence(occurrenceId As String) As AutoFillOption
            For Each option_ In Me.AutoFillOptions
                For Each occurrence In option_.OccurrenceIds
                    If (occurrence = occurrenceId) Then
                        Return option_
                    End If
                Next
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Returns False only when no matching part exists; a malformed part makes Deserialize
        ''' throw instead. On success, the set is bound to this document before it is returned.
        ''' </summary>
        Public Shared Function TryLoad(template As MsWord.Document, ByRef optionSet As AutoFillOptionSet) As Boolean
            Dim xmlPart As Microsoft.Office.Core.CustomXMLPart = TryGetXmlPart(template)
            If xmlPart Is Nothing Then
                Return False
            Else
                Dim serializer As XmlSerializer = New XmlSerializer(GetType(AutoFillOptionSet), {GetType(AutoFillOption), GetType(AutoFillChoice)})
                Using stringReader As StringReader = New StringReader(xmlPart.XML)
                    optionSet = DirectCast(serializer.Deserialize(stringReader), AutoFillOptionSet)
                    optionSet.LoadDocument(template)
                    Return True
                End Using
            End If
        End Function

        Public Shared Function TryLoad(templatePath As String, ByRef optionSet As AutoFillOptionSet) As Boolean
            ' Opened hidden and kept off the recent files list. The Finally block closes it even
            ' when loading throws, so a set loaded this way refers to a document that is already
            ' closed.
            Dim documentInstance As MsWord.Document = Engine.Word.Application.Documents.Open(templatePath, AddToRecentFiles:=False, Visible:=False)
            Try
                Return TryLoad(documentInstance, optionSet)
            Finally
                documentInstance.Close()
            End Try
        End Function

        ''' <summary>
        ''' Serializes the whole set, XmlIgnore fields excepted, before deleting the old part, so a
        ''' serialization error leaves the stored part in place. Only the first matching part is
        ''' deleted, and SaveAs without a file name then saves the document.
        ''' </summary>
        Public Sub SaveTo(document As MsWord.Document)

            ' serialize
            Dim xmlInString As String
            Using stringWriter As StringWriter = New StringWriter()
                Dim serializer As XmlSerializer = New XmlSerializer(GetType(AutoFillOptionSet), {GetType(AutoFillOption), GetType(AutoFillChoice)})
                serializer.Serialize(stringWriter, Me)
                xmlInString = stringWriter.ToString()
            End Using

            ' remove existing part
            Dim xmlPart As Microsoft.Office.Core.CustomXMLPart = TryGetXmlPart(document)
            If xmlPart IsNot Nothing Then
                xmlPart.Delete()
            End If

            ' set new part to doc
            document.CustomXMLParts.Add(xmlInString)

            'save file
            document.SaveAs(AddToRecentFiles:=False)
        End Sub

        ''' <summary>
        ''' Changing the path also writes the set to AssociatedDocument and saves that document.
        ''' </summary>
        Public Sub UpdateTemplatePath(templatePath As String)
            Me.TemplatePath = templatePath
            Me.SaveTo(AssociatedDocument)
        End Sub

        ''' <summary>
        ''' Returns the first part whose XML contains the tag, or Nothing, which TryLoad reads as
        ''' "no option set".
        ''' </summary>
        Private Shared Function TryGetXmlPart(document As MsWord.Document) As Microsoft.Office.Core.CustomXMLPart
            For Each xmlPart As Microsoft.Office.Core.CustomXMLPart In document.CustomXMLParts
                If xmlPart.XML.Contains(AutoFillOptionTag) Then
                    Return xmlPart
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Check the current document allows for the autofill regen
        ''' </summary>
        ''' <returns></returns>
        Public Shared Function CheckDocumentCanRegen() As Boolean

            'get doc
            Dim doc = Engine.Word.Application.ActiveDocumentOrNothing
            ' No active document means regeneration is not possible.
            If doc Is Nothing Then
                Return False
            End If

            'test existence of autofill xml part
            Dim autofillPart As Microsoft.Office.Core.CustomXMLPart = Nothing
            ' This loop keeps scanning and keeps the last match; only whether any part matches
            ' affects the result.
            For Each xmlPart As Microsoft.Office.Core.CustomXMLPart In doc.CustomXMLParts
                If xmlPart.XML.Contains(AutoFillOptionTag) Then
                    autofillPart = xmlPart
                End If
            Next
            If autofillPart Is Nothing Then
                Return False
            End If

            'test existence of regen bookmarks in the doc itself
            Dim bookmarks As List(Of Microsoft.Office.Interop.Word.Bookmark) = BookmarkManager.FilterBookmarks(doc.Bookmarks)
            If Not bookmarks.Any() Then
                Return False
            End If

            Return True
        End Function
    End Class

End Namespace
