Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Engine.PowerPoint.TemplateWizard.TextVariables
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

Namespace PowerPoint.TemplateWizard.PresentationGeneration.SlideEdition
    ''' <summary>
    ''' A slide of the template that is copied once per item its provider returns. With several
    ''' items a slide (ClonesPerSlide), the parts of the n-th item end with n ("Name2"); the places
    ''' left without an item on the last copy get "CloneToDelete", which removes their shapes.
    ''' MaxClones and ClonesPerSlide at 0 mean no limit and one item a slide.
    ''' </summary>
    Public Class SlideCloneVariable
        Implements IVariable

        Private Const CloneToDelete As String = "CloneToDelete"

        Private ReadOnly _clonesProvider As IClonesProvider
        Private ReadOnly _maxClones As Integer
        Private ReadOnly _clonesPerSlide As Integer
        Private ReadOnly _generateCondition As ICondition

        Public ReadOnly Property Id As String
        Public ReadOnly Property IsValid As Boolean Implements IVariable.IsValid

        Public Sub New(id As String, clonesProvider As IClonesProvider, maxClones As Integer, clonesPerSlide As Integer, generateCondition As ICondition)
            Me.Id = id
            _clonesProvider = clonesProvider
            _maxClones = maxClones
            _clonesPerSlide = Math.Max(1, clonesPerSlide)
            _generateCondition = generateCondition
            IsValid = VariableNameValidator.IsValidName(id) AndAlso clonesProvider IsNot Nothing
        End Sub

        Public Async Function GetClonesAsync(valuesByWizardField As Dictionary(Of String, String),
                                             shapePartIds As IEnumerable(Of String),
                                             statusDisplay As IStatusDisplay,
                                             mainThreadDispatcher As IThreadDispatcher) As Task(Of List(Of SlideClone))
            Dim clones As New List(Of SlideClone)
            If Not _generateCondition.IsSatisfied() Then Return clones

            Dim items As IEnumerable(Of ItemMembersValueByName) = Await _clonesProvider.GetClonesAsync(valuesByWizardField)
            If _maxClones > 0 Then items = items.Take(_maxClones)
            Dim itemList = items.ToList()
            Dim members = itemList.SelectMany(Function(item) item.Keys).Distinct(StringComparer.OrdinalIgnoreCase).ToList()

            For firstItem = 0 To itemList.Count - 1 Step _clonesPerSlide
                Dim textParts As New Dictionary(Of String, String)
                Dim shapeParts As New Dictionary(Of String, String)
                For position = 1 To _clonesPerSlide
                    Dim itemIndex = firstItem + position - 1
                    Dim item = If(itemIndex < itemList.Count, itemList(itemIndex), Nothing)
                    Dim suffix = If(_clonesPerSlide > 1, position.ToString(), String.Empty)

                    For Each member In members
                        textParts(member & suffix) = GetValue(item, member)
                    Next
                    For Each shapePartId In shapePartIds.Where(Function(shapeId) shapeId.EndsWith(suffix, StringComparison.OrdinalIgnoreCase))
                        Dim member = shapePartId.Substring(0, shapePartId.Length - suffix.Length)
                        If item Is Nothing OrElse item.ContainsKey(member) Then shapeParts(shapePartId) = GetValue(item, member)
                    Next
                Next
                clones.Add(New SlideClone(textParts, shapeParts, _clonesProvider.LineBreaksAlreadyFormatted, statusDisplay, mainThreadDispatcher))
            Next
            Return clones
        End Function

        Private Shared Function GetValue(item As ItemMembersValueByName, member As String) As String
            If item Is Nothing Then Return CloneToDelete
            Dim value As String = Nothing
            Return If(item.TryGetValue(member, value), value, String.Empty)
        End Function
    End Class
End Namespace
