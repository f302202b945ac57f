' Turns one field's raw value into display text for the tombstone detail pane. Dates that carry a
' time are shifted to local time, Booleans become localized yes/no messages, and anything else is
' passed to CStr unchanged.
Imports LorviLin.Common.Language

Namespace PowerpointToolbox.Tombstone.Pane.ViewModels
    Public Class TombstoneDetailViewModel
#Region "Properties"

        Public ReadOnly Property FieldName As String

        Public ReadOnly Property Value As String

#End Region

#Region "Constructor"

        Public Sub New(fieldName As String, value As Object)
            Me.FieldName = fieldName

            If Not value Is Nothing Then

                ' The exact runtime type is compared, so only a boxed Date or Boolean gets special
                ' formatting.
                If value.GetType() = GetType(Date) Then
                    Dim dateValue = DirectCast(value, Date)
                    ' A value at exactly midnight is treated as date-only and is left unconverted.
                    ' For example, 14:30 is shifted but 00:00 keeps its calendar day.
                    If dateValue.TimeOfDay <> New TimeSpan(0) Then
                        ' Convert UTC to LocalDateFormat if time is present
                        value = dateValue.ToLocalTime
                    End If
                ElseIf value.GetType() = GetType(Boolean) Then
                    Dim boolValue = DirectCast(value, Boolean)
                    If boolValue Then value = Messages.PowerPoint.Tombstone.Yes Else value = Messages.PowerPoint.Tombstone.No
                End If

            End If

            ' A missing value becomes "N/A". Converted dates and other values are turned to text
            ' by CStr.
            Me.Value = CStr(If(value, "N/A"))
        End Sub

#End Region

    End Class
End Namespace
