Imports LorviLin.Common

Namespace Tools.UI
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=False)> Public Class WPFHostForm

    ''' <summary>
    ''' Builds the controls under LorviLinUICulture so their localized resources match the add-in
    ''' language, then restores the thread culture.
    ''' </summary>
    Public Sub New()
        Dim oldCi As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
        System.Threading.Thread.CurrentThread.CurrentUICulture = Language.LangManager.LorviLinUICulture
        InitializeComponent()
        System.Threading.Thread.CurrentThread.CurrentUICulture = oldCi
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub ForceWpfHostChildToNothing()
        Try
            WPFHost.Child = Nothing
        Catch
        End Try
    End Sub

End Class
End Namespace
