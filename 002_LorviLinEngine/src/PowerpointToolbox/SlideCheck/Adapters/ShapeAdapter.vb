Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Style
Imports LorviLin.Engine.PowerPoint.SlideCheck.Adapters.PotentiallyInvalidComObject
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.SlideCheck.Adapters
    Friend Class ShapeAdapter
        Inherits PotentiallyInvalidShapeWrapper
        Implements IShapeAdapter

        Private ReadOnly _presentation As IPresentationAdapter
        Private _textRange As ITextRangeAdapter = Nothing
        Private _textRangeLoaded As Boolean

        Public Sub New(shape As Shape, presentation As IPresentationAdapter)
            MyBase.New(shape)
            Geometry = New ShapeGeometryAdapter(shape)
            _presentation = presentation
        End Sub

        Public ReadOnly Property HasText As Boolean Implements IShapeAdapter.HasText
            Get
                Return Not String.IsNullOrEmpty(TextRange?.Text)
            End Get
        End Property

        Public ReadOnly Property TextRange As ITextRangeAdapter Implements IShapeAdapter.TextRange
            Get
                If Not _textRangeLoaded Then
                    _textRangeLoaded = True
                    _textRange = OfficeDispatcher.Dispatch(Function() GetTextRangeAdapter())
                End If
                Return _textRange
            End Get
        End Property

        Private Function GetTextRangeAdapter() As ITextRangeAdapter
            If Shape.HasTextFrame Then
                Dim frameTextRange = Shape.TextFrame?.TextRange
                If frameTextRange IsNot Nothing Then
                    Return New TextRangeAdapter(frameTextRange, Shape.TextFrame2.TextRange)
                End If
            End If

            Return Nothing
        End Function

        Public ReadOnly Property Geometry As IShapeGeometryAdapter Implements IShapeAdapter.Geometry

        Private _name As String = Nothing

        Private ReadOnly Property Name As String Implements IShapeAdapter.Name
            Get
                If _name Is Nothing Then _name = OfficeDispatcher.Dispatch(Function() TryGetName())

                Return _name
            End Get
        End Property

        Private Function TryGetName() As String
            Try
                Return Shape.Name
            Catch
                Return Nothing
            End Try
        End Function

        Private _id As Integer? = Nothing

        Private ReadOnly Property ID As Integer Implements IShapeAdapter.ID
            Get
                If Not _id.HasValue Then _id = OfficeDispatcher.Dispatch(Function() Shape.Id)
                Return _id.Value
            End Get
        End Property

        Private _isPlaceholder As Boolean? = Nothing

        Private ReadOnly Property IsPlaceholder As Boolean Implements IShapeAdapter.IsPlaceholder
            Get
                If Not _isPlaceholder.HasValue Then
                    _isPlaceholder =
                        OfficeDispatcher.Dispatch(Function() Shape.IsPlaceholder())
                End If
                Return _isPlaceholder.Value
            End Get
        End Property

        Private _isFooterOrHeader As Boolean? = Nothing

        Private ReadOnly Property IsFooterOrHeader As Boolean Implements IShapeAdapter.IsFooterOrHeader
            Get
                If Not _isFooterOrHeader.HasValue Then
                    _isFooterOrHeader =
                        OfficeDispatcher.Dispatch(Function() Shape.IsFooterOrHeader())
                End If
                Return _isFooterOrHeader.Value
            End Get
        End Property

        Private _isConnector As Boolean? = Nothing

        Private ReadOnly Property IsConnector As Boolean Implements IShapeAdapter.IsConnector
            Get
                If Not _isConnector.HasValue Then
                    _isConnector =
                        OfficeDispatcher.Dispatch(Function() CBool(Shape.Connector))
                End If
                Return _isConnector.Value
            End Get
        End Property

        Private _visible As Boolean? = Nothing

        Public ReadOnly Property Visible As Boolean Implements IShapeAdapter.Visible
            Get
                If Not _visible.HasValue Then
                    _visible =
                        OfficeDispatcher.Dispatch(Function() CBool(Shape.Visible))
                End If
                Return _visible.Value
            End Get
        End Property

        Private _hasVisibleFill As Boolean? = Nothing

        Public ReadOnly Property HasVisibleFill As Boolean Implements IShapeAdapter.HasVisibleFill
            Get
                If Not _hasVisibleFill.HasValue Then
                    _hasVisibleFill =
                        OfficeDispatcher.Dispatch(Function() Shape.HasVisibleFill().GetValueOrDefault())
                End If
                Return _hasVisibleFill.Value
            End Get
        End Property

        Private _hasVisibleBorder As Boolean? = Nothing

        Public ReadOnly Property HasVisibleBorder As Boolean Implements IShapeAdapter.HasVisibleBorder
            Get
                If Not _hasVisibleBorder.HasValue Then
                    _hasVisibleBorder =
                        OfficeDispatcher.Dispatch(Function() Shape.HasVisibleBorder().GetValueOrDefault())
                End If
                Return _hasVisibleBorder.Value
            End Get
        End Property

        Private _type As MsoShapeType? = Nothing

        Public ReadOnly Property Type As MsoShapeType Implements IShapeAdapter.Type
            Get
                If Not _type.HasValue Then _type = OfficeDispatcher.Dispatch(Function() TryGetType())
                Return _type.Value
            End Get
        End Property

        Private Function TryGetType() As MsoShapeType
            Try
                Return Shape.Type
            Catch
                Return Nothing
            End Try
        End Function

        Private _autoShapeType As MsoAutoShapeType? = Nothing

        Public ReadOnly Property AutoshapeType As MsoAutoShapeType Implements IShapeAdapter.AutoshapeType
            Get
                If Not _autoShapeType.HasValue Then
                    _autoShapeType =
                        OfficeDispatcher.Dispatch(Function() Shape.AutoShapeType)
                End If
                Return _autoShapeType.Value
            End Get
        End Property

        Private _placeholderType As PpPlaceholderType? = Nothing

        Public ReadOnly Property PlaceHolderType As PpPlaceholderType Implements IShapeAdapter.PlaceHolderType
            Get
                If Not _placeholderType.HasValue Then
                    _placeholderType =
                        OfficeDispatcher.Dispatch(Function() Shape.PlaceholderFormat.Type)
                End If
                Return _placeholderType.Value
            End Get
        End Property

        Private _isGroupedShape As Boolean? = Nothing

        Private ReadOnly Property IsGroupedShape As Boolean
            Get
                If Not _isGroupedShape.HasValue Then _isGroupedShape = Type = MsoShapeType.msoGroup
                Return _isGroupedShape.Value
            End Get
        End Property

        Private _isTableShape As Boolean? = Nothing

        Private ReadOnly Property IsTableShape As Boolean Implements IShapeAdapter.IsTableShape
            Get
                If Not _isTableShape.HasValue Then _isTableShape = OfficeDispatcher.Dispatch(Function() Shape.IsTable())

                Return _isTableShape.Value
            End Get
        End Property

        ''' <summary>
        ''' Returns the list of sub-shapes (GroupedShapes for Group Shape, TableCell for Table Shapes)
        ''' </summary>
        Public Function GetSubShapes() As IEnumerable(Of IShapeAdapter) Implements IShapeAdapter.GetSubShapes
            Try
                If IsGroupedShape Then
                    Return GetGroupedShapes()
                ElseIf IsTableShape Then
                    Return GetTableCells()
                End If
            Catch ex As Exception
                Log.Error("Could not access sub-shapes", ex)
            End Try
            Return New List(Of IShapeAdapter)
        End Function

        Public Function GetFontsUsedInShape() As IEnumerable(Of FontStyle) Implements IShapeAdapter.GetFontsUsedInShape
            If TextRange Is Nothing Then
                Return New List(Of FontStyle)()
            Else
                Return TextRange.Runs.Select(Function(run) run.Font).Where(Function(style) style.IsValid)
            End If
        End Function

        Private _groupedShapes As IEnumerable(Of IShapeAdapter)

        Private Function GetGroupedShapes() As IEnumerable(Of IShapeAdapter)
            If _groupedShapes Is Nothing Then _groupedShapes = OfficeDispatcher.Dispatch(Function() TryGetGroupedShapes(Shape))

            Return _groupedShapes
        End Function

        Private Function TryGetGroupedShapes(groupedShape As Shape) As List(Of IShapeAdapter)
            Dim subShapesList As New List(Of IShapeAdapter)

            If Not IsGroupedShape Then Return subShapesList

            Dim subShapes = groupedShape.GroupItems

            For Each subShape In subShapes.ToList()
                Dim subShapeAdapter = BuildSubShapeAdapter(subShape)
                subShapesList.Add(subShapeAdapter)
            Next

            Return subShapesList
        End Function

        Protected Overridable Function BuildSubShapeAdapter(subShape As Shape) As IShapeAdapter
            Return New ShapeAdapter(subShape, _presentation)
        End Function

        Private _tableCells As IEnumerable(Of IShapeAdapter)

        Private Function GetTableCells() As IEnumerable(Of IShapeAdapter)
            If _tableCells Is Nothing Then _tableCells = OfficeDispatcher.Dispatch(Function() TryGetCellShapes(Shape))

            Return _tableCells
        End Function

        Private Function TryGetCellShapes(tableShape As Shape) As IEnumerable(Of IShapeAdapter)
            Dim cellShapes = New HashSet(Of Shape)()

            If Not IsTableShape Then Return cellShapes.Select(AddressOf BuildSubShapeAdapter)

            With tableShape.Table
                Dim rows = .Rows
                Dim columns = .Columns

                For row = 1 To rows.Count
                    For col = 1 To columns.Count
                        Dim cell = .Cell(row, col)
                        Dim cellShape = cell.Shape

                        cellShapes.Add(cellShape)
                    Next
                Next
            End With

            Return cellShapes.Select(AddressOf BuildSubShapeAdapter)
        End Function

        Protected Sub CleanComObjectsMembersAfterDeletion()
            If _textRange IsNot Nothing Then
                _textRange.ReleaseUnderlyingComObject()
                _textRange = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Gets the Ids of the shapes connected at the beginning and at the end
        ''' </summary>
        Public Iterator Function GetConnectedShapeIds() As IEnumerable(Of Integer) Implements IShapeAdapter.GetConnectedShapeIds
            If Me.IsConnector Then
                Dim beginConnectedShapeId = OfficeDispatcher.Dispatch(
                    Function() As Integer?
                        If Shape.ConnectorFormat.BeginConnected.ToBoolean() Then
                            Try
                                Return Shape.ConnectorFormat.BeginConnectedShape.Id
                            Catch ex As COMException
                                Log.Error($"Failed to retrieve BeginConnectedShape: {ex.Message}")
                            End Try
                        End If
                        Return Nothing
                    End Function)

                If beginConnectedShapeId.HasValue Then
                    Yield beginConnectedShapeId.Value
                End If

                Dim endConnectedShapeId = OfficeDispatcher.Dispatch(
                    Function() As Integer?
                        If Shape.ConnectorFormat.EndConnected.ToBoolean() Then
                            Try
                                Return Shape.ConnectorFormat.EndConnectedShape.Id
                            Catch ex As COMException
                                Log.Error($"Failed to retrieve EndConnectedShape: {ex.Message}")
                            End Try
                        End If
                        Return Nothing
                    End Function)

                If endConnectedShapeId.HasValue Then
                    Yield endConnectedShapeId.Value
                End If
            End If
        End Function

    End Class
End Namespace
