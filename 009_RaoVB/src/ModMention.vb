Imports System.Runtime.InteropServices
Imports Common.Logging

''' <summary>
''' The mention dialog in use, and the loaders of its seller and property lists, read from the deed
''' engine (class 1: the parties and properties sold).
''' </summary>
Module ModMention

    Private log As ILog = LogManager.GetLogger(GetType(ModMention))

    Public gDialMention As ModMentionDial

    Public Sub ChargerIntervenants()
        Dim lTabVar As New XVBCTABVARIABLE
        GetTabIntervenantOfClasse(lTabVar, gpxGlo, 1)
        AjouterLibelles(lTabVar, gDialMention.CbVendeur)
    End Sub

    Public Sub ChargerImmeubles()
        Dim lTabVar As New XVBCTABVARIABLE
        GetTabBienOfClasse(lTabVar, gpxGlo, 1)
        AjouterLibelles(lTabVar, gDialMention.CbImm)
    End Sub

    ''' <summary>
    ''' The engine fills a table of string pointers 16 bytes apart, each "NNN label"; the label from
    ''' character 4 goes into the list and every string and the table are freed.
    ''' </summary>
    Private Sub AjouterLibelles(ByVal pTabVar As XVBCTABVARIABLE, ByVal pListe As ComboBox)
        For i As Integer = 0 To pTabVar.VbNbVar - 1
            Dim lPtr As IntPtr = Marshal.ReadIntPtr(pTabVar.VbTabVar, i * 16)
            Dim lLib As String = Marshal.PtrToStringAnsi(lPtr)
            pListe.Items.Add(If(lLib.Length > 4, lLib.Substring(4), lLib))
            If Not lPtr.Equals(IntPtr.Zero) Then Marshal.FreeCoTaskMem(lPtr)
        Next
        If Not pTabVar.VbTabVar.Equals(IntPtr.Zero) Then Marshal.FreeCoTaskMem(pTabVar.VbTabVar)
    End Sub

End Module
