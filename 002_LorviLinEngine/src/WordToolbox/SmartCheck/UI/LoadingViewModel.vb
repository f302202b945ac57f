Imports System.ComponentModel
Imports System.Windows

Namespace WordToolbox.SmartCheck.UI
    ''' <summary>
    ''' Loading view model storage
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, Feature:="default")>
    Public Class LoadingViewModel
        Implements INotifyPropertyChanged
        ''' <summary>
        ''' Is the file currently analysing ?
        ''' </summary>
        Private _isLoading As Boolean = False

        ''' <summary>
        ''' Current display text regarding ongoing analysis
        ''' </summary>
        Private _info As String = ""

        ''' <summary>
        ''' Represents the percentage of elements analyzed in format [0-100]
        ''' </summary>
        ''' NB: Currently used to represent progression set by loaded elements/total elements
        ''' Any value else to update this property could be possible 
        Private _loadingPercentage As Integer

        ''' <summary>
        ''' Is the file currently analysing ?
        ''' </summary>
        Public Property IsLoading As Boolean
            Private Get
                ' The getter is private, so bindings read Display instead.
                Return _isLoading
            End Get
            Set(ByVal b As Boolean)
                ' The percentage resets only when loading goes from False to True. Setting True
                ' again while already loading keeps the progress.
                If b AndAlso _isLoading <> b Then
                    ' Start loading.
                    LoadingPercentage = 0
                End If

                _isLoading = b

                ' Display is announced rather than IsLoading, on every set even when the value
                ' does not change.
                OnPropertyChanged("Display")
            End Set
        End Property

        ''' <summary>
        ''' Current display text regarding ongoing analysis
        ''' </summary>
        Public Property Info As String
            Get
                Return _info
            End Get
            Set(ByVal value As String)
                _info = value
                OnPropertyChanged("Info")
            End Set
        End Property

        ''' <summary>
        ''' Controls the loading panel visibility
        ''' </summary>
        Public ReadOnly Property Display As Visibility
            Get
                ' Collapsed rather than hidden, so the panel takes no space when idle.
                Return If(IsLoading, Visibility.Visible, Visibility.Collapsed)
            End Get
        End Property

        ''' <summary>
        ''' Represents the percentage of elements analyzed in format [0-100]
        ''' </summary>
        ''' NB: Currently used to represent progression set by loaded elements/total elements
        ''' Any value else to update this property could be possible 
        Public Property LoadingPercentage As Integer
            Get
                Return _loadingPercentage
            End Get
            Set(ByVal percentage As Integer)
                ' The value is not clamped, so callers must keep it within 0 to 100.
                _loadingPercentage = percentage
                OnPropertyChanged("LoadingPercentage")
            End Set
        End Property

        '' <inheritdoc />
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        ''' <summary>
        ''' Property changed event trigger
        ''' </summary>
        ''' <param name="propertyName">Property name</param>
        Private Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
