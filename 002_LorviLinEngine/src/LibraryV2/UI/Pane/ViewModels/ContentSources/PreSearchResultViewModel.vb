' Represents one pre-search suggestion, identified by a name and a domain, and starts downloading
' its thumbnail as soon as it is constructed. SearchDomainCommand only raises Searched, leaving
' the search itself to whoever handles the event. Thumbnail and ThumbnailLoading raise change
' notifications as the download starts and ends. Download failures are logged rather than
' propagated to the caller.
Imports System.Net.Http
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources
    Public Class PreSearchResultViewModel
        Inherits NotifyPropertyChangedBase
        Implements IPreSearchResult

        Private ReadOnly _thumbnailUrl As String
        Public Event Searched()
        Public ReadOnly Property Name As String Implements IPreSearchResult.Name
        Public ReadOnly Property Domain As String Implements IPreSearchResult.Domain
        Private _thumbnail As Byte()
        Private _thumbnailLoading As Boolean
        Public ReadOnly Property SearchDomainCommand As ICommand = New LorviLinTheme.Commands.ActionCommand(AddressOf SearchDomain, True, "ActionCommand")

        Public Property Thumbnail As Byte()
            Get
                Return _thumbnail
            End Get


            Set(value As Byte())
                _thumbnail = value
                NotifyPropertyChanged("Thumbnail")
            End Set
        End Property

        Public Property ThumbnailLoading As Boolean
            Get
                Return _thumbnailLoading
            End Get
            Set(value As Boolean)
                _thumbnailLoading = value
                NotifyPropertyChanged("ThumbnailLoading")
            End Set
        End Property

        Public Sub New(name As String,
                       domain As String,
                       thumbnailUrl As String)
            _Name = name
            _Domain = domain
            _thumbnailUrl = thumbnailUrl

            ' The constructor does not wait for the download. Any exception from it goes to the
            ' FireAndForget handler, which logs it.
            DownloadThumbnailAsync().FireAndForget(Sub(ex) Log.Error("Logo Finder: failed to download presearch thumbnail", ex))
        End Sub

        Private Sub SearchDomain()
            RaiseEvent Searched()
        End Sub


        Private Async Function DownloadThumbnailAsync() As Task
            Try
                ' With no URL no request is made and Thumbnail stays Nothing, while the Finally
                ' block still clears the loading flag.
                If String.IsNullOrEmpty(_thumbnailUrl) Then Return

                ThumbnailLoading = True

                Using cli As HttpClient = New HttpClient(HttpClientWrapper.GetClientHandler())
                    Using response As HttpResponseMessage = Await cli.GetAsync(_thumbnailUrl)
                        ' The whole response body is read into memory as bytes, and assigning it
                        ' raises the Thumbnail change notification.
                        Thumbnail = Await response.Content.ReadAsByteArrayAsync()
                    End Using
                End Using
            Finally
                ' The Finally block clears the flag after success, failure or an early return.
                ThumbnailLoading = False
            End Try
        End Function
    End Class
End Namespace
