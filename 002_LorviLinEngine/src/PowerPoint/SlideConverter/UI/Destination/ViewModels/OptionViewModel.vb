' Exposes one named and described option whose Selected flag reads and writes straight through to
' its IOptionModel. The view model keeps no state of its own for the flag.
Imports LorviLin.Engine.PowerPoint.SlideConverter.Models

Namespace PowerPoint.SlideConverter.UI.Destination.ViewModels
    Public Class OptionViewModel
        Private ReadOnly _optionModel As IOptionModel

        Public Property Selected As Boolean
            Get
                Return _optionModel.Selected
            End Get
            Set(value As Boolean)
                _optionModel.Selected = value
            End Set
        End Property

        Public ReadOnly Property Name As String
        Public ReadOnly Property Description As String

        Public Sub New(name As String, description As String, optionModel As IOptionModel)
            _optionModel = optionModel
            Me.Name = name
            Me.Description = description
        End Sub
    End Class
End Namespace
