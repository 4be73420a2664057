' Reads and rewrites key=value entries in INI text files, gathers the identifying values and a
' party summary for one deed, and hands them to an external program. LitIni and EcritIni work by
' plain string searches on the whole file text, using CRLF as the line separator. GedGetParam
' fills its ByRef arguments from named values fetched through VBGetTabVarFromC, after LitParam and
' InitGlo have run. GedArchive writes those values into a lookup section of the deed INI, fetches
' the files named in a list file, and runs the program. It then compares container entries read
' before and after the run to report what changed, while GedVisu writes a query file from the
' first two values and runs the same program in query mode.
Imports System.IO
Imports Common.Logging

Module ModGed

  Dim log As ILog = LogManager.GetLogger(GetType(ModGed))

  ''' <summary>
  ''' Finds the section header, then the first occurrence of aKeyName anywhere after it, and returns
  ''' the text up to the next CRLF. With aRetLigne 0 it returns what follows the next "=", so
  ''' "Size=120" gives "120"; any other value returns the line from the key onward, so "ACTE=X"
  ''' gives "ACTE=X". Returns "" when the section header or key text is not found.
  ''' </summary>
  Function LitIni(aFileName As String, aSectionName As String, _
              aKeyName As String, aRetLigne As Integer) As String

    Dim lStream As Stream = File.Open(aFileName, FileMode.Open, FileAccess.Read, FileShare.readwrite)
    Dim lStreamR As New StreamReader(lStream)
    Dim lSource As String = lStreamR.ReadToEnd()
    Dim lPos As Integer
    Dim lPos1 As Integer
    Dim lPos2 As Integer

    ' The whole file is already held in lSource, so the reader is closed before parsing.
    lStreamR.Close()
    lPos = lSource.IndexOf("[" & aSectionName & "]")
    If lPos >= 0 Then
      lPos1 = lSource.IndexOf(aKeyName, lPos)
      If lPos1 >= 0 Then
        If aRetLigne = 0 Then
          lPos1 = lSource.IndexOf("=", lPos1)
          lPos2 = lSource.IndexOf(vbCrLf, lPos1)
          LitIni = lSource.Substring(lPos1 + 1, lPos2 - lPos1 - 1)
        Else
          lPos2 = lSource.IndexOf(vbCrLf, lPos1)
          LitIni = lSource.Substring(lPos1, lPos2 - lPos1)
        End If
        Return LitIni
      End If
    End If
    Return ""
  End Function

  ''' <summary>
  ''' Replaces the value of an existing key in the named section and rewrites the whole file. The
  ''' key must start a line as "key=" and come before the next line beginning with "[", so a
  ''' same-named key in a later section is left alone. If the section or key is absent, nothing is
  ''' written and no key is added.
  ''' </summary>
  Sub EcritIni(aFileName As String, aSectionName As String, _
               aKeyName As String, aKeyVal As String)

    Dim lStream As Stream = File.Open(aFileName, FileMode.Open, FileAccess.Read, FileShare.readwrite)
    Dim lStreamR As New StreamReader(lStream)
    Dim lSource As String = lStreamR.ReadToEnd()
    Dim lPos As Integer
    Dim lPos1 As Integer
    Dim lPos2 As Integer

    lStreamR.Close()
    lPos = lSource.IndexOf("[" & aSectionName & "]")
    If lPos >= 0 Then
      lPos1 = lSource.IndexOf(vbCrLf & aKeyName & "=", lPos)
      Dim lPosFin As Integer = lSource.IndexOf(vbCrLf & "[", lPos)
      If lPos1 >= 0 AndAlso (lPosFin < 0 OrElse lPos1 < lPosFin) Then
        lPos1 = lSource.IndexOf("=", lPos1)
        lPos2 = lSource.IndexOf(vbCrLf, lPos1)
        ' Cuts the old value between "=" and the CRLF and inserts the new one there; "1001=old"
        ' with aKeyVal "A12" becomes "1001=A12".
        lSource = lSource.Remove(lPos1 + 1, lPos2 - lPos1 - 1)
        lSource = lSource.Insert(lPos1 + 1, aKeyVal)
        ' FileMode.Create truncates the file, so the edited text replaces all the old content.
        lStream = File.Open(aFileName, FileMode.Create, FileAccess.Write, FileShare.readwrite)
        Dim lStreamW As New StreamWriter(lStream)
        lStreamW.Write(lSource)
        lStreamW.Close()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Bureau, NumRep and RensComp are never assigned here, so they keep the caller's values;
  ''' DateSigne comes from gCmdArgs(1), not from the lookups.
  ''' </summary>
  Sub GedGetParam(ByRef NumActe As String, ByRef NumDos As String, _
                  ByRef DateSigne As String, ByRef Nature As String, _
                  ByRef Clerc As String, ByRef Notaire As String, _
                  ByRef Operateur As String, ByRef Bureau As String, _
                  ByRef Notaire2 As String, ByRef NumRep As String, _
                  ByRef RensComp As String, ByRef Interve As String)

    Dim lVCalc As String
    Dim lVarCNom() As String = New String(23) {}
    Dim lVarCValC() As String = New String(23) {}
    Dim lVarVNom() As String = New String(23) {}
    Dim lVarVVal() As String = New String(23) {}
    Dim I As Integer
    Dim J As Integer
    Dim lNbrPart As Integer
    Dim lVarCNom1() As String
    Dim lVarCValC1() As String
    Dim lVarVNom1() As String
    Dim lVarVVal1() As String

    LitParam(gpxGlo, 1)
    InitGlo(1)

    VBGetNameLocal(NumActe, gpxGlo, 17)

    ' All 24 names go into one VBGetTabVarFromC call, and results are read by position from
    ' lVarVNom, so this slot order decides where each value lands: slot 0 to NumDos, 1 to Nature,
    ' through 5 to Notaire2. Slots 6 to 23 hold counts.
    lVarCNom(0) = ":" & "D_2.1"
    DateSigne = gCmdArgs(1)
    lVarCNom(1) = ":" & "V_3.1"
    lVarCNom(2) = ":" & "D_9.1"
    lVarCNom(3) = ":" & "D_8.1"
    lVarCNom(4) = ":" & "D_10.1"
    lVarCNom(5) = ":" & "V_5.1"
    lVarCNom(6) = ":" & "V_11.1"
    lVarCNom(7) = ":" & "V_12.1"
    lVarCNom(8) = ":" & "V_13.1"
    lVarCNom(9) = ":" & "V_14.1"
    lVarCNom(10) = ":" & "V_15.1"
    lVarCNom(11) = ":" & "V_16.1"
    lVarCNom(12) = ":" & "V_17.1"
    lVarCNom(13) = ":" & "V_18.1"
    lVarCNom(14) = ":" & "V_19.1"
    lVarCNom(15) = ":" & "V_21.1"
    lVarCNom(16) = ":" & "V_22.1"
    lVarCNom(17) = ":" & "V_23.1"
    lVarCNom(18) = ":" & "V_24.1"
    lVarCNom(19) = ":" & "V_25.1"
    lVarCNom(20) = ":" & "V_26.1"
    lVarCNom(21) = ":" & "V_27.1"
    lVarCNom(22) = ":" & "V_28.1"
    lVarCNom(23) = ":" & "V_29.1"

    VBGetTabVarFromC(lVarCNom, lVarCValC, lVarVNom, lVarVVal, 0, 1)

    NumDos = lVarVNom(0)
    Nature = lVarVNom(1)
    Clerc = lVarVNom(2)
    Notaire = lVarVNom(3)
    Operateur = lVarVNom(4)
    Notaire2 = lVarVNom(5)
    Interve = ""

    ' Slots 6 to 14 are party counts for groups 1 to 9 (I - 5). For I = 7 and J = 2 the names
    ' built are ":2C_2.2", ":2C_3.2", ":2H_6.2", ":2F_6.2" and ":2C_7.2". The string count is
    ' compared and assigned as a number through implicit conversion.
    For I = 6 To 14
      If lVarVNom(I) > 0 Then
        ReDim lVarCNom1(4)
        ReDim lVarCValC1(4)
        ReDim lVarVNom1(4)
        ReDim lVarVVal1(4)

        lNbrPart = lVarVNom(I)
        For J = 1 To lNbrPart
          lVarCNom1(0) = ":" & I - 5 & "C_2." & J
          lVarCNom1(1) = ":" & I - 5 & "C_3." & J
          lVarCNom1(2) = ":" & I - 5 & "H_6." & J
          lVarCNom1(3) = ":" & I - 5 & "F_6." & J
          lVarCNom1(4) = ":" & I - 5 & "C_7." & J

          VBGetTabVarFromC(lVarCNom1, lVarCValC1, lVarVNom1, lVarVVal1, 0, 1)

          ' The first value chooses how the name is built: "1" joins fields 1 and 2, "2" joins
          ' fields 1 and 3, "3" joins all three with " - ", and any other value gives an empty
          ' name.
          Select Case lVarVNom1(0)
            Case "1"
              lVCalc = lVarVNom1(1) & " " & lVarVNom1(2)
            Case "2"
              lVCalc = lVarVNom1(1) & " " & lVarVNom1(3)
            Case "3"
              lVCalc = lVarVNom1(1) & " " & lVarVNom1(2) & " - " & lVarVNom1(3)
            Case Else
              lVCalc = ""
          End Select

          ' Each party appends "<field 4> partie <group> <name> ; ", so Interve builds up as one
          ' semicolon-separated string.
          Interve = Interve & lVarVNom1(4) & " partie " & I - 5 & " " & lVCalc & " ; "
        Next
      End If
    Next

    ' Slots 15 to 23 give counts for classes 1 to 9 (I - 14); each item appends "Bien classe
    ' <class> - <B_40 value> (<B_2 value>) ;".
    For I = 15 To 23
      If lVarVNom(I) > 0 Then
        ReDim lVarCNom1(1)
        ReDim lVarCValC1(1)
        ReDim lVarVNom1(1)
        ReDim lVarVVal1(1)

        lNbrPart = lVarVNom(I)
        For J = 1 To lNbrPart
          lVarCNom1(0) = ":" & I - 14 & "B_40." & J
          lVarCNom1(1) = ":" & I - 14 & "B_2." & J

          VBGetTabVarFromC(lVarCNom1, lVarCValC1, lVarVNom1, lVarVVal1, 0, 1)

          Interve = Interve & "Bien classe " & I - 14 & " - " & lVarVNom1(0) & " (" & lVarVNom1(1) & ") ;"
        Next
      End If
    Next


  End Sub

  ''' <summary>
  ''' Returns 2 when the container line changed across the program run, 1 when only that container's
  ''' Size changed, and 0 when neither changed.
  ''' </summary>
  Function GedArchive() As Integer

    Dim EASYINI As String
    Dim ActeIni As String
    Dim NumActe As String
    Dim NumDos As String
    Dim SignDate As String
    Dim Nature As String
    Dim Clerc As String
    Dim Notaire As String
    Dim Operateur As String
    Dim Bureau As String = ""
    Dim Notaire2 As String
    Dim NumRep As String = ""
    Dim RensComp As String = ""
    Dim Interve As String
    Dim CRed As String
    Dim AppliEasy As String
    Dim SectCont As String
    Dim NouvSectCont As String
    Dim Taille As String
    Dim NouvTaille As String
    Dim TagE As String
    Dim NumTagE As Integer
    Dim FicName As String

    EASYINI = Environment.SystemDirectory & "\..\EASY.INI"
    CRed = LitIni(EASYINI, "Channels", "REDACT", 0)
    ' The deed INI lives in the folder given before the first comma of the REDACT value, so
    ' "D:\R,1" gives "D:\R\ACTE.INI".
    ActeIni = CRed.Substring(0, CRed.IndexOf(",")) & "\ACTE.INI"

    GedGetParam(NumActe, NumDos, SignDate, Nature, Clerc, Notaire, _
        Operateur, Bureau, Notaire2, NumRep, RensComp, Interve)

    ' Each value overwrites a numbered key that must already exist in the lookup section, since
    ' EcritIni never adds keys.
    EcritIni(ActeIni, "DIE.LOOKUP.LAST", "1001", NumActe)
    EcritIni(ActeIni, "DIE.LOOKUP.LAST", "1002", NumDos)
    EcritIni(ActeIni, "DIE.LOOKUP.LAST", "1010", SignDate)
    EcritIni(ActeIni, "DIE.LOOKUP.LAST", "1020", Nature)
    EcritIni(ActeIni, "DIE.LOOKUP.LAST", "1050", Clerc)
    EcritIni(ActeIni, "DIE.LOOKUP.LAST", "1040", Notaire)
    EcritIni(ActeIni, "DIE.LOOKUP.LAST", "1060", Operateur)
    EcritIni(ActeIni, "DIE.LOOKUP.LAST", "1080", Bureau)
    EcritIni(ActeIni, "DIE.LOOKUP.LAST", "1070", Notaire2)
    EcritIni(ActeIni, "DIE.LOOKUP.LAST", "1090", NumRep)
    EcritIni(ActeIni, "DIE.LOOKUP.LAST", "1100", RensComp)
    EcritIni(ActeIni, "DIE.LOOKUP.LAST", "1030", Interve)

    EcritIni(EASYINI, "Options", "DbName30", "$(#REDACT)\ACTE")
    EcritIni(EASYINI, "Options", "LastScanDefault", "MINUTE")


    ' Snapshot taken before the run. TagE is the text before "=" in the line found from "ACTE",
    ' and it names the section whose Size is saved; "ACTE=..." leads to [Container.ACTE].
    SectCont = LitIni(EASYINI, "Container", "ACTE", 1)
    NumTagE = SectCont.IndexOf("=")
    TagE = SectCont.Substring(0, NumTagE)
    Taille = LitIni(EASYINI, "Container." & TagE, "Size", 0)

    AppliEasy = LitIni(EASYINI, "Options", "ProgramPath30", 0)
    FicName = "GedListe.txt"
    ' The list file name is passed to SDosFileRecupFtp before the list is opened from its fixed
    ' folder, and then every line read from it is passed in turn.
    SDosFileRecupFtp(FicName)
    Dim lStream As Stream = File.Open("C:\Pelvimex\Authentic\Fichiers\" & FicName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
    Dim lStreamR As New StreamReader(lStream)
    Dim Ligne As String

    Try
      While lStreamR.Peek >= 0
        Ligne = lStreamR.ReadLine
        SDosFileRecupFtp(Ligne)
      End While
    Finally
      lStreamR.Close()
    End Try


    Dim p As New Process()
    p.StartInfo.FileName = AppliEasy & "\" & "EZCBDF32.exe"
    ' /F: points the program at the same list file. WaitForExit blocks until it ends, so the
    ' rereads below see its INI changes. Exceptions from starting or waiting are caught and
    ' ignored, and the comparison still runs.
    p.StartInfo.Arguments = "/F:@C:\Pelvimex\Authentic\Fichiers\" & FicName & " /NEW"
    Try
      p.Start()
      p.WaitForInputIdle()
      p.WaitForExit()
    Catch err As System.Exception
    End Try

    NouvSectCont = LitIni(EASYINI, "Container", "ACTE", 1)
    If NouvSectCont <> SectCont Then
      GedArchive = 2
    Else
      NouvTaille = LitIni(EASYINI, "Container." & TagE, "Size", 0)
      If NouvTaille <> Taille Then
        GedArchive = 1
      Else
        GedArchive = 0
      End If
    End If
  End Function

  ''' <summary>
  ''' Writes a query file made of the database line, "0=", and keys 1001 and 1002 set to the first
  ''' two GedGetParam outputs, then runs the program with that query and waits for it to exit.
  ''' </summary>
  Function GedVisu() As Integer
    Dim EASYINI As String
    Dim AppliEasy As String
    Dim p As Process

    Dim lStream As Stream = File.Open("C:\EASY\EASYWARE\ARCDEMO\REDCLI.EQE", _
                                      FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
    Dim lStreamR As New StreamWriter(lStream)
    lStreamR.WriteLine("$(#REDACT)\ACTE")
    lStreamR.WriteLine("0=")
    Dim CDIeRedact As String = ""
    Dim CDRaoRedact As String = ""
    Dim lAutre As String = ""
    ' Every output after the first two goes into lAutre and is never used.
    GedGetParam(CDIeRedact, CDRaoRedact, lAutre, lAutre, lAutre, lAutre, lAutre, lAutre, lAutre, lAutre, lAutre, lAutre)
    lStreamR.WriteLine("1001=" & CDIeRedact)
    lStreamR.WriteLine("1002=" & CDRaoRedact)
    lStreamR.Close()
    EASYINI = Environment.SystemDirectory & "\..\EASY.INI"
    ' Sets the same database entry that GedArchive sets before launching the program.
    EcritIni(EASYINI, "Options", "DbName30", "$(#REDACT)\ACTE")
    AppliEasy = LitIni(EASYINI, "Options", "ProgramPath30", 0)
    p = New Process()
    p.StartInfo.FileName = AppliEasy & "\" & "EZCBDF32.exe"
    p.StartInfo.Arguments = "/QRY:@C:\EASY\EASYWARE\ARCDEMO\REDCLI.EQE /STARTQRY"
    Try
      p.Start()
      p.WaitForInputIdle()
      p.WaitForExit()
    Catch err As System.Exception
    End Try
  End Function

End Module
