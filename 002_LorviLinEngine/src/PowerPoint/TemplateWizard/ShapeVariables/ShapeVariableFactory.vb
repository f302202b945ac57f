' Builds the shape variables listed in the configuration DTOs. For each DTO it builds a content
' provider from the factory, then picks a CV Partner, file-system or remote image variable by the
' DTO's source kind; only the CV Partner variant receives the shared service. The built list is
' passed to a validator keyed on each variable's Id, and its filtered result is returned.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.CvPartner
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Engine.PowerPoint.TemplateWizard.TextVariables
Imports System.ComponentModel

Namespace PowerPoint.TemplateWizard.ShapeVariables
    Public Class ShapeVariableFactory

        Private ReadOnly _shapeDtos As List(Of ShapeVariableDTO)
        Private ReadOnly _contentProviderFactory As ContentProviderFactory
        Private ReadOnly _cvPartnerService As ICvPartnerService

        Public Sub New(shapeDtos As List(Of ShapeVariableDTO), contentProviderFactory As ContentProviderFactory, cvPartnerService As ICvPartnerService)
            _shapeDtos = shapeDtos
            _contentProviderFactory = contentProviderFactory
            _cvPartnerService = cvPartnerService
        End Sub

        ''' <summary>
        ''' A missing DTO list gives an empty list rather than Nothing. The count is logged before
        ''' filtering, so it can be higher than the number of variables returned.
        ''' </summary>
        Public Function CreateShapeVariables() As List(Of ShapeVariableBase)
            If _shapeDtos Is Nothing Then
                Log.Info("Template Wizard: no shapeVariables have been found in the configuration file")
                Return New List(Of ShapeVariableBase)
            End If

            Dim shapeVariables As List(Of ShapeVariableBase) = _shapeDtos.[Select](AddressOf CreateShapeVariable).ToList
            Dim variableValidator = New VariableValidator(Of ShapeVariableBase)(shapeVariables, Function(scv) scv.Id)

            Log.Info($"Template Wizard Configuration: {shapeVariables.Count} shape variable(s) found")

            Return variableValidator.FilterVariables()
        End Function

        ''' <summary>
        ''' The content provider is built before the source kind is checked, so even an unknown kind
        ''' calls Build. An unknown kind throws InvalidEnumArgumentException, which passes through
        ''' CreateShapeVariables and stops the whole list from being built.
        ''' </summary>
        Private Function CreateShapeVariable(dto As ShapeVariableDTO) As ShapeVariableBase
            Dim iContentProvider As IContentProvider = _contentProviderFactory.Build(dto.ContentProvider)

            Select Case dto.ShapeVariableSource
                Case ShapeVariableSources.CvPartnerImage
                    Return New CvPartnerImageVariable(dto.Id, iContentProvider, _cvPartnerService, dto.Member)
                Case ShapeVariableSources.FileSystemImagePath
                    Return New FileSystemImageVariable(dto.Id, iContentProvider, dto.Member)
                Case ShapeVariableSources.RemoteImagePath
                    Return New RemoteImageVariable(dto.Id, iContentProvider, dto.Member)
                Case Else
                    Throw New InvalidEnumArgumentException("ShapeVariableSource")
            End Select
        End Function

    End Class
End Namespace
