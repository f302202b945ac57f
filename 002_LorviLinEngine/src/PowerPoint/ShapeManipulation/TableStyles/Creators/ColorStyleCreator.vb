' Maps a PowerPoint ColorFormat to a serializable color style. Each listed color type, mixed and
' scheme colors included, becomes an RgbColorStyle.
Imports Microsoft.Office.Core
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable

Namespace PowerPoint.ShapeManipulation.TableStyles.Creators
    Public Class ColorStyleCreator
        Implements IColorStyleCreator

        Public Function CreateFrom(ByVal colorFormat As Microsoft.Office.Interop.PowerPoint.ColorFormat) As IColorStyle Implements IColorStyleCreator.CreateFrom
            Select Case colorFormat.Type
                Case MsoColorType.msoColorTypeMixed, MsoColorType.msoColorTypeRGB, MsoColorType.msoColorTypeScheme,
                     MsoColorType.msoColorTypeCMYK, MsoColorType.msoColorTypeCMS, MsoColorType.msoColorTypeInk
                    ' Scheme, CMYK, CMS, ink and mixed colors are all stored through the RGB form.
                    Return RgbColorStyle.FromColorFormat(colorFormat)
                Case Else
                    ' Any other Type value raises InvalidEnumArgumentException that names the
                    ' offending value.
                    Throw New ComponentModel.InvalidEnumArgumentException(NameOf(colorFormat), colorFormat.Type, GetType(MsoColorType))
            End Select
        End Function
    End Class
End Namespace
