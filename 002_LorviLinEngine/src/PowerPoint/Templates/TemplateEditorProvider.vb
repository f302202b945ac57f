' Caches one template editor per template file path and hands out the cached editor when one
' exists. Concrete providers decide how an editor is built and subscribe to its EditorDeprecated
' event. When that event fires, the editor is dropped from the cache and unsubscribed, so the next
' request for the same path builds a fresh editor. Static and dynamic providers differ only in the
' editor type they create.
Imports LorviLin.Engine.PowerPoint.Templates.DynamicTemplates.TemplateList
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange
Imports System.Runtime.CompilerServices
Imports LorviLin.Common.Extensions

Namespace PowerPoint.Templates
    Public MustInherit Class TemplateEditorProvider(Of TEditor As BaseTemplateEditor)
        
        ''' <summary>
        ''' Shared per closed generic type: all StaticTemplateEditorProvider instances share one
        ''' dictionary, and all DynamicTemplateEditorProvider instances share another, each keyed by
        ''' template path.
        ''' </summary>
        Private Shared ReadOnly Property TemplateEditors As New Dictionary(Of String, TEditor)
        
        Public Function GetEditor(template As Template) As TEditor
            Dim key = GetKey(template)
            Dim existingEditor = TemplateEditors.GetValueOrDefault(key, Nothing)
            ' The cache is checked first, so CreateTemplateEditor only runs for a path with no
            ' entry, and its Add cannot hit a duplicate key.
            Return If(existingEditor, CreateTemplateEditor(template))
        End Function

        Private Function CreateTemplateEditor(template As Template) As TEditor
            Dim editor = GetNewEditor(template)
            Dim key = GetKey(template)
            TemplateEditors.Add(key, editor)

            AddHandlers(editor)

            Return editor
        End Function

        Protected MustOverride Function GetNewEditor(template As Template) As TEditor
        
        Protected MustOverride Sub AddHandlers(editor As TEditor)
        
        ''' <summary>
        ''' Two Template objects with the same path map to the same editor.
        ''' </summary>
        Private Shared Function GetKey(template As Template) As String
            Return template.TemplatePath
        End Function

        Protected Sub RemoveDeprecatedEditor(editor As BaseTemplateEditor)
            ' If the editor is not cached, for example because it was already removed,
            ' SingleOrDefault yields an empty pair whose Key is Nothing, and the method stops
            ' without touching handlers.
            Dim templateEditorKeyPair = TemplateEditors.SingleOrDefault(Function(kvp) kvp.Value Is editor)
            Dim key = templateEditorKeyPair.Key
            If key Is Nothing Then
                Return
            End If
            TemplateEditors.Remove(key)
            
            ' Unsubscribing drops this provider's handler from the editor, so later
            ' EditorDeprecated events no longer reach it.
            RemoveHandlers(editor)
        End Sub
        
        Protected MustOverride Sub RemoveHandlers(editor As TEditor)
    End Class

    Public Class StaticTemplateEditorProvider
        Inherits TemplateEditorProvider(Of StaticTemplateEditor)
        
        Private ReadOnly _templateBackupFactory As ITemplateBackupFactory
        Private ReadOnly _changeHandler As ITemplatesAndStylesChangeHandler
        
        Public Sub New(templateBackupFactory As ITemplateBackupFactory, changeHandler As ITemplatesAndStylesChangeHandler)
            _templateBackupFactory = templateBackupFactory
            _changeHandler = changeHandler
        End Sub
        
        Protected Overrides Function GetNewEditor(template As Template) As StaticTemplateEditor
            Return New StaticTemplateEditor(template, _changeHandler, _templateBackupFactory)
        End Function
        
        Protected Overrides Sub AddHandlers(editor As StaticTemplateEditor)
            ' The handler takes the base editor type, so the same inherited method serves both
            ' providers.
            AddHandler editor.EditorDeprecated, AddressOf RemoveDeprecatedEditor
        End Sub
        
        Protected Overrides Sub RemoveHandlers(editor As StaticTemplateEditor)
            RemoveHandler editor.EditorDeprecated, AddressOf RemoveDeprecatedEditor
        End Sub
    End Class

    Public Class DynamicTemplateEditorProvider
        Inherits TemplateEditorProvider(Of DynamicTemplateEditor)
        
        Private ReadOnly _templateBackupFactory As ITemplateBackupFactory
        Private ReadOnly _changeHandler As ITemplatesAndStylesChangeHandler
        
        Public Sub New(templateBackupFactory As ITemplateBackupFactory, changeHandler As ITemplatesAndStylesChangeHandler)
            _templateBackupFactory = templateBackupFactory
            _changeHandler = changeHandler
        End Sub
        
        Protected Overrides Function GetNewEditor(template As Template) As DynamicTemplateEditor
            Return New DynamicTemplateEditor(template, _changeHandler, _templateBackupFactory)
        End Function
        
        Protected Overrides Sub AddHandlers(editor As DynamicTemplateEditor)
            AddHandler editor.EditorDeprecated, AddressOf RemoveDeprecatedEditor
        End Sub
        
        Protected Overrides Sub RemoveHandlers(editor As DynamicTemplateEditor)
            RemoveHandler editor.EditorDeprecated, AddressOf RemoveDeprecatedEditor
        End Sub
    End Class
    
End Namespace
