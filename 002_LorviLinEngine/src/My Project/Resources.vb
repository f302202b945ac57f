Imports System.Drawing

Namespace My.Resources
    ''' <summary>
    ''' The engine's pictures (My Project/Images, embedded as LorviLin.Engine.Images.*), each read
    ''' into a new Bitmap, as the WinForms designers expect.
    ''' </summary>
    Friend Module Resources

        Friend ReadOnly Property InstallPictureWhite As Bitmap
            Get
                Return LoadImage("InstallPictureWhite.png")
            End Get
        End Property

        Friend ReadOnly Property cancel As Bitmap
            Get
                Return LoadImage("cancel.png")
            End Get
        End Property

        Private Function LoadImage(fileName As String) As Bitmap
            Using stream = GetType(Resources).Assembly.GetManifestResourceStream("LorviLin.Engine.Images." & fileName)
                Return New Bitmap(stream)
            End Using
        End Function
    End Module
End Namespace
