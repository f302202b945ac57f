' Shows a hint text inside an empty text box by sending the Win32 EM_SETCUEBANNER message with
' DefaultText through NativeAPI.SendMessage. The hint is applied again on invalidation and on
' leaving the control, and it is cleared when the control is entered. Instances built with a
' container also reapply it on visibility changes.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports LorviLin.Engine.Tools.WindowsAPI
Imports Microsoft.VisualBasic.CompilerServices

Namespace Tools.UI.CustomControls
<System.Reflection.Obfuscation(Exclude:=True,ApplyToMembers:=False)>
Partial Public Class TextBoxWithDefaultText
    Inherits TextBox

    <System.ComponentModel.Description("Set the default text of the TextBox. This text disappears when the user start typing.")>
    <System.ComponentModel.Browsable(True)>
    <System.ComponentModel.Localizable(True)>
    <System.ComponentModel.DefaultValue("")>
    Public Property DefaultText As String = String.Empty

    Private ReadOnly _setCueIfEmptyEventHandler As EventHandler

    <DebuggerNonUserCode()>
    Public Sub New(ByVal container As IContainer)
        ' Runs the parameterless constructor first, so the handler delegate exists before
        ' HandleVisibleChanged subscribes it; only this constructor subscribes to VisibleChanged.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If
        Me.HandleVisibleChanged()

    End Sub

    <DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New()
        ' Kept in a field so that AddHandler and RemoveHandler use the same delegate instance.
        Me._setCueIfEmptyEventHandler = New EventHandler(AddressOf SetCueIfEmpty)
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnInvalidated(e As InvalidateEventArgs)
        MyBase.OnInvalidated(e)
        SetCueIfEmpty()
    End Sub

    Private Sub HandleVisibleChanged()
        AddHandler MyBase.VisibleChanged, Me._setCueIfEmptyEventHandler
    End Sub

    Private Sub RemoveHandleVisibleChanged()
        RemoveHandler MyBase.VisibleChanged, Me._setCueIfEmptyEventHandler
    End Sub

    ''' <summary>
    ''' Sends the message only when DefaultText has content; with an empty DefaultText, any cue set
    ''' earlier stays as it was.
    ''' </summary>
    Private Sub SetCueIfEmpty()
        If Not String.IsNullOrEmpty(Me.DefaultText) Then
            CueProvider.SetCue(Me, Me.DefaultText)
        End If
    End Sub

    Protected Overrides Sub OnEnter(e As EventArgs)
        MyBase.OnEnter(e)
        ' Clears the cue on focus so the hint is gone while typing; OnLeave puts it back.
        CueProvider.ClearCue(Me)
    End Sub

    Protected Overrides Sub OnLeave(e As EventArgs)
        MyBase.OnLeave(e)
        Me.SetCueIfEmpty()
    End Sub

    Private Class CueProvider
        ' Methods
        Public Sub New()
        End Sub
        
        Private Const EM_SETCUEBANNER As Integer = &H1501
        Public Shared Sub SetCue(ByVal textBox As TextBox, ByVal cue As String)
            ' Reading Handle creates the window handle if it does not exist yet, so the message
            ' has a target. A wParam of 0 asks for the cue to be hidden while the box has focus.
            Call NativeAPI.SendMessage(textBox.Handle, EM_SETCUEBANNER, 0, cue)
        End Sub

        Public Shared Sub ClearCue(ByVal textBox As TextBox)
            Call NativeAPI.SendMessage(textBox.Handle, EM_SETCUEBANNER, 0, String.Empty)
        End Sub
    End Class

End Class
End Namespace
