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

        Friend ReadOnly Property LorviLinLogo As Bitmap
            Get
                Return LoadImage("LorviLinLogo.png")
            End Get
        End Property

        Friend ReadOnly Property error_64 As Bitmap
            Get
                Return LoadImage("error_64.png")
            End Get
        End Property

        Friend ReadOnly Property check_mark_64 As Bitmap
            Get
                Return LoadImage("check_mark_64.png")
            End Get
        End Property

        Friend ReadOnly Property warning_64 As Bitmap
            Get
                Return LoadImage("warning_64.png")
            End Get
        End Property

        Friend ReadOnly Property NoShapePreview As Bitmap
            Get
                Return LoadImage("NoShapePreview.png")
            End Get
        End Property

        Friend ReadOnly Property information_icon As Bitmap
            Get
                Return LoadImage("information_icon.png")
            End Get
        End Property

        Friend ReadOnly Property RefEdit0 As Bitmap
            Get
                Return LoadImage("RefEdit0.png")
            End Get
        End Property

        Friend ReadOnly Property RefEdit1 As Bitmap
            Get
                Return LoadImage("RefEdit1.png")
            End Get
        End Property

        Friend ReadOnly Property banner As Bitmap
            Get
                Return LoadImage("banner.png")
            End Get
        End Property

        ''' <summary>
        ''' The shape data of a tombstone saved without a shape: none, an empty array.
        ''' </summary>
        Friend ReadOnly Property NoShape As Byte() = New Byte() {}

        Private Function LoadImage(fileName As String) As Bitmap
            Using stream = GetType(Resources).Assembly.GetManifestResourceStream("LorviLin.Engine.Images." & fileName),
                  picture As New Bitmap(stream)
                ' A copy: a bitmap read from a stream needs that stream open for as long as it lives.
                Return New Bitmap(picture)
            End Using
        End Function
    End Module
End Namespace
