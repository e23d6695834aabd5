''' <summary>
''' Keeps the assistant to one instance and remembers the window the user types into, so that
''' symbols sent with SendKeys reach that window and not the assistant.
''' </summary>
Public Class ActiveWindow

    ''' <summary>
    ''' Sent by a second instance to every top-level window; MainWindow's WndProc shows itself on it.
    ''' </summary>
    Public Shared ReadOnly WM_SHOWFIRSTINSTANCE As Integer = RegisterWindowMessage("WM_SHOWFIRSTINSTANCE|" & My.Application.Info.ProductName)

    Private Const HWND_BROADCAST As Integer = &HFFFF

    Private Shared InstanceMutex As Threading.Mutex
    Private Shared LastActiveWindow As IntPtr = IntPtr.Zero

    Private Declare Auto Function RegisterWindowMessage Lib "user32" (ByVal lpString As String) As Integer
    Private Declare Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
    Private Declare Function GetForegroundWindow Lib "user32" () As IntPtr
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As IntPtr) As Boolean
    Private Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hWnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer

    ''' <summary>
    ''' When the program already runs, that instance is told to show itself and SessionEnding is set.
    ''' </summary>
    Public Shared Sub ActivateMe(ByRef SessionEnding As Boolean)
        Dim FirstInstance As Boolean
        InstanceMutex = New Threading.Mutex(True, "Local\" & My.Application.Info.ProductName, FirstInstance)
        If Not FirstInstance Then
            PostMessage(New IntPtr(HWND_BROADCAST), WM_SHOWFIRSTINSTANCE, IntPtr.Zero, IntPtr.Zero)
            SessionEnding = True
        End If
    End Sub

    ''' <summary>
    ''' Remembers the foreground window unless it belongs to the assistant itself.
    ''' </summary>
    Public Shared Sub ActiveWindowCheck()
        Dim hWnd As IntPtr = GetForegroundWindow()
        Dim ProcessID As Integer
        GetWindowThreadProcessId(hWnd, ProcessID)
        If hWnd <> IntPtr.Zero And ProcessID <> Process.GetCurrentProcess().Id Then
            LastActiveWindow = hWnd
        End If
    End Sub

    ''' <summary>
    ''' Gives the focus back to the window last remembered.
    ''' </summary>
    Public Shared Sub ActivateApplication()
        If LastActiveWindow <> IntPtr.Zero Then
            SetForegroundWindow(LastActiveWindow)
        End If
    End Sub

End Class
