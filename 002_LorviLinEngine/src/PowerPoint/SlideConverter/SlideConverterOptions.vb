' Holds the user's slide-conversion choices, which are stored under the user settings through
' SerializedIn. Each property has a default for the parameterless constructor. The parameterised
' constructor derives FreezeColors from the theme-colour flag.
Imports LorviLin.Common.Attributes

Namespace PowerPoint.SlideConverter
    <Serializable()>
    <SerializedIn("UserSettings")>
    Public Class SlideConverterOptions

        Public Property ConvertThemeColors As Boolean = True

        Public Property FreezeColors As Boolean = False

        Public Property ResetFooters As Boolean = True

        Public Property AutoFillPlaceHolders As Boolean = True

        Public Property ConvertFont As Boolean = True

        Public Sub New()
        End Sub

        Public Sub New(convertThemeColors As Boolean, resetFooters As Boolean, autoFillPlaceHolders As Boolean, convertFont As Boolean)
            Me.ConvertThemeColors = convertThemeColors
            Me.ResetFooters = resetFooters
            Me.AutoFillPlaceHolders = autoFillPlaceHolders
            Me.ConvertFont = convertFont
            ' FreezeColors is always the opposite of convertThemeColors here, so this constructor
            ' never enables both colour modes, or neither.
            Me.FreezeColors = Not convertThemeColors
        End Sub

    End Class
End Namespace
