' Builds the data service for a field from its option DTO. The Type option chooses a remote or
' local image source and defaults to downloading. Image and Label are read with the indexer, and
' Initials is optional. GetSupportedOptions lists the same four keys, so a new option key has to
' be added in both places.
Imports System.ComponentModel
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields

Namespace PowerPoint.TemplateWizard.UI.ViewModel.SelectedItemDataService

    Public Class DataServiceFactory

        Private Const ImageOptionKey As String = "Image"
        Private Const LabelOptionKey As String = "Label"
        Private Const TypeOptionKey As String = "Type"
        Private Const InitialsOptionKey As String = "Initials"

        Public Shared Function Create(dto As FieldOptionsDTO,
                                      contentProvider As IContentProvider) _
            As ISelectedItemDataService

            ' The type starts as ImageDownloader and is replaced only by a value that
            ' SetEnumValueIfValid accepts from the Type option.
            Dim type = DataServiceTypesDTO.ImageDownloader
            type.SetEnumValueIfValid(dto.GetValueOrDefault(TypeOptionKey))
            ' This may be Nothing. DataServiceBase then looks the item up with a Nothing entry
            ' name instead of returning empty initials, because it only short-circuits on Nothing
            ' or empty.
            Dim initials As String = dto.GetValueOrDefault(InitialsOptionKey)
            Select Case type
                Case DataServiceTypesDTO.ImageDownloader
                    Return New RemoteDataService(dto(ImageOptionKey),
                                                 dto(LabelOptionKey),
                                                 initials,
                                                 contentProvider)

                Case DataServiceTypesDTO.FromLocalImage
                    Return New LocalDataService(dto(ImageOptionKey),
                                                dto(LabelOptionKey),
                                                initials,
                                                contentProvider)

                ' Reached only when the type holds a value other than the two handled members.
                Case Else
                    Throw New InvalidEnumArgumentException(NameOf(type),
                                                           type,
                                                           GetType(DataServiceTypesDTO))

            End Select
        End Function

        ''' <summary>
        ''' A new set is built on each call, so callers can change it without affecting others.
        ''' </summary>
        Public Shared Function GetSupportedOptions() As HashSet(Of String)
            Return New HashSet(Of String) From {
                ImageOptionKey,
                LabelOptionKey,
                TypeOptionKey,
                InitialsOptionKey
            }
        End Function

    End Class

End Namespace
