Imports System.Net.Http
Imports System.Windows
Imports System.Windows.Controls
Imports LorviLin.Common.Config
Imports LorviLin.Common.Network.WebRequest

Namespace Tools.EndpointTesting
    ''' <summary>
    ''' Developer tool of the debug Endpoints menu: calls one of the add-in's API endpoints, in the
    ''' target environment chosen there, or any address typed in, and shows the status and the
    ''' answer.
    ''' </summary>
    Public Class ApiCallsWindow
        Inherits System.Windows.Window

        Private ReadOnly _method As New ComboBox With {.ItemsSource = {"GET", "POST"}, .SelectedIndex = 0, .Width = 70}
        Private ReadOnly _url As New ComboBox With {.IsEditable = True}
        Private ReadOnly _body As New TextBox With {.AcceptsReturn = True, .Height = 80, .VerticalScrollBarVisibility = ScrollBarVisibility.Auto}
        Private ReadOnly _send As New Button With {.Content = "Send", .Width = 70}
        Private ReadOnly _response As New TextBox With {.IsReadOnly = True, .TextWrapping = TextWrapping.Wrap, .VerticalScrollBarVisibility = ScrollBarVisibility.Auto}

        Public Sub New()
            Title = "Call an API (" & EndPoints.TargetEnvironment.ToString() & ")"
            Width = 700
            Height = 500
            _url.ItemsSource = {
                EndPoints.AutomaticUpdateLicenseAddress,
                EndPoints.ActivationEndpoint(),
                EndPoints.LibraryAccessEndpoint(),
                EndPoints.AllVersionsEndPoint(),
                EndPoints.StatisticsSaveAddress,
                EndPoints.AllAccountsAndClientsEndPoint(),
                EndPoints.CustomizationCloudReadListEndpoint(),
                EndPoints.SetupGenerationEndPoint()
            }
            _url.SelectedIndex = 0

            Dim requestLine As New DockPanel
            DockPanel.SetDock(_method, Dock.Left)
            DockPanel.SetDock(_send, Dock.Right)
            requestLine.Children.Add(_method)
            requestLine.Children.Add(_send)
            requestLine.Children.Add(_url)

            Dim layout As New DockPanel With {.Margin = New Thickness(8)}
            DockPanel.SetDock(requestLine, Dock.Top)
            DockPanel.SetDock(_body, Dock.Top)
            layout.Children.Add(requestLine)
            layout.Children.Add(_body)
            layout.Children.Add(_response)
            Content = layout

            AddHandler _send.Click, AddressOf Send_Click
        End Sub

        ''' <summary>
        ''' The body is sent as JSON, with POST only.
        ''' </summary>
        Private Async Sub Send_Click(sender As Object, e As RoutedEventArgs)
            _send.IsEnabled = False
            _response.Text = ""
            Try
                Dim client As New HttpClientWrapper()
                Using response As HttpResponseMessage = If(CStr(_method.SelectedItem) = "POST",
                        Await client.DoPostRequestAsync(_url.Text, "application/json", _body.Text),
                        Await client.DoGetRequestAsync(_url.Text))
                    _response.Text = CInt(response.StatusCode) & " " & response.ReasonPhrase & vbCrLf &
                        Await response.Content.ReadAsStringAsync()
                End Using
            Catch ex As Exception
                _response.Text = ex.ToString()
            Finally
                _send.IsEnabled = True
            End Try
        End Sub
    End Class
End Namespace
