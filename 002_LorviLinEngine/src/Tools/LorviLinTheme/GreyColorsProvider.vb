Imports System.Windows.Media

Namespace Tools.LorviLinTheme
Public Class GreyColorsProvider

    ''' <summary>
    ''' Field initializers run in declaration order, so GetColor must already work by the time this
    ''' type is first read.
    ''' </summary>
    Public Shared ReadOnly Black90 As Color = MainColorsProvider.GetColor("#3e3e3e")
    Public Shared ReadOnly Black80 As Color = MainColorsProvider.GetColor("#585858")
    Public Shared ReadOnly Black75 As Color = MainColorsProvider.GetColor("#636363")
    Public Shared ReadOnly Black60 As Color = MainColorsProvider.GetColor("#868686")
    Public Shared ReadOnly Black50 As Color = MainColorsProvider.GetColor("#9b9b9b")
    Public Shared ReadOnly Black45 As Color = MainColorsProvider.GetColor("#a6a6a6")
    Public Shared ReadOnly Black40 As Color = MainColorsProvider.GetColor("#b1b1b1")
    Public Shared ReadOnly Black30 As Color = MainColorsProvider.GetColor("#c5c5c5")
    Public Shared ReadOnly Black20 As Color = MainColorsProvider.GetColor("#d9d9d9")
    Public Shared ReadOnly Black10 As Color = MainColorsProvider.GetColor("#ececec")
    Public Shared ReadOnly Black05 As Color = MainColorsProvider.GetColor("#f6f6f6")

End Class
End Namespace
