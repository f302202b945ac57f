' Provides layout thumbnails that load lazily, for binding in a WPF view. The loader creates one
' empty LayoutPreview per layout, keyed by full name, so the view can bind to it at once. Load
' starts a single background render of all layout images and pushes each image into its preview.
' The preview's change notifications then update the bound Thumbnail, Loaded and NotLoaded values.
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.SlideConverter.Tools
    Public Class LayoutPreview
        Inherits Common.Wpf.NotifyPropertyChangedBase

#Region "Fields"

        Private _thumbnail As BitmapImage = Nothing

#End Region

        Public ReadOnly Property Thumbnail As BitmapImage
            Get
                Return _thumbnail
            End Get
        End Property

        Public ReadOnly Property Loaded As Boolean
            Get
                Return _thumbnail IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property NotLoaded As Boolean
            Get
                Return Not Loaded
            End Get
        End Property

        ''' <summary>
        ''' All three properties derive from _thumbnail, so each one is notified after the thumbnail
        ''' is replaced.
        ''' </summary>
        Public Sub LoadThumbnail(image As Drawing.Image)
            _thumbnail = image.ToWpfBitmap
            NotifyPropertyChanged(NameOf(Thumbnail))
            NotifyPropertyChanged(NameOf(Loaded))
            NotifyPropertyChanged(NameOf(NotLoaded))
        End Sub
    End Class

    Public Class LayoutsPreviewLoader

#Region "Fields"

        Private ReadOnly _layoutNameToPreviews As Dictionary(Of String, LayoutPreview)
        Private ReadOnly _loadAction As Action
        Private _alreadyLoaded As Boolean = False

#End Region

#Region "Constructor"

        Public Sub New(presentation As Presentation, layouts As List(Of CustomLayout))
            ' ToDictionary throws if two layouts share a full name.
            _layoutNameToPreviews = layouts.ToDictionary(Function(l) l.FullName, Function(l) New LayoutPreview)
            Dim previews As List(Of LayoutPreview) = _layoutNameToPreviews.Values.ToList

            _loadAction = Sub()
                              Task.Run(
                                  Sub()
                                      ' Rendering runs off the calling thread. Image i goes to
                                      ' preview i by position, which relies on the previews being
                                      ' listed in the same order as the layouts.
                                      Dim infos As List(Of Drawing.Image) = ToolsPpt.Thumbnails.GetLayoutsImages(presentation, layouts, 100)

                                      System.Threading.Tasks.Parallel.For(0, infos.Count,
                                          Sub(i) previews(i).LoadThumbnail(infos(i)))
                                  End Sub
                                                          ).FireAndForget(Nothing)
                          End Sub
        End Sub

#End Region

#Region "Access by layout name"

        ''' <summary>
        ''' An unknown name gives Nothing rather than throwing.
        ''' </summary>
        Default Public ReadOnly Property Preview(layoutFullName As String) As LayoutPreview
            Get
                If _layoutNameToPreviews.ContainsKey(layoutFullName) Then
                    Return _layoutNameToPreviews(layoutFullName)
                Else
                    Return Nothing
                End If
            End Get
        End Property

#End Region

        Public Sub Load()
            ' The flag makes Load run only once: later calls do nothing, even while the first
            ' render is still running.
            If _alreadyLoaded Then Exit Sub

            _alreadyLoaded = True
            _loadAction.Invoke()
        End Sub
    End Class
End Namespace
