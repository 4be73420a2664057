''' <summary>
''' Declares user32 entry points and two constants as shared members for reading and setting window
''' titles, moving focus and foreground, showing windows, sending messages and filling the
''' clipboard. Win32 requires the clipboard calls to sit between OpenClipboard and CloseClipboard.
''' Handles are typed as Integer or IntPtr depending on the declaration.
''' </summary>
Public Class ClassWin32Api

   ''' <summary>
   ''' Declare Auto picks the ANSI or Unicode export; the StringBuilder needs a capacity of at least
   ''' nMaxCount, and the return is the number of characters copied.
   ''' </summary>
   Public Declare Auto Function GetWindowText Lib "user32" (ByVal hwnd As Integer, ByVal lpString As System.Text.StringBuilder, ByVal nMaxCount As Integer) As Integer
   Public Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Long
   Public Declare Function GetForegroundWindow Lib "user32" () As Integer
   Public Declare Function BringWindowToTop Lib "user32" (ByVal hwnd As Integer) As Long
   Public Declare Function ShowWindow Lib "user32" (ByVal hwnd As IntPtr, ByVal nCmdShow As Integer) As Long
   Public Declare Function LockSetForegroundWindow Lib "user32" (ByVal uLockCodeas As Integer) As Integer
   Public Declare Function OpenClipboard Lib "user32" (ByVal hwnd As Integer) As Integer
   Public Declare Function CloseClipboard Lib "user32" () As Long
   Public Declare Function EmptyClipboard Lib "user32" () As Long
   Public Declare Function GetFocus Lib "user32" () As Integer
   Public Declare Function SetFocus Lib "user32.dll" (ByVal hwnd As Integer) As Integer
   Public Declare Function SetClipboardData Lib "user32" (ByVal uFormat As Integer, ByVal hMem As IntPtr) As Integer
   Public Declare Function RegisterClipboardFormatA Lib "user32" (ByVal lpszFormat As System.Text.StringBuilder) As Integer
   Public Declare Auto Function SetWindowText Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal lpString As String) As Boolean
   Public Declare Function SetFocus Lib "user32" (ByVal hwnd As IntPtr) As Long
   Public Const SW_SHOWNORMAL As Integer = 1
   Public Const WM_KEYDOWN As Integer = &H100
   ''' <summary>
   ''' Blocks until the target window has handled the message, then returns its result.
   ''' </summary>
   <System.Runtime.InteropServices.DllImport("User32.dll", EntryPoint:="SendMessage")> _
   Public Shared Function SendMessage( _
     ByVal Handle As IntPtr, _
     ByVal msg As Integer, _
     ByVal wParam As IntPtr, _
     ByVal lParam As IntPtr _
    ) _
    As IntPtr
   End Function
End Class
