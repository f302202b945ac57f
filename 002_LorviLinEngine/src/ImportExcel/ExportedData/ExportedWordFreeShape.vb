' Wraps one floating Word shape so it can be handled through IExportedWordShape, the same way as
' other exported Word shapes. The constructor captures the name, anchor range, application and an
' identifier once. Alternative text, height, width and aspect-ratio locking are read from and
' written to the live COM shape on every access. The identifier joins the shape's ID with the
' owning document's full path, so shapes with equal IDs in different documents stay distinct. Link
' detection is handed to LorviLinLinkWordShape.TryToCastAsLink.
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.ImportExcel.LorviLinLink

Namespace ImportExcel.ExportedData
    Public Class ExportedWordFreeShape
        Implements IExportedWordShape

        ''' <summary>
        ''' Name, anchor and ID are snapshots taken here, so renaming or moving the shape afterwards
        ''' is not reflected in those properties.
        ''' </summary>
        Public Sub New(ByVal shape As MsWord.Shape)
            _Shape = shape
            _Application = shape.Application
            _Name = shape.Name
            _ContainingRange = shape.Anchor
            ' The shape's parent is taken to be the document that holds it, because its FullName
            ' is needed to build the ID.
            Dim CurrentWB As MsWord.Document = shape.Parent
            ' For example, shape ID 5 in document C:\Docs\a.docx gives the ID "5_C:\Docs\a.docx".
            _ID = shape.ID & "_" & CurrentWB.FullName
        End Sub

        Public ReadOnly Property ShapeType As ExportedWordShapeType = ExportedWordShapeType.Free Implements IExportedWordShape.ShapeType

        Public ReadOnly Property Shape As MsWord.Shape
        ''' <summary>
        ''' There is no cached value; each get or set goes straight to the Word shape.
        ''' </summary>
        Public Property AlternativeText As String Implements IExportedWordShape.AlternativeText
            Get
                Return Shape.AlternativeText
            End Get
            Set(value As String)
                Shape.AlternativeText = value
            End Set
        End Property

        Public ReadOnly Property Application As MsWord.Application Implements IExportedWordShape.Application
        Public Property Height As Single Implements IExportedWordShape.Height
            Get
                Return Shape.Height
            End Get
            Set(value As Single)
                Shape.Height = value
            End Set
        End Property

        Public Property LockAspectRatio As Boolean Implements IExportedWordShape.LockAspectRatio
            Get
                Return Shape.LockAspectRatio
            End Get
            Set(value As Boolean)
                Shape.LockAspectRatio = value
            End Set
        End Property

        Public ReadOnly Property Name As String Implements IExportedWordShape.Name
        Public Property Width As Single Implements IExportedWordShape.Width
            Get
                Return Shape.Width
            End Get
            Set(value As Single)
                Shape.Width = value
            End Set
        End Property

        Public ReadOnly Property ContainingRange As MsWord.Range Implements IExportedWordShape.ContainingRange

        Public Sub Delete() Implements IExportedWordShape.Delete
            Shape.Delete()
        End Sub

        Public Sub Release() Implements IExportedWordShape.Release
            ' The Nothing check lets Release be called on a wrapper whose shape reference is unset
            ' without raising an error.
            If Shape IsNot Nothing Then
                Runtime.InteropServices.Marshal.ReleaseComObject(Shape)
            End If
        End Sub

        Public Sub [Select]() Implements IExportedWordShape.Select
            Shape.Select()
        End Sub

        Public Sub [Goto]() Implements IExportedWordShape.Goto
            ' The shape is scrolled into view in the active window first, so the selection that
            ' follows is visible to the user.
            Shape.Application.ActiveWindow.ScrollIntoView(Shape)
            Me.[Select]()
        End Sub

        Public Function ToLorviLinLink() As ILorviLinLink Implements IExportedWordShape.ToLorviLinLink
            Return LorviLinLinkWordShape.TryToCastAsLink(Me)
        End Function

        Public ReadOnly Property ID As String Implements IExportedWordShape.ID

        ''' <summary>
        ''' Unlike Release, this releases the wrapped shape without first checking it for Nothing.
        ''' </summary>
        Public Sub ReleaseUnderlyingComObject() Implements IExportedWordShape.ReleaseUnderlyingComObject
            Runtime.InteropServices.Marshal.ReleaseComObject(Shape)
        End Sub
    End Class
End Namespace
