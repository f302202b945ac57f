' Wraps one shape style for binding in the style lists. Name, full name, thumbnail and team flag
' come straight from the wrapped style. Selection is kept here and starts as False.
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.ShapeManipulation.Formatting.ViewModels
    Public Class ShapeStyleViewModel
        Public Property IsSelected As Boolean
        Public ReadOnly Property Style As IShapeStyle

        Public ReadOnly Property FullName As String
            Get
                Return Style.FullName
            End Get
        End Property

        Public ReadOnly Property Thumbnail As Byte()
            Get
                Return Style.Thumbnail
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return Style.Name
            End Get
        End Property

        Public ReadOnly Property IsTeamStyle As Boolean
            Get
                Return Style.IsTeamStyle
            End Get
        End Property

        ''' <summary>
        ''' Checks if a single table or one of its rows is selected
        ''' </summary>
        <DebuggerNonUserCode>
        Public ReadOnly Property IsSingleTableSelected As Boolean
            Get
                Try
                    Dim select_range As Microsoft.Office.Interop.PowerPoint.ShapeRange = Engine.PowerPoint.Application.
                                        TryGetActiveWindow()?.
                                        Selection.
                                        ShapeRange
                    Return select_range.Count = 1 AndAlso
                        select_range(1).IsTable()
                Catch ex As Exception
                    Return False
                End Try
            End Get
        End Property

        Public Sub New(style As IShapeStyle)
            Me.Style = style
            IsSelected = False
        End Sub

    End Class
End Namespace
