' Serves as the base for shape variables that resolve to an image path. It stores the id, a
' validity flag from the name check, a content provider and an optional member name. Subclasses
' implement GetLocalImagePathAsync and build on GetSourceImagePathAsync, which asks the provider
' for this id's values and reduces them to a single string.
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs
Imports LorviLin.Engine.PowerPoint.TemplateWizard.TextVariables

Namespace PowerPoint.TemplateWizard.ShapeVariables

Public MustInherit Class ShapeVariableBase : Implements IVariable

  Private ReadOnly _member As String

  Public Sub New(id As String, contentProvider As IContentProvider, member As String)
    Me.ContentProvider = contentProvider
    _member = member

    Me.Id = id
    Me.IsValid = VariableNameValidator.IsValidName(id)
  End Sub

  Public ReadOnly Property Id As String

  Public ReadOnly Property IsValid As Boolean Implements IVariable.IsValid


  Protected ReadOnly Property ContentProvider As IContentProvider

  ''' <summary>
  ''' Return the path of the shape variable
  ''' </summary>
  ''' <returns>A FileSystem path</returns>
  Public MustOverride Function GetLocalImagePathAsync(wizardFieldValuesById As Dictionary(Of String, String)) As Task(Of String)

  Private Async Function GetSourceValue(wizardFieldValuesById As Dictionary(Of String, String)) As Task(Of Dictionary(Of String, String))
    ' When _member is Nothing, the null-conditional makes members Nothing instead of calling
    ' Yield.
    Dim members = _member?.Yield().ToList()

    Return Await ContentProvider.GetInputValuesAsync(wizardFieldValuesById, Id, members)
  End Function

  Protected Async Function GetSourceImagePathAsync(wizardFieldValuesById As Dictionary(Of String, String)) As Task(Of String)
    Dim wizardFieldValuesBy = Await GetSourceValue(wizardFieldValuesById)

    ' With several entries, the one keyed by this variable's Id is chosen, and a missing key
    ' throws KeyNotFoundException.
    If wizardFieldValuesBy.Count > 1 Then
      Return wizardFieldValuesBy(Id)
    End If

    ' Zero entries give Nothing, and exactly one gives its value whatever its key. SingleOrDefault
    ' cannot throw here because larger counts were handled above.
    Return wizardFieldValuesBy.Values.SingleOrDefault()
  End Function
End Class
End Namespace
