Imports System.Runtime.InteropServices
Imports System.Windows.Input


Public Class KeyBoardHookClass

    Public Delegate Function LowLevelKeyboardProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr


    Private Shared CharacterBlackList As Boolean

    Public Shared ShiftKey As Boolean
    Public Shared CTRLKey As Boolean

    Public Shared PreviousCharMatch As Boolean = False
    Public Shared DeletePrevChar As Boolean = False

    Public Shared NewCharacter As String

    Public Shared PreviousChar As String
    Public Shared PreviousRomanChar As String

    'Keep track of number of time character sent
    Public Shared NumberofKeysTyped As Integer

    Public Shared KeyCharDisplayIPAAssisant As String

    Public Shared LastKey As Boolean

    Private Const KEYEVENTF_KEYDOWN As Integer = &H0
    Private Const KEYEVENTF_EXTENDEDKEY As Integer = &H1
    Private Const KEYEVENTF_KEYUP As Integer = &H2

    ''' <summary>
    ''' Held in a shared field so the delegate stays alive for as long as the native hook keeps a
    ''' pointer to it; a delegate that existed only as a local could be garbage-collected while
    ''' still installed.
    ''' </summary>
    Private Shared _proc As LowLevelKeyboardProc = AddressOf HookCallback
    Private Shared _hookID As IntPtr = IntPtr.Zero

    Private Const WH_KEYBOARD_LL As Integer = 13
    Private Const WM_KEYUP As Integer = &H101
    Private Const WM_KEYDOWN As Integer = &H100


    ''' <summary>
    ''' Thread id 0, together with the module handle of this process, installs the hook for every
    ''' thread on the desktop rather than only for this application.
    ''' </summary>
    Private Shared Function SetHook(ByVal proc As LowLevelKeyboardProc) As IntPtr
        Dim curProcess As Process = Process.GetCurrentProcess()
        Dim curModule As ProcessModule = curProcess.MainModule
        Return SetWindowsHookEx(WH_KEYBOARD_LL, proc, GetModuleHandle(curModule.ModuleName), 0)
    End Function


    Private Declare Function GetAsyncKeyState Lib "user32" (ByVal vKey As IntPtr) As Integer
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" _
        (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer

    Private Declare Function GetActiveWindow Lib "user32" () As IntPtr
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As IntPtr) As Boolean


    Public Shared Function HookCallback(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr


        Dim Code As IntPtr

        Dim KeyPress = False
        Dim ShortcutHandled = False
        Dim LeftShiftKey As Boolean
        Dim RightShiftKey As Boolean = False

        DeletePrevChar = False

        Dim KeyCharDisplayC1 As String = ""
        Dim KeyCharDisplayC2 As String = ""
        Dim KeyCharDisplayC3 As String = ""
        Dim KeyCharDisplayC4 As String = ""
        Dim KeyCharDisplayC5 As String = ""

        ' 0xA0 and 0xA1 are the left and right Shift virtual keys. Any nonzero state counts as
        ' down.
        LeftShiftKey = GetAsyncKeyState(&HA0) <> 0
        RightShiftKey = GetAsyncKeyState(&HA1) <> 0

        ' 0x10 and 0x11 are the generic Shift and Control virtual keys.
        ShiftKey = GetAsyncKeyState(&H10) <> 0
        CTRLKey = GetAsyncKeyState(&H11) <> 0

        ' Only key-down messages are translated. A negative nCode must not be processed.
        If nCode >= 0 And wParam = WM_KEYDOWN Then
            Dim vkCode As Key
            ' vkCode is the first field of the structure that lParam points to.
            vkCode = Marshal.ReadInt32(lParam)

            ' Ctrl+Shift+V toggles the helper. ShortcutHandled keeps this same press from also being
            ' translated as a shifted V below.
            If vkCode = KeyInterop.VirtualKeyFromKey(Key.V) And CTRLKey And ShiftKey Then
                My.Application.MainWin.ShortcutEnableDisableApp()
                ShortcutHandled = True
            End If

            If My.Application.HookRunning = True Then


                If ShiftKey And ShortcutHandled = False Then

                    If My.Settings.AppEnabled = True Then

                        Dim NumberofCharacters As Integer = 0


                        Call DisplayChar(vkCode, KeyCharDisplayIPAAssisant, KeyPress)


                        'Displaying Character
                        If KeyPress Then

                            ' The press count is the column index passed to FindCharacter. The
                            ' first press of a key gives 1 (the first variant), and each further
                            ' press of the same key adds one. For example, pressing Shift+E three
                            ' times asks for columns 1, 2 and 3.
                            If Not PreviousChar = KeyCharDisplayIPAAssisant Then
                                PreviousChar = KeyCharDisplayIPAAssisant
                                NumberofKeysTyped = 1
                                PreviousCharMatch = False
                            ElseIf PreviousChar = KeyCharDisplayIPAAssisant Then
                                NumberofKeysTyped = NumberofKeysTyped + 1
                                PreviousCharMatch = True
                            End If

                            Call FindCharacter(KeyCharDisplayIPAAssisant, NewCharacter, NumberofKeysTyped, NumberofCharacters, KeyCharDisplayC1, KeyCharDisplayC2, KeyCharDisplayC3, KeyCharDisplayC4, KeyCharDisplayC5)

                            ' NumberofCharacters is the number of non-empty variant columns in the
                            ' row, so this marks the press that reached the last variant.
                            If NumberofKeysTyped = NumberofCharacters Then
                                LastKey = True
                            End If

                            PreviousChar = KeyCharDisplayIPAAssisant

                            ' Labels are updated before any keys are sent, so the window already
                            ' shows the row being cycled.
                            My.Application.MainWin.SetLabels(KeyCharDisplayIPAAssisant, KeyCharDisplayC1, KeyCharDisplayC2, KeyCharDisplayC3, KeyCharDisplayC4, KeyCharDisplayC5)

                            ' Highlighting is skipped when the matched row has no first variant,
                            ' or when no row matched.
                            If Not KeyCharDisplayC1 = "" Then
                                My.Application.MainWin.HighlightAppropriateLabel(NewCharacter)
                            End If

                            ' On a repeat press of the same key, the previous variant is erased
                            ' with a backspace before the next one is sent, so cycling replaces
                            ' the symbol instead of adding to it.
                            If PreviousCharMatch = True Or DeletePrevChar = True Then
                                My.Computer.Keyboard.SendKeys("{BKSP}", True)
                            End If


                            ' A "|" entry in the table marks a variant that is not typed. The flag
                            ' skips sending it once and is then cleared.
                            If NewCharacter = "|" Then
                                CharacterBlackList = True

                            End If


                            If CharacterBlackList = True Then
                                CharacterBlackList = False
                            Else
                                My.Computer.Keyboard.SendKeys(NewCharacter, True)
                                ' Returning a nonzero value from a low-level keyboard hook stops
                                ' the physical key from reaching the focused window, so only the
                                ' phonetic character sent above is typed.
                                Code = CType(1, IntPtr)
                                GoTo SkipIf
                            End If

                        End If

SkipIf:
                        ' Clears the cycle so the next press is counted as a new key.
                        If LastKey = True Then
                            NumberofKeysTyped = 0
                            PreviousChar = ""
                            LastKey = False
                        End If

                    End If

                ElseIf ShiftKey = False And LeftShiftKey = False And RightShiftKey = False Then


                    Call DisplayChar(vkCode, KeyCharDisplayIPAAssisant, KeyPress)

                    ' A key with no mapping clears the shown candidates and the cycling state, and
                    ' is passed on to the next hook.
                    If Not KeyPress Then
                        KeyCharDisplayIPAAssisant = ""

                        PreviousChar = ""
                        NumberofKeysTyped = 0


                        My.Application.MainWin.ResetHighlights()
                    Else

                        Call FindDisplayCharacters(KeyCharDisplayIPAAssisant, KeyCharDisplayC1, KeyCharDisplayC2, KeyCharDisplayC3, KeyCharDisplayC4, KeyCharDisplayC5)

                        PreviousChar = KeyCharDisplayIPAAssisant
                        PreviousRomanChar = PreviousChar
                        My.Application.MainWin.SetLabels(KeyCharDisplayIPAAssisant, KeyCharDisplayC1, KeyCharDisplayC2, KeyCharDisplayC3, KeyCharDisplayC4, KeyCharDisplayC5)

                        NumberofKeysTyped = 0


                    End If

                Else

                    KeyCharDisplayIPAAssisant = ""
                    PreviousChar = ""
                    NumberofKeysTyped = 0

                    My.Application.MainWin.ResetHighlights()
                End If

            End If


        End If

        ' Every event that is not swallowed above is passed on to the next hook.
        If Code = IntPtr.Zero Then Code = CallNextHookEx(_hookID, nCode, wParam, lParam)
        Return Code
    End Function


    ''' <summary>
    ''' Maps a virtual key to the unshifted character used as the row key in the phoneme table. Keys
    ''' not listed leave both KeyChar and KeyPress as they were, so the caller must set KeyPress to
    ''' False first.
    ''' </summary>
    Public Shared Sub DisplayChar(ByVal vkCode As Integer, ByRef KeyChar As String, ByRef KeyPress As Boolean)

        If GetAsyncKeyState(vkCode) = -1 Then
            MsgBox(vkCode)
        End If

        If vkCode = KeyInterop.VirtualKeyFromKey(Key.A) Then
            KeyChar = "a"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.B) Then
            KeyChar = "b"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.C) Then
            KeyChar = "c"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.D) Then
            KeyChar = "d"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.E) Then
            KeyChar = "e"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.F) Then
            KeyChar = "f"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.G) Then
            KeyChar = "g"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.H) Then
            KeyChar = "h"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.I) Then
            KeyChar = "i"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.J) Then
            KeyChar = "j"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.L) Then
            KeyChar = "l"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.M) Then
            KeyChar = "m"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.N) Then
            KeyChar = "n"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.O) Then
            KeyChar = "o"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.R) Then
            KeyChar = "r"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.S) Then
            KeyChar = "s"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.T) Then
            KeyChar = "t"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.U) Then
            KeyChar = "u"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.V) Then
            KeyChar = "v"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.W) Then
            KeyChar = "w"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.X) Then
            KeyChar = "x"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.Y) Then
            KeyChar = "y"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.Z) Then
            KeyChar = "z"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.D1) Then
            KeyChar = "1"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.D2) Then
            KeyChar = "2"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.D3) Then
            KeyChar = "3"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.D4) Then
            KeyChar = "4"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.D5) Then
            KeyChar = "5"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.OemComma) Then
            KeyChar = ","
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.OemPeriod) Then
            KeyChar = "."
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.Oem2) Then
            KeyChar = "/"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.Oem1) Then
            KeyChar = ";"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.Oem7) Then
            KeyChar = "'"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.Oem4) Then
            KeyChar = "["
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.Oem6) Then
            KeyChar = "]"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.Oem5) Then
            KeyChar = "\"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.Oem3) Then
            KeyChar = "`"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.OemMinus) Then
            KeyChar = "-"
            KeyPress = True

        ElseIf vkCode = KeyInterop.VirtualKeyFromKey(Key.OemPlus) Then
            KeyChar = "="
            KeyPress = True

        End If


    End Sub

    ''' <summary>
    ''' Scans rows in order and uses the first row whose column 0 equals TypedKey. Columns 1 to 5
    ''' are the variants shown on the window, and CharacterSend comes from column NoKeysTyped.
    ''' NoKeysTyped must be between 1 and the last column index, and the table needs at least six
    ''' columns. If no row matches, all ByRef outputs except NumberofCharacters are left unchanged.
    ''' </summary>
    Public Shared Sub FindCharacter(TypedKey As String, ByRef CharacterSend As String, NoKeysTyped As Integer, ByRef NumberofCharacters As Integer, ByRef C1 As String, ByRef C2 As String, ByRef C3 As String, ByRef C4 As String, ByRef C5 As String)


        Dim NoRows = My.Application.PhonemeDataSet.Tables(0).Rows.Count
        Dim Row As Integer = 0
        Dim Column As Integer = My.Application.PhonemeDataSet.Tables(0).Columns.Count - 1
        Dim CharacterKeyValue As String

        ' Reset before the scan, so an unmatched key reports zero variants.
        NumberofCharacters = 0

        For i = 1 To NoRows

            CharacterKeyValue = My.Application.PhonemeDataSet.Tables(0).Rows(Row)(0)

            If TypedKey = CharacterKeyValue Then
                CharacterSend = My.Application.PhonemeDataSet.Tables(0).Rows(Row)(NoKeysTyped)


                If My.Application.PhonemeDataSet.Tables(0).Rows(Row)(1) <> Nothing Then
                    C1 = My.Application.PhonemeDataSet.Tables(0).Rows(Row)(1)
                Else
                    C1 = ""
                End If

                If My.Application.PhonemeDataSet.Tables(0).Rows(Row)(2) <> Nothing Then
                    C2 = My.Application.PhonemeDataSet.Tables(0).Rows(Row)(2)
                Else
                    C2 = ""
                End If

                If My.Application.PhonemeDataSet.Tables(0).Rows(Row)(3) <> Nothing Then
                    C3 = My.Application.PhonemeDataSet.Tables(0).Rows(Row)(3)
                Else
                    C3 = ""
                End If

                If My.Application.PhonemeDataSet.Tables(0).Rows(Row)(4) <> Nothing Then
                    C4 = My.Application.PhonemeDataSet.Tables(0).Rows(Row)(4)
                Else
                    C4 = ""
                End If

                If My.Application.PhonemeDataSet.Tables(0).Rows(Row)(5) <> Nothing Then
                    C5 = My.Application.PhonemeDataSet.Tables(0).Rows(Row)(5)
                Else
                    C5 = ""
                End If


                ' Counts every non-empty column after the key, including any beyond the five that
                ' are shown.
                For j = 1 To Column
                    If My.Application.PhonemeDataSet.Tables(0).Rows(Row)(j) <> Nothing Then
                        NumberofCharacters += 1
                    End If
                Next

                Exit For
            End If

            Row += 1

        Next

    End Sub

    ''' <summary>
    ''' Same lookup as FindCharacter, but it only fills the five display slots and sends nothing. If
    ''' no row matches, the slots keep their previous values.
    ''' </summary>
    Public Shared Sub FindDisplayCharacters(TypedKey As String, ByRef C1 As String, ByRef C2 As String, ByRef C3 As String, ByRef C4 As String, ByRef C5 As String)


        Dim NoRows = My.Application.PhonemeDataSet.Tables(0).Rows.Count
        Dim Row As Integer = 0
        Dim CharacterKeyValue As String

        For i = 1 To NoRows

            CharacterKeyValue = My.Application.PhonemeDataSet.Tables(0).Rows(Row)(0)

            If TypedKey = CharacterKeyValue Then

                If My.Application.PhonemeDataSet.Tables(0).Rows(Row)(1) <> Nothing Then
                    C1 = My.Application.PhonemeDataSet.Tables(0).Rows(Row)(1)
                Else
                    C1 = ""
                End If

                If My.Application.PhonemeDataSet.Tables(0).Rows(Row)(2) <> Nothing Then
                    C2 = My.Application.PhonemeDataSet.Tables(0).Rows(Row)(2)
                Else
                    C2 = ""
                End If

                If My.Application.PhonemeDataSet.Tables(0).Rows(Row)(3) <> Nothing Then
                    C3 = My.Application.PhonemeDataSet.Tables(0).Rows(Row)(3)
                Else
                    C3 = ""
                End If

                If My.Application.PhonemeDataSet.Tables(0).Rows(Row)(4) <> Nothing Then
                    C4 = My.Application.PhonemeDataSet.Tables(0).Rows(Row)(4)
                Else
                    C4 = ""
                End If

                If My.Application.PhonemeDataSet.Tables(0).Rows(Row)(5) <> Nothing Then
                    C5 = My.Application.PhonemeDataSet.Tables(0).Rows(Row)(5)
                Else
                    C5 = ""
                End If


                Exit For
            End If

            Row += 1

        Next

    End Sub

    Public Shared Sub InsertDiacritic(BaseCharacter As String, ByRef DiacriticMarker As String, NumberofCharTyped As Integer)

        If BaseCharacter = "e" Then
            If DiacriticMarker = "=" Then
                MainWindow.Char1 = "̟"
                MainWindow.Char2 = "ë"

                If NumberofCharTyped = 1 Then
                    DiacriticMarker = "ẽ"
                ElseIf NumberofCharTyped = 2 Then
                    DiacriticMarker = "ë"
                End If


            ElseIf DiacriticMarker = "-" Then

            End If
        End If


    End Sub


    ''' <summary>
    ''' Clearing PreviousChar makes the first press after the hook starts count as a new key.
    ''' </summary>
    Public Shared Sub StartHook()

        PreviousChar = ""
        _hookID = SetHook(_proc)


    End Sub

    ''' <summary>
    ''' _hookID is the handle returned by the SetHook call in StartHook.
    ''' </summary>
    Public Shared Sub UnHook()

        UnhookWindowsHookEx(_hookID)

    End Sub

    Public Declare Auto Function SetWindowsHookEx Lib "user32.dll" (ByVal idHook As Integer, ByVal lpfn As LowLevelKeyboardProc, ByVal hMod As IntPtr, ByVal dwThreadId As UInteger) As IntPtr

    Public Declare Auto Function UnhookWindowsHookEx Lib "user32.dll" (ByVal hhk As IntPtr) As IntPtr

    Public Declare Auto Function CallNextHookEx Lib "user32.dll" (ByVal hhk As IntPtr, ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr

    Public Declare Auto Function GetModuleHandle Lib "kernel32.dll" (ByVal lpModuleName As String) As IntPtr

End Class
