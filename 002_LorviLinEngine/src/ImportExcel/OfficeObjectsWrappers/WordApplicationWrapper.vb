Imports LorviLin.Common
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Extensions.Word

Namespace ImportExcel.OfficeObjectsWrappers
    ''' <summary>
    ''' Collects the Excel links found in Word documents.
    ''' </summary>
    Public Class WordApplicationWrapper
        Implements IOfficeApplicationWrapper

        Private ReadOnly _application As Word.Application

        Public Sub New(application As Word.Application)
            _application = application
        End Sub
#Region "GetAllEXportedDataFromActivePresentation"

        Public Function GetAllExportedDataFromActiveDocument() As List(Of LorviLinLink.LorviLinLinkBase) _
            Implements IOfficeApplicationWrapper.GetAllExportedDataFromActiveDocument

            Dim document As Word.Document = _application.ActiveDocument
            Return GetExportedDataFromDocument(document)
        End Function

        ''' <summary>
        ''' Shapes are scanned first, then fields. Items that are not links come back as Nothing and
        ''' are skipped.
        ''' </summary>
        Public Shared Function GetExportedDataFromDocument(document As Word.Document) As List(Of LorviLinLink.LorviLinLinkBase)
            Dim resultList As New List(Of LorviLinLink.LorviLinLinkBase)()

            'Shapes
            ToolsWord.LoopOnShapes(
                document,
                Sub(shape As Word.Shape)
                    ' TryToCastAsLink returns the base type. CType of Nothing stays Nothing, so
                    ' the check below still works.
                    Dim link As LorviLinLink.LorviLinLinkWordShape =
                        CType(LorviLinLink.LorviLinLinkWordShape.TryToCastAsLink(New ExportedData.ExportedWordFreeShape(shape)), LorviLinLink.LorviLinLinkWordShape)
                    If link IsNot Nothing Then
                        resultList.Add(link)
                    End If
                End Sub,
                Sub(shape As Word.InlineShape)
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
                Sub(fd As Word.Field)
                    ' Only DOCVARIABLE fields can be text links. All other field types are
                    ' ignored.
                    If fd.Type = Word.WdFieldType.wdFieldDocVariable Then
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
            For Each document As Word.Document In _application.Documents
                ' Documents with no window are skipped.
                If document.Windows.Count > 0 Then
                    resultList.AddRange(GetExportedDataFromDocument(document))
                End If
            Next
            Return resultList
        End Function
    End Class
End Namespace
