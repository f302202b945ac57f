' Decides which static template is the default and uses it. Only admins and integrators can set a
' default. Setting one clears the previous flag, makes sure the .potx exists, registers the
' template as PowerPoint's default and saves the list. The lookup scans the static templates for
' the flagged one. New presentations come from the default template, then from the first static
' template, then from a blank PowerPoint presentation.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Licensing

Namespace PowerpointToolbox.Templates

    Public Class TemplateListDefault

#Region " Constructors "

        Private ReadOnly _templateList As ITemplateList

        Public Sub New(templateList As ITemplateList)
            Me._templateList = templateList
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Re-registers a template only if it is already flagged default; all other templates are
        ''' ignored.
        ''' </summary>
        Public Sub ResetAsDefaultIfNeeded(t As Template)
            If Not t.IsDefault Then Return
            SetAsDefault(t)
        End Sub

        Public Sub SetAsDefault(template As Template)
            ' Returns silently for other users, with nothing logged or saved.
            If Not OptionSystem.IsAdminOrIntegrator Then Return 'Only admins and integrators can set a default template
            Log.Info("SetAsDefault : start")
            Dim previousDefaultTemplate = GetDefaultTemplateOrNothing()
            ' Clearing the old flag first keeps at most one template flagged, which the
            ' SingleOrDefault lookup needs. If the same template is passed again, its flag is
            ' cleared and then set back to True.
            If previousDefaultTemplate IsNot Nothing Then previousDefaultTemplate.IsDefault = False
            template.CreatePotxIfMissing()
            template.IsDefault = True
            Backstage.TemplateIntegration.MakeDefaultLorvilinTemplateTheDefaultPptTemplate()
            ' Saves through the TemplateList.GetInstance(True) instance, not the injected
            ' _templateList.
            TemplateList.GetInstance(True).Save()

            Log.Info("SetAsDefault : success")
        End Sub

        Public Function GetDefaultTemplateOrNothing() As Template
            ' Returns Nothing when no static template is flagged; SingleOrDefault throws
            ' InvalidOperationException when two or more are flagged.
            Return _templateList.StaticTemplateListById.Values.SingleOrDefault(Function(t) t.IsDefault)
        End Function

        ''' <summary>
        ''' Creates a new presentation based on the default template (if possible)
        ''' </summary>
        Public Function CreatePresentationFromDefaultTemplateIfPossible(presentations As Microsoft.Office.Interop.PowerPoint.Presentations) As Microsoft.Office.Interop.PowerPoint.Presentation
            Dim defaultTemplate = GetDefaultTemplateOrNothing()
            If defaultTemplate IsNot Nothing Then
                Return defaultTemplate.CreateNewPresentation
            End If

            ' This fallback reads the static templates from TemplateList.GetInstance(False), not
            ' from _templateList, and takes the first entry in enumeration order.
            Dim staticTemplateListById = TemplateList.GetInstance(False).StaticTemplateListById

            If staticTemplateListById.Any Then
                Return staticTemplateListById.First().Value.CreateNewPresentation
            End If

            ' Last resort when there are no static templates: a blank presentation, opened in a
            ' window because msoTrue is passed.
            Return presentations.Add(Microsoft.Office.Core.MsoTriState.msoTrue)

        End Function

#End Region

    End Class

End Namespace
