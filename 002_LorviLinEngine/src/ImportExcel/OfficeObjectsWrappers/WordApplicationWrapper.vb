' Collects the link objects found in Word documents. Each free and inline shape is wrapped and
' offered to LorviLinLinkWordShape.TryToCastAsLink. Each DocVariable field is offered to
' LorviLinLinkWordText.TryToCastAsLink. Anything that does not cast to a link is skipped. The
' active-document and all-documents entry points share the per-document scan, and its results list
' shape links first, then field links.
Imports LorviLin.Common
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Extensions.Word

Namespace ImportExcel.OfficeObjectsWrappers
    Public Class WordApplicationWrapper
        Implements IOfficeApplicationWrapper

        Private ReadOnly _application As MsWord.Application

        Public Sub New(application As MsWord.Application)
            _application = application
        End Sub
#Region "GetAllEXportedDataFromActivePresentation"

        Public Function GetAllExportedDataFromActiveDocument() As List(Of LorviLinLink.LorviLinLinkBase) _
            Implements IOfficeApplicationWrapper.GetAllExportedDataFromActiveDocument

            Dim document As MsWord.Document = _application.ActiveDocument
            Return GetExportedDataFromDocument(document)
        End Function

        Public Shared Function GetExportedDataFromDocument(document As MsWord.Document) As List(Of LorviLinLink.LorviLinLinkBase)
            Dim resultList As New List(Of LorviLinLink.LorviLinLinkBase)()

            'Shapes
            ToolsWord.LoopOnShapes(
                document,
                Sub(shape As MsWord.Shape)
                    ' TryToCastAsLink returns the base shape type, so the result is narrowed here.
                    ' Nothing passes through the CType unchanged.
                    Dim link As LorviLinLink.LorviLinLinkWordShape =
                        CType(LorviLinLink.LorviLinLinkWordShape.TryToCastAsLink(New ExportedData.ExportedWordFreeShape(shape)), LorviLinLink.LorviLinLinkWordShape)
                    If link IsNot Nothing Then
                        resultList.Add(link)
                    End If
                End Sub,
                Sub(shape As MsWord.InlineShape)
                    Dim link As LorviLinLink.LorviLinLinkWordShape =
                        CType(LorviLinLink.LorviLinLinkWordShape.TryToCastAsLink(New ExportedData.ExportedWordInlineShape(shape)), LorviLinLink.LorviLinLinkWordShape)
                    If link IsNot Nothing Then
                        resultList.Add(link)
                    End If
                End Sub
            )

            'Fields
            ToolsWord.LoopOnFields(
                document,
                Sub(fd As MsWord.Field)
                    ' Only DocVariable fields are offered as text links. Fields of any other type
                    ' are ignored.
                    If fd.Type = MsWord.WdFieldType.wdFieldDocVariable Then
                        Dim link As LorviLinLink.LorviLinLinkWordText = LorviLinLink.LorviLinLinkWordText.TryToCastAsLink(fd)
                        If link IsNot Nothing Then
                            resultList.Add(link)
                        End If
                    End If
                End Sub
            )

            Return resultList
        End Function

#End Region

        Public Function GetAllExportedDataFromAllOpenedDocuments() As List(Of LorviLinLink.LorviLinLinkBase) _
            Implements IOfficeApplicationWrapper.GetAllExportedDataFromAllOpenedDocuments

            Dim resultList As New List(Of LorviLinLink.LorviLinLinkBase)()
            For Each document As MsWord.Document In _application.Documents
                ' Documents with no window are skipped, so only open, visible documents are
                ' scanned.
                If document.Windows.Count > 0 Then
                    resultList.AddRange(GetExportedDataFromDocument(document))
                End If
            Next
            Return resultList
        End Function
    End Class
End Namespace
