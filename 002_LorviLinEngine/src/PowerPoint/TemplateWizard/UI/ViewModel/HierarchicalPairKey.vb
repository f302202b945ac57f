' Holds the two ids of a hierarchical pair and converts them to and from one comma-joined string,
' such as "A,B".
Namespace PowerPoint.TemplateWizard.UI.ViewModel
    Public Class HierarchicalPairKey
        Private Const Separator As Char = ","c
        Public ReadOnly Property MainId As String
        Public ReadOnly Property SubId As String
        Public ReadOnly Property DisplayName As String
            Get
                Return String.Format("{0}{1}{2}", MainId, Separator, SubId)
            End Get
        End Property

        Public Sub New(mainId As String, subId As String)
            Me.MainId = mainId
            Me.SubId = subId
        End Sub

        ''' <summary>
        ''' "A,B" gives MainId "A" and SubId "B". "A" or "A,B,C" throws. An id containing a comma
        ''' cannot be read back. A Nothing id is written as empty text, so it reads back as an empty
        ''' string.
        ''' </summary>
        Public Sub New(idPair As String)
            Dim ids = idPair.Split(Separator)
            If ids.Count <> 2 Then
                Throw New TemplateWizardException(String.Format("Can not create hierarchicalPairKey from {0}", idPair))
            End If
            MainId = ids(0)
            SubId = ids(1)
        End Sub

    End Class
End Namespace
