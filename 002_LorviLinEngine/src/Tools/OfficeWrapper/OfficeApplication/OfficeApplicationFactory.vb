' Chooses and builds the wrapper for the detected Office host type, and supplies the document
' wrappers that the application classes return from their document queries. GetCurrentApplication
' reads the host type on each call and pairs it with that host's application object. The three
' document wrappers each hold one interop document and read its name properties live on every
' access, so nothing is cached between calls.
Imports LorviLin.Common
Imports LorviLin.Common.Enums
Imports LorviLin.Engine.Excel
Imports LorviLin.Engine.PowerPoint
Imports LorviLin.Engine.Word

Namespace Tools.OfficeWrapper.OfficeApplication
    Public Class OfficeApplicationFactory
        ''' <summary>
        ''' A new wrapper is built on every call, so callers comparing results by reference never
        ''' get the same instance twice; any type other than the three handled ones ends in
        ''' ArgumentException.
        ''' </summary>
        Public Shared Function GetCurrentApplication() As IOfficeApplication
            Select Case OfficeAppTypeFinder.CurrentAppType
                Case OfficeAppType.Excel
                    Return New ExcelApplication(Engine.Excel.Application)
                Case OfficeAppType.PowerPoint
                    Return New PptApplication(Engine.PowerPoint.Application)
                Case OfficeAppType.Word
                    Return New WordApplication(Engine.Word.Application)
                Case Else
                    Throw New ArgumentException("Unknown application type")
            End Select
        End Function
    End Class

    ''' <summary>
    ''' Adapts an Excel workbook to the common document interface used by the application wrappers.
    ''' </summary>
    Public Class ExcelWorkbookWrapper
        Implements IOfficeDocumentWrapper

        Public ReadOnly Property FullName As String Implements IOfficeDocumentWrapper.FullName
            Get
                Return _workbook.FullName
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IOfficeDocumentWrapper.Name
            Get
                Return _workbook.Name
            End Get
        End Property

        Private ReadOnly _workbook As Microsoft.Office.Interop.Excel.Workbook

        Public Sub New(workbook As Microsoft.Office.Interop.Excel.Workbook)
            _workbook = workbook
        End Sub

        Public Sub CloseIfSaved() Implements IOfficeDocumentWrapper.CloseIfSaved
            ' The cast to _Workbook picks the Close method, because the Workbook interop type also
            ' exposes a Close event with the same name and the unqualified call would be
            ' ambiguous; no save or prompt arguments are passed.
            DirectCast(_workbook, Microsoft.Office.Interop.Excel._Workbook).Close()
        End Sub
    End Class

    Public Class PowerPointPresentationWrapper
        Implements IOfficeDocumentWrapper

        Public ReadOnly Property FullName As String Implements IOfficeDocumentWrapper.FullName
            Get
                Return _presentation.FullName
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IOfficeDocumentWrapper.Name
            Get
                Return _presentation.Name
            End Get
        End Property

        Private ReadOnly _presentation As Microsoft.Office.Interop.PowerPoint.Presentation

        Public Sub New(presentation As Microsoft.Office.Interop.PowerPoint.Presentation)
            _presentation = presentation
        End Sub

        Public Sub CloseIfSaved() Implements IOfficeDocumentWrapper.CloseIfSaved
            ' No cast is made here, unlike the Excel and Word wrappers, since the Presentation
            ' interop type does not merge a Close event into its members.
            _presentation.Close()
        End Sub
    End Class

    Public Class WordDocumentWrapper
        Implements IOfficeDocumentWrapper

        Public ReadOnly Property FullName As String Implements IOfficeDocumentWrapper.FullName
            Get
                Return _document.FullName
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IOfficeDocumentWrapper.Name
            Get
                Return _document.Name
            End Get
        End Property

        Private ReadOnly _document As Microsoft.Office.Interop.Word.Document

        Public Sub New(document As Microsoft.Office.Interop.Word.Document)
            _document = document
        End Sub

        Public Sub CloseIfSaved() Implements IOfficeDocumentWrapper.CloseIfSaved
            ' Same disambiguation as the Excel wrapper: _Document selects the Close method over
            ' the Close event of the Document interop type.
            DirectCast(_document, Microsoft.Office.Interop.Word._Document).Close()
        End Sub
    End Class
End Namespace
