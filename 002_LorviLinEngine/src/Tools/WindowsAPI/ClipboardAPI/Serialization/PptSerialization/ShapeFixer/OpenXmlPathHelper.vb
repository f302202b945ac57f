Imports System.Linq

Namespace Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization.ShapeFixer
    ''' <summary>
    ''' Paths of the parts inside a package, whose folders are separated by "/" on every system.
    ''' </summary>
    Public NotInheritable Class OpenXmlPathHelper
        Private Const Separator As String = "/"

        Private Sub New()
        End Sub

        ''' <summary>"/ppt/slides/slide1.xml" gives "/ppt/slides"; a part at the root gives "".</summary>
        Public Shared Function GetParentPath(filePath As String) As String
            Return filePath.Substring(0, Math.Max(filePath.LastIndexOf("/"c), 0))
        End Function

        ''' <summary>"/ppt/slides/slide1.xml" gives "slide1.xml".</summary>
        Public Shared Function GetFilename(filePath As String) As String
            Return filePath.Substring(filePath.LastIndexOf("/"c) + 1)
        End Function

        ''' <summary>Joins the pieces with one "/" between them; empty pieces are skipped.</summary>
        Public Shared Function CombinePath(ParamArray pieces As String()) As String
            Dim nonEmptyPieces = pieces.Where(Function(piece) Not String.IsNullOrEmpty(piece)).ToList()
            Return String.Join(Separator, nonEmptyPieces.Select(Function(piece, index) If(index = 0, piece.TrimEnd("/"c), piece.Trim("/"c))))
        End Function
    End Class
End Namespace
