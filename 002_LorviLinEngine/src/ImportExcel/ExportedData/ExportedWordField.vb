Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports Microsoft.Office.Interop

Namespace ImportExcel.ExportedData
Partial Public Class ExportedWordField
    Implements IExportedData

    ''' <summary>
    ''' One document variable feeds every exported field; each field is locked after updating so it
    ''' keeps its own value when the variable is later overwritten.
    ''' </summary>
    Private Const DummyVariableName As String = "LorviLinExportField"
    Private Const StorageFieldMarker As String = "LORVILIN"
    Private ReadOnly _storageField As MsWord.Field

    Private Sub New(field As MsWord.Field, storageField As MsWord.Field)
        ResultField = field
        _storageField = storageField
        ' ID is story type, start position and document FullName, e.g. "1_120_Report.docx", so it
        ' changes when text before the field moves or the document is saved under another name.
        Me.ID = BuildID(field)
    End Sub

    Public Sub Release() Implements IExportedData.Release
        'Nothing to release
    End Sub

    Private Shared Function BuildID(resultField As MsWord.Field) As String
        Dim rng = resultField.Result
        Dim doc As MsWord.Document = rng.Parent
        Return rng.StoryType & "_" & rng.Start & "_" & doc.FullName
    End Function

    Public Shared Function CreateLorviLinField(rng As MsWord.Range, initialText As String, id As String) As ExportedWordField
        Dim doc As MsWord.Document = rng.Document ' Every action made on this field is valid only if containing a doc is activated
        Try
            rng.Application.ActiveWindow.View.ShowFieldCodes = False
        Catch
            ' Error possible if a macro module is activated. Then the doc is not detected as being the active one
        End Try

        If String.IsNullOrEmpty(initialText) Then initialText = Common.Language.Messages.Instance.ExcelWordPptLink.EmptyTextExportString
        initialText = initialText.Trim(" "c)
        Dim dummyVariable As MsWord.Variable = GetDummyVariable(rng.Document)
        ' Set before the field is added so the new field's first result shows this text.
        dummyVariable.Value = initialText

        Dim resultField As MsWord.Field = doc.Fields.Add(rng, MsWord.WdFieldType.wdFieldDocVariable, """" & DummyVariableName & """")

        resultField.Locked = True

        Dim storageField As MsWord.Field = InsertStorageField(resultField, id)
        Return New ExportedWordField(resultField, storageField)

    End Function

    Public Shared Function ConvertToLorvilinField(f As MsWord.Field) As ExportedWordField
        If Not IsLorviLinField(f) Then Return Nothing
        Dim storageField As MsWord.Field = GetStorageField(f)
        ' A matching DOCVARIABLE without a nested storage field is not treated as exported.
        If storageField Is Nothing Then Return Nothing
        Return New ExportedWordField(f, storageField)
    End Function

    Public Shared Function IsLorviLinField([field] As MsWord.Field) As Boolean
        Return String.Equals(GetVariableName([field]), DummyVariableName, StringComparison.OrdinalIgnoreCase)
    End Function

    Friend Function GetStoredInformationString() As String 'Bug Report ID 40297 - Information string contained in a table are stored into a text inside the word document.
        Dim rng = _storageField.Code
        Dim rvs As MsWord.Revisions = rng.Revisions
        ' With track changes on, the code text can mix deleted and inserted versions; the first
        ' non-deleted revision starting with the marker is used, else the whole code.
        If rvs.Count > 1 Then 'Search for the storage information if 'track changes' mode activated
            For Each rev As MsWord.Revision In rvs
                If rev.Type = MsWord.WdRevisionType.wdRevisionDelete Then Continue For ' deleted content won't be taken into account (we are focused on modification done during the export process )
                If rev.Range.Text?.StartsWith(StorageFieldMarker) Then
                    rng = rev.Range
                    Exit For
                End If
            Next
        End If

        ' The returned string still begins with "LORVILIN", unlike the PowerPoint version which
        ' strips its marker.
        Return rng.Text.Trim(" "c)
    End Function

    Private Shared Function GetVariableName([field] As MsWord.Field) As String
        If [field] Is Nothing OrElse [field].Type <> MsWord.WdFieldType.wdFieldDocVariable Then Return ""

        Dim rng = [field].Code
        Dim [text] As String = rng.Text
        If String.IsNullOrEmpty([text]) Then Return ""

        ' A code such as DOCVARIABLE "LorviLinExportField" splits into three parts; the second is
        ' the variable name.
        Dim words As String() = [text].Split(""""c)
        If words.Count <= 1 Then Return ""
        Return words(1)
    End Function

    Private Shared Function GetStorageField(f As MsWord.Field) As MsWord.Field

        For Each wf As MsWord.Field In f.Code.Fields
            ' First nested field whose code contains the marker, ignoring case.
            If wf.Code.Text.ContainsWithStringComparison(StorageFieldMarker, StringComparison.OrdinalIgnoreCase) Then Return wf
        Next

        Return Nothing
    End Function

    Private Shared Function InsertStorageField(f As MsWord.Field, initialId As String) As MsWord.Field
        Dim rng As MsWord.Range = f.Code
        ' Collapsed to the end of the code so the storage field is nested inside the DOCVARIABLE
        ' code, after the variable name.
        rng.Collapse(MsWord.WdCollapseDirection.wdCollapseEnd)
        Dim storageField As MsWord.Field = rng.Fields.Add(rng, MsWord.WdFieldType.wdFieldEmpty, " " & StorageFieldMarker & " " & initialId, False)
        Return storageField
    End Function

    Public Sub WriteText(text As String, id1 As String)
        Dim rng = ResultField.Result

        Try
            rng.Application.ActiveWindow.View.ShowFieldCodes = False
        Catch
            ' Doc should be the ActiveOne. However it can still crash if a macro module is installed -> Not caring about it
        End Try

        Dim dummyVariable As MsWord.Variable = GetDummyVariable(rng.Document)

        ' Written without the leading space used at insertion; readers trim, so both forms read
        ' the same.
        _storageField.Code.Text = StorageFieldMarker & " " & id1
        If String.IsNullOrEmpty(text) Then text = Common.Language.Messages.Instance.ExcelWordPptLink.EmptyTextExportString
        text = text.Trim(" "c)
        Try
            ' A locked field ignores Update; the Finally relocks it even if the update throws.
            ResultField.Locked = False 'If we force the update, the field must not be locked
            dummyVariable.Value = text
            ResultField.Update()
        Finally
            ResultField.Locked = True
        End Try
    End Sub

    ''' <summary>
    ''' Changes only the stored ID; the displayed result keeps its text.
    ''' </summary>
    Public Sub RecordNewSource(newId As String)
        Dim rng = ResultField.Result
        Try
            rng.Application.ActiveWindow.View.ShowFieldCodes = False
        Catch
            ' Doc should be the ActiveOne. However it can still crash if a macro module is installed -> Not caring about it
        End Try
        _storageField.Code.Text = StorageFieldMarker & " " & newId
    End Sub

    Public Function ToLorviLinLink() As ILorviLinLink Implements IExportedData.ToLorviLinLink
        Return LorviLinLinkWordText.TryToCastAsLink(ResultField)
    End Function

    Public ReadOnly Property ResultField As MsWord.Field

    Public ReadOnly Property ID As String Implements IExportedData.ID

End Class
End Namespace
