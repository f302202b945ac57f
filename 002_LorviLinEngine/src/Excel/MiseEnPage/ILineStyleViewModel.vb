' Declares a line style entry that offers a COM picture preview, tip texts and an
' apply-to-selection action.
Namespace Excel.MiseEnPage

    Public Interface ILineStyleViewModel

        Function GetPreview() As stdole.IPictureDisp

        Function GetTip() As String

        Function GetSuperTip() As String

        Sub ApplyToCurrentSelection(actionName As String)

    End Interface

End Namespace
