Namespace Tools.UI.Error
    ''' <summary>
    ''' Its markup holds only an empty grid, with no behaviour of its own.
    ''' </summary>
    Public Class BugPicture
        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

        End Sub
    End Class
End Namespace
