Namespace ImportExcel.Recolor.UI.AddEdit.ViewModels
''' <summary>The kind of element (fonts, borders, fills) a recolor action changes.</summary>
Public Class TargetViewModel

    Public Sub New(type As ElementType)
        Me.Type = type
    End Sub

    Public ReadOnly Property Type As ElementType

    Public ReadOnly Property Name As String
        Get
            With LorviLin.Common.Language.Messages.Instance.Common.Settings.Exportoptions.Recolor
                Select Case Type
                    Case ElementType.Font
                        Return .Fonts
                    Case ElementType.Border
                        Return .Borders
                    Case ElementType.Fill
                        Return .Fills
                    Case Else
                        Throw New System.ComponentModel.InvalidEnumArgumentException("Type")
                End Select
            End With
        End Get
    End Property
End Class
End Namespace
