' Read-only row data for one table style in the theme list, copied from the style at construction.
' IsFirst and IsLast are plain auto-properties, so changing them raises no notification.
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.MiseEnPage.ThemeManager
Public Class ThemeViewModel
    Inherits NotifyPropertyChangedBase

    Public ReadOnly Property Name As String
    Public ReadOnly Property LastModifiedDate As String

    Public Property IsFirst As Boolean = False
    Public Property IsLast As Boolean = False

    Public Sub New(theme As TableStyle)
        _Name = theme.Name
        _LastModifiedDate = theme.LastModificationDate
    End Sub
End Class
End Namespace
