' Publishes the shapes currently selected in the active Word window through the shared
' shape-publishing base class. WordShapePublisher reads the window's selection shape range and
' hands it to WordSelectionParser. The parser refuses an empty selection and wraps each selected
' shape in a WordShapeWrapper, and the resulting list goes to the base PublishAsync. Each wrapper
' records its shape's name and text when it is built. It also carries a copy action that selects
' its own shape, copies it, and then reselects the captured range, so all wrappers share the
' window's selection state.
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Publish.Publisher
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits

Namespace LibraryV2.Publish.ShapePublisher.Word
    Friend Class WordShapePublisher
        Inherits ShapePublisher
        Implements IPublisher

        Public Sub New(fileNameWithoutExtension As String,
                       publishDirectoryPath As StructuredPath)
            MyBase.New(fileNameWithoutExtension,
                       publishDirectoryPath)
        End Sub

        ''' <summary>
        ''' Shadows rather than overrides, so it is this interface binding that routes IPublisher
        ''' callers to the base check.
        ''' </summary>
        Public Shadows Function IsOverrideUnNecessaryOrAuthorizedByUser() As Boolean Implements IPublisher.IsOverrideUnNecessaryOrAuthorizedByUser
            Return MyBase.IsOverrideUnNecessaryOrAuthorizedByUser()
        End Function

        Public Overloads Async Function PublishAsync() As Task(Of IDistantStorageUnit) Implements IPublisher.PublishAsync
            ' The selection is read at call time, so whatever is selected when publishing starts
            ' is what gets published; a Nothing range is left to the parser to reject.
            Dim app = Engine.Word.Application
            Dim window = app.ActiveWindow
            Dim selection = window.Selection
            Dim shapeRange = selection.ShapeRange
            Dim parser As WordSelectionParser = New WordSelectionParser(window,
                                                                        shapeRange)

            Dim shapes = parser.GetSelectedShapesOrThrow()

            Return Await MyBase.PublishAsync(shapes)
        End Function
    End Class

    Public Class WordSelectionParser
        Private ReadOnly _window As Microsoft.Office.Interop.Word.Window
        Private ReadOnly _shapeRange As Microsoft.Office.Interop.Word.ShapeRange

        Public Sub New(window As Microsoft.Office.Interop.Word.Window,
                       shapeRange As Microsoft.Office.Interop.Word.ShapeRange)
            _window = window
            _shapeRange = shapeRange
        End Sub

        ''' <summary>
        ''' One wrapper per shape of the selection; an empty selection is refused.
        ''' </summary>
        Public Function GetSelectedShapesOrThrow() As List(Of IShapeWrapper)
            ' A missing range and a range with zero shapes both raise the same user-facing
            ' message.
            If _shapeRange Is Nothing OrElse Not _shapeRange.Cast(Of Microsoft.Office.Interop.Word.Shape).Any() Then
                Throw New ImpossibleActionMessageException(Messages.PowerPoint.ShapeMustBeSelected)
            End If
            ' Every shape in the range becomes one wrapper, in the range's enumeration order.
            Return _shapeRange.Cast(Of Microsoft.Office.Interop.Word.Shape).
                Select(Function(shape) DirectCast(BuildShapeWrapper(shape), IShapeWrapper)).ToList()
        End Function

        Private Function BuildShapeWrapper(shape As Microsoft.Office.Interop.Word.Shape) As WordShapeWrapper
            'Copy action to clipboard adapted to Word
            Return New WordShapeWrapper(
                shape,
                Sub()
                    ' Selecting only this shape first makes Copy put just this shape on the
                    ' clipboard; reselecting the whole range afterwards restores the original
                    ' selection before the next wrapper's copy runs.
                    shape.Select()
                    Dim selection = _window.Selection
                    selection.Copy()
                    _shapeRange.Select()
                End Sub)
        End Function
    End Class

    Public Class WordShapeWrapper
        Implements IShapeWrapper

        Public ReadOnly Property Name As String Implements IShapeWrapper.Name
        Public ReadOnly Property Text As String Implements IShapeWrapper.Text
        Public ReadOnly Property CopyAction As Action Implements IShapeWrapper.CopyAction

        'Not yet supported
        Public ReadOnly Property PositionRelativeToSlide As (Single, Single)? Implements IShapeWrapper.PositionRelativeToSlide
            Get
                ' Returns Nothing, so consumers get no slide position for Word shapes.
                Return Nothing
            End Get
        End Property

        'Not yet supported
        Public ReadOnly Property ExcelImportInfo As String Implements IShapeWrapper.ExcelImportInfo
            Get
                Return Nothing
            End Get
        End Property

        'Not yet supported
        Public ReadOnly Property PowerBiMetadata As String Implements IShapeWrapper.PowerBiMetadata
            Get
                Return Nothing
            End Get
        End Property

        Public Sub New(shape As Microsoft.Office.Interop.Word.Shape,
                       copyAction As Action)
            ' Name and text are read once here, so later edits to the shape are not reflected in
            ' the wrapper.
            Name = shape.Name
            Text = TryGetText(shape)
            Me.CopyAction = copyAction
        End Sub

        Private Shared Function TryGetText(shape As Microsoft.Office.Interop.Word.Shape) As String
            Try
                ' Any exception raised while reaching the text frame yields Nothing, so a shape
                ' without text is still wrapped rather than failing the whole selection.
                Return shape.TextFrame.TextRange.Text
            Catch
                'Some shape doesn't handle text
                Return Nothing
            End Try
        End Function
    End Class

End Namespace
