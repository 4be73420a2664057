''' <summary>
''' Exposes user32 window functions as Declare statements, which are implicitly Shared, so callers
''' can show, raise or focus a window by handle, read its title, or lock foreground switching.
''' ShowWindow has two overloads that differ in parameter width.
''' </summary>
Public Class ClassWin32Api

    Public Const SW_SHOWNORMAL As Integer = 1

    Public Declare Function ShowWindow Lib "user32" (ByVal hwnd As Long, ByVal nCmdShow As Long) As Long
    Public Declare Auto Function GetWindowText Lib "user32" (ByVal hwnd As Int32, ByVal lpString As System.Text.StringBuilder, ByVal nMaxCount As Integer) As Integer
    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Int32) As Long
    Public Declare Function GetForegroundWindow Lib "user32" () As Long
    Public Declare Function BringWindowToTop Lib "user32" (ByVal hwnd As Int32) As Long
    Public Declare Function ShowWindow Lib "user32" (ByVal hwnd As Int32, ByVal nCmdShow As Int32) As Long
    Public Declare Function LockSetForegroundWindow Lib "user32" (ByVal uLockCodeas As Long) As Long
End Class
