Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI

Namespace Tools.WindowsAPI.ClipboardAPI
Public Class ClipboardViewer
    Inherits Control
    Implements INotifyClipboardChanged

    Public Event ClipboardChanged As INotifyClipboardChanged.ClipboardChangedEventHandler Implements INotifyClipboardChanged.ClipboardChanged

    Private Sub ProcessClipboardChangeMessage(ByRef message As Message)
        ' Every message to this control passes through here. Only the clipboard-draw message is
        ' handled; all others fall through to the chain check and the base procedure.
        If message.Msg <> ClipboardChangedMessageId Then
            Return
        End If

        ' Each viewer must pass the draw notice on to the next one, or later viewers stop hearing
        ' of clipboard changes. SendMessage waits for the reply, so the rest of the chain is
        ' notified before any event handler runs.
        SendMessage(_nextClipBoardViewerInTheChain, message.Msg, message.WParam, message.LParam)

        RaiseEvent ClipboardChanged()
    End Sub

    Private Sub ProcessClipboardChainViewersChangeMessage(ByRef message As Message)
        If message.Msg <> ClipboardChainViewersChangedMessageId Then
            Return
        End If

        ' WParam holds the window leaving the chain and LParam the window after it. If the leaving
        ' window is our direct successor, we link to its successor. Otherwise the notice must
        ' travel on down the chain.
        If NextClipBoardViewerGotRemovedFromTheChain(message) Then
            _nextClipBoardViewerInTheChain = message.LParam
        Else
            SendMessage(_nextClipBoardViewerInTheChain, message.Msg, message.WParam, message.LParam)
        End If
    End Sub

    Private Overloads Function NextClipBoardViewerGotRemovedFromTheChain(ByVal message As Message) As Boolean
        Return message.WParam = _nextClipBoardViewerInTheChain
    End Function

#Region "Unmanaged Code"

    Private Const ClipboardChangedMessageId As Integer = &H308
    Private Const ClipboardChainViewersChangedMessageId As Integer = &H30D

    ''' <summary>
    ''' Holds the value of the next ClipBoardViewer in the ClipBoardViewer-Chain
    ''' </summary>
    Private _nextClipBoardViewerInTheChain As IntPtr
    ''' <summary>
    ''' Adds a Form that receives Clipboard-Notifications to the ClipboardViewer-Chain
    ''' </summary>
    ''' <param name="hWnd">Handle of ```this``` form. Retrieved with ```this.Handle```</param>
    ''' <returns>A pointer which points to the next foreign ClipboardViewer in the Chain or null
    ''' if the call fails</returns>
    <DllImport("User32.dll")>
    Private Shared Overloads Function SetClipboardViewer(ByVal hWnd As IntPtr) As IntPtr
    End Function
    ''' <summary>
    ''' Removes a given form from the ClipboardViewer-Chain
    ''' </summary>
    ''' <param name="hWndRemove">Handle to the Form that should be removed:
    ''' normally ```this``` form</param>
    ''' <param name="hWndNewNext">Pointer to the next ClipboardViewer in the chain that
    ''' one gets by using the ```SetClipboardViewer```-Function
    ''' when adding the form to the ClipboardViewer-chain</param>
    ''' <returns>true if the removal succeded, false if it doesn't</returns>
    <DllImport("User32.dll", CharSet:=CharSet.Auto)>
    Private Shared Overloads Function ChangeClipboardChain(ByVal hWndRemove As IntPtr, ByVal hWndNewNext As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Sends a Window-Message to a window
    ''' </summary>
    ''' <param name="hWnd">Handle of the window procedure that will receive the message</param>
    ''' <param name="msg">the message to be send</param>
    ''' <param name="wParam">Additional message-specific information</param>
    ''' <param name="lParam">additional message-specific information</param>
    ''' <returns>The return value specifies the result of the message processing and
    ''' depends on the message send</returns>
    <DllImport("user32.dll", CharSet:=CharSet.Auto)>
    Private Shared Overloads Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer,
                                                  ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Long
    End Function

#End Region

    ''' <summary>
    ''' The Form adds ```this``` Form to the Clipboard-Viewer Chain by default
    ''' </summary>
    Public Sub New()
        ' Reading Me.Handle creates the window, so the control joins the chain as soon as it is
        ' constructed. The returned handle is the previous head of the chain and becomes our
        ' successor. It is zero when no other viewer was registered.
        _nextClipBoardViewerInTheChain = SetClipboardViewer(Me.Handle)
    End Sub


    ''' <summary>
    ''' This function processes the different Window-Messages
    ''' </summary>
    ''' <param name="message">represents a Window-Message-Structure</param>
    Protected Overrides Overloads Sub WndProc(ByRef message As Message)
        ProcessClipboardChangeMessage(message)

        ProcessClipboardChainViewersChangeMessage(message)

        MyBase.WndProc(message)
    End Sub

    ''' <summary>
    ''' Remove this form from the ClipBoardViewer-Chain
    ''' </summary>
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' Unlinks using the stored successor so the chain closes around this window. This must
            ' run while the handle is still valid, before base disposal destroys it.
            ChangeClipboardChain(Me.Handle, _nextClipBoardViewerInTheChain)
            MyBase.Dispose(disposing)
        End If
    End Sub
End Class
End Namespace
