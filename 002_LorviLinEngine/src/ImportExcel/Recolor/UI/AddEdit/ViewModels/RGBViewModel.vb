Namespace ImportExcel.Recolor.UI.AddEdit.ViewModels
''' <summary>A colour the user edits by its red, green and blue parts; black when none was given.</summary>
Public Class RGBViewModel
    Inherits LorviLin.Common.Wpf.NotifyPropertyChangedBase

    Private _rgb As RGBColor

    Public Sub New(color As RGBColor?)
        _rgb = If(color, New RGBColor(0, 0, 0))
    End Sub

    Public ReadOnly Property RGB As RGBColor
        Get
            Return _rgb
        End Get
    End Property

    Public Property R As Byte
        Get
            Return _rgb.R
        End Get
        Set(value As Byte)
            _rgb.R = value
            NotifyPropertyChanged("R")
        End Set
    End Property

    Public Property G As Byte
        Get
            Return _rgb.G
        End Get
        Set(value As Byte)
            _rgb.G = value
            NotifyPropertyChanged("G")
        End Set
    End Property

    Public Property B As Byte
        Get
            Return _rgb.B
        End Get
        Set(value As Byte)
            _rgb.B = value
            NotifyPropertyChanged("B")
        End Set
    End Property
End Class
End Namespace
