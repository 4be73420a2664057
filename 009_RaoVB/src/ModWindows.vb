Imports System.Text
Imports Common.Logging

Module ModWindows
    Private log As ILog = LogManager.GetLogger(GetType(ModWindows))

    '****************************************************************
    'Tips to use OLE to communicate with other Microsoft Office programs
    '****************************************************************
    Public Function NewGetObject(ByVal DocName As String) As Object
        'This function checks the list of windows to find if the document given by the string DocName above is active
        'Returns a document object if it is, or returns nothing if the document is not being cited on the Windows bar.
        Dim ListOfWindows As ArrayList
        getWindowList(ListOfWindows)

        For Each i As String In ListOfWindows
            ' A title matches when it is the file name, with or without its extension, followed by
            ' the end of the title, a window number or a separator, e.g. "Acte.doc" matches
            ' "Acte.doc - Word", "Acte [Mode de compatibilité] - Word" and "Acte.doc:2" but not "Acte 2.doc".
            Dim nomFichier As String = System.IO.Path.GetFileName(DocName)
            Dim nomBase As String = System.IO.Path.GetFileNameWithoutExtension(DocName)
            If (i = nomFichier OrElse i.StartsWith(nomFichier & " ") OrElse i.StartsWith(nomFichier & ":") OrElse i = nomBase OrElse i.StartsWith(nomBase & " - ") OrElse i.StartsWith(nomBase & " [") OrElse i.StartsWith(nomBase & ":")) Then
                NewGetObject = GetObject(DocName)
                Exit Function
            End If
        Next

        NewGetObject = Nothing
    End Function
    Public Function getWindowList(ByRef wList As ArrayList, Optional ByRef errorMessage As String = "") As Boolean
        ' windowList is shared across calls and wList receives that same instance, so each later
        ' call clears and refills the list a caller already holds.
        windowList.Clear()

        Try
            Dim callback As New MyDelegateCallBack(AddressOf EnumWindowProc)
            EnumWindows(callback, 0)

            getWindowList = True
        Catch ex As Exception
            getWindowList = False

            errorMessage = ex.Message
            Exit Function
        End Try
        wList = windowList
    End Function
    Private errMessage As String
    Private windowList As New ArrayList

    Private Function EnumWindowProc(ByVal hwnd As IntPtr, ByVal lParam As Integer) As Boolean
        Dim Title As New StringBuilder(255)
        Dim ClassName As New StringBuilder(255)

        'If a valid window title is found, add it to the collection
        Try
            GetClassName(hwnd, ClassName, 255)
            ' The count includes the terminating null, so titles longer than 254 characters are
            ' cut off.
            GetWindowText(hwnd, Title, 255)

            If (Title.ToString <> "") Then
                'Insert the title into the collection as a string
                windowList.Add(Title.ToString)
            End If
        Catch ex As Exception
            errMessage = ex.Message
            ' Returning False stops EnumWindows, so windows after the failing one are left out of
            ' the list.
            EnumWindowProc = False
            Exit Function
        End Try

        EnumWindowProc = True
    End Function

    'L'utilisation de cette fonction devrait être remplacée par empêchement de l'affichage
    '  des lientils associés à la RD 2019, dans les système de RD plus ancien
    Public Function IsWindows10() As Boolean
        ' True for major version 10 and above. Windows 10 reports 6.2 to processes without a
        ' compatibility manifest, so the major version is also read from the registry.
        Dim majeur As Object = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion", "CurrentMajorVersionNumber", Nothing)
        If (Environment.OSVersion.Version.Major >= 10 OrElse (majeur IsNot Nothing AndAlso CInt(majeur) >= 10)) Then
            IsWindows10 = True
        Else
            IsWindows10 = False
        End If

    End Function

    Public Sub InitScalingFactor()
        Dim graphics As Drawing.Graphics = Drawing.Graphics.FromHwnd(System.IntPtr.Zero)
        Dim valeur As Double = 0
        Dim valeurX, valeurY As Double
        valeurX = graphics.DpiX
        valeurY = graphics.DpiY
        graphics.Dispose()
        ' The larger axis wins if horizontal and vertical dpi differ.
        valeur = Math.Max(valeurX, valeurY)

        ' 96 dpi is the 100% baseline: 120/96 gives 125%, 144/96 gives 150%. Any other value, such
        ' as 192, falls back to 100.
        If (valeur = 96) Then
            gEchelleDpi = 100
        ElseIf (valeur = 120) Then
            gEchelleDpi = 125
        ElseIf (valeur = 144) Then
            gEchelleDpi = 150
        Else
            gEchelleDpi = 100
        End If
    End Sub

    Declare Function EnumWindows Lib "user32" (ByVal x As MyDelegateCallBack, ByVal y As Integer) As Integer
    Public gEchelleDpi As Integer
    'EnumWindows is a Windows API function that walks through
    'the window list. It takes the addresses of
    '  1/ a call back function and
    '  2/ an application defined value (not used in our case)
    'as arguments.

    Delegate Function MyDelegateCallBack(ByVal hwnd As IntPtr, ByVal lParam As Integer) As Boolean

    Declare Auto Function GetClassName Lib "user32" Alias "GetClassName" (ByVal hWnd As IntPtr, ByVal lpClassName As StringBuilder, ByVal nMaxCount As Int32) As Int32

    Declare Auto Function GetWindowText Lib "user32" Alias "GetWindowText" (ByVal hWnd As IntPtr, ByVal lpClassName As StringBuilder, ByVal nMaxCount As Int32) As Int32

    Declare Function SetParent Lib "user32" (ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As Long
    Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hWnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer
    ''' <summary>
    ''' FILTREDOC: when a window whose title holds pTitre is open (a RaoVB or its Word left
    ''' blocked), asks what to do with the process that shows it: Oui ends it at once, Non asks it to
    ''' close its window (a forced close, not advised). 0 when no other process shows such a window,
    ''' 1 otherwise.
    ''' </summary>
    Public Function FiltreDoc(ByVal pTitre As String) As Integer
        Dim lProcessus As New List(Of Integer)
        EnumWindows(Function(hwnd, lParam)
                        Dim lTitre As New StringBuilder(255)
                        Dim lPid As Integer
                        GetWindowText(hwnd, lTitre, 255)
                        If pTitre <> "" AndAlso lTitre.ToString().Contains(pTitre) AndAlso GetWindowThreadProcessId(hwnd, lPid) <> 0 AndAlso lPid <> Process.GetCurrentProcess().Id Then lProcessus.Add(lPid)
                        Return True
                    End Function, 0)
        If lProcessus.Count = 0 Then Return 0

        Dim lReponse As MsgBoxResult = MsgBox("Cliquer sur le bouton ""Oui"" pour tuer immédiatement le processus," & vbCrLf &
                                              "ou sur le bouton ""Non"" pour tenter tout de même de forcer la fermeture (non conseillé).",
                                              MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, "RaoVB V1.0 est ouvert")
        For Each lPid As Integer In lProcessus.Distinct()
            Try
                If lReponse = MsgBoxResult.Yes Then Process.GetProcessById(lPid).Kill() Else Process.GetProcessById(lPid).CloseMainWindow()
            Catch ex As Exception
                ' The process has ended meanwhile.
            End Try
        Next
        Return 1
    End Function
End Module
