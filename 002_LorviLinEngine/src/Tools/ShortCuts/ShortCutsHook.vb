Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Windows.Input
Imports System.Xml.Serialization
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ExcelToolbox.CopyPaste
Imports LorviLin.Engine.Tools.MouseAndKeyboard
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.SearchBar
Imports LorviLin.Common.Language

Namespace Tools.ShortCuts
    ''' <summary>
    ''' hook to capture all the shortcut keys for our addin
    ''' </summary>
    Public Class ShortCutsHook : Inherits Hooks

        Private ReadOnly _shortcutsRepository As ShortCutsRepository
        Private _active As Boolean = True

        <XmlIgnore()>
        Public Property Active As Boolean
            Set
                ' Setting the value hooks or unhooks at once.
                _active = Value
                If Value Then
                    Hook()
                Else
                    UnHook()
                End If
            End Set
            Get
                Return _active
            End Get
        End Property

        Private Const PreviousStateBit As Integer = 31
        ''' <summary>
        ''' &amp;H40000000 is 1 &lt;&lt; 30, the previous-key-state bit of the keystroke lParam.
        ''' </summary>
        Private Const BitMask As Integer = &H40000000


        ' Win32 HOOK VARIABLES
        ' When we are done analysing we will ignore
        Private ReadOnly _ignore As IntPtr = New IntPtr(0)

        ' When we are done analysing we will stop propagating the key stroke through the system
        Private ReadOnly _stopPropagation As IntPtr = New IntPtr(1)

        ''' <summary>
        ''' key handled just before by a valid shortcut
        ''' </summary>
        Private _validShortcutKeyHandledJustBefore As IntPtr

        ''' <summary>
        ''' The delegate is stored on the instance so it stays referenced while the hook calls it.
        ''' </summary>
        Public Sub New(shortcutsRepository As ShortCutsRepository)
            MyBase.New(WindowsHook.WH_KEYBOARD)
            _shortcutsRepository = shortcutsRepository
            UserProc = New HookProcDelegate(AddressOf KeyBoardHook)
        End Sub

        ''' <summary>
        ''' custom keyboard hook
        ''' </summary>
        ''' <param name="nCode">Start process msg if non negative</param>
        ''' <param name="keyPointer">virtual key code</param>
        ''' <param name="lParam">keystroke-message information</param>
        ''' <returns>
        ''' 1 the key has been handled, stop propagation
        ''' 0 proceed to next hook = continue 
        ''' </returns>
        Private Function KeyBoardHook(nCode As Integer, keyPointer As IntPtr, lParam As IntPtr) As IntPtr
            ' The key was already down, so this is an auto-repeat. Repeats of the key last handled
            ' are swallowed, and any other repeat is passed on.
            If CurrentKeyCombinationIsSameAsBefore(lParam) Then
                'the user has pressed again the same key that we already handled => do nothing (avoid repetition)
                If AlreadyHandledSuccessfully(keyPointer) Then
                    Return _stopPropagation
                Else
                    Return _ignore
                End If
            End If

            ' Cleared on every fresh press, so a later repeat of some other key is not swallowed.
            _validShortcutKeyHandledJustBefore = Nothing

            Dim keyCode As Keys = CType(CInt(keyPointer), Keys)
            Dim pressedKey As Key = KeyInterop.KeyFromVirtualKey(keyCode)

            Dim ctrlDown As Boolean = KeyboardKeyState.IsCtrlDown
            Dim shiftDown As Boolean = KeyboardKeyState.IsShiftDown
            ' Only the left Alt key counts as Alt here.
            Dim altDown As Boolean = KeyboardKeyState.IsLeftAltDown

            ' RESERVED EXCEL KEYS
            If Engine.IsExcel AndAlso pressedKey = Key.C AndAlso ctrlDown AndAlso Not shiftDown AndAlso Not altDown Then
                ' The add-in runs its own handler but returns _ignore so Excel still does its own
                ' copy. Because the key is recorded, repeats while it is held are swallowed.
                CopyEventHandlers.OnExcelCopy(Engine.Excel.Application)
                _validShortcutKeyHandledJustBefore = keyPointer
                Return _ignore
            ElseIf Engine.IsExcel AndAlso pressedKey = Key.X AndAlso ctrlDown AndAlso Not shiftDown AndAlso Not altDown Then
                CopyEventHandlers.OnExcelCut(Engine.Excel.Application)
                _validShortcutKeyHandledJustBefore = keyPointer
                Return _ignore
            End If

            ' SHOW SEARCHBAR
            If FeatureManager.HasAccessToSearchBar() AndAlso Engine.IsPowerPoint AndAlso pressedKey = Key.Space AndAlso ctrlDown AndAlso
                Not shiftDown AndAlso Not altDown Then
                ' once the Searchbar initialized, pressing ctrl+space will open it.
                Dim searchBar As SearchBarDisplayer = NinjectHelpers.NinjectKernel.Get(Of SearchBarDisplayer)()
                searchBar.Show()

                _validShortcutKeyHandledJustBefore = keyPointer
                ' Propagation stops so PowerPoint does not also receive Ctrl+Space.
                Return _stopPropagation
            End If

            ' STANDARD SHORTCUT
            ' we check if the shortcut contains both control and alt key, or both control and shift key
            Dim hasNonAlteredShortcutPattern = ctrlDown AndAlso (shiftDown Xor altDown)
            ' Only Ctrl+Shift+key or Ctrl+Alt+key continue. Ctrl alone, or Ctrl+Shift+Alt, falls
            ' through to the host.
            If Not hasNonAlteredShortcutPattern Then
                Return _ignore
            ElseIf Not ShouldTreatLorviLinShortcuts() Then
                Return _ignore
            End If

            Dim shortcutItem = TryGetActiveLorvilinShortcut(pressedKey, ForcedKeyState.Unspecified)
            If shortcutItem Is Nothing Then
                Return _ignore
            Else
                ' The key is recorded before the handler runs. The handler runs inside the hook
                ' callback, before the keystroke is released or swallowed.
                _validShortcutKeyHandledJustBefore = keyPointer
                shortcutItem.Handler.Invoke()
                Return _stopPropagation
            End If
        End Function

        ''' <summary>
        ''' On certain conditions, we ignore shortcut events
        ''' </summary>
        Private Function ShouldTreatLorviLinShortcuts() As Boolean
            ' Outside PowerPoint, shortcuts are always handled.
            If Not Engine.IsPowerPoint Then Return True

            Dim ppt As Microsoft.Office.Interop.PowerPoint.Application = Engine.PowerPoint.Application
            Dim documentWindows As DocumentWindows = ppt.Windows

            'in the Slide Show mode,
            'we don't use the keyboard shortcuts of powerpoint (so avoid messing around with it)
            Dim sldShowWdws As SlideShowWindows = ppt.SlideShowWindows
            ' Any open slide show turns shortcuts off. With no document windows at all they stay
            ' on.
            If sldShowWdws.Count = 0 Then
                If documentWindows.Count > 0 Then
                    ' no shortcuts in the handout master, notes master and print preview views
                    Select Case ppt.ActiveWindow.ViewType
                        Case PpViewType.ppViewHandoutMaster, PpViewType.ppViewNotesMaster, PpViewType.ppViewPrintPreview
                            Return False
                    End Select

                Else
                    Return True
                End If
            Else
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' The first call reads the key text from the live keyboard state. If that finds nothing,
        ''' it retries once with shift forced on or off. The retry passes a state other than
        ''' Unspecified, so the recursion ends after two calls.
        ''' </summary>
        Private Function TryGetActiveLorvilinShortcut(key As Key, shiftKeyState As ForcedKeyState) As ShortCutItem
            Dim keyString = ShortcutKeyText.GetKeyString(key, shiftKeyState)
            If keyString Is Nothing Then
                Return Nothing
            End If

            ' keyboard input
            Dim currentModifier = If(KeyboardKeyState.IsShiftDown, Modifier.Shift, Modifier.Alt)

            ' SingleOrDefault throws if two active items share key and modifier. Lists from
            ' InitializeShortcuts have passed the duplicate check.
            Dim shcI = _shortcutsRepository.CurrentApplicationShortCuts.ShortCutsList.
                SingleOrDefault(Function(sci) sci.ActiveAndSet AndAlso sci.KeyString = keyString AndAlso sci.Modifier.Value = currentModifier)

            If shcI Is Nothing AndAlso shiftKeyState = ForcedKeyState.Unspecified Then
                ' no shortcut found: try again with the key text read with the shift key state forced
                Dim newShiftKeyState = If(KeyboardKeyState.IsShiftDown, ForcedKeyState.Forced, ForcedKeyState.NotForced)

                Return TryGetActiveLorvilinShortcut(key, newShiftKeyState)
            Else
                Return shcI
            End If
        End Function

        ''' <summary>
        ''' return true if the current keystroke is already being handled (to avoid retreating the same shortcut again and again)
        ''' cf. http://msdn.microsoft.com/fr-fr/library/windows/desktop/ms644984(v=vs.85).aspx
        ''' Bits 0-15 Specify the repeat count for the current message. The value is the number of times the keystroke is autorepeated as a result of the user holding down the key. The repeat count is always 1 for a WM_KEYUP message.
        ''' Bits 16-23 Contains the scan code. The value depends on the OEM.
        ''' Bit 24 Specifies whether the key is an extended key, such as the right-hand ALT and CTRL keys that appear on an enhanced 101- or 102-key keyboard. The value is 1 if it is an extended key; otherwise, it is 0.
        ''' Bits 25-28 Reserved; do not use.
        ''' Bit 29 Specifies the context code. The value is always 0 for a WM_KEYUP message.
        ''' Bit 30 Specifies the previous key state. The value is 1 if the key is down before the message is sent, or it is 0 if the key is up.
        ''' Bit 31 Specifies the transition state. The value is always 0 for a WM_KEYDOWN message.
        ''' </summary>
        ''' <param name="lParam">The information that contains if the key is pressed previously and still hold pressed</param>
        ''' <returns>true if the current keystroke is already being handled, false otherwise</returns>
        Private Shared Function CurrentKeyCombinationIsSameAsBefore(lParam As IntPtr) As Boolean
            ' assuming handler is before other handlers
            '   then if the shortcut was previously pressed and lParam previous state bit = 1
            '   and current action is a key pressed then we have a repetition
            '       we can conclude than the event was already handled and that this is a repetition
            Return (lParam.ToInt64() And BitMask) > 0
        End Function

        ''' <summary>
        ''' True only when this repeat is of the key last recorded as handled.
        ''' </summary>
        Private Function AlreadyHandledSuccessfully(keyPointer As IntPtr) As Boolean
            Return _validShortcutKeyHandledJustBefore = keyPointer
        End Function
    End Class

End Namespace
