' Reuses the new-section dialog view model for subsections, exposing the section name as
' SubsectionName.
Namespace PowerpointToolbox.TOCV3.UI.NewSubsectionWindow.ViewModel
Public Class NewSubsectionWindowViewModel
    Inherits NewSectionWindow.ViewModel.NewSectionWindowViewModel
    Public ReadOnly Property SubsectionName As String
        Get
            Return Me.SectionName
        End Get
    End Property

    ''' <summary>
    ''' Defaults to creating a subsection.
    ''' </summary>
    Public Property IsSetAsASubsection As Boolean = True
    Public ReadOnly Property IsThreeLevelTocAllowed As Boolean

    Public Sub New(isThreeLevelToc As Boolean, title As String, defaultNewSubsectionName As String)
        MyBase.New(title, defaultNewSubsectionName)
        ' Assigned only here, through the auto-property backing field.
        Me._IsThreeLevelTocAllowed = isThreeLevelToc
    End Sub
End Class
End Namespace
