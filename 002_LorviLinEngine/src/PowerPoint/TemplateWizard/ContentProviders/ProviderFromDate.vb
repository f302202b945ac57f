' Formats one fixed date as text for a single text variable, using a format string and a culture.
' The culture setting is used either as a wizard field id or as a literal culture name. If the id
' is found among the current wizard field values, the value stored under it is the culture name.
' Formatting errors are logged and never thrown. This provider has no list items and nothing to
' refresh.
Imports System.Globalization
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields

Namespace PowerPoint.TemplateWizard.ContentProviders
    Public Class ProviderFromDate
        Implements IContentProvider

        ''' <summary>
        ''' The date is captured once at construction, so every call formats the same moment.
        ''' </summary>
        Private ReadOnly _date As Date

        Private ReadOnly _format As String
        ''' <summary>
        ''' Either a key into the wizard field values or a culture name used as is; GetCultureInfo
        ''' decides which.
        ''' </summary>
        Private ReadOnly _culture As String

        Public Sub New(format As String, culture As String)
            Me.New(Now, format, culture)
        End Sub

        ''' <summary>
        ''' Takes the date explicitly instead of Now, so the formatted text is predictable.
        ''' </summary>
        Friend Sub New(currentDate As Date, format As String, culture As String)
            _date = currentDate
            _format = format
            _culture = culture
        End Sub

        Public Function GetWizardFieldItems() As List(Of WizardListItem) Implements IContentProvider.GetWizardFieldItems
            Return Nothing
        End Function

        Public Function GetInputValuesAsync(wizardFieldValueById As Dictionary(Of String, String), textVariableId As String, members As List(Of String)) As Task(Of InputValues) Implements IContentProvider.GetInputValuesAsync
            Dim values As New InputValues
            Try
                Dim dateStr = _date.ToString(_format, GetCultureInfo(wizardFieldValueById))
                values.Add(textVariableId, dateStr)
            Catch ex As Exception
                Log.Error($"Template Wizard: can not provide date for textVariable {textVariableId} using following format and culture: {_format} {_culture}. Exception is {ex.Message}")
            End Try
            Return Task.FromResult(values)
        End Function

        Public Function UpdateWizardFieldItemsAsync(parametersValuesByName As Dictionary(Of String, String)) As Task Implements IContentProvider.UpdateWizardFieldItemsAsync
            Return Task.FromResult(Of Object)(Nothing)
        End Function

        Private Function GetCultureInfo(wizardFieldValueById As Dictionary(Of String, String)) As CultureInfo
            ' If _culture is "lang" and the dictionary maps "lang" to "de-DE", then "de-DE" is
            ' used; with no such key, "lang" itself is passed on and fails to resolve.
            Dim cultureName = If(wizardFieldValueById.ContainsKey(_culture), wizardFieldValueById(_culture), _culture)
            ' Neutral names such as "fr" become a specific culture, so region-dependent date
            ' patterns are available.
            Return CultureInfo.CreateSpecificCulture(cultureName)
        End Function

    End Class
End Namespace
