Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange

Namespace WordToolbox.Template
    ''' <summary>
    ''' Opens a Word template itself (not a new document made from it) for edition. Each save of it
    ''' tells the other LorviLin windows, through the change handler, that Word templates changed.
    ''' </summary>
    Public Class WordTemplateEditor
        Private ReadOnly _templatePath As String
        Private ReadOnly _changeHandler As ITemplatesAndStylesChangeHandler

        Public Sub New(templatePath As String, changeHandler As ITemplatesAndStylesChangeHandler)
            _templatePath = templatePath
            _changeHandler = changeHandler
        End Sub

        Public ReadOnly Property Template As MsWord.Document

        Public Sub Open()
            Dim application As MsWord.Application = Engine.Word.Application
            _Template = application.Documents.Open(FileName:=_templatePath, ReadOnly:=False, Visible:=True)
            AddHandler application.DocumentBeforeSave, AddressOf OnDocumentBeforeSave
            AddHandler application.DocumentBeforeClose, AddressOf OnDocumentBeforeClose
        End Sub

        Private Sub OnDocumentBeforeSave(doc As MsWord.Document, ByRef saveAsUI As Boolean, ByRef cancel As Boolean)
            If doc Is Template Then _changeHandler.SignalWordTemplatesOutOfDate()
        End Sub

        Private Sub OnDocumentBeforeClose(doc As MsWord.Document, ByRef cancel As Boolean)
            If doc IsNot Template Then Return
            Dim application = doc.Application
            RemoveHandler application.DocumentBeforeSave, AddressOf OnDocumentBeforeSave
            RemoveHandler application.DocumentBeforeClose, AddressOf OnDocumentBeforeClose
        End Sub
    End Class
End Namespace
