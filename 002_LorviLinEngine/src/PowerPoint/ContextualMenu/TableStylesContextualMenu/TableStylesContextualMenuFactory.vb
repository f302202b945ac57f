' Decides whether the table style popup applies to a selection and builds it from the repository,
' the system state and the application. Create throws ArgumentException unless
' CanCreateContextualMenu passes, so callers should check first. The check requires the branding
' feature, the user setting, at least one stored style and exactly one table that is wholly
' selected. It also requires that the StyleApplied tag shows no style has yet been applied to that
' table.
Imports System.Linq
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.PowerPoint.ContextualMenu
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Licensing
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ContextualMenu.TableStylesContextualMenu
    Public Class TableStylesContextualMenuFactory
        Implements IContextualMenuFactory

        Private ReadOnly _tableStyleRepository As ITableStyleRepository

        Private ReadOnly _systemState As ISystemState

        Private ReadOnly _application As Application

        Public Sub New(tableStyleRepository As ITableStyleRepository, systemState As ISystemState, application As Application)
            _tableStyleRepository = tableStyleRepository
            _systemState = systemState
            _application = application
        End Sub


        Public Function Create(selection As Selection) As IContextualMenu Implements IContextualMenuFactory.Create
            If Not CanCreateContextualMenu(selection) Then
                Throw New ArgumentException(NameOf(selection))
            End If
            Return New TableStylesContextualMenu(_tableStyleRepository, _systemState, selection, _application)
        End Function

        ''' <summary>
        ''' The conditions short-circuit in order. IsStyleApplied runs last because it calls Single,
        ''' which only succeeds after IsExactlyOneWholeTableSelected has shown there is one shape.
        ''' The repository is queried on every check.
        ''' </summary>
        Public Function CanCreateContextualMenu(selection As Selection) As Boolean Implements IContextualMenuFactory.CanCreateContextualMenu
            Return FeatureManager.GetInstance().IsFeatureActive(Features.Branding) _
                   AndAlso UserSettings.Instance.ShowTableStylesContextMenu _
                   AndAlso _tableStyleRepository.GetStyles().Any() _
                   AndAlso IsExactlyOneWholeTableSelected(selection) _
                   AndAlso Not IsStyleApplied(selection)
        End Function

        ''' <summary>
        ''' The count is tested first so that Single never throws, and IsTable is tested before the
        ''' Table property is read.
        ''' </summary>
        Private Shared Function IsExactlyOneWholeTableSelected(selection As Selection) As Boolean
            Dim shapes = selection.SaferShapes()
            Return shapes.Count = 1 _
                AndAlso shapes.Single().IsTable() _
                AndAlso shapes.Single().Table.IsEntirelySelected()
        End Function

        ''' <summary>
        ''' In VB, comparing a string with Nothing treats Nothing as an empty string, so this
        ''' returns True only when the StyleApplied tag holds a non-empty value.
        ''' </summary>
        Private Shared Function IsStyleApplied(selection As Selection) As Boolean
            Return selection.SaferShapes().Single().Tags("StyleApplied") <> Nothing
        End Function
    End Class
End Namespace
