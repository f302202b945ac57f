Imports System.Windows.Markup
Imports System.Windows.Media.Imaging

Namespace Resources
    ''' <summary>
    ''' A picture of the engine (My Project/Images, embedded as LorviLin.Engine.Images.*) named in
    ''' XAML by its file name without ".png"; nothing when there is no such picture.
    ''' </summary>
    <MarkupExtensionReturnType(GetType(BitmapImage))>
    Public Class PngLiveResource
        Inherits MarkupExtension

        Public Property Name As String

        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
            Dim stream = GetType(PngLiveResource).Assembly.GetManifestResourceStream($"LorviLin.Engine.Images.{Name}.png")
            If stream Is Nothing Then Return Nothing
            Dim image As New BitmapImage()
            image.BeginInit()
            image.CacheOption = BitmapCacheOption.OnLoad
            image.StreamSource = stream
            image.EndInit()
            image.Freeze()
            Return image
        End Function
    End Class
End Namespace
