Imports LorviLin.Engine.PowerPoint.SlideConverter.Models
Imports LorviLin.Engine.PowerPoint.SlideConverter.Tools

Namespace Tools.UI.WPF.Layout
    ''' <summary>
    ''' A slide layout as a list or picker shows it: its names and its thumbnail preview. Two view
    ''' models are equal when they stand for the layout of the same full name (master and layout
    ''' name), so a picker finds the current choice among freshly built ones.
    ''' </summary>
    Public Class LayoutViewModel

        Public ReadOnly Property Model As LayoutModel
        Public ReadOnly Property Preview As LayoutPreview

        Public Sub New(model As LayoutModel, preview As LayoutPreview)
            _Model = model
            _Preview = preview
        End Sub

        Public ReadOnly Property LayoutName As String
            Get
                Return Model.LayoutName
            End Get
        End Property

        Public ReadOnly Property MasterName As String
            Get
                Return Model.MasterName
            End Get
        End Property

        Public ReadOnly Property FullName As String
            Get
                Return Model.FullName
            End Get
        End Property

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, LayoutViewModel)
            Return other IsNot Nothing AndAlso Model.HasSameFullNameAs(other.Model)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return If(FullName, String.Empty).GetHashCode()
        End Function
    End Class
End Namespace
