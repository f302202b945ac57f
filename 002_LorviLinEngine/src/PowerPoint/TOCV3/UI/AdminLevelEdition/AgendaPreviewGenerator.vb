Imports System.IO
Imports System.Threading
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.TOCV3.Preview

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition
    ''' <summary>
    ''' Builds the agenda preview: a sample presentation made in a temporary copy of the
    ''' presentation, whose slides are rendered to PNG images in order. It shows its own progress
    ''' (Title, Details) to the preview pane; it offers no skip.
    ''' </summary>
    Public Class AgendaPreviewGenerator
        Inherits NotifyPropertyChangedBase
        Implements IAgendaPreviewGenerator

        Private Const PreviewImageWidth As Integer = 1280

        Private ReadOnly _presentationWrapper As PresentationWrapper
        Private _title As String
        Private _details As String
        Private _isGenerating As Boolean

        Public Sub New(presentationWrapper As PresentationWrapper)
            _presentationWrapper = presentationWrapper
        End Sub

        Public Property Title As String Implements Tools.LorviLinTheme.Windows.WaitWindow.IStatusDisplay.Title
            Get
                Return _title
            End Get
            Set(value As String)
                _title = value
                NotifyPropertyChanged(NameOf(Title))
            End Set
        End Property

        Public Property Details As String Implements Tools.LorviLinTheme.Windows.WaitWindow.IStatusDisplay.Details
            Get
                Return _details
            End Get
            Set(value As String)
                _details = value
                NotifyPropertyChanged(NameOf(Details))
            End Set
        End Property

        Public Property IsGenerating As Boolean Implements IAgendaPreviewGenerator.IsGenerating
            Get
                Return _isGenerating
            End Get
            Set(value As Boolean)
                _isGenerating = value
                NotifyPropertyChanged(NameOf(IsGenerating))
            End Set
        End Property

        Public Sub OfferAlternateAction(callbackOnSkip As Action, buttonText As String, message As String, Optional resetWhenTitleChanges As Boolean = True) Implements Tools.LorviLinTheme.Windows.WaitWindow.IStatusDisplay.OfferAlternateAction
        End Sub

        Public Function GetMasterWidthHeightRatio() As Double Implements IAgendaPreviewGenerator.GetMasterWidthHeightRatio
            Return _presentationWrapper.GetMasterWidthHeightRatio()
        End Function

        ''' <summary>
        ''' One image per slide of the sample presentation; none when cancelled before the slides
        ''' are rendered.
        ''' </summary>
        Public Function GeneratePreviewImages(cancelToken As CancellationToken) As List(Of Byte()) Implements IAgendaPreviewGenerator.GeneratePreviewImages
            IsGenerating = True
            Try
                Using samplePresentation = _presentationWrapper.GetTemporaryCopy()
                    Call New TocSamplePresentationBuilder().BuildSamplePresentation(samplePresentation, Me, cancelToken)
                    Dim images As New List(Of Byte())
                    If cancelToken.IsCancellationRequested Then Return images
                    Dim ratio = GetMasterWidthHeightRatio()
                    For Each slide As Slide In samplePresentation.Presentation.Slides
                        images.Add(RenderSlide(slide, PreviewImageWidth, CInt(PreviewImageWidth / ratio)))
                    Next
                    Return images
                End Using
            Finally
                IsGenerating = False
            End Try
        End Function

        Private Shared Function RenderSlide(slide As Slide, width As Integer, height As Integer) As Byte()
            Dim imageFile = Common.Config.FileSystem.CreateTempFileInfo(".png")
            Try
                slide.Export(imageFile.FullName, "PNG", width, height)
                Return File.ReadAllBytes(imageFile.FullName)
            Finally
                imageFile.Refresh()
                If imageFile.Exists Then imageFile.Delete()
            End Try
        End Function
    End Class
End Namespace
