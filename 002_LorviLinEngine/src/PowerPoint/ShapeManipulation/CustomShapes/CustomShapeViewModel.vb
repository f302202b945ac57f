' Wraps one shape style for display in the custom shapes list, exposing its thumbnail, names and
' three commands. The commands do no work themselves: each raises an event that the owning window
' view model handles, passing either the style or this view model. Ordering comes from
' ShapeStyleComparer, which sorts by name but, for users who are not admins or integrators, puts
' personal styles ahead of team styles.
Imports System.Windows.Input
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Formatting
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.ShapeManipulation.CustomShapes
    Public Class CustomShapeViewModel
        Implements IComparable

        Public Event CustomShapesAskedToBeInsertedInCurrentSlide(shapeStyleToInsert As IShapeStyle)
        Public Event CustomShapesAskedToBeRenamed(customShapeViewModel As CustomShapeViewModel)
        Public Event CustomShapesAskedToBeDeleted(customShapeViewModel As CustomShapeViewModel)

        Public Sub New(shapeStyle As IShapeStyle)
            _ShapeStyle = shapeStyle
        End Sub

        Public ReadOnly Property ShapeStyle As IShapeStyle

        Public ReadOnly Property Thumbnail As Byte()
            Get
                Return ShapeStyle.Thumbnail
            End Get
        End Property

        Public ReadOnly Property FullName As String
            Get
                Return ShapeStyle.FullName
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return ShapeStyle.Name
            End Get
        End Property

        Public ReadOnly Property InsertCustomShapeCommand As ICommand = New ActionCommand(AddressOf Insert, handleExceptions:=True, featureName:="Insert selected custom shape")

        Public ReadOnly Property RenameCommand As ICommand = New ActionCommand(AddressOf Rename, handleExceptions:=True, featureName:="Rename selected custom shape")

        Public ReadOnly Property DeleteCommand As ICommand = New ActionCommand(AddressOf Delete, handleExceptions:=True, featureName:="Delete selected custom shape")

        Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
            Dim customShape As CustomShapeViewModel = TryCast(obj, CustomShapeViewModel)
            ' A new comparer is built on each call, so it reads the current IsAdminOrIntegrator
            ' value every time.
            Dim comparer = New ShapeStyleComparer(OptionSystem.IsAdminOrIntegrator)
            Return comparer.Compare(Me.ShapeStyle, customShape.ShapeStyle)
        End Function

        Private Sub Insert()
            RaiseEvent CustomShapesAskedToBeInsertedInCurrentSlide(ShapeStyle)
        End Sub

        Private Sub Rename()
            RaiseEvent CustomShapesAskedToBeRenamed(Me)
        End Sub

        Private Sub Delete()
            RaiseEvent CustomShapesAskedToBeDeleted(Me)
        End Sub
    End Class

    Public Class ShapeStyleComparer
        Implements Generic.IComparer(Of IShapeStyle)

        Private ReadOnly _isAdminOrIntegrator As Boolean

        Public Sub New(isAdminOrIntegrator As Boolean)
            _isAdminOrIntegrator = isAdminOrIntegrator
        End Sub

        Public Function Compare(lhs As IShapeStyle, rhs As IShapeStyle) As Integer Implements IComparer(Of IShapeStyle).Compare
            ' Admins and integrators, or two styles of the same kind, compare by name using the
            ' current culture.
            If _isAdminOrIntegrator OrElse lhs.IsTeamStyle = rhs.IsTeamStyle Then
                Return String.Compare(lhs.Name, rhs.Name, StringComparison.CurrentCulture)
            End If

            ' Otherwise the kinds differ, and a team style on the left returns MaxValue so it
            ' sorts after the personal one. For example, team against personal gives MaxValue, and
            ' personal against team gives MinValue.
            If lhs.IsTeamStyle Then
                Return Integer.MaxValue
            End If

            Return Integer.MinValue
        End Function
    End Class
End Namespace
