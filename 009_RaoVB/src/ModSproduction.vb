Option Explicit On
Imports RaoVB.Constantes
Imports Authentic.Rao.Aglae
Imports RaoVB.ModMain
Imports RaoVB.ModFichier
Imports System.IO

Partial Module ModSProd

  Sub AbortSProd(ByVal aSProd As String, ByVal aNumProd As Integer, ByVal aNbProd As Integer, ByVal aSType As String)
    Dim MonDocProd As Microsoft.Office.Interop.Word.Document
    'Word
    Try
      MonDocProd = GetObject("C:\Pelvimex\Authentic\Fichiers\" + aSProd + ".doc")
    Catch ex As Exception

      ModTrace.WriteTrace("Echec AbortSProd" & ex.Message)
      Exit Sub
    End Try
    ' All five arrays grow together, so index gNbDoc-1 refers to the same document in each.
    gNbDoc = gNbDoc + 1
    ReDim Preserve gTabDoc(gNbDoc - 1)
    ReDim Preserve gTabDocName(gNbDoc - 1)
    ReDim Preserve gTabSSave(gNbDoc - 1)
    ReDim Preserve gTabMajDtVar(gNbDoc - 1)
    ReDim Preserve gTabDocType(gNbDoc - 1)
    gTabMajDtVar(gNbDoc - 1) = 0
    gTabSSave(gNbDoc - 1) = 0
    gTabDoc(gNbDoc - 1) = MonDocProd
    gTabDocName(gNbDoc - 1) = MonDocProd.Name
    gTabDocType(gNbDoc - 1) = "V"
    ' Exécution de WordStartCancelSave
    ' ================================
    gMonWord.Run("WordStartCancelSave", MonDocProd.Name, System.Diagnostics.Process.GetCurrentProcess.Id)
  End Sub

  ' Routine de chargement de la tabulation des commandes
  ' ====================================================
  Sub ChargeTabCmd(ByVal aFileName As String, ByRef aTabSType() As String, ByRef aTabSFonc() As String, ByRef aTabSProd() As String, ByRef aTabSModel() As String, ByRef aTabSActe() As String, ByRef aTabNomProd() As String, ByRef aTabIdContact() As String)
    Dim MonFlux As FileStream = Nothing
    Dim MonRd As StreamReader
    Dim MonBuffer As String
    Dim DebBuf As Integer
    Dim FinBuf As Integer
    Dim FinCmd As Integer
    Dim MonTab() As String

    ' Any exception ends loading silently. The arrays keep the rows read so far, including the row
    ' just grown, which may be only partly filled.
    Try
      MonFlux = New FileStream(aFileName, FileMode.Open, FileAccess.Read)
      MonRd = New StreamReader(MonFlux)
      MonRd.BaseStream.Seek(0, SeekOrigin.Begin)
      Do While MonRd.Peek() > -1
        ' Only aTabSProd is tested, so all seven arrays are assumed to have the same length.
        If aTabSProd Is Nothing Then
          'Attention: MS a ajouté 1 à la taille du tableau avec arrays implémentation de Redim ReDim Preserve aTabSType(0 To 0)
          ReDim Preserve aTabSType(0)
          ReDim Preserve aTabSFonc(0)
          ReDim Preserve aTabSProd(0)
          ReDim Preserve aTabSModel(0)
          ReDim Preserve aTabSActe(0)
          ReDim Preserve aTabNomProd(0)
          ReDim Preserve aTabIdContact(0)
        Else
          ' ReDim takes the upper bound, so ReDim Preserve x(x.Length) adds exactly one element,
          ' for example 3 becomes 4.
          ReDim Preserve aTabSType(aTabSType.Length)
          ReDim Preserve aTabSFonc(aTabSFonc.Length)
          ReDim Preserve aTabSProd(aTabSProd.Length)
          ReDim Preserve aTabSModel(aTabSModel.Length)
          ReDim Preserve aTabSActe(aTabSActe.Length)
          ReDim Preserve aTabNomProd(aTabNomProd.Length)
          ReDim Preserve aTabIdContact(aTabIdContact.Length)
        End If
        MonBuffer = MonRd.ReadLine()
        ' Recherche du type de commande
        DebBuf = MonBuffer.IndexOf("<")
        ' Recherche du type d'acte
        FinCmd = MonBuffer.IndexOf(">")
        ' Recherche de la secton de fin de balise
        FinBuf = MonBuffer.IndexOf("</")
        ' On ne lit que les cmd
        If FinCmd >= 0 Then
          ' En cours on range en plus le type d'acte liéà la commande
          Dim MonSAct As String = MonBuffer.Substring(FinCmd + 1, FinBuf - FinCmd - 1)
          ' les infos sont séparées par des |
          Dim tabInfo As String() = Authentic.Utile.StringEx.Split(MonSAct, "|", StringSplitOptions.None)
          ' For "<PRD1>V|F1|Mod1</PRD1>" the fields are "V", "F1" and "Mod1". Acte, NomProd and
          ' IdContact become "". At least three fields are required.
          aTabSType(aTabSType.Length - 1) = tabInfo(0)
          aTabSFonc(aTabSFonc.Length - 1) = tabInfo(1)
          aTabSModel(aTabSModel.Length - 1) = tabInfo(2)
          If tabInfo.Length > 3 Then
            aTabSActe(aTabSActe.Length - 1) = tabInfo(3)
          Else
            aTabSActe(aTabSActe.Length - 1) = ""
          End If
          If tabInfo.Length > 4 Then
            aTabNomProd(aTabNomProd.Length - 1) = tabInfo(4)
          Else
            aTabNomProd(aTabNomProd.Length - 1) = ""
          End If
          If tabInfo.Length > 5 Then
            aTabIdContact(aTabNomProd.Length - 1) = tabInfo(5)
          Else
            aTabIdContact(aTabNomProd.Length - 1) = ""
          End If
          ' The command name is the text between the first "<" and the first ">", so "PRD1" in the
          ' example above.
          MonBuffer = MonBuffer.Substring(DebBuf + 1, FinCmd - DebBuf - 1)
        Else
          'si pas de balise -> pas de model
          aTabSModel(aTabSModel.Length - 1) = ""
        End If
        ' A line without ">" is stored whole as the production. Its type, function, acte, name and
        ' contact stay Nothing.
        aTabSProd(aTabSProd.Length - 1) = MonBuffer
      Loop
      MonRd.Close()
    Catch
    Finally
      If MonFlux IsNot Nothing Then MonFlux.Close()
    End Try

  End Sub

  Sub ChargeTabSProdClause(ByVal aFicProdName As String, ByRef aTabSProdClause() As String, ByRef aTabSProdIdx() As String)
    Dim MonFlux As FileStream = Nothing
    Dim MonRd As StreamReader
    Dim MonBuffer As String
    Dim DebBuf As Integer
    Dim MonSIdx As String
    Dim MonTabb() As String
    Dim I As Integer

    Try
      MonFlux = New FileStream(aFicProdName, FileMode.Open, FileAccess.Read)
      MonRd = New StreamReader(MonFlux)
      MonRd.BaseStream.Seek(0, SeekOrigin.Begin)
      Do While MonRd.Peek() > -1
        MonBuffer = MonRd.ReadLine()
        ' Recherche du premier .
        DebBuf = MonBuffer.IndexOf(".")
        If DebBuf < 0 Then Continue Do
        ' On extrait l'index de la production
        MonSIdx = MonBuffer.Substring(DebBuf + 1)
        ' En cours on extrait le nom de la clause. Le critère de départ est le premier .
        MonBuffer = MonBuffer.Substring(0, DebBuf)
        ' Si une clause peut appartenir à plusieurs chemins, un point-virgule est placé entre ceux-ci
        MonTabb = Authentic.Utile.StringEx.Split(MonBuffer, ";", StringSplitOptions.None)
        ' Each ";" path gets its own row with the same index. For "A:B:C;D.12" the rows are
        ' "/A/A/B/C" with "12", and "D" with "12".
        With MonTabb
          For I = 0 To .Length - 1
            MonBuffer = MonTabb(I)
            'Attention: MS a ajouté 1 à la taille du tableau avec arrays implémentation de Redim ReDim Preserve aTabSType(0 To 0)
            If aTabSProdClause Is Nothing Then
              ReDim Preserve aTabSProdClause(0)
              ReDim Preserve aTabSProdIdx(0)
            Else
              ReDim Preserve aTabSProdClause(aTabSProdClause.Length)
              ReDim Preserve aTabSProdIdx(aTabSProdIdx.Length)
            End If
            If MonBuffer.IndexOf(":") >= 0 Then
              MonBuffer = "/" & MonBuffer.Substring(0, 1) & "/" & MonBuffer.Replace(":", "/")
              DebBuf = MonBuffer.IndexOf(".")
            End If

            aTabSProdIdx(aTabSProdIdx.Length - 1) = MonSIdx
            aTabSProdClause(aTabSProdClause.Length - 1) = MonBuffer
          Next
        End With
      Loop
      MonRd.Close()
    Catch
    Finally
      If MonFlux IsNot Nothing Then MonFlux.Close()
    End Try

  End Sub


  Sub EdiForm_BeforePrint(ByVal Doc As Microsoft.Office.Interop.Word.Document, ByRef Cancel As Boolean)
    Dim RetVal As Integer
    Dim MonDialPath As Microsoft.Office.Interop.Word.Dialog
    MonDialPath = gMonWord.Dialogs(Microsoft.Office.Interop.Word.WdWordDialog.wdDialogFilePrint)
    With MonDialPath
      ' Display returns -1 when OK is chosen, which is the value True converts to as an Integer.
      RetVal = .Display
      ' Si Ok est cliqué on lance l'impression
      If RetVal = True Then
        MonDialPath.Execute()
      End If
    End With
  End Sub

  Sub DoLoopEdiForm()
    ' The flags are cleared so an event from an earlier wait cannot end this one.
    gWordEvt = 0
    gMonteFicEvt = 0
    gMonteFicMsg = 0
    Do
      ' Messages are pumped every 80 ms so that Word and file event handlers can run and set the
      ' flags.
      Do While gWordEvt = 0 And gMonteFicEvt = 0
        System.Windows.Forms.Application.DoEvents()
        System.Threading.Thread.Sleep(80)
      Loop
      If gWordEvt = 0 Then
        System.Windows.Forms.Application.DoEvents()
        System.Threading.Thread.Sleep(80)
      End If
      If gWordEvt = 2 Then
        gMonWord.Run("WordStopCancelPrint", gTabDoc(0).Name, System.Diagnostics.Process.GetCurrentProcess.Id)
        gMonWord.Run("WordStopCancelSave", gTabDoc(0).Name, System.Diagnostics.Process.GetCurrentProcess.Id)
        ' The macros are told the document name and this process id before closing. False discards
        ' unsaved changes.
        gTabDoc(0).Close(False)
      End If
    Loop While gWordEvt = 0
    gWordEvt = 0
  End Sub


  ''' <summary>
  ''' EDIFORM: fills in the form of the deed type aActeType for the client type aClientType, the
  ''' study's model "aActeType_aClientType.rtf" (SModel), whose fields ("{\*\ffname NAME}" or
  ''' "[NAME]") are named after the deed's variables and take their values from the engine; then
  ''' prints it through the print dialog and waits until the user closes it.
  ''' </summary>
  Sub EdiForm(ByVal aActeType As String, ByVal aClientType As String)
    WriteTrace("EdiForm " & aActeType & " " & aClientType)
    LitParam(gpxGlo, 1)
    InitGlo(1)
    InitRaoDataProvider()
    DtRepRecupFtp()
    VBCGetDtRep(gpxGlo)
    VBInitRtf()

    Dim lModele As String = aActeType & "_" & aClientType & ".rtf"
    Dim lProd As String = "FORM_" & aActeType & "_" & aClientType
    gRaoFileProvider.EtudeProvider.GetSmodel(lModele, True)

    ' The form's values, written as a product's (ChargeTabSProdVar): "<NAME>value</NAME>" a line.
    Dim lNoms As New List(Of String)
    For Each m As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(GetFic("C:\Pelvimex\Authentic\Fichiers\" & lModele), "\{\\\*\\ffname ([^}]+)\}|\[([^\[\]{}\\\s]+)\]")
      Dim lNom As String = (m.Groups(1).Value & m.Groups(2).Value).Trim()
      If Not lNoms.Contains(lNom) Then lNoms.Add(lNom)
    Next
    Dim lValeurs() As String = lNoms.Select(Function(n) GetVariable(If(n.Contains("."), n, n & ".1"))).ToArray()
    File.WriteAllText("C:\Pelvimex\Authentic\Fichiers\" & lProd,
                      String.Concat(lNoms.Select(Function(n, k) "<" & n & ">" & lValeurs(k) & "</" & n & ">" & vbCrLf)), System.Text.Encoding.UTF8)

    CreateApplicationWord()
    gNbDoc = 0
    CreateFormSProd(lProd, lModele, aActeType, 1, 1, 1)
    If gNbDoc = 0 Then Exit Sub
    gDocName = gTabDoc(0).Name
    gTabDoc(0).Activate()
    If lNoms.Count > 0 Then gMonWord.Run("SProdFillTheFields", gTabDoc(0), lNoms.Count, lNoms.ToArray(), lValeurs)
    ContentSaveSecure(gTabDoc(0))

    Dim lAnnuler As Boolean = False
    EdiForm_BeforePrint(gTabDoc(0), lAnnuler)
    DoLoopEdiForm()

    KillSecure("C:\Pelvimex\Authentic\Fichiers\" & lProd)
    KillSecure("C:\Pelvimex\Authentic\Fichiers\" & lProd & ".doc")
    KillSecure("C:\Pelvimex\Authentic\Fichiers\" & lModele)
    If gMonWord.Documents.Count = 0 Then CType(gMonWord, Microsoft.Office.Interop.Word._Application).Quit(Microsoft.Office.Interop.Word.WdSaveOptions.wdDoNotSaveChanges)
    VBGloCleanPoste()
    DeInitGlo()
  End Sub

End Module
