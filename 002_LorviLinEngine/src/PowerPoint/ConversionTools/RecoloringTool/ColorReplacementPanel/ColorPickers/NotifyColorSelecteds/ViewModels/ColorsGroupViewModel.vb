' Groups picker entries under a name so that events go up and selection goes down. The constructor
' fixes the children into a list and subscribes to each child's ColorSelected, re-raising it from
' the group; SelectColor hands the color to every child. Groups can nest, since a group is itself
' an INotifyColorSelected.
Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.NotifyColorSelecteds.ViewModels

    Public Class ColorsGroupViewModel
        Implements INotifyColorSelected

        ''' <summary>
        ''' Returns the internal list itself; a child added through it gets no handler.
        ''' </summary>
        Public ReadOnly Property Children As List(Of INotifyColorSelected)
            Get
                Return _children
            End Get
        End Property

        Private ReadOnly _children As List(Of INotifyColorSelected)

        ''' <summary>
        ''' The name defaults to an empty string when none is given.
        ''' </summary>
        Public Sub New(children As IEnumerable(Of INotifyColorSelected), Optional name As String = "")
            _name = name
            ' ToList makes the lazy sequence run once, so the same instances receive the handlers
            ' and later SelectColor calls; enumerating again would build new, unsubscribed
            ' objects.
            _children = children.ToList()
            Addhandlers()
        End Sub

#Region "Properties"

        Public ReadOnly Property Name As String

#End Region

#Region "Events"
        Public Event ColorSelected(selectedColor As Drawing.Color) Implements INotifyColorSelected.ColorSelected
#End Region

#Region "Private methods"
        Private Sub Addhandlers()
            _children.ForEach(Sub(child)
                                  AddHandler child.ColorSelected, AddressOf RaiseColorSelected
                              End Sub)
        End Sub

#End Region

#Region "Events handlers"

        Private Sub RaiseColorSelected(color As Drawing.Color)
            RaiseEvent ColorSelected(color)
        End Sub

#End Region

        Public Sub SelectColor(selectedColor As Drawing.Color) Implements INotifyColorSelected.SelectColor
            Children.ForEach(Sub(child) child.SelectColor(selectedColor))
        End Sub
    End Class
End Namespace
