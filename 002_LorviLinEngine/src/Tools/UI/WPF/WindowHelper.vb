' Supplies the LorviLin Office icon as a WPF ImageSource. It converts the icon handle on first
' access only and reuses that result afterwards through a Lazy, which by default runs the
' conversion once even across threads.
Imports System.Windows
Imports System.Windows.Media

Namespace Tools.UI.WPF
Public Class WindowHelper
    Private Shared ReadOnly LazyLorvilinIcon As New Lazy(Of ImageSource)(Function() System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(Common.CommonResources.GetLorviLinOfficeIcon.Handle, Int32Rect.Empty, Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions()))

    Public Shared ReadOnly Property LorviLinOfficeIconAsImageSource() As ImageSource
        Get
            Return LazyLorvilinIcon.Value
        End Get
    End Property

End Class
End Namespace
