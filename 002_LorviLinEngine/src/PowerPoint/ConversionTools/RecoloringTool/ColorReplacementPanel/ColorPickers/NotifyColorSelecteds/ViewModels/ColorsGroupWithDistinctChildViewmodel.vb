' Like ColorsGroupViewModel, but one child is held apart from the rest so it can be exposed on its
' own. Both the distinct child and every listed child get the same handler, which re-raises their
' ColorSelected from this object, and SelectColor passes the color to the distinct child first,
' then to each listed child.
Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.NotifyColorSelecteds.ViewModels
    Public Class ColorsGroupWithDistinctChildViewmodel
        Implements INotifyColorSelected

        Public ReadOnly Property DistinctChild As INotifyColorSelected
            Get
                Return _distinctChild
            End Get
        End Property

        Private ReadOnly _distinctChild As INotifyColorSelected

        Public ReadOnly Property NonDistinctChildren As List(Of INotifyColorSelected)
            Get
                Return _children
            End Get
        End Property

        Private ReadOnly _children As List(Of INotifyColorSelected)

#Region "Events"

        Public Event ColorSelected(selectedColor As Drawing.Color) Implements INotifyColorSelected.ColorSelected

#End Region

        ''' <summary>
        ''' The list is stored as given, not copied, so later changes by the caller are seen by
        ''' SelectColor, but children added afterwards are not subscribed.
        ''' </summary>
        Public Sub New(distinctChild As INotifyColorSelected, children As List(Of INotifyColorSelected))
            _distinctChild = distinctChild
            _children = children
            Addhandlers()
        End Sub

#Region "Private methods"

        Private Sub Addhandlers()
            ' All children share one handler, so a selection from any of them is re-raised
            ' unchanged.
            AddHandler _distinctChild.ColorSelected, AddressOf RaiseColorSelected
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
            _distinctChild.SelectColor(selectedColor)
            _children.ForEach(Sub(child) child.SelectColor(selectedColor))
        End Sub
    End Class
End Namespace
