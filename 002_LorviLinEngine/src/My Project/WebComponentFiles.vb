Imports System.Resources

Namespace My.Resources
    ''' <summary>
    ''' The web component's files (WebComponent/WebComponentFiles.resx), each under its URL path as
    ''' a byte array, for the embedded browser views.
    ''' </summary>
    Friend Module WebComponentFiles
        Private _resourceManager As ResourceManager

        Friend ReadOnly Property ResourceManager As ResourceManager
            Get
                If _resourceManager Is Nothing Then
                    _resourceManager = New ResourceManager("LorviLin.Engine.WebComponentFiles", GetType(WebComponentFiles).Assembly)
                End If
                Return _resourceManager
            End Get
        End Property
    End Module
End Namespace
