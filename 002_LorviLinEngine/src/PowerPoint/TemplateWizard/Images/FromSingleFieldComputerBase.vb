' Base for field computers that read a single item member. The constructor takes the member name
' from the parameters under the key member, and subclasses call GetFieldValue to look that member
' up in the values given to ComputeFieldAsync.
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders

Namespace PowerPoint.TemplateWizard.Images
    Public MustInherit Class FromSingleFieldComputerBase
        Implements IFieldComputer

        Private Const MemberParameterName = "member"

        Dim _field As String

        Public Sub New(parameters As Dictionary(Of String, String))
            InitializeFromParameters(parameters)
        End Sub

        Private Sub InitializeFromParameters(parameters As Dictionary(Of String, String))
            ' Copying into a case-insensitive dictionary lets keys such as Member or MEMBER match
            ' too.
            Dim caseInsensitiveParameters = New Dictionary(Of String, String)(parameters, StringComparer.InvariantCultureIgnoreCase)
            If Not caseInsensitiveParameters.ContainsKey(MemberParameterName) Then
                Log.Error($"Template Wizard: missing mandatory parameter {MemberParameterName}")
                ' Construction still succeeds here; the error is only logged, and _field stays
                ' Nothing.
                Exit Sub
            End If

            _field = caseInsensitiveParameters(MemberParameterName)
        End Sub


        Public MustOverride Function ComputeFieldAsync(values As ItemMembersValueByName) As Task(Of String) Implements IFieldComputer.ComputeFieldAsync

        Protected Function GetFieldValue(values As ItemMembersValueByName) As String
            Return values.GetValueOrDefault(_field)
        End Function
    End Class
End Namespace
