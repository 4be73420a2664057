' Decides whether the current act's nature is a téléacte nature and, if so, loads the téléacte
' variable names once. InitTabVarTele fills gTabVarTele and builds DictionnaireVariablesTeleacte
' from Variable objects taken from DictionnaireVariables; VarIsTele then checks names against
' gTabVarTele. The colour helpers give the colour-table entry for those variables.
Imports System.Runtime.InteropServices
Imports Authentic
Imports Common.Logging

Module ModTele


  Private log As ILog = LogManager.GetLogger(GetType(ModTele))
  ' Dictionnaire de variables (aux alias près) réservé aux variables utilisées pour la TLC 
  Public DictionnaireVariablesTeleacte As Rao.Variables.Dictionnaire
  Public DictionnaireVariables As New Rao.Variables.Dictionnaire(Rao.Data.Variables.Notariat.Actes.Acte.Dictionnaire)


  ' Téléactes gérés par AUTHENTIC 
  Public gTabNatureTeleacte As String() = {"VID", _
                                          "P", _
                                          "MH", _
                                          "VIC", _
                                          "VIP", _
                                          "VIF", _
                                          "SIS", _
                                          "RIS", _
                                          "LIC", _
                                          "VIS", _
                                          "DEP", _
                                          "TRAPE", _
                                          "CBI", "VIG", "CVIP"}

  ' Retourne l'état true/false suivant que l'ado gère ou ne gère pas la natue de téléacte
  Public Function IsNatureTeleacte() As Boolean

    Dim pCodeRetour As Integer
    Dim pArboFileName As IntPtr
    Dim pBuflen As Integer
    Dim pNomNature As String

    pBuflen = 255
    ' The zero-filled buffer holds 256 ANSI characters while 255 is passed as its length; it is
    ' freed once read back.
    pArboFileName = Marshal.StringToCoTaskMemAnsi(StrDup(256, ChrW(0)))
    ' Outside production (giTypeProd 0) the last argument is 0; otherwise it is the fifth
    ' command-line argument as an integer.
    If giTypeProd = 0 Then
      pCodeRetour = VBCGetArboFileName(gpxGlo, pArboFileName, pBuflen, giTypeProd, 0)
    Else
      pCodeRetour = VBCGetArboFileName(gpxGlo, pArboFileName, pBuflen, giTypeProd, CInt(gCmdArgs(4)))
    End If
    pNomNature = Marshal.PtrToStringAnsi(pArboFileName)
    If Not pArboFileName.Equals(IntPtr.Zero) Then
      Marshal.FreeCoTaskMem(pArboFileName)
    End If

    ' Keeps the file name without ".txt": "...\VIC.txt" gives "VIC", which is listed in
    ' gTabNatureTeleacte, so the result is True.
    pNomNature = pNomNature.Substring(pNomNature.LastIndexOf("\") + 1)
    pNomNature = pNomNature.Substring(0, pNomNature.LastIndexOf(".txt"))

    If Array.IndexOf(gTabNatureTeleacte, pNomNature) >= 0 Then
      Return True
    End If

    Return False

  End Function

  ' Recherche de l'état oui/non si la variable Aglae est une variable de Téléacte
  Public Sub InitTabVarTele()
    ' Loads at most once; in other modes, with no file or another nature, gTabVarTele stays
    ' Nothing, this check repeats on later calls, and VarIsTele returns 0.
    If (gTabVarTele Is Nothing) Then

      If (gCmdArgs(0) = "RAO") Then
        Dim lVarTeleactes As Authentic.Utile.IO.AutoRefreshFileInfo = gRaoFileProvider.EtudeProvider.GetVarTeleactes()

        If lVarTeleactes.Exists Then
          If ModTele.IsNatureTeleacte() Then
            Dim lContenu As String = ModFile.GetFic(lVarTeleactes.FullName)
            ' CRLF is reduced to LF so one separator splits every line.
            gTabVarTele = Authentic.Utile.StringEx.Split(lContenu.Replace(vbCrLf, vbLf), vbLf)

            DictionnaireVariablesTeleacte = New Rao.Variables.Dictionnaire(Rao.Data.Variables.Notariat.Actes.Acte.Dictionnaire)
            For Each laVarTele As String In gTabVarTele
              ' The Variable obtained from DictionnaireVariables is the one added to the téléacte
              ' dictionary, so aliases set below apply in both.
              Dim lVar As Rao.Variables.Variable = DictionnaireVariables.GetOrAddVariable(laVarTele)
              DictionnaireVariablesTeleacte.AddVariable(lVar)
              If Rao.Data.Variables.Notariat.VariableHelper.IsLotImmeubleIndexe(lVar) Then
                ' Indexed lot variables answer with and without a trailing "@": "LOT@" also to
                ' "LOT", and "LOT" to "LOT@".
                If lVar.Nom.EndsWith("@") Then
                  Dim lAlternateName As String = lVar.Nom.Substring(0, lVar.Nom.Length - 1)
                  DictionnaireVariables.SetAlternateName(lVar, lAlternateName)
                  DictionnaireVariablesTeleacte.SetAlternateName(lVar, lAlternateName)
                Else
                  Dim lAlternateName As String = lVar.Nom & "@"
                  DictionnaireVariables.SetAlternateName(lVar, lAlternateName)
                  DictionnaireVariablesTeleacte.SetAlternateName(lVar, lAlternateName)
                End If
              Else
                If Rao.Data.Variables.Notariat.VariableHelper.IsLotImmeuble(lVar) AndAlso Not lVar.IsVariableIndexee Then
                  ' A plain lot variable is tied to the collection variable named by
                  ' AsLotImmeubleIndexe, with NumLot, starting at -1, passed to both calls.
                  Dim NumLot As Integer = -1
                  Dim NomCollection As String = Rao.Data.Variables.Notariat.VariableHelper.AsLotImmeubleIndexe(lVar, NumLot)
                  Dim lVarCollection As Rao.Variables.Variable = DictionnaireVariables.GetOrAddVariable(NomCollection)
                  lVar.SetIndexation(lVarCollection, NumLot)
                End If
              End If
            Next laVarTele
          End If ' Si Téléacte
        End If
      End If

    End If
  End Sub

  ''' <summary>
  ''' Returns 1 or 0. A name starting with ":" with two or more underscores is looked up up to its
  ''' last underscore (":A_B_3" as ":A_B_"); any other name by the part before its first ("NOM.X" as
  ''' "NOM").
  ''' </summary>
  Public Function VarIsTele(aNomVar As String) As Integer

    Dim lPos As Integer
    Dim lNbrIt As Integer
    Dim lPosFin As Integer

    If Not (gTabVarTele Is Nothing) Then
      ' Cas d'indexation *_ID(1)
      lNbrIt = 0
      lPos = aNomVar.IndexOf("_")
      Do While lPos >= 0
        lNbrIt += 1
        lPosFin = lPos
        lPos = aNomVar.IndexOf("_", lPos + 1)
      Loop

      Dim Resultat As Integer
      If aNomVar.IndexOf(":") = 0 And lNbrIt > 1 Then
        Resultat = Array.IndexOf(Of String)(gTabVarTele, aNomVar.Substring(0, lPosFin + 1))
      Else
        Resultat = Array.IndexOf(Of String)(gTabVarTele, aNomVar.Substring(0, aNomVar.IndexOf(".")))
      End If
      If Resultat >= 0 Then Return 1

    End If

    Return 0

  End Function

  ' Colour of the téléacte variables: entry 6 of the document's colour table ("\cf6"), which
  ' those variables take instead of entry 2 ("\cf2").
  Public Function GetFinStrCf6() As String
    Return "6"
  End Function

  ' The control word "cf6" without its backslash: it replaces "cf2" in a variable's RTF.
  Public Function GetStrCf6() As String
    Return "cf" & GetFinStrCf6()
  End Function

End Module
