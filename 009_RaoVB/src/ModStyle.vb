' Loads indentation, spacing and font settings once from a reference RTF style file and injects
' them into RTF blocks, then remaps font numbers in blocks pasted into a main document.
' InsertRtfStyle must run first: it fills gStyleRetrait, gStyleInterLigne, gStyleFont and
' gStyleFontTbl, which it and TransposeRtfStyle then read. The file is parsed only while gHasStyle
' is -1, so every later call reuses the same extracted strings.
Imports System.IO
Imports Common.Logging

Module ModStyle


  Private log As ILog = LogManager.GetLogger(GetType(ModStyle))

  Public gStyleInterLigne As String
  Public gStyleFontTbl As String
  Public gStyleFont As String
  Public gStyleRetrait As String
  ''' <summary>
  ''' -1 until the first InsertRtfStyle call, then 1 after that first load attempt even when the
  ''' file was missing, so the style file is never read twice.
  ''' </summary>
  Public gHasStyle As Integer = -1

  ''' <summary>
  ''' Edits BlocRtf in place (ByRef) and also returns it. Modes RAO, DP, DV and DIV (or
  ''' DIVNEW_1/DIVNEW_9 tree files) read StyleClause.rtf, the others StyleClauseProd.rtf; once the
  ''' first branch sets gHasStyle to 1, the second branch's test fails.
  ''' </summary>
  Public Function InsertRtfStyle(ByRef BlocRtf As String) As String
    If (gHasStyle = -1) And ((gCmdArgs(0) = "RAO") Or (gCmdArgs(0) = "DP") Or (gCmdArgs(0) = "DIV" OrElse gArboFileName.EndsWith("\DIVNEW_1.txt") OrElse gArboFileName.EndsWith("\DIVNEW_9.txt")) Or (gCmdArgs(0) = "DV")) Then
      If File.Exists("C:\Pelvimex\Authentic\exe\StyleClause.rtf") Then

        Dim lFichierStyle As Stream
        Dim lSRStyle As StreamReader
        Dim lStyle As String
        lFichierStyle = File.Open("C:\Pelvimex\Authentic\exe\StyleClause.rtf", FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        lSRStyle = New StreamReader(lFichierStyle)
        lStyle = lSRStyle.ReadToEnd
        lSRStyle.Close()

        If lStyle <> "" Then
          lStyle = lStyle.Replace(vbCrLf, "")
          Dim lPosDebFontTbl As Integer
          Dim lPosFinFontTbl As Integer
          Dim lPosDebStyles As Integer
          Dim lPosInterligne As Integer
          Dim lPosDebFont As Integer
          Dim lPosFinFont As Integer
          Dim lPosFichRetrait As Integer

          lPosDebFontTbl = lStyle.IndexOf("{\fonttbl")

          lPosFinFontTbl = FinSequenceRtf(lStyle, lPosDebFontTbl)
          ' 9 is the length of "{\fonttbl", so only the font entries are kept, up to the position
          ' FinSequenceRtf returns; e.g. keyword at 10 and end at 60 gives Substring(19, 41).
          gStyleFontTbl = lStyle.Substring(lPosDebFontTbl + 9, lPosFinFontTbl - lPosDebFontTbl - 9)

          lPosDebStyles = lStyle.IndexOf("{\stylesheet")

          ' The indentation is the run from the first "\fi" after the stylesheet up to "\li0\ri0";
          ' without a "\fi" gStyleRetrait keeps its previous value.
          lPosFichRetrait = lStyle.IndexOf("\fi", lPosDebStyles)
          lPosDebStyles = lStyle.IndexOf("\li0\ri0", lPosDebStyles)
          If lPosFichRetrait > 0 Then
            gStyleRetrait = lStyle.Substring(lPosFichRetrait, lPosDebStyles - lPosFichRetrait)
          End If

          lPosInterligne = lStyle.IndexOf("\widctlpar", lPosDebStyles)
          ' 8 is the length of "\li0\ri0": the spacing is whatever lies between it and the next
          ' "\widctlpar".
          gStyleInterLigne = lStyle.Substring(lPosDebStyles + 8, lPosInterligne - lPosDebStyles - 8)

          lPosDebFont = lStyle.IndexOf(" ", lPosDebStyles)
          lPosFinFont = lStyle.IndexOf("\lang1036", lPosDebFont)
          ' The font setting is the text after the first space following "\li0\ri0", up to
          ' "\lang1036"; e.g. " \f38\fs20\lang1036" yields "\f38\fs20".
          gStyleFont = lStyle.Substring(lPosDebFont + 1, lPosFinFont - lPosDebFont - 1)
          If gStyleFont = "" Then
            ' Without a font setting the font table is cleared, which turns off both the insertion
            ' at the end of this function and TransposeRtfStyle.
            gStyleFontTbl = ""
          End If

        Else
          gStyleInterLigne = ""
          gStyleFontTbl = ""
        End If

      Else
        gStyleInterLigne = ""
        gStyleFontTbl = ""
      End If
      gHasStyle = 1
    End If

    If (gHasStyle = -1) And (gCmdArgs(0) <> "RAO") And (gCmdArgs(0) <> "DP") And (gCmdArgs(0) <> "DV") And (gCmdArgs(0) <> "DIV" OrElse gArboFileName.EndsWith("\DIVNEW_1.txt") OrElse gArboFileName.EndsWith("\DIVNEW_9.txt")) Then
      If File.Exists("C:\Pelvimex\Authentic\exe\StyleClauseProd.rtf") Then

        Dim lFichierStyle As Stream
        Dim lSRStyle As StreamReader
        Dim lStyle As String
        lFichierStyle = File.Open("C:\Pelvimex\Authentic\exe\StyleClauseProd.rtf", FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        lSRStyle = New StreamReader(lFichierStyle)
        lStyle = lSRStyle.ReadToEnd
        lSRStyle.Close()

        If lStyle <> "" Then
          lStyle = lStyle.Replace(vbCrLf, "")
          Dim lPosDebFontTbl As Integer
          Dim lPosFinFontTbl As Integer
          Dim lPosDebStyles As Integer
          Dim lPosInterligne As Integer
          Dim lPosDebFont As Integer
          Dim lPosFinFont As Integer
          Dim lPosFichRetrait As Integer

          lPosDebFontTbl = lStyle.IndexOf("{\fonttbl")

          lPosFinFontTbl = FinSequenceRtf(lStyle, lPosDebFontTbl)
          gStyleFontTbl = lStyle.Substring(lPosDebFontTbl + 9, lPosFinFontTbl - lPosDebFontTbl - 9)

          lPosDebStyles = lStyle.IndexOf("{\stylesheet")

          lPosFichRetrait = lStyle.IndexOf("\fi", lPosDebStyles)
          lPosDebStyles = lStyle.IndexOf("\li0\ri0", lPosDebStyles)
          If lPosFichRetrait > 0 Then
            gStyleRetrait = lStyle.Substring(lPosFichRetrait, lPosDebStyles - lPosFichRetrait)
          End If

          lPosInterligne = lStyle.IndexOf("\widctlpar", lPosDebStyles)
          gStyleInterLigne = lStyle.Substring(lPosDebStyles + 8, lPosInterligne - lPosDebStyles - 8)

          lPosDebFont = lStyle.IndexOf(" ", lPosDebStyles)
          lPosFinFont = lStyle.IndexOf("\lang1036", lPosDebFont)
          gStyleFont = lStyle.Substring(lPosDebFont + 1, lPosFinFont - lPosDebFont - 1)
          If gStyleFont = "" Then
            gStyleFontTbl = ""
          End If

        Else
          gStyleInterLigne = ""
          gStyleFontTbl = ""
        End If

      Else
        gStyleInterLigne = ""
        gStyleFontTbl = ""
      End If
      gHasStyle = 1
    End If


    ' Every "\li0\ri0" in the block gets indentation before and spacing after it: with "\fi-284"
    ' and "\sb120" it becomes "\fi-284\li0\ri0\sb120".
    If gStyleRetrait <> "" Then
      BlocRtf = BlocRtf.Replace("\li0\ri0", gStyleRetrait & "\li0\ri0")
    End If

    If gStyleInterLigne <> "" Then
      BlocRtf = BlocRtf.Replace("\li0\ri0", "\li0\ri0" & gStyleInterLigne)
    End If
    ' The style font entries go at the position FinSequenceRtf returns for the block's own
    ' "{\fonttbl" group, and the font setting is prefixed to each "\lang1036\".
    If gStyleFontTbl <> "" Then
      Dim lPosDebFontTbl As Integer
      Dim lPosFinFontTbl As Integer
      lPosDebFontTbl = BlocRtf.IndexOf("{\fonttbl")

      lPosFinFontTbl = FinSequenceRtf(BlocRtf, lPosDebFontTbl)
      BlocRtf = BlocRtf.Insert(lPosFinFontTbl, gStyleFontTbl)
      BlocRtf = BlocRtf.Replace("\lang1036\", gStyleFont & "\lang1036\")
    End If
    Return BlocRtf

  End Function


  ''' <summary>
  ''' Maps the style font onto the matching font number in aPrincRtf and applies it to aBlocRtf. The
  ''' untouched aBlocRtf comes back when no font table is loaded, when the style font's name lacks
  ''' "Georgia", or when any step throws, such as a Substring after a failed search.
  ''' </summary>
  Public Function TransposeRtfStyle(aPrincRtf As String, aBlocRtf As String) As String
    Dim lRetBlocRtf As String
    Dim _BlocRtf As String = aBlocRtf
    Dim lFont As String
    Dim lFonttbl As String
    Dim lPosFont As Integer
    Dim lPosAntiSlash As Integer
    Dim lNomFont As String
    Dim lPosDebFichier As Integer
    Dim lPosDebNom As Integer
    Dim lPosFinNom As Integer
    Dim lNomFontTrouve As String

    If Not (gStyleFontTbl = "") Then
      Try
        ' A block with no "\f" gets "\f0" before each "\cf", giving the next replace a font
        ' reference to swap for the style font.
        If aBlocRtf.IndexOf("\f") < 0 Then
          aBlocRtf = aBlocRtf.Replace("\cf", "\f0\cf")
        End If
        aBlocRtf = aBlocRtf.Replace("\f0", gStyleFont)

        lPosFont = gStyleFont.IndexOf("\f")
        lPosAntiSlash = gStyleFont.IndexOf("\", lPosFont + 2)
        ' lFont keeps the trailing backslash: from "\f38\fs20" it is "\f38\".
        lFont = gStyleFont.Substring(lPosFont, lPosAntiSlash - lPosFont + 1)

        lFonttbl = RemoveCommentRtf(gStyleFontTbl, 0)

        lPosDebFichier = lFonttbl.IndexOf(lFont)
        lPosDebFichier = lFonttbl.IndexOf("\fprq2", lPosDebFichier)

        lPosFinNom = lFonttbl.IndexOf(";", lPosDebFichier)
        ' 6 is the length of "\fprq2": the font name runs from after that word, found after lFont
        ' in the cleaned table, to the next ";".
        lNomFont = lFonttbl.Substring(lPosDebFichier + 6, lPosFinNom - lPosDebFichier - 6)

        If lNomFont.IndexOf("Georgia") < 0 Then
          lRetBlocRtf = _BlocRtf
          Return lRetBlocRtf
        End If

        lPosDebNom = aPrincRtf.IndexOf(lNomFont)

        lPosFont = aPrincRtf.LastIndexOf("{\f", lPosDebNom)
        lPosAntiSlash = aPrincRtf.IndexOf("\", lPosFont + 3)
        ' Takes from the backslash after the last "{\f" before the name through the next
        ' backslash: "{\f5\fnil Georgia;" gives "\f5\", which then replaces every lFont in the
        ' block.
        lNomFontTrouve = aPrincRtf.Substring(lPosFont + 1, lPosAntiSlash - lPosFont)
        lRetBlocRtf = aBlocRtf.Replace(lFont, lNomFontTrouve)

      Catch ex As Exception
        lRetBlocRtf = _BlocRtf
      End Try
    Else
      lRetBlocRtf = _BlocRtf
    End If
    Return lRetBlocRtf
  End Function

End Module
