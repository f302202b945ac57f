' Presents one Template to the UI as read-only properties. Name, description, modified date,
' default flag, ID and dynamic flag pass straight through from the wrapped template, and the menu
' view model and new-or-modified flag are supplied by the caller.
Namespace PowerpointToolbox.Templates.UI
    Public Class TemplateViewModel
        Implements ITemplateViewModel
        ''' <summary>
        ''' The template-backed properties read through this field on every access, so their values
        ''' are not copied at construction.
        ''' </summary>
        Private ReadOnly _template As Template
        Public ReadOnly Property Name As String Implements ITemplateViewModel.Name
            Get
                Return _template.ShortName
            End Get
        End Property
        Public ReadOnly Property Description As String Implements ITemplateViewModel.Description
            Get
                Return _template.Details
            End Get
        End Property
        Public ReadOnly Property LastEditionDate As String Implements ITemplateViewModel.LastEditionDate
            Get
                Return _template.ModifiedDate
            End Get
        End Property
        Public ReadOnly Property IsDefault As Boolean Implements ITemplateViewModel.IsDefault
            Get
                Return _template.IsDefault
            End Get
        End Property
        Public ReadOnly Property Id As String Implements ITemplateViewModel.Id
            Get
                Return _template.ID
            End Get
        End Property
        Public ReadOnly Property IsDynamic As Boolean Implements ITemplateViewModel.IsDynamic
            Get
                Return _template.IsDynamic
            End Get
        End Property
        ''' <summary>
        ''' Fixed at construction, so unlike the template-backed properties it does not follow later
        ''' changes to the template.
        ''' </summary>
        Public ReadOnly Property IsNewOrModified As Boolean Implements ITemplateViewModel.IsNewOrModified
        Public ReadOnly Property TemplateMenuViewModel As TemplateMenuViewModel Implements ITemplateViewModel.TemplateMenuViewModel

        Public Sub New(template As Template, templateMenuViewModel As TemplateMenuViewModel, isNewOrModified As Boolean)
            Me._template = template
            Me.TemplateMenuViewModel = templateMenuViewModel
            ' Writes the backing field of the read-only auto-property.
            Me._IsNewOrModified = isNewOrModified
        End Sub

    End Class
End Namespace
