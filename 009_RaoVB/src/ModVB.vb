Imports System.IO
Imports Authentic.Outils.ModFile
Imports Authentic.Utile
Imports Authentic.Outils
Imports Authentic.Outils.ModC
Imports Authentic.Outils.ModDS
Imports Authentic.Rao
Imports Authentic.Outils.Windows.Forms
Imports System.Text
Imports System.Threading
Imports Authentic.Rao.Word
Imports Common.Logging
Imports Word = Microsoft.Office.Interop.Word

Module ModVB

	Private log As ILog = LogManager.GetLogger(GetType(ModVB))

	''' <summary>
	''' Holds the value returned by VBCDtChoixCtrlPartie, stored by DtChoixCtrlPartie.
	''' </summary>
	Public gFullImport As Integer
	''' <summary>
	''' List of "menu-index" keys copied from the native menu table by DtChoixCtrlPartie, e.g.
	''' "RAO-2"; it starts as an empty array so the Length tests in DtChoixSetPartieMonisUn and
	''' RemoveTabMenuIdxImport work before the first fill.
	''' </summary>
	Public gTabTagMenuIdxImport() As String = {}
	Public gFirst As Integer = 1
	''' <summary>
	''' Position in gTabInsertNomClause of the first entry of the menu being processed; ClausesInDoc
	''' sets it and VBRecupClauseRtf compares the following entry (gCurentMenu + 1) with the fields
	''' it finds in the document.
	''' </summary>
	Public gCurentMenu As Integer


	''' <summary>
	''' Each non-empty line of the acte's DtChoix file is a ';'-separated list of key=value fields:
	''' the values of field 0 and field 2 form "type-tag", and when that key is in
	''' gTabTagMenuIdxImport field 1 is replaced as a whole. Example: "a=RAO;b=3;c=2" with "RAO-2"
	''' in the list becomes "a=RAO;PN=-1;c=2"; fields after the third are kept as they are.
	''' </summary>
	Public Sub DtChoixSetPartieMonisUn()
		'Si la partie de menu importée correspond à une entrée du DtChoix, PN est forcé à -1
		Try
			Dim sTabDtChoix() As String
			Dim iLine As Integer
			Dim iType As String
			Dim lpFile As String
			Dim vTabLine() As String
			Dim TabLine() As String
			Dim sTagMenu As String
			Dim iIdxBD As Integer
			Dim iFound As Integer = 0
			If gTabTagMenuIdxImport.Length > 0 Then
				lpFile = ModFile.GetFic("C:\Pelvimex\Authentic\Fichiers\ROA_" & gNumActe & "_DtChoix.txt")
				' CRLF is folded to a single CR so the file can be split on one character; the
				' reverse replacement before SetFic restores CRLF line ends.
				lpFile = lpFile.Replace(vbNewLine, vbCr)
				sTabDtChoix = lpFile.Split(vbCr)
				For iLine = 0 To sTabDtChoix.Length - 1
					If sTabDtChoix(iLine) <> "" Then
						TabLine = sTabDtChoix(iLine).Split(";")
						vTabLine = TabLine(0).Split("=")
						iType = vTabLine(1)
						vTabLine = TabLine(2).Split("=")
						sTagMenu = vTabLine(1)
						iIdxBD = Array.IndexOf(gTabTagMenuIdxImport, iType & "-" & sTagMenu)
						If iIdxBD >= 0 Then
							iFound = 1
							TabLine(1) = "PN=-1"
							sTabDtChoix(iLine) = String.Join(";", TabLine)
						End If
					End If
				Next iLine
				' The file is rewritten only when at least one line matched, so an import that
				' touches no DtChoix entry leaves the file as it was.
				If iFound = 1 Then
					lpFile = String.Join(vbCr, sTabDtChoix)
					lpFile = lpFile.Replace(vbCr, vbNewLine)
					ModFile.SetFic("C:\Pelvimex\Authentic\Fichiers\ROA_" & gNumActe & "_DtChoix.txt", lpFile)
				End If
			End If
		Catch exFile As Exception
			' A line with fewer than three fields, or a field without '=', raises an index error
			' that abandons the whole rewrite; nothing is written in that case and only a trace
			' records it.
			WriteTrace("Echec DtChoixSetPartieMonisUn")
		End Try
	End Sub

	''' <summary>
	''' Removes only the first occurrence of "menu-index" by shifting the tail one slot left and
	''' dropping the last slot. Example: {"A-1","B-2","C-3"} minus "B-2": Array.Copy moves "C-3"
	''' into slot 1, then ReDim Preserve to length 2 leaves {"A-1","C-3"}.
	''' </summary>
	Public Sub RemoveTabMenuIdxImport(ByVal sNomMenu As String, ByVal NumIdx As Integer)
		Try
			If gTabTagMenuIdxImport.Length > 0 Then
				Dim iPos As Integer
				Dim iVale As String = sNomMenu & "-" & NumIdx
				iPos = Array.IndexOf(gTabTagMenuIdxImport, iVale)
				If iPos >= 0 Then
					Array.Copy(gTabTagMenuIdxImport, iPos + 1, gTabTagMenuIdxImport, iPos, (gTabTagMenuIdxImport.Length - iPos - 1))
					ReDim Preserve gTabTagMenuIdxImport(gTabTagMenuIdxImport.Length - 2)
				End If
			End If
		Catch exFile As Exception
			WriteTrace("Echec RemoveTabMenuIdxImport")
		End Try
	End Sub


	''' <summary>
	''' Asks the native side which menu parts are imported, then copies its two parallel native
	''' arrays into gTabTagMenuIdxImport: VbMenuRepTabMenu holds one ANSI string pointer per entry
	''' (stride IntPtr.Size) and VbMenuRepTabIdx one Int32 per entry (stride 4). Entry i becomes
	''' "&lt;string&gt;-&lt;int&gt;", e.g. "RAO" and 2 give "RAO-2".
	''' </summary>
	Public Sub DtChoixCtrlPartie()
		Dim i As Integer
		Dim piTag As IntPtr
		gFullImport = VBCDtChoixCtrlPartie(gpxGlo, gpxRao)
		' With VbMenuRepNb = 0 this ReDim gives an empty array and the loop body never runs; both
		' native arrays are still released below.
		ReDim gTabTagMenuIdxImport(gpxRao.VBCMenuRep.VbMenuRepNb - 1)
		For i = 0 To gpxRao.VBCMenuRep.VbMenuRepNb - 1
			piTag = System.Runtime.InteropServices.Marshal.ReadIntPtr(gpxRao.VBCMenuRep.VbMenuRepTabMenu, i * IntPtr.Size)
			gTabTagMenuIdxImport(i) = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(piTag) & "-" & System.Runtime.InteropServices.Marshal.ReadInt32(gpxRao.VBCMenuRep.VbMenuRepTabIdx, i * 4)
			' Each string is released right after it is copied, so the native side must have
			' allocated it with the COM task allocator and must not read it again.
			System.Runtime.InteropServices.Marshal.FreeCoTaskMem(piTag)
		Next i
		' The two arrays themselves are released last, after every element has been read.
		System.Runtime.InteropServices.Marshal.FreeCoTaskMem(gpxRao.VBCMenuRep.VbMenuRepTabIdx)
		System.Runtime.InteropServices.Marshal.FreeCoTaskMem(gpxRao.VBCMenuRep.VbMenuRepTabMenu)
	End Sub

	''' <summary>
	''' Fetches the acte's menu and Dt* files, then reloads them in a fixed order: the
	''' inserted-clause list first, then DtChoix, whose loaded state DtChoixCtrlPartie reads
	''' straight away, then the position check, DtIndexa, DtVar and, only when CtrlDtRep returns 1,
	''' DtRep.
	''' </summary>
	Public Sub RaoRecupFtp()
		ModGlo.MenuRecupFtp()
		ModGlo.DtChoixRecupFtp()
		ModGlo.DtFlagRecupFtp()
		ModGlo.DtIndexaRecupFtp()
		ModGlo.DtVarRecupFtp()
		ModGlo.DtRepRecupFtp()
		ModGlo.DtRepActeRecupFtp()
		Try
			' ImportInsertClause runs before the native loads so gTabInsertNomClause already holds
			' the names saved with the acte.
			ImportInsertClause()

			VBCGetDtChoix(gpxGlo, gpxRao)
			DtChoixCtrlPartie()
			' A failure of the position check is swallowed on its own so DtIndexa, DtVar and DtRep
			' are still loaded; any other failure in the outer block skips every later step and is
			' only traced.
			Try
				VBCDtChoixCtrlPosRep(gpxGlo, gpxRao)
			Catch exp As Exception
			End Try
			VBCGetDtIndexa(gpxGlo, gpxRao)
			VBCGetDtVar(gpxGlo, False)
			If ModVar.CtrlDtRep() = 1 Then
				VBCGetDtRep(gpxGlo)
			End If
		Catch exFile As Exception
			WriteTrace("Echec RaoRecupFTP")
		End Try
	End Sub

	''' <summary>
	'''   Raz visuelle du dossier modifié 
	''' </summary>
	''' <returns>   0  Ok    </returns>
	Public Function VBRazRao() As Integer
		' Blanks the acte: clause tracking is reset, the Word document is emptied and saved with
		' fixed margins, and the emptied state is exported again (DtChoix, DtIndexa, DtVar, flags
		' and both inserted-clause files). It never executes Return, so it yields the Integer
		' default 0.
		WriteTrace("  VBRazRao")
		ModNewRao.gNewRaoDejaFaite = 0
		gpxRao.VBCPartie.VbPartieSelectBon = 0
		SupprPartie(gpxRao)
		' unload menu courant pour forcer le rechargement
		gNbInsertClause = -1
		' ReDim (-1) yields a zero-length array, matching gNbInsertClause = -1, the
		' length-minus-one convention used across the module.
		ReDim gTabInsertNomClause(-1)
		' The memory arrays keep one empty slot while gNbMemClause = -1, so NewRtfClause's
		' gNbMemClause >= 0 test skips reuse until VBRecupClauseRtf memorises a clause.
		ReDim gTabMemNomClause(0)
		ReDim gTabMemValClause(0)
		gNbMemClause = -1
		gVarOriEffPresent = 0
		' Field codes and all formatting marks are shown while the whole story is selected,
		' deleted and backspaced over, and both view settings are switched back afterwards.
		gMonWord.ActiveWindow.View.ShowFieldCodes = True
		gMonWord.ActiveWindow.View.ShowAll = True
		gMonWord.Selection.WholeStory()
		gMonWord.Selection.Delete(Word.WdUnits.wdCharacter, 1)
		gMonWord.Selection.TypeBackspace()
		gMonWord.ActiveWindow.View.ShowFieldCodes = False
		gMonWord.ActiveWindow.View.ShowAll = False
		' Margins in centimetres converted to points; MoulRtf writes the same page margins into
		' every clause as twips.
		With gMonWord.ActiveDocument.PageSetup
			.TopMargin = gMonWord.CentimetersToPoints(2.5F)
			.BottomMargin = gMonWord.CentimetersToPoints(2.5F)
			.LeftMargin = gMonWord.CentimetersToPoints(5.5F)
			.RightMargin = gMonWord.CentimetersToPoints(1.0F)
		End With
		' A failed save is only traced; the exports below still run.
		Try
			gMonWord.ActiveDocument.Save()
		Catch exp As Exception
			WriteTrace("Echec gMonWord.ActiveDocument.Save() " & exp.Message)
		End Try

		' The exports follow the Word reset so the files describe the empty acte;
		' ExportInsertClause writes two empty files because the list was just cleared.
		VBCExportDtChoix(gpxGlo, gpxRao)
		VBCExportDtIndexa(gpxGlo, gpxRao)
		VBCExportDtVar(gpxGlo)
		RazFlagRao()
		gwNewRao.btnOngletModification.Deselectionner()
		gwNewRao.btnOngletModification.Selectionner(True)
		ModNewRao.ExportFlagRao()
		ExportInsertClause()

	End Function

	''' <summary>
	'''   derniere instruction ! tout fermer
	''' </summary>
	''' <returns>   0   </returns>
	Public Function VBDeInit() As Integer

		' Returns 0 after VBCloseWindows, which contains no statements.
		VBCloseWindows()
		Return 0
	End Function

	''' <summary>
	''' Deletes the acte-independent local work files; each numeric type is turned into a path by
	''' FileClean through ModFtp.VBGetNameLocal, and a missing file is simply skipped.
	''' </summary>
	Public Sub VBGloCleanPoste()
		DossierClean()
		VarActeClean()
		ConstanteClean()
		ClientClean()
		ImmeubleClean()
		ContactClean()
		FileClean(18) 'sotie tapez client
		FileClean(19) 'sotie tapez immeuble
		FileClean(20) 'sotie tapez interloc
	End Sub

	''' <summary>
	''' Deletes the per-acte work files in this order; DtFlag and DtRep use their own deletion
	''' rules, the others go through FileClean, and the acte document is kept when gMicen is True.
	''' </summary>
	Public Sub VBCleanPoste()

		DtChoixClean()
		DtFlagClean()
		DtIndexaClean()
		DtVarClean()
		DtRepClean()
		ClaClean()
		MenuClean()
		DtActeClean()
	End Sub

	''' <summary>
	''' The one-line *Clean subs below each bind one numeric file type to FileClean, which owns the
	''' lookup, the existence test and the error trace.
	''' </summary>
	Public Sub DossierClean()
		FileClean(12)
	End Sub

	Public Sub VarActeClean()
		FileClean(26)
	End Sub

	Public Sub ConstanteClean()
		FileClean(2)
	End Sub

	Public Sub ClientClean()
		FileClean(14)
	End Sub

	Public Sub ImmeubleClean()
		FileClean(15)
	End Sub

	Public Sub ContactClean()
		FileClean(16)
	End Sub

	Public Sub ArboClean()
		' Any failure of KillSecure is ignored without a trace.
		Try
			KillSecure(gArboFileName)
		Catch EX As Exception
		End Try
	End Sub

	Public Sub CalculFiscClean()
		' File.Delete does not throw for a missing file, so the Catch fires only on real failures
		' such as a locked file, and the second file is then not attempted.
		Try
			'calcul
			System.IO.File.Delete("C:\Pelvimex\Authentic\Fichiers\CALCUL")
			System.IO.File.Delete("C:\Pelvimex\Authentic\Fichiers\FISC")

		Catch E As Exception
			WriteTrace("CLEAN : Echec de suppression FiscClean :" & E.Message)
		End Try
	End Sub

	Public Sub FparamClean()
		Try
			System.IO.File.Delete("C:\Pelvimex\Authentic\Fichiers\Fparam.txt")

		Catch E As Exception
			WriteTrace("CLEAN : Echec de suppression Fparam :" & E.Message)
		End Try

	End Sub

	Public Sub DtFlagClean()
		' The name is built from gNumActe rather than resolved by VBGetNameLocal; errors are
		' ignored silently.
		Try
			System.IO.File.Delete("C:\Pelvimex\Authentic\Fichiers\ROA_" & gNumActe & "_DtFlag.txt")
		Catch E As Exception
		End Try
	End Sub


	Public Sub DtChoixClean()
		FileClean(21)
	End Sub

	Public Sub DtIndexaClean()
		FileClean(22)
	End Sub

	Public Sub DtVarClean()
		FileClean(23)
	End Sub

	Public Sub DtRepClean()
		' Files are deleted only while at least one process named RaoVB is running. The pattern
		' DtRep_*.txt does not match DtRepActe_ files, which are kept. There is no Try, so a
		' locked file raises to the caller.
		Dim tabProcess() As Process
		tabProcess = Process.GetProcessesByName("RaoVB")
		If tabProcess.Length >= 1 Then
			Dim files() As String = System.IO.Directory.GetFiles("C:\Pelvimex\Authentic\Fichiers", "DtRep_*.txt")
			For Each sFile As String In files
				File.Delete(sFile)
			Next
		End If

	End Sub

	Public Sub ClaClean()
		FileClean(27)

	End Sub

	Public Sub MenuClean()
		FileClean(28)
	End Sub

	Public Sub DtActeClean()
		If gMicen = False Then
			FileClean(25)
		End If
	End Sub

	''' <summary>
	''' Resolves the local path for a file type and deletes it through KillSecure when it exists; an
	''' empty name does nothing.
	''' </summary>
	Public Sub FileClean(ByVal aiTypeFile As Integer)
		Dim sFileName As String = Nothing
		' VBGetNameLocal sits outside the Try, so its own failures propagate to the caller; only
		' the deletion is guarded.
		Dim iRetVB As Integer = ModFtp.VBGetNameLocal(sFileName, gpxGlo, aiTypeFile)
		Try

			If sFileName <> "" Then
				If System.IO.File.Exists(sFileName) Then
					KillSecure(sFileName)
				End If
			End If
		Catch E As Exception
			WriteTrace("CLEAN : Echec de suppression FileClean (" & sFileName & ") :" & E.Message)
		End Try

	End Sub

	''' <summary>
	'''   ferme les windows ouverte par VB
	''' </summary>
	Public Sub VBCloseWindows()
	End Sub

	''' <summary>
	'''    insere toutes les clauses disponibles
	''' </summary>
	''' <returns>   0 OK  </returns>
	Public Function VBInsertAllClause() As Integer
		' Inserts every clause of the menu described by gpxRao.VBCClause, one NewRtfClause per
		' clause, or a bare marker field when the menu has no clause. Native strings are released
		' as soon as they are copied and the pointer table at the end. Returns 0; after an
		' exception the message is shown and logged and the Integer default 0 is returned as well.
		Try

			Dim i, j As Integer
			Dim NomMenu As String
			Dim iIndexe As Integer
			Dim pTabClause As IntPtr
			Dim NomClause As String
			Dim NomClauseAnnexe As String
			Dim iLastClause As Integer
			Dim iNumClause As Integer

			NomMenu = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(gpxRao.VBCClause.VbClauseNomMenu)
			System.Runtime.InteropServices.Marshal.FreeCoTaskMem(gpxRao.VBCClause.VbClauseNomMenu)
			iIndexe = gpxRao.VBCClause.vbClauseIndex
			' VbClauseNb - 1, so a menu with 0 clauses gives -1 and selects the marker branch
			' below.
			iLastClause = gpxRao.VBCClause.VbClauseNb - 1

			If iLastClause >= 0 Then
				j = 0
				For i = 0 To iLastClause
					' Outside the gRaoAglaeProvider mode, clauses after the first wait 100 ms and,
					' when direct pasting is in use (gBufferActif or gBufferFlag is 0), the
					' insertion point is recomputed after the last menu/index before each one; the
					' first clause uses the position already set by the caller.
					If gRaoAglaeProvider.Activated = False Then
						If i > 0 Then
							Thread.Sleep(100)
						End If
						If gBufferActif = 0 Or gBufferFlag = 0 Then
							If i > 0 Then ' on doit revoir la position avant chaque nouvelle clause
								ModNewRao.NewPosAfterClauseName(ModMain.gActe0Doc, ModNewRao.gNewLastMenuRao, ModNewRao.gNewLastIndexRao)
							End If
						End If
					End If
					' j is a byte offset into the native pointer table, one pointer (IntPtr.Size bytes) per clause.
					pTabClause = System.Runtime.InteropServices.Marshal.ReadIntPtr(gpxRao.VBCClause.VbClauseTab, j)
					NomClauseAnnexe = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(pTabClause)
					System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pTabClause)
					' Qualified name menu-index-clause: menu "RAO", index 2, clause path
					' "\S\SDP\SDP" give "RAO-2-\S\SDP\SDP", the text NewRtfClause writes into the
					' ADDIN field with its backslashes doubled.
					NomClause = NomMenu & "-" & iIndexe & "-" & NomClauseAnnexe
					j += IntPtr.Size


					WriteTrace("  Insertion Clause : " & NomClause & " apres le menu : " & ModNewRao.gNewLastMenuRao & "-" & ModNewRao.gNewLastIndexRao & "-")
					' A memorised copy is looked up by index and clause only; -1 means none and
					' makes NewRtfClause load the clause from the library.
					iNumClause = RechercheMenuTabMemNomClause(NomMenu, iIndexe, NomClauseAnnexe)
					NewRtfClause(iNumClause, NomMenu, iIndexe, NomClause, NomClauseAnnexe, "")
					'Interlocuteur caution
					ModNewRao.SetLastMenuIndex(NomMenu, iIndexe)
				Next i
			Else
				' A menu without clauses still gets a "menu-index-." marker so later searches for
				' its ADDIN field find it.
				WriteTrace("  Insertion Balise : " & NomMenu & "-" & iIndexe & "-." & " apres le menu : " & ModNewRao.gNewLastMenuRao & "-" & ModNewRao.gNewLastIndexRao & "-")
				VBInsertBalise(NomMenu, iIndexe)
				'Interlocuteur CAUTION
				ModNewRao.SetLastMenuIndex(NomMenu, iIndexe)
			End If


			' Released on the success path, after every element pointer was read and released in
			' the loop.
			System.Runtime.InteropServices.Marshal.FreeCoTaskMem(gpxRao.VBCClause.VbClauseTab)
			' Emptying the undo stack after the batch means Word's Undo cannot step back through
			' the individual clipboard pastes.
			gActe0Doc.UndoClear()
			Return 0

		Catch eRAO As Exception
			MsgBoxTrace(eRAO.Message, MsgBoxStyle.OkOnly, "Authen.Tic")
			log.Error(eRAO)
		End Try
	End Function

	'Caution
	Public Sub NewInsertClause(ByVal aNomMenu As String, ByVal aiIndexe As Integer, ByVal aNomClause As String)

		' Appends one name and keeps gNbInsertClause equal to length - 1. A "." clause is stored
		' qualified as "menu-index-."; any other name is stored exactly as passed, so the caller
		' must pass the already qualified name.
		gNbInsertClause += 1
		ReDim Preserve gTabInsertNomClause(gTabInsertNomClause.Length)
		If aNomClause = "." Then
			gTabInsertNomClause(gTabInsertNomClause.Length - 1) = aNomMenu & "-" & aiIndexe & "-" & aNomClause
		Else
			gTabInsertNomClause(gTabInsertNomClause.Length - 1) = aNomClause
		End If
	End Sub

	''' <summary>  aNomMenuClause (nom qualifie du menu clause exec. ex : RAO-2-ConfClause-1 ) </summary>
	Public Sub RemoveInsertClauseFromMenuClause(aNomMenuClause As String)
		' Truncates gTabInsertNomClause at the first entry starting with the given qualified name:
		' earlier entries are kept, that slot becomes "" and gNbInsertClause its position minus
		' one. Example: {"A-1-x","B-2-y","C-3-z"} with "B-2-y" gives {"A-1-x",""} and
		' gNbInsertClause = 0. An empty name leaves the list as is.
		Dim i As Integer
		Dim NomMenu As String
		Dim sLastIndex As Integer
		Dim sDebMenu As String

		If aNomMenuClause <> "" Then
			sLastIndex = aNomMenuClause.LastIndexOf("-") + 1
			sDebMenu = aNomMenuClause.Substring(0, sLastIndex)
			i = 0
			While i < gTabInsertNomClause.Length
				NomMenu = gTabInsertNomClause(i)
				' InStr is 1-based, so = 1 means the entry begins with the name; a match further
				' inside an entry is ignored.
				If InStr(NomMenu, aNomMenuClause) = 1 Then
					gNbInsertClause = i - 1
					ReDim Preserve gTabInsertNomClause(i)
					gTabInsertNomClause(i) = ""
					Exit While
				End If
				i += 1
			End While
		End If
	End Sub


	''' <summary>
	''' Same truncation keyed on the prefix "menu-index-", so every clause of that menu and
	''' everything recorded after it is dropped; the blank last slot is skipped by
	''' ExportInsertClause.
	''' </summary>
	Public Sub RemoveInsertClauseFromMenu(aNomMenu As String, ByVal aiIndexe As Integer)
		Dim i As Integer
		Dim NomMenu As String

		' i starts at the Integer default 0.
		While i < gTabInsertNomClause.Length
			NomMenu = gTabInsertNomClause(i)
			If InStr(NomMenu, aNomMenu & "-" & aiIndexe & "-") = 1 Then
				gNbInsertClause = i - 1
				ReDim Preserve gTabInsertNomClause(i)

				gTabInsertNomClause(i) = ""
				Exit While
			End If
			i += 1
		End While
	End Sub

	''' <summary>
	'''    supprime une clause 
	''' </summary>
	Public Sub RemoveInsertClause(ByVal aNomMenu As String, ByVal aiIndexe As Integer)
		' Removes only the first entry containing "menu-index-" anywhere (InStr > 0, not only at
		' the start), shifting later entries one slot left and shrinking the array by one; unlike
		' the two truncating subs, later entries are kept.
		Dim i As Integer
		Dim j As Integer
		Dim NomMenu As String


		For i = 0 To gTabInsertNomClause.Length - 1
			NomMenu = gTabInsertNomClause(i)
			If InStr(NomMenu, aNomMenu & "-" & aiIndexe & "-") > 0 Then
				For j = i To gTabInsertNomClause.Length - 2
					gTabInsertNomClause(j) = gTabInsertNomClause(j + 1)
				Next j
				gNbInsertClause -= 1
				ReDim Preserve gTabInsertNomClause(gTabInsertNomClause.Length - 2)
				Exit For
			End If
		Next i

	End Sub


	''' <summary>
	''' Writes the inserted-clause list to two local files, both truncated even when the list is
	''' empty. Type 28 receives every non-empty entry on its own line and is what ImportInsertClause
	''' reads back. Type 27 receives bracketed groups, one per run of consecutive entries sharing
	''' the same "menu-index-" prefix, each clause written as its display name plus a three-digit
	''' index; "." markers appear in type 28 only.
	''' </summary>
	Public Sub ExportInsertClause()
		Dim FileClaud As Stream
		Dim ReadFileClaud As StreamWriter
		Dim FileClauMenu As Stream
		Dim ReadFileClauMenu As StreamWriter

		Dim ilastclause As Integer

		Dim sNomMenu As String
		Dim NomClauseAnnexe As String
		Dim i, a As Integer
		Dim sNomFic As String = Nothing
		Dim sDebMenu As String

		Dim MenuClauTmp As String
		Dim sNumClause As String

		ModFtp.VBGetNameLocal(sNomFic, gpxGlo, 27)
		FileClaud = File.Open(sNomFic, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
		ReadFileClaud = New StreamWriter(FileClaud)

		ModFtp.VBGetNameLocal(sNomFic, gpxGlo, 28)
		FileClauMenu = File.Open(sNomFic, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
		ReadFileClauMenu = New StreamWriter(FileClauMenu)

		If gTabInsertNomClause.Length > 0 Then
			' i is the 1-based position of the last '-', so Substring(0, i) keeps the prefix with
			' that dash: "RAO-2-\S\ABC\DEF" gives i = 6 and "RAO-2-". Seeding sDebMenu from entry
			' 0 keeps the first group from flushing an empty one.
			i = InStrRev(gTabInsertNomClause(0), "-")
			sDebMenu = gTabInsertNomClause(0).Substring(0, i)
			MenuClauTmp = ""
			For ilastclause = 0 To gTabInsertNomClause.Length - 1

				If gTabInsertNomClause(ilastclause) <> "" Then
					ReadFileClauMenu.WriteLine(gTabInsertNomClause(ilastclause))
					i = InStrRev(gTabInsertNomClause(ilastclause), "-")
					' a is the 1-based position of the first '-'. For "RAO-2-\S\ABC\DEF", a = 4
					' and i = 6, so Substring(i) is the path "\S\ABC\DEF" and Substring(a, i - (a
					' + 1)) the index "2".
					a = InStr(gTabInsertNomClause(ilastclause), "-")
					sNomMenu = gTabInsertNomClause(ilastclause).Substring(1, i - 1)
					NomClauseAnnexe = gTabInsertNomClause(ilastclause).Substring(i)
					If NomClauseAnnexe <> "." Then
						' A different prefix closes the open group with ']' and starts a new one,
						' so clauses of one menu share a group only when they are adjacent in the
						' list.
						If InStr(gTabInsertNomClause(ilastclause), sDebMenu) <> 1 Then
							If MenuClauTmp <> "" Then
								MenuClauTmp &= "]"
								ReadFileClaud.WriteLine(MenuClauTmp)
							End If
							MenuClauTmp = ""
							sDebMenu = gTabInsertNomClause(ilastclause).Substring(0, i)
						End If

						' Drops the leading three characters and turns the remaining separators
						' into ':', e.g. "\S\ABC\DEF" becomes "ABC:DEF".
						NomClauseAnnexe = NomClauseAnnexe.Substring(3)
						NomClauseAnnexe = NomClauseAnnexe.Replace("\", ":")


						sNumClause = gTabInsertNomClause(ilastclause).Substring(a, (i - (a + 1)))
						' Index 2 becomes ".002" and index 0 is written as ".001". Example group:
						' "[ABC:DEF.002;GHI:JKL.002]".
						sNumClause = "." & Format(Val(sNumClause), "000")
						If sNumClause = ".000" Then
							sNumClause = ".001"
						End If
						If MenuClauTmp = "" Then
							MenuClauTmp = "[" & NomClauseAnnexe & sNumClause
							' The SDP clause with suffix .001 always forms a one-item group
							' "[SDP:SDP.001]" written at once; a following clause of the same menu
							' then opens a new group.
							If MenuClauTmp = "[SDP:SDP.001" Then
								MenuClauTmp = MenuClauTmp & "]"
								ReadFileClaud.WriteLine(MenuClauTmp)
								MenuClauTmp = ""
							End If
						Else
							MenuClauTmp = MenuClauTmp & ";" & NomClauseAnnexe & sNumClause
						End If
					End If
				End If
			Next
			If MenuClauTmp <> "" Then
				MenuClauTmp = MenuClauTmp & "]"
				ReadFileClaud.WriteLine(MenuClauTmp)
			End If
		End If
		' There is no Try: an IO error opening either file propagates to the caller.
		ReadFileClauMenu.Close()
		ReadFileClaud.Close()
	End Sub

	''' <summary>
	''' Merges the lines of the type-28 file into gTabInsertNomClause, skipping names already
	''' present, and sets gWarmIntDebFin to 1 when a "\FIN_" line has a matching earlier "\DEB_"
	''' line. Example: after "RAO-1-\I\X\DEB_Y", the line "RAO-1-\I\X\FIN_Y" gives "\FIN_Y",
	''' rewritten "DEB_Y", found in the first line. Only DEB lines read before the FIN line count.
	''' </summary>
	Public Sub ImportInsertClause()
		Dim NomClause As String
		Dim nomFventPabs As String = Nothing
		Dim TabDebClause() As String = {}


		Dim Stream As Stream
		Dim StreamText As StreamReader
		Dim i As Integer

		' A missing or unreadable file lands in the empty Catch; the list keeps whatever was
		' appended before the failure and no trace is written.
		ModFtp.VBGetNameLocal(nomFventPabs, gpxGlo, 28)
		Try
			Stream = File.Open(nomFventPabs, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
			StreamText = New StreamReader(Stream, System.Text.Encoding.ASCII)
			StreamText.BaseStream.Seek(0, SeekOrigin.Begin)
			While StreamText.Peek > -1
				NomClause = StreamText.ReadLine()

				' Exact-match deduplication means loading twice does not double the list;
				' gNbInsertClause advances only when a line is added.
				If Array.IndexOf(gTabInsertNomClause, NomClause) < 0 Then
					gNbInsertClause += 1
					ReDim Preserve gTabInsertNomClause(gTabInsertNomClause.Length)
					gTabInsertNomClause(gTabInsertNomClause.Length - 1) = NomClause
				End If
				'Liste des DEB de menu vide
				If NomClause.IndexOf("\DEB_") >= 0 Then
					ReDim Preserve TabDebClause(TabDebClause.Length)
					TabDebClause(TabDebClause.Length - 1) = NomClause
				End If
				If NomClause.IndexOf("\FIN_") >= 0 Then
					Dim toReplace As String = NomClause.Substring(NomClause.IndexOf("\FIN_"))
					toReplace = toReplace.Replace("\FIN_", "DEB_")
					For i = 0 To TabDebClause.Length - 1
						If TabDebClause(i).IndexOf(toReplace) >= 0 Then
							gWarmIntDebFin = 1
							Exit For
						End If
					Next i
				End If

			End While
			StreamText.Close()

		Catch

		End Try

	End Sub

	''' <summary>
	'''    Renvoie le Rtf de la clause.
	''' </summary>
	''' <param name="aFileName">   nom de la clause   </param>
	''' <param name="aTypeClause">  0 = PasSur, 1 = PerOui, 2 = PerSur   </param>
	''' <param name="aDoNotAsk">   Indique si le choix de la personnalisation doit être demandé.   </param>
	''' <param name="aNomMenu"></param>
	''' <param name="aiIndexe"></param>
	''' <param name="aIdxLot">   </param>
	''' <returns>  le Rtf de la clause   </returns>
	Public Function GetRtfClause(ByVal aFileName As String, ByRef aTypeClause As Integer, ByVal aDoNotAsk As Integer, Optional ByVal aNomMenu As String = "", Optional ByVal aiIndexe As Integer = 0, Optional ByVal aIdxLot As String = "", Optional ByRef aClauseInRtf As Boolean = True, Optional aAlone As Boolean = False) As String
		' Returns the clause content, choosing the variant (standard, perso _o, perso _s) and the
		' source. With gRaoAglaeProvider active the .frt content is pushed into a ClassAglaeBuffer
		' and aClauseInRtf is set False, telling the caller the result is not RTF to paste: with
		' aAlone the buffer's text is returned, otherwise "" and the shared gAglaeBuffer holds the
		' content until AglaeBufferToDoc. A result still flagged as RTF goes through MoulRtf
		' before return.
		Dim sRtfFluxClause, sVersionHisto As String
		Dim buffer As Boolean

		sRtfFluxClause = ""

		' Paths are compared with '/', so "\S\ABC\DEF" becomes "/S/ABC/DEF" for all lookups and
		' file names below.
		aFileName = aFileName.Replace("\", "/")
		If aFileName.IndexOf("/INT_") >= 0 Then
			sRtfFluxClause = GetIntClause(aFileName)
		Else
			' With aDoNotAsk = 0 the incoming aTypeClause is ignored and derived from
			' gTabClausePerso/gTabTypePerso: type 1 switches silently to _s (aTypeClause 2), type
			' 2 asks the user and switches to _o (aTypeClause 1) only on Yes, any other case stays
			' standard (0). With aDoNotAsk <> 0 the caller's aTypeClause picks the suffix
			' directly.
			If aDoNotAsk = 0 Then
				'Selectionne et lance la bonne form de personnalisation
				aTypeClause = 0
				If gTabClausePerso IsNot Nothing Then

					Dim i As Integer = Array.IndexOf(gTabClausePerso, aFileName)
					If i >= 0 Then
						Select Case gTabTypePerso(i)
							Case 1
								aTypeClause = 2
								aFileName = gTabClausePerso(i) & "_s"

							Case 2
								Dim frm As New MsgClause
								frm.ClauseName = gTabClausePerso(i)
								' The display name drops the first three characters and shows '/'
								' as ':', e.g. "/S/ABC/DEF" reads "ABC:DEF".
								frm.TextMsg = "La Clause """ & aFileName.Substring(3).Replace("/", ":") & """ a été personnalisée." & vbNewLine & "Voulez-vous utiliser cette personnalisation ?"
								If frm.ShowDialog = System.Windows.Forms.DialogResult.Yes Then
									aTypeClause = 1
									aFileName = gTabClausePerso(i) & "_o"
								End If
								frm.Dispose()
						End Select
					End If
				End If
			Else
				If aTypeClause = 2 Then
					aFileName &= "_s"
				End If
				If aTypeClause = 1 Then
					aFileName &= "_o"
				End If
			End If
			Try
				If aTypeClause = 0 Then '--si clause standard--
					' Without the provider, or with it inactive, the standard .rtf of library
					' version gVersionBibleHisto is read with the provider's default encoding.
					If gRaoAglaeProvider Is Nothing OrElse gRaoAglaeProvider.Activated = False Then
						sRtfFluxClause = gRaoFileProvider.EtudeProvider.LoadClauseContent(aFileName & ".rtf", gVersionBibleHisto, Nothing)
					Else
						Dim dirHistoBibl As System.IO.DirectoryInfo = Nothing
						' Only under the developer debug flag is the clause read from a local
						' historised library; gHistoBible is created once, at its highest version,
						' and reused by later calls.
						If Authentic.Utile.Design.Developpeur.swalle.IsDebugging = True Then
							dirHistoBibl = New System.IO.DirectoryInfo("C:\Src\authentic3\ref\Referentiel\Juridique\Historique\")
							Debug.Assert(dirHistoBibl.Exists)
						End If

						If dirHistoBibl Is Nothing Then
							sRtfFluxClause = gRaoFileProvider.EtudeProvider.LoadClauseContent(aFileName & ".frt", gVersionBibleHisto, System.Text.Encoding.UTF8)
						Else
							If gHistoBible Is Nothing Then
								gHistoBible = New Authentic.Rao.Data.Bible.RepertoireBibleHistorisee(dirHistoBibl, Authentic.Rao.IO.Text.RichText.DalvanexRichText.DefaultFileExtension)
								Authentic.Utile.Design.Developpeur.swalle.ToDo("mettre la version du document", False)
								gHistoBible.CurrentVersion = gHistoBible.MaxVersion
							End If
							Dim clausesHistorisee As Authentic.Rao.Bible.Clause = gHistoBible.Bible.GetOrAddClauseQualifiee(aFileName.Substring(3).Replace("/", ":"))
							Dim clauseHistoFile As Authentic.Utile.IO.AutoRefreshFileInfo = gHistoBible.LoadClause(clausesHistorisee)
							If clauseHistoFile?.Exists = True Then
								sRtfFluxClause = Authentic.Utile.FileEx.GetTextContent(clauseHistoFile)
							End If
						End If

						If sRtfFluxClause <> "" Then
							' The text is re-encoded as UTF-8 bytes because AddToBuffer reads from
							' a stream.
							Dim strBiffer() As Byte = System.Text.Encoding.UTF8.GetBytes(sRtfFluxClause)
							Dim ms As New MemoryStream(strBiffer)
							Try
								' aAlone gives this call a private buffer rendered into a
								' StringBuilder; otherwise clauses accumulate in the module-wide
								' gAglaeBuffer, created on first use.
								If aAlone Then
									Dim sCurentBuildr As New StringBuilder()
									Dim toto = New ClassAglaeBuffer(sCurentBuildr)
									toto.AddToBuffer(ms, aFileName, aNomMenu, aiIndexe, 1, 0, buffer, aIdxLot)
									toto.AglaeBufferToTextWriter()
									sRtfFluxClause = sCurentBuildr.ToString()
									aClauseInRtf = False
								Else
									If gAglaeBuffer Is Nothing Then
										gAglaeBuffer = New ClassAglaeBuffer()
									End If
									gAglaeBuffer.AddToBuffer(ms, aFileName, aNomMenu, aiIndexe, 1, 0, buffer, aIdxLot)
									sRtfFluxClause = ""
									aClauseInRtf = False
								End If
							Catch ex As Exception
								log.Error(ex)
								' Only an exception carrying exactly this message falls back to
								' the .rtf file and restores aClauseInRtf = True; other exceptions
								' are logged and leave both variables as they stood when it was
								' thrown.
								If ex.Message = "Pb frt. Utilisation de la clause en Rtf." Then
									sRtfFluxClause = gRaoFileProvider.EtudeProvider.LoadClauseContent(aFileName & ".rtf", gVersionBibleHisto, Nothing)
									aClauseInRtf = True
								End If
							End Try
						Else
							' An empty .frt also falls back to the .rtf file, with aClauseInRtf
							' left unchanged.
							sRtfFluxClause = gRaoFileProvider.EtudeProvider.LoadClauseContent(aFileName & ".rtf", gVersionBibleHisto, Nothing)
						End If
					End If
				Else '--si perso--

					' Perso variants always come from the perso store as .rtf, whatever the
					' provider.
					sRtfFluxClause = gRaoFileProvider.EtudeProvider.LoadClausePersoContent(aFileName & ".rtf")

				End If
			Catch
				' Any load failure returns "" after a modal message naming the file and library
				' version; callers treat "" as nothing to paste.
				sRtfFluxClause = ""
				Dim rfrm As MsgRao = New MsgRao

				rfrm.TextMsg = "Clause non trouvée :" & sVersionHisto & aFileName & ".rtf" & vbNewLine & _
										"Version bible :""" & gVersionBibleHisto & """"
				rfrm.AsBtAnnul = 0
				rfrm.AsBtNon = 0
				rfrm.ShowDialog()
				rfrm.Dispose()


			End Try
		End If
		' MoulRtf returns "" unchanged, so a failed load stays empty.
		If aClauseInRtf Then
			sRtfFluxClause = MoulRtf(sRtfFluxClause)
		End If
		Return sRtfFluxClause
	End Function

	''' <summary>
	'''   Insertion d'une clause dans le rtf.
	''' </summary>
	''' <param name="aPosClause">   </param>
	''' <param name="aNomMenu">   </param>
	''' <param name="aiIndexe">   </param>
	''' <param name="aNomClause">   </param>
	''' <param name="aFileName">   </param>
	''' <param name="aIdxLot">   </param>
	Public Sub NewRtfClause(ByVal aPosClause As Integer, ByVal aNomMenu As String, ByVal aiIndexe As Integer, ByVal aNomClause As String, ByVal aFileName As String, Optional ByVal aIdxLot As String = "")
		' Builds and inserts one clause. After registering it with InsertMenuInTab, it either
		' pastes a memorised copy (aPosClause >= 0) and returns, or loads the clause, adds its
		' ADDIN field and variable values, and inserts it by clipboard paste or InsererBuffer.
		' When ReplaceVarRtf set gCalculFiscIn, a Word macro runs at the saved selection
		' afterwards; the SDP clause also resets page numbering in the header.
		Dim BlocRtf As String = Nothing
		Dim iTypeClause As Integer
		Dim iRetVB As Integer
		Dim vFlatcurrentClause As Boolean
		Dim oRang As Word.Range = Nothing


		InsertMenuInTab(aNomMenu, aiIndexe, aFileName, ModNewRao.gNewLastMenuRao, ModNewRao.gNewLastIndexRao)
		' ajout pour tabulation
		If aFileName.Replace("\", "/").IndexOf("/V/VIDTAB/") >= 0 Then
			' With config TabCiv = "1", clauses under /V/VIDTAB/ are loaded from VIDTBAT instead,
			' e.g. "\V\VIDTAB\X" becomes "\V\VIDTBAT\X".
			If ModConfig.GetAuthenticConfig("TabCiv") = "1" Then
				aFileName = aFileName.Replace("VIDTAB", "VIDTBAT")
			End If
		End If
		' A menu name containing ZZTAB sets gRaoPasteTab for the paste routines.
		If aNomMenu.IndexOf("ZZTAB") >= 0 Then
			gRaoPasteTab = True
		End If

		If gNbMemClause >= 0 Then
			'si aPosClause > -1, on récupère dans le tableau de backup des clauses supprimées
			If aPosClause >= 0 Then
				WriteTrace("Récupération depuis gTabMemValClause : " & aNomMenu)
				Dim strClause As String = gTabMemValClause(aPosClause)
				' RechercheMenuTabMemNomClause matches on index and clause only, so the saved copy
				' may carry another menu name; the text after "ADDIN " up to the next '-' is
				' swapped for the new one. Example: "ADDIN OLD-2-\\S..." becomes "ADDIN
				' RAO-2-\\S..." when aNomClause starts with "RAO-"; the index stays as saved.
				If gTabMemNomClause(aPosClause) <> aNomClause Then
					Dim menuClause As String = aNomClause.Substring(0, aNomClause.IndexOf("-"))
					Dim indexadd As Integer = strClause.IndexOf("ADDIN")
					Dim Idxdeb As Integer = indexadd + 6
					Dim idxfin As Integer = strClause.IndexOf("-", Idxdeb)
					strClause = strClause.Remove(Idxdeb, idxfin - Idxdeb)
					strClause = strClause.Insert(Idxdeb, menuClause)
				End If
				' GetMd5ClauseSuppr receives the exact block that is inserted, and any pending
				' gAglaeBuffer content is flushed to the document before the direct paste.
				GetMd5ClauseSuppr(aFileName, strClause, aNomMenu, aiIndexe)

				gAglaeBuffer?.AglaeBufferToDoc(True, True, True)

				' The SDP clause closes the buffer with BufferToDoc, is pasted directly and
				' reopens it with OuvrirBuffer(0); other clauses are pasted only when buffering is
				' off (gBufferActif or gBufferFlag is 0) and otherwise appended through
				' InsererBuffer.
				If aFileName = "\S\SDP\SDP" Then
					Authentic.Utile.Design.Developpeur.swalle.ToDo("Rajouter une focntion pour ajouter une section dans le richtexttortfconverter", False)
					BufferToDoc()

					PutToClipRtf(gActe0Doc.Name, gActe0Win, strClause, aFileName, 0)

					OuvrirBuffer(0)
				Else
					If gBufferActif = 0 Or gBufferFlag = 0 Then
						PutToClipRtf(gActe0Doc.Name, gActe0Win, strClause, aFileName, 0)
						Authentic.Utile.Design.Developpeur.ppancrace.ToDo("manque le bookmark Sel pour faire fonctionner NewPutToClipRtf", False)
					Else
						InsererBuffer(strClause, aFileName, aNomMenu, aiIndexe)
					End If
				End If
				' Blanking the slot lets VBRecupClauseRtf reuse it, since it looks for "" first,
				' and keeps the copy from being pasted twice; ExportClauseNoUsed skips blank
				' names.
				gTabMemValClause(aPosClause) = ""
				gTabMemNomClause(aPosClause) = ""
				Exit Sub
			End If
		End If


		' vFlatcurrentClause is passed ByRef to GetRtfClause and comes back False when the content
		' went into gAglaeBuffer; nothing is pasted here in that case except the SDP handling
		' below.
		vFlatcurrentClause = True
		' With a lot index the clause path is cut just after '@', e.g. "\B\LOT@X" becomes
		' "\B\LOT@", and ReplaceVarRtf later turns each "_@" into "_" plus the lot.
		If aIdxLot <> "" Then
			BlocRtf = GetRtfClause(aFileName.Substring(0, aFileName.IndexOf("@") + 1), iTypeClause, 0, aNomMenu, aiIndexe, aIdxLot, vFlatcurrentClause, False)
		Else
			' Other '@' paths have no content of their own: directly they become the header
			' template with a hidden [CLAUSE] marker so ReplaceVarRtf can still add the ADDIN
			' field; with the provider active only a marker is queued in gAglaeBuffer and BlocRtf
			' stays Nothing.
			If aFileName.IndexOf("@") >= 0 Then
				'En mode AGLAE, le champ est ajouté directement dans le buffer aglae,
				'qui sera traité à la clôture de la clause
				If gRaoAglaeProvider.Activated = False Then
					BlocRtf = gStrDebClause & "{\v\insrsid1780432 [CLAUSE]}}"
				Else
					gAglaeBuffer.AddToBuffer(aNomMenu, aiIndexe)
				End If
			Else
				BlocRtf = GetRtfClause(aFileName, iTypeClause, 0, aNomMenu, aiIndexe, "", vFlatcurrentClause, False)
			End If
		End If
		' INT_ clauses skip ReplaceVarRtf and get their ADDIN field spliced in: before the first
		' "{\" after \paperw, or after the language control words when \paperw is absent, or
		' before the final brace when the block ends with those words. Example: menu "RAO", index
		' 2, path "\I\INT_A" give fldinst "ADDIN RAO-2-\\I\\INT_A \\* MERGEFORMAT" followed by the
		' hidden label "{INT_A}".
		If aFileName.Replace("\", "/").IndexOf("/INT_") >= 0 Then
			iRetVB = BlocRtf.IndexOf("\paperw")
			If iRetVB < 0 Then
				iRetVB = BlocRtf.IndexOf("\langnp1036\langfenp1036 ")
			End If
			If iRetVB > 0 Then
				iRetVB = BlocRtf.IndexOf("{\", iRetVB)
				BlocRtf = BlocRtf.Insert(iRetVB, "{\field{\*\fldinst {\v\insrsid8653747  ADDIN " & aNomMenu & "-" & aiIndexe & "-" & aFileName.Replace("\", "\\") & " \\* MERGEFORMAT }}{\fldrslt }}{\v\cf6\insrsid1780432 \{" & aFileName.Substring(3).Replace("\", ":") & "\}}")
			Else
				If BlocRtf.EndsWith("\langnp1036\langfenp1036}") = True Then
					BlocRtf = BlocRtf.Insert(BlocRtf.Length - 1, "{\field{\*\fldinst {\v\insrsid8653747  ADDIN " & aNomMenu & "-" & aiIndexe & "-" & aFileName.Replace("\", "\\") & " \\* MERGEFORMAT }}{\fldrslt }}{\v\cf6\insrsid1780432 \{" & aFileName.Substring(3).Replace("\", ":") & "\}}")
				End If
			End If
		Else
			' Other clauses delivered as RTF get variables and the ADDIN field from ReplaceVarRtf,
			' then styles; table clauses (VIDTAB/VIDTBAT) have justified paragraphs turned
			' left-aligned.
			If vFlatcurrentClause Then
				BlocRtf = ReplaceVarRtf(BlocRtf, aFileName, aNomMenu, aiIndexe, 1, 0, iTypeClause, False, False, aIdxLot)
				If BlocRtf <> "" Then
					BlocRtf = ModStyle.InsertRtfStyle(BlocRtf)
					' Changement de mise en forme des tableaux
					If aFileName.Contains("VIDTAB") Or aFileName.Contains("VIDTBAT") Then
						BlocRtf = BlocRtf.Replace("\qj", "\ql")
					End If
				End If
			End If
		End If
		' The selection range is captured before the paste moves it and reselected at the end, so
		' the macro starts from the insertion point.
		If gCalculFiscIn = 1 Then
			oRang = gActe0Doc.ActiveWindow.Selection.Range
		End If

		GetMd5ClauseSuppr(aFileName, BlocRtf, aNomMenu, aiIndexe)

		' Content already handed to gAglaeBuffer is not pasted here; the SDP clause in that state
		' adds a new section and flushes the buffer.
		If vFlatcurrentClause = False Then
			If aFileName = "\S\SDP\SDP" Then
				Authentic.Utile.Design.Developpeur.toutlemonde.Disapproved("Ce cas ne devrait pas se produire en AGLAE!", Nothing)
				gAglaeBuffer.AddNewSection()
				gAglaeBuffer?.AglaeBufferToDoc(True, False, True)
			End If
		Else
			gAglaeBuffer?.AglaeBufferToDoc(True, True, True)

			If aFileName = "\S\SDP\SDP" Then
				BufferToDoc()

				PutToClipRtf(gActe0Doc.Name, gActe0Win, BlocRtf, aFileName, 0)

				OuvrirBuffer(0)
			Else

				' An empty block (load failure or nothing produced) inserts nothing.
				If BlocRtf <> "" Then
					If gBufferActif = 0 Or gBufferFlag = 0 Then
						PutToClipRtf(gActe0Doc.Name, gActe0Win, BlocRtf, aFileName, 0)
					Else
						InsererBuffer(BlocRtf, aFileName, aNomMenu, aiIndexe)
					End If
				End If
			End If
		End If

		' After an SDP clause (path ending in /SDP) a split pane is closed, normal or outline view
		' is switched to print layout, the current page header is opened and page numbers are set
		' to the dashed style restarting at 1 in each section; screen updating is off during the
		' switch.
		If aFileName.Replace("\", "/").EndsWith("/SDP") Then
			gMonWord.Application.ScreenUpdating = False
			If gActe0Doc.ActiveWindow.View.SplitSpecial <> Word.WdSpecialPane.wdPaneNone Then
				gActe0Doc.ActiveWindow.Panes(2).Close()
			End If
			If gActe0Doc.ActiveWindow.ActivePane.View.Type = Word.WdViewType.wdNormalView Or gActe0Doc.ActiveWindow.ActivePane.View.Type = Word.WdViewType.wdOutlineView Then
				gActe0Doc.ActiveWindow.ActivePane.View.Type = Word.WdViewType.wdPrintView
			End If
			gActe0Doc.ActiveWindow.ActivePane.View.SeekView = Word.WdSeekView.wdSeekCurrentPageHeader
			With gMonWord.Selection.HeaderFooter.PageNumbers
				.NumberStyle = Word.WdPageNumberStyle.wdPageNumberStyleNumberInDash
				.HeadingLevelForChapter = 0
				.IncludeChapterNumber = False
				.ChapterPageSeparator = Word.WdSeparatorType.wdSeparatorHyphen
				.RestartNumberingAtSection = True
				.StartingNumber = 1
			End With

			gActe0Doc.ActiveWindow.ActivePane.View.SeekView = Word.WdSeekView.wdSeekMainDocument


			gMonWord.Application.ScreenUpdating = True
		End If

		If gCalculFiscIn = 1 Then
			oRang.Select()
			Try
				ModHiddenWin.ActiveUserWindow()
				' The macro run is best effort: an error from ModHiddenWin or the macro is
				' ignored.
				gMonWord.Run("RéponseAuxVariablesAutomatique", 1)
			Catch ex As Exception

			End Try
		End If


	End Sub

	''' <summary>
	'''   Récupère le contenu clipboard en Text.
	''' </summary>
	''' <returns>   Contenu du clipboard.   </returns>
	Public Function GetClipTxt() As String
		' Returns the clipboard text with format conversion allowed; Nothing when no text is
		' present and "" on failure.
		Dim sVal As String

		Dim objClipData As New DataObject

		Try
			sVal = ""
			objClipData = ClipboardGetDataObjectSecure()
			sVal = objClipData.GetData(DataFormats.Text, True)
		Catch
			WriteTrace(" Echec GetClipTxt")
			sVal = ""
		End Try
		Return sVal
	End Function

	''' <summary>
	'''   Récupère le contenu clipboard en Rtf.
	''' </summary>
	''' <returns>   Contenu du clipboard.   </returns>
	Public Function GetClipRtf() As String
		' Returns the clipboard as RTF, or as plain text when no RTF is present, or "" on failure.
		' Callers use it to save the user's clipboard before a paste and hand the result to
		' SetClipRtf, which tells the two apart by the "{\rtf1" prefix.
		Dim sVal As String
		Dim objClipData As New DataObject

		Try
			sVal = ""
			objClipData = ClipboardGetDataObjectSecure()
			sVal = objClipData.GetData(DataFormats.Rtf, True)
			If sVal Is Nothing Then
				sVal = objClipData.GetData(DataFormats.Text, True)
			End If
		Catch
			WriteTrace(" Echec GetClipRtf")
			sVal = ""
		End Try
		Return sVal
	End Function

	''' <summary>
	'''   Récupère le contenu clipboard en Html.
	''' </summary>
	''' <returns>   Contenu du clipboard.   </returns>
	Public Function GetClipHtml() As String
		' Same pattern for the HTML format, without fallback.
		Dim sVal As String
		Dim objClipData As New DataObject

		Try
			sVal = ""
			objClipData = ClipboardGetDataObjectSecure()
			sVal = objClipData.GetData(DataFormats.Html, True)

		Catch
			WriteTrace(" Echec GetClipHtml")
			sVal = ""
		End Try

		Return sVal

	End Function

	''' <summary>
	'''   Sauvegarde le contenu clipboard en Text.
	''' </summary>
	''' <param name="BlocTxtOri">   Sauvegarde du contenu clipboard.   </param>
	Public Sub SetClipTxt(ByVal BlocTxtOri As String)
		' Sets text on the clipboard and keeps it after the program exits (copy = True); an empty
		' string is stored as a single space, so this never leaves the clipboard empty.
		Dim objClipData As New DataObject

		Try
			If BlocTxtOri = "" Then
				BlocTxtOri = " "
			End If

			objClipData.SetData(DataFormats.Text, True, BlocTxtOri)
			ClipboardSetDataObjectSecure(objClipData, True)
		Catch
			WriteTrace(" Echec SetClipTxt")
		End Try
	End Sub

	''' <summary>
	'''   Sauvegarde le contenu clipboard en Rtf.
	''' </summary>
	''' <param name="BlocRtfOri">   Sauvegarde du contenu clipboard.   </param>
	Public Sub SetClipRtf(ByVal BlocRtfOri As String)
		' Restores what GetClipRtf saved: Nothing empties the clipboard through the Win32 API with
		' the focused window as owner, text without the "{\rtf1" prefix goes back as text through
		' SetClipTxt, and RTF is set in the RTF format followed by DoEvents. Failures are traced;
		' for Nothing the Catch tries the Win32 emptying once more.
		Dim objClipData As New DataObject

		Try
			If BlocRtfOri Is Nothing Then
				Try
					Dim hWndSource As Long
					hWndSource = ClassWin32Api.GetFocus()
					' OpenClipboard returns non-zero on success; only then is the clipboard
					' emptied and closed.
					If ClassWin32Api.OpenClipboard(hWndSource) <> 0 Then
						ClassWin32Api.EmptyClipboard()
						ClassWin32Api.CloseClipboard()
					End If
				Catch ex As Exception
				End Try
			Else
				If BlocRtfOri.StartsWith("{\rtf1") = False Then
					SetClipTxt(BlocRtfOri)
				Else
					If BlocRtfOri = "" Then
						BlocRtfOri = " "
					End If

					objClipData.SetData(DataFormats.Rtf, True, BlocRtfOri)
					Dim iRetPaste As Integer = 0
					Try
						ClipboardSetDataObjectSecure(objClipData, True)
						Application.DoEvents()
						iRetPaste = 1
					Catch
						WriteTrace(" Echec SetClipRtf")
					End Try
				End If
			End If
		Catch
			If BlocRtfOri Is Nothing = False Then
				WriteTrace(" Echec SetClipRtf 2")
			Else
				Dim hWndSource As Long
				hWndSource = ClassWin32Api.GetFocus()
				If ClassWin32Api.OpenClipboard(hWndSource) <> 0 Then
					ClassWin32Api.EmptyClipboard()
					ClassWin32Api.CloseClipboard()
				End If
			End If
		End Try

	End Sub

	''' <summary>
	'''   On vérifie si Memotic est lancé
	''' </summary>
	Public Sub MemoStart()
		' Acts only when the option file exists. With no process of that name running, the
		' executable is started with "MEMODOS|/<dossier path>|<value of :D_2.1>", the path coming
		' from the dossier file provider; start failures are ignored. Otherwise gMemoProc adopts
		' the running processes when unset and the first one's main window is shown (1 =
		' SW_SHOWNORMAL), brought to the foreground and to the top.
		If System.IO.File.Exists("C:\Pelvimex\Authentic\Options\Memo.txt") Then

			Dim MemPrcs() As Diagnostics.Process
			MemPrcs = Diagnostics.Process.GetProcessesByName("MEMOTIC")
			If MemPrcs.Length = 0 Then
				ReDim gMemoProc(0)
				gMemoProc(0) = New Diagnostics.Process
				gMemoProc(0).StartInfo.FileName = "C:\Pelvimex\Authentic\exe\Memotic.exe"
				Dim sCheminDossier As String = CType(gRaoFileProvider.DossierProvider, Authentic.FtpRedact.Asp.AspDossierFileProvider).CheminDossier
				gMemoProc(0).StartInfo.Arguments = "MEMODOS|/" & sCheminDossier & "|" & GetVariable(":D_2.1")
				Try
					gMemoProc(0).Start()
				Catch
				End Try
			Else
				If gMemoProc Is Nothing Then
					gMemoProc = MemPrcs
				End If
				ClassWin32Api.ShowWindow(gMemoProc(0).MainWindowHandle, 1)
				ClassWin32Api.SetForegroundWindow(CInt(gMemoProc(0).MainWindowHandle))
				ClassWin32Api.BringWindowToTop(CInt(gMemoProc(0).MainWindowHandle))
				Application.DoEvents()
			End If
		End If
	End Sub

	''' <summary>
	'''   on passe l'affichage de memotic en affiche actif si aDesactivate = false 
	''' </summary>
	Public Sub MemoSwitchAff(ByVal aDesactivate As Boolean)
		Dim MemPrcs() As Diagnostics.Process
		If System.IO.File.Exists("C:\Pelvimex\Authentic\Options\Memo.txt") Then
			MemPrcs = Diagnostics.Process.GetProcessesByName("MEMOTIC")
			If MemPrcs.Length > 0 Then
				' gMemoProc follows the running state: it adopts the processes found when unset
				' and is cleared when none runs, so a closed process is not messaged.
				If gMemoProc Is Nothing Then
					gMemoProc = MemPrcs
				End If
			Else
				If gMemoProc IsNot Nothing Then
					gMemoProc = Nothing
				End If
			End If
			If gMemoProc IsNot Nothing Then
				If aDesactivate = True Then
					Application.DoEvents()
					' Both switches send the same user message (WM_USER, &H400) and differ only by
					' wParam; PutToClipRtf and VBRecupClauseRtf call them in True/False pairs
					' around their clipboard work.
					ClassWin32Api.SendMessage(gMemoProc(0).MainWindowHandle, &H400, New IntPtr(115), IntPtr.Zero) 'n'affiche plus
				Else
					ClassWin32Api.SendMessage(gMemoProc(0).MainWindowHandle, &H400, New IntPtr(116), IntPtr.Zero) 'reaffiche
				End If
				Application.DoEvents()
			End If
		End If

	End Sub

	''' <summary>
	'''   Sauvegarde du clipboard et insertion d'un bloc de texte dedans.
	''' </summary>
	''' <param name="aDocName">   Nom du document courant</param>
	''' <param name="aPasUtilise"></param>
	''' <param name="BlocRtf">   Nouveau texte   </param>
	''' <param name="aFileName"></param>
	''' <returns>  0   </returns>
	Public Function PutToClipRtf(ByVal aDocName As String, ByRef aPasUtilise As Word.Window, ByVal BlocRtf As String, ByVal aFileName As String, Optional ByVal aForceOri As Integer = 0) As Integer
		' Pastes an RTF block at the selection of document aDocName through the clipboard: the
		' companion window is hidden, the clipboard saved with GetClipRtf, the block placed in
		' gDataObjOut, and RaoPaste called after a 75 ms pause; the clipboard and the window are
		' then restored whatever happened. aPasUtilise takes no part. Returns RaoPaste's value, 1
		' after an exception, and 0 when the clipboard could not be set (a message is shown,
		' nothing is pasted).
		Dim BlocRtfOri As String
		Dim iRetVB As Integer

		MemoSwitchAff(True)

		BlocRtfOri = GetClipRtf()
		iRetVB = 0
		Try
			gDataObjOut.SetData(DataFormats.Rtf, True, BlocRtf)
			Dim iRetPaste As Integer = 0
			Try
				ClipboardSetDataObjectSecure(gDataObjOut, True)
				Application.DoEvents()
				iRetPaste = 1
			Catch exp As Exception
				WriteTrace(" Echec PutToClipRtf")
			End Try
			'Collage de la clause dans le document principal
			If iRetPaste = 0 Then
				MsgBoxTrace("Impossible d'intégrer la clause :" & aFileName)
			Else
				Thread.Sleep(75)
				iRetVB = RaoPaste(aDocName, 1, aForceOri)
			End If

		Catch eRao As Exception
			MsgBoxTrace(eRao.ToString)
			iRetVB = 1
			MsgBoxTrace("Impossible d'intégrer la clause :" & aFileName)
		End Try
		' Restoring sits outside the Try, so the user's clipboard comes back even after a failed
		' paste.
		SetClipRtf(BlocRtfOri)


		MemoSwitchAff(False)
		Return iRetVB

	End Function

	''' <summary>
	'''   Sauvegarde du clipboard et insertion d'un bloc de texte dedans.
	''' </summary>
	''' <param name="aBlocRtf">   Texte à insérer   </param>
	''' <returns>   0   </returns>
	Public Function PutToClipRtfNoUndo(ByVal aBlocRtf As String) As Integer
		' Same clipboard round trip as PutToClipRtf but into the active document, with a 50 ms
		' pause and without hiding the companion window; RaoPaste's result is discarded, so 1 is
		' returned only after an exception.
		Dim aBlocRtfOri As String
		Dim iRetPaste As Integer
		Dim iRetVB As Integer

		aBlocRtfOri = GetClipRtf()

		iRetVB = 0
		Try
			gDataObjOut.SetData(DataFormats.Rtf, True, aBlocRtf)
			iRetPaste = 0
			Try
				ClipboardSetDataObjectSecure(gDataObjOut, True)
				Application.DoEvents()
				iRetPaste = 1
			Catch ex As Exception
				WriteTrace("Echec ClipboardSetDataObjectSecure(DataObjOut, True) " & ex.Message)
			End Try
			If iRetPaste = 0 Then
				MsgBoxTrace("Collage impossible")
			Else
				Thread.Sleep(50)
				RaoPaste(gMonWord.ActiveDocument.Name, 1, 0) 'Collage de la clause dans le document principal
			End If
		Catch eRao As Exception
			MsgBoxTrace(eRao.ToString)
			iRetVB = 1
		End Try
		SetClipRtf(aBlocRtfOri)
		Return iRetVB
	End Function

	''' <summary>
	'''   Pastes like PutToClipRtf a block whose content ends with the "Sel" bookmark followed by the
	'''   text "NE PAS SUPPRIMER" (the AGLAE buffer's block): that text is removed and the cursor left
	'''   at the end of the bookmark, after the content pasted.
	''' </summary>
	Public Function NewPutToClipRtf(ByVal aDocName As String, ByRef aPasUtilise As Word.Window, ByVal BlocRtf As String, ByVal aFileName As String) As Integer
		Dim iRetVB As Integer = PutToClipRtf(aDocName, aPasUtilise, BlocRtf, aFileName, 0)
		Try
			Dim lDoc As Word.Document = gMonWord.Documents(aDocName)
			If lDoc.Bookmarks.Exists("Sel") Then
				' lFin is the end of the Sel bookmark and the marker range covers the 16
				' characters after it; it is deleted only when its text matches exactly. The
				' bookmark is removed either way and the selection collapsed at lFin, just after
				' the pasted content.
				Dim lFin As Integer = lDoc.Bookmarks("Sel").Range.End
				Dim lMarque As Word.Range = lDoc.Range(lFin, lFin + "NE PAS SUPPRIMER".Length)
				If lMarque.Text = "NE PAS SUPPRIMER" Then lMarque.Delete()
				lDoc.Bookmarks("Sel").Delete()
				lDoc.Range(lFin, lFin).Select()
			End If
		Catch ex As Exception
			WriteTrace("Echec NewPutToClipRtf : " & ex.Message)
		End Try
		Return iRetVB
	End Function

	''' <summary>
	''' Turns a clause's raw RTF into its document form. Brackets inside hidden runs name variables;
	''' each gets the index suffix, its hidden HYPERLINK target is rewritten into a coded link,
	''' calcul.doc or monlien.doc, and its field result text is replaced by the value from one
	''' VBGetTabVarFromC call or a placeholder. Unless aManu, [CLAUSE] becomes the ADDIN field plus
	''' a hidden label. gCalculFiscIn is reset here and set to 1 for calculated, fiscal or filled
	''' V_9 values. On any exception a message is shown, the block is put on the clipboard as text
	''' and returned as it stood.
	''' </summary>
	Public Function ReplaceVarRtf(ByVal BlocRtf As String, ByVal aFileName As String, ByVal aNomMenu As String, ByVal aiIndexe As Integer, ByVal abMemo As Integer, ByVal aIsStrCadastre As Integer, ByVal aTypeClause As Integer, Optional ByVal aManu As Boolean = False, Optional aSaisieLibre As Boolean = False, Optional ByVal aIdxLot As String = "") As String
		Dim i As Integer
		Dim j As Integer
		Dim m As Integer
		Dim iFinSeq As Integer
		Dim iRetVB As Integer
		Dim iDebVar As Integer
		Dim iDebVarFinal As Integer
		Dim iDerVar As Integer

		Dim sIndex As String
		Dim sIndexA As String
		Dim TabVarClause(0) As String
		Dim TabTagLocal(0) As String
		Dim TabValVarClause(0) As String
		Dim TabTagGlobal(0) As String
		Dim vTabIndexClause() As Integer = Nothing

		Dim NomVar As String = Nothing
		Dim sVal As String = Nothing
		Dim sCode As String
		Dim sVarOriEff As String
		Dim sValOriEff As String
		Dim vVarLib As String

		Dim bA As Integer
		Dim bB As Integer
		Dim bC As Integer
		Dim bD As Integer
		Dim idxAccolades As Integer
		Dim idxEspace As Integer

		Dim kCalcul As Integer
		Dim iFisc As Integer
		Dim iDesLig As Integer
		Dim iFCalcul As Integer
		Dim iIdxCalcul As Integer
		Dim iIdxTabCalcul As Integer
		Dim iIdxNumCalculStandard As Integer
		Dim vFCodeN As Integer

		Dim ilastChar As Integer
		Dim ilastIndex As Integer
		Dim bCadastre As Integer = 0
		Dim pCadastre As IntPtr
		Dim vTabIdxNumCalculStandard() As String

		' sIndex is the suffix added to every variable name and ilastIndex its length: index 0 and
		' 1 both give ".1" (length 2), index 12 gives ".12" (length 3).
		If aiIndexe = 0 Then
			sIndex = ".1"
			ilastIndex = 2
		Else
			sIndex = "." & aiIndexe
			ilastIndex = Len(sIndex)
		End If

		gCalculFiscIn = 0

		Try
			' An empty clause becomes the header template with a hidden [CLAUSE] marker, so the
			' ADDIN insertion below still has an anchor.
			If BlocRtf = "" Then
				BlocRtf = gStrDebClause & "{\v\insrsid1780432 [CLAUSE]}}"
			End If

			If aIdxLot <> "" Then
				' Lot clauses: each "_@" becomes "_" plus the lot, e.g. aIdxLot "3" turns "B_12_@"
				' into "B_12_3".
				BlocRtf = BlocRtf.Replace("_@", "_" & aIdxLot)
			End If

			' Every "[e]" becomes "e" when :V_50.1 or :D_7.1 is Mme or Mlle, and is removed
			' otherwise or when either lookup throws.
			If BlocRtf.IndexOf("[e]") > 0 Then
				Try
					Dim iValVar1V50 As String = GetVariable(":V_50.1")
					Dim iValVar1 As String = GetVariable(":D_7.1")
					If iValVar1V50 = "Mme" Or iValVar1 = "Mme" Or iValVar1V50 = "Mlle" Or iValVar1 = "Mlle" Then
						BlocRtf = BlocRtf.Replace("[e]", "e")
					Else
						BlocRtf = BlocRtf.Replace("[e]", "") ' Pour éviter qu'il reste écrit dans la clause quand pas employé
					End If
				Catch Ex As Exception
					BlocRtf = BlocRtf.Replace("[e]", "")
				End Try
			End If

			'Supprimer les liens word avant intervention variables
			Dim vOldString As New StringBuilder(BlocRtf)
			' Walks HYPERLINK occurrences from the last one backwards, so each edit lies after the
			' positions still to visit. When "\\o" follows, the quoted target becomes monlien.doc:
			' in 'HYPERLINK "x.doc" \\o', i + 11 is the first target character and j - 3 the last,
			' so Remove takes exactly the target length.
			i = StrBuildLastIndexOf(vOldString, "HYPERLINK")
			While i >= 0
				j = BlocRtf.IndexOf("\\o", i)
				If j > -1 Then 'Lien VBA
					vOldString = vOldString.Remove(i + 11, (j - 3) - (i + 11) + 1)
					vOldString = vOldString.Insert(i + 11, "monlien.doc")
				End If
				i = StrBuildLastIndexOfDep(vOldString, "HYPERLINK", Math.Max((i - 1), 0))
			End While
			BlocRtf = vOldString.ToString

			' Suffixe de clause personnalisée
			Dim hypTypeClause As String = ""
			' Suffix added to the visible clause label: _o for a perso clause the user accepted,
			' _s for an automatic one, as GetRtfClause sets aTypeClause.
			Select Case aTypeClause
				Case 1
					hypTypeClause = "_o"
				Case 2
					hypTypeClause = "_s"
			End Select


			If aManu Then
				BlocRtf = BlocRtf.Replace("[CLAUSE]", "")
				m = 0
			Else
				' Existing clause: m + 9 points one character past "[CLAUSE]" (8 characters). When
				' that character is "}" the marker closes its group, so the whole group from the
				' preceding "{\" is removed; otherwise only the 8 marker characters go. The ADDIN
				' field and hidden "{label}" are inserted where that group started, and m moves to
				' the label's end so the variable scan starts after it.
				m = BlocRtf.IndexOf("[CLAUSE]")
				If m > 0 Then ' Cas clause existante
					m += 9
					i = BlocRtf.LastIndexOf("{\", m)
					If i > 0 Then
						Dim idxFin As Integer = FinSequenceRtf(BlocRtf, i)
						If BlocRtf.Chars(m - 1) = "}" Then
							BlocRtf = BlocRtf.Remove(i, idxFin - i + 1)
						Else
							BlocRtf = BlocRtf.Remove(m - 9, 8)
						End If
						BlocRtf = BlocRtf.Insert(i, "{\field{\*\fldinst {\v\insrsid8653747  ADDIN " & aNomMenu & "-" & aiIndexe & "-" & aFileName.Replace("\", "\\") & " \\* MERGEFORMAT }}{\fldrslt }}{\v\cf6\insrsid1780432 \{" & aFileName.Substring(3).Replace("\", ":") & hypTypeClause & "\}}")
						m = BlocRtf.IndexOf("\}}", i)
					End If
				Else ' Cas clause manuscrite AGLAE
					' No marker (m = -1, so m becomes 8): for non-INT paths the block is rebuilt
					' as header plus a bare ADDIN field. This branch is only reached with aManu
					' False, so the exception below always fires and the Catch returns that
					' rebuilt block after the malformed-clause message; INT_ paths keep their
					' block and go on.
					m += 9
					If aFileName.IndexOf("\INT_") < 0 Then
						BlocRtf = gStrDebClause & "{\v\insrsid1780432 {\field{\*\fldinst {\v\insrsid8653747  ADDIN " & aNomMenu & "-" & aiIndexe & "-" & aFileName.Replace("\", "\\") & " \\* MERGEFORMAT }}{\fldrslt }}{\v\cf6\insrsid1780432 \{" & aFileName.Substring(3).Replace("\", ":") & hypTypeClause & "\}}}}"
						If aManu = False Then
							Throw New Exception("")
						End If
					End If
				End If
			End If


			vOldString = New StringBuilder(BlocRtf)
			' IndexOf returns -1 when no '[' remains, so +1 gives 0 and ends the loop; otherwise i
			' is the first character of the name.
			i = StrBuildIndexOfDep(vOldString, "[", m) + 1
			ilastChar = 0


			While i > 0
				Dim idxDebSeqV As Integer = StrBuildLastIndexOfDep(vOldString, "{", i)
				Dim idxCleanBloc As Integer = StrBuildLastIndexOfDep(vOldString, "\v", i)
				m = StrBuildIndexOfDep(vOldString, "]", i)
				' A bracket is a variable only when the nearest "\v" before it is later than the
				' nearest "{", i.e. it sits inside a hidden run; visible brackets are skipped.
				If idxDebSeqV < idxCleanBloc Then
					bA = 0
					bB = 0
					bC = 0
					bD = 0

					' vTabIndexClause keeps each variable's start offset; later passes search
					' forward from it for the variable's own monlien.doc link.
					ReDim Preserve vTabIndexClause(ilastChar)
					vTabIndexClause(ilastChar) = i

					' The suffix goes in before ']', so ":B_12]" reads ":B_12.2]" and NomVar, read
					' up to the shifted ']', is ":B_12.2".
					vOldString = vOldString.Insert(m, sIndex)
					m += ilastIndex
					NomVar = vOldString.ToString(i, m - i)

					' Suppression des séquences rtf à l'intérieur du nom de variable
					idxAccolades = NomVar.IndexOf("}{")
					idxEspace = 0
					' Word can split a name with RTF groups; each "}{...<space>" run is cut out,
					' e.g. ":B_1}{\v\cf2 2.2" becomes ":B_12.2", and the cleaned name then
					' replaces the raw text in the block.
					While idxAccolades >= 0
						idxEspace = NomVar.IndexOf(" ")
						NomVar = NomVar.Remove(idxAccolades, idxEspace - idxAccolades + 1)
						idxAccolades = NomVar.IndexOf("}{")
					End While
					If idxEspace > 0 Then
						vOldString = vOldString.Remove(i, m - i)
						vOldString = vOldString.Insert(i, NomVar)
						m = StrBuildIndexOfDep(vOldString, "]", i)
					End If

					' Special names: ":&..." becomes "&ID_NUM_ICode_TEXTE" plus suffix,
					' B_800/B_900 names lose the leading ':', ":V_9" becomes "*CV9" and ":V_46"
					' becomes "*LV9" with the same tail, e.g. ":V_46.2" gives "*LV9.2". Flags
					' bA..bD remember which rule applied for the companion occurrence.
					If Left(NomVar, 2) = ":&" Then
						vOldString = vOldString.Remove(i, m - i)
						NomVar = "&ID_NUM_ICode_TEXTE" & sIndex
						vOldString = vOldString.Insert(i, NomVar)
						bA = 1
					End If
					If NomVar(0) = ":" And (NomVar.IndexOf("B_800") > 0 Or NomVar.IndexOf("B_900") > 0) Then
						vOldString = vOldString.Remove(i, m - i)
						vOldString = vOldString.Insert(i, NomVar.Substring(1))
						bB = 1
					End If

					If NomVar.IndexOf(":V_9") = 0 Then
						vOldString = vOldString.Remove(i, m - i)
						vOldString = vOldString.Insert(i, "*CV9" & NomVar.Substring(4))
						bC = 1
					End If
					If NomVar.IndexOf(":V_46") = 0 Then
						vOldString = vOldString.Remove(i, m - i)
						vOldString = vOldString.Insert(i, "*LV9" & NomVar.Substring(5))
						bD = 1
					End If

					' TabVarClause keeps the name as it stood before the B/V_9/V_46 renames (only
					' the :& rule replaces NomVar), aligned with vTabIndexClause through
					' ilastChar.
					ReDim Preserve TabVarClause(ilastChar)
					TabVarClause(ilastChar) = NomVar
					ilastChar += 1


					' The bracket pair right after a variable is taken as its companion occurrence
					' and given the same rename or suffix without being recorded, so each variable
					' is expected as two consecutive bracketed occurrences; when the name had RTF
					' fragments the cleaned name replaces the companion whole instead.
					m = StrBuildIndexOfDep(vOldString, "]", i)
					i = StrBuildIndexOfDep(vOldString, "[", m) + 1
					m = StrBuildIndexOfDep(vOldString, "]", i)
					If bC = 1 Then
						vOldString = vOldString.Remove(i, m - i)
						vOldString = vOldString.Insert(i, "*CV9" & NomVar.Substring(4))
						m = StrBuildIndexOfDep(vOldString, "]", i)
					ElseIf bD = 1 Then
						vOldString = vOldString.Remove(i, m - i)
						vOldString = vOldString.Insert(i, "*LV9" & NomVar.Substring(5))
						m = StrBuildIndexOfDep(vOldString, "]", i)
					ElseIf bB = 1 Then
						vOldString = vOldString.Remove(i, m - i)
						vOldString = vOldString.Insert(i, NomVar.Substring(1))
						m = StrBuildIndexOfDep(vOldString, "]", i)
					ElseIf bA = 1 Then
						vOldString = vOldString.Remove(i, m - i)
						vOldString = vOldString.Insert(i, NomVar)
						m = StrBuildIndexOfDep(vOldString, "]", i)
					Else
						If Not idxEspace > 0 Then
							vOldString = vOldString.Insert(m, sIndex)
						End If
					End If

					If idxEspace > 0 And bC = 0 And bD = 0 Then
						vOldString = vOldString.Remove(i, m - i)
						vOldString = vOldString.Insert(i, NomVar)
						m = StrBuildIndexOfDep(vOldString, "]", i)
					End If
				End If

				' Scanning resumes after the last ']' handled, hidden or not.
				i = StrBuildIndexOfDep(vOldString, "[", m) + 1
			End While


			BlocRtf = vOldString.ToString

			' ilastChar is the number of variables found; with none, values and link rewriting are
			' skipped.
			If ilastChar > 0 Then

				'rechercher les idx de CALCUL dans les idx de variable de la clause

				ModGlo.VBGetTabVarFromC(TabVarClause, TabTagLocal, TabValVarClause, TabTagGlobal, abMemo, 0)


				' For each CALCUL variable, the field result after its monlien.doc link is wrapped
				' in a minimal RTF document and reduced to plain text, then looked up in
				' gTabNumCalcul. When found, a "$$$" prefix is stripped from the matching
				' gTabVarCalcul entry and sIndex is added once to its ';' list, e.g. ".1;" becomes
				' ".1;.2;". The "*C"/"*L" branch below reads that list, so this pass must run
				' first.
				kCalcul = Array.IndexOf(TabVarClause, "CALCUL" & sIndex)

				While kCalcul >= 0
					Try
						NomVar = TabVarClause(kCalcul)
						gCalculFiscIn = 1
						i = BlocRtf.IndexOf("monlien.doc", vTabIndexClause(kCalcul))
						i = BlocRtf.IndexOf("{\fldrslt", i)
						m = FinSequenceRtf(BlocRtf, i)
						sVal = FiltreRtfRichTextBox("{\rtf1\ansi\ansicpg1252\deff0\deflang1036{\fonttbl{\f0\fswiss\fcharset0 Arial;}}" & BlocRtf.Substring(i, m - i + 1) & "}")
						iIdxNumCalculStandard = Array.IndexOf(gTabNumCalcul, sVal)
						If iIdxNumCalculStandard >= 0 Then
							If gTabVarCalcul(iIdxNumCalculStandard).StartsWith("$$$") Then
								gTabVarCalcul(iIdxNumCalculStandard) = gTabVarCalcul(iIdxNumCalculStandard).Substring(3)
							End If
							vTabIdxNumCalculStandard = Authentic.Utile.StringEx.Split(gTabVarCalculIdx(iIdxNumCalculStandard), ";", StringSplitOptions.None)
							If Array.IndexOf(vTabIdxNumCalculStandard, sIndex) < 0 Then
								gTabVarCalculIdx(iIdxNumCalculStandard) = gTabVarCalculIdx(iIdxNumCalculStandard) & sIndex & ";"
							End If
						End If
					Catch exp As Exception
						WriteTrace("Erreur ReplaceVarRtf pour les variables CALCUL : " & NomVar)
					End Try

					' Next CALCUL variable with the same suffixed name, searched after the current
					' one.
					kCalcul = Array.IndexOf(TabVarClause, "CALCUL" & sIndex, kCalcul + 1)
				End While

				vOldString = New StringBuilder(BlocRtf)

				' Variables are handled last to first, so text inserted or removed for one never
				' moves the recorded offsets of those still to do.
				For iDerVar = ilastChar - 1 To 0 Step -1
					iDesLig = 1
					iFisc = 0
					iFCalcul = 0
					iIdxCalcul = 0
					vFCodeN = 0
					NomVar = TabVarClause(iDerVar)
					iDebVar = NomVar.IndexOf(":")
					' Cuts "monlien.doc" out of the link target: m is the closing quote just
					' before the next space, so the 11 characters from i go and the quotes stay;
					' the new target is inserted at i.
					i = StrBuildIndexOfDep(vOldString, "monlien.doc", vTabIndexClause(iDerVar))
					m = StrBuildIndexOfDep(vOldString, " ", i) - 1
					vOldString = vOldString.Remove(i, m - i)
					' VICD variables get a fixed date-of-signature code; under SPROD an empty
					' value takes :V_6.1, and a "---" value becomes a run of spaces.
					If NomVar.StartsWith("VICD.") Then
						sCode = "&type=M&code=DateDeSignature"
						vOldString = vOldString.Insert(i, sCode)
						vOldString = StrBuildRemoveDataFieldRtf(vOldString, i)
						If gCmdArgs(0) = "SPROD" And TabValVarClause(iDerVar) = "" Then TabValVarClause(iDerVar) = GetVariable(":V_6.1")
						If TabValVarClause(iDerVar) = "---" Then TabValVarClause(iDerVar) = "                        "
					ElseIf iDebVar = 0 And NomVar.IndexOf("_") > 0 And NomVar.IndexOf("_800") < 0 And NomVar.IndexOf("_900") < 0 Then
						sCode = ""
						If Not aSaisieLibre Then
							' sTest is two characters from offset 2, e.g. "B_" in ":B_12.2";
							' sTest2 takes three so HP_ and FP_ can be told apart.
							Dim sTest As String = NomVar.Substring(2, 2)
							Dim sTest2 As String = NomVar.Substring(2, 3)
							If NomVar.StartsWith(":D_8") Or NomVar.StartsWith(":D_3") Then
								sCode = "&"
							End If
							If NomVar.StartsWith(":V_700") Then
								vFCodeN = 1
								sCode = "&type=N&code=" & gNumActe
							End If
							If sTest = "B_" Then
								sCode = "&type=B&code=" & TabTagGlobal(iDerVar)
							End If
							If sTest = "H_" Or sTest = "F_" Or sTest = "M_" Or sTest2 = "HP_" Or sTest2 = "FP_" Then
								sCode = "&type=I&code=" & TabTagGlobal(iDerVar)
							End If
							If sTest = "C_" Then
								sCode = "&type=z&code=" & TabTagGlobal(iDerVar)
							End If
						End If
						If sCode <> "calcul.doc" Then
							If sCode <> "" Or NomVar.Substring(0, 3) = ":V_" Then
								sCode = NomVar & sCode
								vOldString = vOldString.Insert(i, sCode)
								vOldString = StrBuildRemoveDataFieldRtf(vOldString, i)
							Else
								vOldString = vOldString.Insert(i, "monlien.doc")
							End If
						Else
							Authentic.Utile.DebugEx.Quid("ATTENTION: à priori on ne devrait jamais tomber ici!!!! code à enlever???", True)
							vOldString = vOldString.Insert(i, sCode)
						End If

					Else

						' Names containing FISC or CALCUL link to calcul.doc and set
						' gCalculFiscIn.
						If NomVar.IndexOf("FISC") >= 0 Or NomVar.IndexOf("CALCUL") >= 0 Then
							iFisc = 1
							gCalculFiscIn = 1
							vOldString = vOldString.Insert(i, "calcul.doc")
							vOldString = StrBuildRemoveDataFieldRtf(vOldString, i)

						ElseIf NomVar.IndexOf("*C") = 0 Or NomVar.IndexOf("*L") = 0 Then
							' Local calcul names "*C"/"*L": the part between the two-character
							' prefix and the first '.', e.g. "V9" in "*CV9.2", is looked up in
							' gTabVarCalcul; they link to calcul.doc only when the CALCUL pass
							' listed the current suffix for that entry, otherwise monlien.doc.
							iIdxTabCalcul = Array.IndexOf(gTabVarCalcul, NomVar.Substring(2, NomVar.IndexOf(".") - 2))
							If iIdxTabCalcul >= 0 Then
								vTabIdxNumCalculStandard = Authentic.Utile.StringEx.Split(gTabVarCalculIdx(iIdxTabCalcul), ";", StringSplitOptions.None)
								If Array.IndexOf(vTabIdxNumCalculStandard, sIndex) >= 0 Then
									vOldString = vOldString.Insert(i, "calcul.doc")
									vOldString = StrBuildRemoveDataFieldRtf(vOldString, i)
								Else
									vOldString = vOldString.Insert(i, "monlien.doc")
								End If
							Else
								vOldString = vOldString.Insert(i, "monlien.doc")
							End If

						Else
							' B_800/B_900 at offset 3 link to calcul.doc under TPROD and to
							' "&code=" plus the global tag otherwise.
							If iDebVar = 0 And (NomVar.IndexOf("_800") = 3 Or NomVar.IndexOf("_900") = 3) Then
								If gCmdArgs IsNot Nothing AndAlso gCmdArgs.Length > 0 AndAlso gCmdArgs(0) = "TPROD" Then
									sCode = "calcul.doc"
								Else
									sCode = "&code=" & TabTagGlobal(iDerVar)
								End If

								vOldString = vOldString.Insert(i, sCode)
								vOldString = StrBuildRemoveDataFieldRtf(vOldString, i)
							Else
								vOldString = vOldString.Insert(i, "monlien.doc")
							End If
						End If
					End If
					' j points one past the start of this variable's "\fldrslt" and iFinSeq at the
					' end of that result group.
					j = StrBuildIndexOfDep(vOldString, "\fldrslt", i) + 1
					iFinSeq = StrBuildFinSequenceRtf(vOldString, j - 2)
					If j > 0 Then

						' The result colour is forced to cf2: a \cf1 found instead has its digit,
						' two characters after the 'c', changed to 2. For a variable VarIsTele
						' reports as 1 that digit is replaced by GetFinStrCf6's text and iDesLig =
						' 0, so the hidden marker added later uses cf6.
						iRetVB = StrBuildIndexOfDep(vOldString, "\cf2", j) + 1
						If iRetVB <= 0 Then
							iRetVB = StrBuildIndexOfDep(vOldString, "\cf1", j) + 1
							If iRetVB > 0 Then
								vOldString = vOldString.Remove(iRetVB + 2, 1)
								vOldString = vOldString.Insert(iRetVB + 2, "2")
							End If
						End If
						If iRetVB > 0 Then
							InitTabVarTele()
							If VarIsTele(NomVar) = 1 Then
								vOldString = vOldString.Remove(iRetVB + 2, 1)
								vOldString = vOldString.Insert(iRetVB + 2, GetFinStrCf6())

								iDesLig = 0

							End If
							' j + 7 is the character after "fldrslt"; when it is a space the value
							' starts in the colour group, so j moves to that group's '{'.
							If vOldString.Chars(j + 7) = " " Then
								j = StrBuildLastIndexOfDep(vOldString, "{", iRetVB) + 1
							End If
						End If
					End If

					' No field result: the block is put on the clipboard as text and all
					' remaining, earlier variables are left as they are.
					If j = 0 Then
						vVarLib = vOldString.ToString(i, 30)
						gDataObjOut.SetData(DataFormats.Text, True, BlocRtf)
						ClipboardSetDataObjectSecure(gDataObjOut, True)

						Exit For
					End If
					' ----- Traitement de la valeur de variable
					i = j
					'    Cas particulier des tableaux.
					i = StrBuildIndexOfDep(vOldString, " ", i) + 1
					m = iFinSeq - 2
					' FISC and CALCUL variables keep their existing result text.
					If iFisc = 0 Then
						Try
							sVal = vOldString.ToString(i, m - i + 1)
						Catch exp As Exception
						End Try
						' Names without ':' (such as "*C" or "&ID") keep their text and get a
						' hidden empty marker group after the result, cf2 or cf6 as chosen above;
						' "*L" names get none.
						If iDebVar = -1 Then
							If NomVar.IndexOf("*L") = -1 Then
								If iDesLig = 1 Then
									vOldString = vOldString.Insert(m + 2, "{\v\cf2\insrsid9646666\charrsid16717610  }")
								Else
									vOldString = vOldString.Insert(m + 2, "{\v\cf6\insrsid9646666\charrsid16717610  }")
								End If
							End If
						Else
							If NomVar.IndexOf("B_800") > 0 Then
								m = iFinSeq - 2
							ElseIf NomVar.IndexOf("B_900") > 0 Then
								m = iFinSeq - 2
							ElseIf NomVar.IndexOf(":V_9") = 0 Then
								Dim vTabLocalTagC(1) As String
								Dim vTabValueC(1) As String
								Dim vTabLocalTagCA(1) As String
								Dim vTabLocalTagLA(1) As String
								Dim vTabValueCA(1) As String
								Dim vTabValueLA(1) As String
								Dim iIdxV46 As Integer


								vOldString = vOldString.Insert(m + 2, "{\v\cf2\insrsid9646666\charrsid16717610  }")

								' :V_9 variables read their "*CV9"/"*LV9" pair in one call: stored
								' values win and also fill the matching :V_46 entry; otherwise the
								' clause's own values are registered in DtRep through
								' AjoutVarDtRep when the first one is not empty. A non-empty :V_9
								' value sets gCalculFiscIn.
								vTabLocalTagCA(0) = "*CV9" & NomVar.Substring(4)
								vTabLocalTagCA(1) = "*LV9" & NomVar.Substring(4)
								ModGlo.VBGetTabVarFromC(vTabLocalTagCA, vTabLocalTagLA, vTabValueCA, vTabValueLA, 0, 0)
								If vTabValueCA(0) <> "" Then
									iIdxV46 = Array.IndexOf(TabVarClause, ":V_46" & NomVar.Substring(4))
									TabValVarClause(iDerVar) = vTabValueCA(0)
									If iIdxV46 >= 0 Then
										TabValVarClause(iIdxV46) = vTabValueCA(1)
									End If
								Else
									'-----Ajouter la commande de mise à jour des variables V_9 dans le DtRep
									iIdxV46 = Array.IndexOf(TabVarClause, ":V_46" & NomVar.Substring(4))
									vTabLocalTagC(0) = "*CV9" & NomVar.Substring(4)
									vTabLocalTagC(1) = "*LV9" & NomVar.Substring(4)
									vTabValueC(0) = TabValVarClause(iDerVar)
									If iIdxV46 >= 0 Then
										vTabValueC(1) = TabValVarClause(iIdxV46)
									Else
										vTabValueC(1) = ""
									End If
									If vTabValueC(0) <> "" Then
										ModVar.AjoutVarDtRep(vTabLocalTagC, vTabValueC)
									End If
								End If
								If TabValVarClause(iDerVar) <> "" Then
									gCalculFiscIn = 1
								End If
							End If
						End If
						' The old value text is removed here; the chosen value is inserted at the
						' same offset i below.
						vOldString = vOldString.Remove(i, m - i + 1)

						' When :S_72.1 is "N" and the clause also holds a B_601_ variable, the row
						' of a B_606_ value is deleted, from the first '{' after the preceding
						' \par to the '}' after the next \par. Without B_601_ the value, or the
						' placeholder with "@@@" turned to "---", is inserted.
						If iDebVar = 0 AndAlso NomVar.IndexOf("B_606_") > 0 AndAlso GetVariable(":S_72.1") = "N" Then
							' Suppression des lignes blanches vides du tableau de répartition
							Dim idxDebLig As Integer
							Dim indexFinLig As Integer
							Dim indexRefVarB As Integer
							idxDebLig = StrBuildLastIndexOfDep(vOldString, "\par", i)
							indexRefVarB = StrBuildIndexOfDep(vOldString, "B_601_", 0)
							If indexRefVarB > -1 Then
								idxDebLig = StrBuildIndexOfDep(vOldString, "{", idxDebLig)
								indexFinLig = StrBuildIndexOfDep(vOldString, "\par", i)
								indexFinLig = StrBuildIndexOfDep(vOldString, "}", indexFinLig)
								vOldString = vOldString.Remove(idxDebLig, indexFinLig - idxDebLig + 1)
								sVal = ""
							Else
								If TabValVarClause(iDerVar) <> "" Then
									sVal = TabValVarClause(iDerVar)
								Else
									sVal = sVal.Replace("@@@", "---")
								End If
								vOldString = vOldString.Insert(i, sVal)
							End If
						Else

							Try
								' Initialisation rules: sIndexA is the part after the first '.',
								' e.g. "2" in ":B_12.2". A rule applies when its Cible prefixes
								' the name and its Clause is "*" or maps to this path ("SDP:SDP"
								' gives "\S\SDP\SDP", the first letter repeated as folder). A
								' non-blank value of Source at the same index replaces sVal.
								sIndexA = Authentic.Utile.StringEx.Split(NomVar, ".", StringSplitOptions.None)(1)
								If gTabInitialisationVariables IsNot Nothing Then

									For Each varinit As Authentic.Data.Rao.Parametrage.InitVariable In gTabInitialisationVariables
										If NomVar.StartsWith(varinit.Cible & ".") Then
											Dim strClause As String = "\" & varinit.Clause.Substring(0, 1) & "\" & varinit.Clause.Replace(":", "\")
											If varinit.Clause = "*" OrElse strClause = aFileName Then
												Dim s As String = GetVariable(varinit.Source & "." & sIndexA)
												If Trim(s) <> "" Then
													sVal = s
													'montant en lettres dans la variable locale correspondante
													If NomVar.StartsWith("*C") AndAlso BlocRtf.IndexOf(NomVar.Replace("*C", "*L")) > 0 Then
														Dim montantEuros As Integer = -1
														Dim montantCentimes As Integer = -1
														Dim varmontantC As String = NomVar.Replace("*C", "*L")
														Dim pts As String() = s.Split(","c)
														If pts.Length > 1 Then
															montantEuros = CInt(pts(0).Replace(".", ""))
															montantCentimes = CInt(pts(1).Replace(".", ""))
														Else
															montantEuros = CInt(pts(0).Replace(".", ""))
														End If
														Dim pMontantEnLtre As String = ""
														If montantEuros = 1 Then
															pMontantEnLtre &= Authentic.Utile.IntegerEx.EnLettres(montantEuros, Authentic.Utile.IntegerEx.FormatOptions.None).ToUpper & " EURO"
														ElseIf montantEuros > 1 Then
															pMontantEnLtre &= Authentic.Utile.IntegerEx.EnLettres(montantEuros, Authentic.Utile.IntegerEx.FormatOptions.None).ToUpper & " EUROS"
														End If
														If montantCentimes = 1 Then
															pMontantEnLtre &= " ET " & Authentic.Utile.IntegerEx.EnLettres(montantCentimes, Authentic.Utile.IntegerEx.FormatOptions.None).ToUpper & " CENTIME"
														ElseIf montantCentimes > 1 Then
															pMontantEnLtre &= " ET " & Authentic.Utile.IntegerEx.EnLettres(montantCentimes, Authentic.Utile.IntegerEx.FormatOptions.None).ToUpper & " CENTIMES"
														End If
														Dim idxdebMntLtre As Integer = StrBuildIndexOfDep(vOldString, varmontantC, 0)
														Dim idxFinMntLtre As Integer = StrBuildIndexOfDep(vOldString, varmontantC, idxdebMntLtre + 1)
														Dim idxPalceHolderC6 As Integer = StrBuildIndexOfDep(vOldString, "@@@", idxdebMntLtre)
														If idxdebMntLtre < idxPalceHolderC6 AndAlso idxPalceHolderC6 < idxFinMntLtre Then
															vOldString = vOldString.Remove(idxPalceHolderC6, 3)
															vOldString = vOldString.Insert(idxPalceHolderC6, pMontantEnLtre)
															i = i - 3 + pMontantEnLtre.Length
														End If
													End If
												End If
											End If
										End If
									Next

								End If

							Catch ex As Exception
								WriteTrace("Echec de la fonction d'initialisation de variable : " & ex.Message)
							End Try


							' B_800 and B_900 values come from GetVarOri/GetVarEff with the
							' variable's second character and global tag, V_700 from
							' GetVarMobilier; an empty result falls back to the placeholder with
							' "@@@" turned to "---" plus a hidden empty cf2 marker (cf6 for B_900
							' variables VarIsTele reports). All three set gVarOriEffPresent.
							If iDebVar = 0 AndAlso NomVar.IndexOf("B_800") > 0 Then
								gVarOriEffPresent = 1
								sVarOriEff = ""
								sValOriEff = GetVarOri("", CStr(NomVar.Chars(1)), TabTagGlobal(iDerVar), sIndex, sVarOriEff)
								If sValOriEff <> "" Then
									sVal = sValOriEff
								Else
									sVal = sVal.Replace("@@@", "---") & "{\v\cf2\insrsid9646666\charrsid16717610  }"
								End If
							ElseIf iDebVar = 0 AndAlso NomVar.IndexOf("B_900") > 0 Then
								gVarOriEffPresent = 1
								sVarOriEff = ""
								sValOriEff = GetVarEff("", CStr(NomVar.Chars(1)), TabTagGlobal(iDerVar), sIndex, sVarOriEff)
								If sValOriEff <> "" Then
									sVal = sValOriEff
								Else
									sVal = sVal.Replace("@@@", "---") & "{\v\cf2\insrsid9646666\charrsid16717610  }"
									InitTabVarTele()
									If VarIsTele(NomVar) = 1 Then
										sVal = sVal.Replace("cf2", GetStrCf6())
									End If
								End If
							ElseIf iDebVar = 0 AndAlso NomVar.IndexOf("V_700") > 0 Then
								gVarOriEffPresent = 1
								sValOriEff = GetVarMobilier()
								If sValOriEff <> "" Then
									sVal = sValOriEff
								Else
									sVal = sVal.Replace("@@@", "---") & "{\v\cf2\insrsid9646666\charrsid16717610  }"
								End If

							ElseIf iDebVar = 0 AndAlso (NomVar.IndexOf("B_41") > 0 Or NomVar.IndexOf("B_241") > 0) Then

								' Cadastre B_41/B_241: with aIsStrCadastre = 1 the native
								' generator writes the text (index 0 read as 1) and its buffer is
								' released; otherwise the current group is closed, the GetCadastre
								' text (variant "2" for B_241) goes in a cf2 run, a justified
								' paragraph is restarted, and bCadastre requests the font fix at
								' the end.
								If aIsStrCadastre = 1 Then
									If aiIndexe = 0 Then
										VBCGenCadastre(pCadastre, gpxGlo, Val(NomVar.Chars(1)), 1)
									Else
										VBCGenCadastre(pCadastre, gpxGlo, Val(NomVar.Chars(1)), aiIndexe)
									End If
									sVal = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(pCadastre)
									System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pCadastre)
								Else
									bCadastre = 1
									sVal = "}" & "{\cs15\cf2\insrsid3157481\charrsid2320518 "

									If NomVar.IndexOf("B_241") > 0 Then
										sVal &= ModCalcul.GetCadastre(TabVarClause, TabValVarClause, NomVar.Substring(0, 4), "2", sIndex)
									Else
										sVal &= ModCalcul.GetCadastre(TabVarClause, TabValVarClause, NomVar.Substring(0, 4), "", sIndex)
									End If

									sVal &= "}" & "\pard \qj \li0\ri0\widctlpar\aspalpha\aspnum\faauto\adjustright\rin0\lin0\itap0\pararsid1459013 {\cs15\cf2\insrsid6518292 "
								End If

							ElseIf NomVar = ":V_10.1" Then
								' :V_10.1 takes the second command-line argument through
								' FormatDate, or "---" when it is empty.
								sVal = gCmdArgs(1)
								If sVal = "" Then
									sVal = "---"
								Else
									sVal = FormatDate(sVal)
								End If
							ElseIf NomVar = ":V_41.1" Then
								Try
									' :V_41.1 is the signature year in words; on failure the
									' fetched value is kept.
									sVal = GetAnneeSignature()
								Catch ex As Exception
									sVal = TabValVarClause(iDerVar)
								End Try
							ElseIf TabValVarClause(iDerVar) <> "" Then
								' A fetched value wins. For RAO and SPROD runs, name-type
								' references (H_6, F_6, M_5, HP_6, FP_6) get a leading \b unless
								' config NomGras is "0".
								sVal = TabValVarClause(iDerVar)
								' On effectue le traitement Variable pour RAO et SPROD
								' Seul les variables réf sont concernées dans Word.
								If iDebVar = 0 And (gCmdArgs(0) = "RAO" Or gCmdArgs(0) = "SPROD") And (NomVar.IndexOf("H_6.") > 0 Or NomVar.IndexOf("F_6.") > 0 Or NomVar.IndexOf("M_5.") > 0 Or NomVar.IndexOf("HP_6.") > 0 Or NomVar.IndexOf("FP_6.") > 0) Then
									If ModConfig.GetAuthenticConfig("NomGras") <> "0" Then
										sVal = "\b " & sVal
									End If
								End If
							ElseIf iDebVar = 0 AndAlso (NomVar.IndexOf("B_2.") > 0 Or NomVar.IndexOf("B_3.") > 0 Or NomVar.IndexOf("B_112.") > 0 Or NomVar.IndexOf("B_134.") > 0 Or NomVar.IndexOf("S_12.") > 0 Or NomVar.IndexOf("S_13.") > 0 Or NomVar.IndexOf("S_14.") > 0 Or NomVar.IndexOf("S_15.") > 0 Or NomVar.IndexOf("B_603_") > 0 Or NomVar.IndexOf("B_612_") > 0) Then
								' For these listed variables an unfilled "@@@" becomes a hidden
								' empty marker, so nothing visible stands in the result; any other
								' unfilled value shows "---".
								sVal = sVal.Replace("@@@", "{\v\cf2\insrsid9646666\charrsid16717610  }")
							Else
								sVal = sVal.Replace("@@@", "---")
							End If


							vOldString = vOldString.Insert(i, sVal)
						End If
					End If

				Next

				BlocRtf = vOldString.ToString

			End If
			' Links whose tooltip starts with protect- are routed to calcul.doc whatever their
			' type.
			BlocRtf = BlocRtf.Replace("""monlien.doc"" \\o ""protect-", """calcul.doc"" \\o ""protect-")

			If bCadastre = 1 Then
				' After cadastre text the \f36 font-table entry is forced to the one written
				' below: an existing \f36 inside the font table (before ";}}") is replaced unless
				' it already names that font, otherwise the entry is inserted after the entry
				' found by the font-name search.
				iDebVarFinal = BlocRtf.IndexOf("{\fonttbl")
				iRetVB = BlocRtf.IndexOf(";}}", iDebVarFinal)
				i = BlocRtf.IndexOf("{\f36", iDebVarFinal)
				If i > iDebVarFinal And iRetVB > i Then
					m = BlocRtf.IndexOf(";}", i)
					Dim BlocTmp As String = BlocRtf.Substring(i, (m + 2) - i)
					If BlocTmp.IndexOf("Verdana") < 0 Then
						BlocRtf = BlocRtf.Remove(i, (m + 2) - i)
						BlocRtf = BlocRtf.Insert(i, "{\f36\fswiss\fcharset0\fprq2{\*\panose 020b0604030504040204}Verdana;}")
					End If
				Else
					i = BlocRtf.IndexOf("Times New Roman")
					i = BlocRtf.IndexOf(";}", i)
					BlocRtf = BlocRtf.Insert(i + 2, "{\f36\fswiss\fcharset0\fprq2{\*\panose 020b0604030504040204}Verdana;}")
				End If
			End If

		Catch exErreur As Exception
			' The half-processed block is also put on the clipboard as text and returned as it
			' stood at the failure.
			MsgBoxTrace("Clause mal formée :" & aFileName)
			gDataObjOut.SetData(DataFormats.Text, False, BlocRtf)
			ClipboardSetDataObjectSecure(gDataObjOut, True)
			'Le bloc n'est pas vidé pour permettre la copie artistique
		End Try
		Return BlocRtf
	End Function

	Public Function GetAnneeSignature() As String
		Try
			' gDatesSignatures(0) is read as dd/mm/yyyy, characters 6 to 9 being the year; no date
			' or any parsing error gives the current year.
			If gDatesSignatures(0) Is Nothing OrElse gDatesSignatures(0) = "" Then
				Return FormatAnneeSignature(System.DateTime.Now.Year)
			Else
				Return FormatAnneeSignature(CInt(gDatesSignatures(0).Substring(6, 4)))
			End If
		Catch ex As Exception
			WriteTrace("Erreur GetAnneeSignature : " & ex.Message)
			Return FormatAnneeSignature(System.DateTime.Now.Year)
		End Try
	End Function

	Public Function FormatAnneeSignature(pAnnee As Integer) As String
		Dim lAnneeTxt As String
		' Upper-casing lets the MILLE test below match the words EnLettres produces.
		lAnneeTxt = Authentic.Utile.IntegerEx.EnLettres(pAnnee, Authentic.Utile.IntegerEx.FormatOptions.None)
		lAnneeTxt = lAnneeTxt.ToUpper()
		'Sauf si la variable S_74 vaut MILLE, on utilise la notation MIL et non MILLE
		Try
			If Not GetVariable(":S_74.1") = "MILLE" Then
				lAnneeTxt = lAnneeTxt.Replace("MILLE", "MIL")
			End If
		Catch ex As Exception
			lAnneeTxt = lAnneeTxt.Replace("MILLE", "MIL")
		End Try
		Return lAnneeTxt
	End Function


	''' <summary>
	''' Loads the signature dates from the acte's DtRepActe file, or from the dossier DtRep file
	''' when it does not exist, and traces them. When neither a VICD date nor a first signature date
	''' is known, the first hyperlink whose address contains V_41 and whose text differs from the
	''' current year in words gets that text and is unhidden; the loop stops after that single
	''' update.
	''' </summary>
	Public Sub LireDateSignature()
		Dim DateVicd As String
		Try
			'On lit le DtRepActe s'il existe, sinon le DtRep
			WriteTrace("LireDateSignature")
			If System.IO.File.Exists("C:\Pelvimex\Authentic\Fichiers\" & GetDtRepActeName()) Then
				LireDateSignatureDuFichier("C:\Pelvimex\Authentic\Fichiers\" & GetDtRepActeName())
			Else
				LireDateSignatureDuFichier("C:\Pelvimex\Authentic\Fichiers\" & GetDtRepName())
			End If


			For Each DateSign As String In gDatesSignatures
				If DateSign IsNot Nothing Then
					WriteTrace("Date de signature : " & DateSign)
				End If
			Next
			DateVicd = gDatesignatureVICD
			WriteTrace("VICD : " & DateVicd)

			If DateVicd.Trim = "" OrElse DateVicd.Trim = "---" Then
				If gDatesSignatures(0) Is Nothing OrElse gDatesSignatures(0) = "" Then
					'On prend la date du jour
					Dim sDtSignTxt As String = FormatAnneeSignature(System.DateTime.Now.Year)
					Dim hypPoureachInsee As Microsoft.Office.Interop.Word.Hyperlink

					For Each hypPoureachInsee In gMonWord.ActiveDocument.Hyperlinks
						If hypPoureachInsee.Address.IndexOf("V_41") > 0 Then
							If Trim(hypPoureachInsee.TextToDisplay) <> sDtSignTxt Then
								hypPoureachInsee.TextToDisplay = sDtSignTxt
								hypPoureachInsee.Range.Font.Hidden = 0
								Exit For
							End If
						End If
					Next
				End If
			End If
		Catch ex As Exception
			WriteTrace("Erreur dans le traitement de date de signature : " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Fills gDatesSignatures(0..4) from "&lt;DTESIG1".."&lt;DTESIG5" lines and gDatesignatureVICD
	''' from "&lt;VICD" lines; later lines overwrite earlier ones, and the array must already hold
	''' five slots. The reader is closed in Finally.
	''' </summary>
	Public Sub LireDateSignatureDuFichier(pFichier As String)
		Dim Fichier As StreamReader = Nothing
		If File.Exists(pFichier) Then
			Dim Line As String = ""
			Dim Start As Integer
			Dim Endbal As Integer
			Try
				Fichier = New StreamReader(pFichier)
				While Not Fichier.Peek() < 0
					Line = Fichier.ReadLine()

					If Line.StartsWith("<DTESIG1") Then
						' Takes the 10 characters starting at offset 11, three characters after
						' the 8-character tag.
						gDatesSignatures(0) = Line.Substring(11, 10)
					ElseIf Line.StartsWith("<DTESIG2") Then
						gDatesSignatures(1) = Line.Substring(11, 10)
					ElseIf Line.StartsWith("<DTESIG3") Then
						gDatesSignatures(2) = Line.Substring(11, 10)
					ElseIf Line.StartsWith("<DTESIG4") Then
						gDatesSignatures(3) = Line.Substring(11, 10)
					ElseIf Line.StartsWith("<DTESIG5") Then
						gDatesSignatures(4) = Line.Substring(11, 10)
					ElseIf Line.StartsWith("<VICD") Then
						Try
							' The VICD value is the text between the first '>' and the next '<',
							' e.g. "<VICD>abc</VICD>" gives "abc"; a line without them is traced
							' and skipped.
							Start = Line.IndexOf(">") + 1
							Endbal = Line.IndexOf("<", Start) - 1
							gDatesignatureVICD = Line.Substring(Start, Endbal - Start + 1)
						Catch ex As Exception
							WriteTrace("Echec de récupération de la VICD")
						End Try
					End If
				End While
			Catch ex As Exception
				WriteTrace("Lecture date de signature dans " & pFichier & " impossible : " & ex.Message)
			Finally
				If Fichier IsNot Nothing Then Fichier.Close()
			End Try

		End If
	End Sub

	Public Function GetDtRepActeName() As String
		Return String.Format("DtRepActe_{0}.txt", gNumActe)
	End Function

	Public Function GetDtRepName() As String
		' Lower-cases both parts and strips "dossier" and "sous", e.g. "Dossier12" and "Sous3"
		' give "DtRep_12_3.txt".
		Return String.Format("DtRep_{0}_{1}.txt", gDosActe.ToLower().Replace("dossier", ""), gSDosActe.ToLower().Replace("sous", ""))
	End Function

	''' <summary>
	''' Rewrites "dd/mm/yyyy" as day, French month name and year, e.g. "05/08/XXXX" gives "5 août
	''' XXXX": CInt drops the day's leading zero and the year is copied as written. An unknown month
	''' keeps its digits, and any failure (no slashes, non-numeric day) returns the input unchanged.
	''' </summary>
	Public Function FormatDate(ByVal aValVar As String) As String
		Dim sTfVar As String = aValVar
		Try
			Dim iIdx1 As Integer = aValVar.IndexOf("/")
			Dim iIdx2 As Integer = aValVar.LastIndexOf("/")
			If iIdx1 > 0 And iIdx2 > 0 And iIdx2 > iIdx1 Then
				Dim value As String = aValVar.Substring(iIdx1 + 1, iIdx2 - iIdx1 - 1)
				Select Case value
					Case "01" : value = "janvier" : Exit Select
					Case "02" : value = "février" : Exit Select
					Case "03" : value = "mars" : Exit Select
					Case "04" : value = "avril" : Exit Select
					Case "05" : value = "mai" : Exit Select
					Case "06" : value = "juin" : Exit Select
					Case "07" : value = "juillet" : Exit Select
					Case "08" : value = "août" : Exit Select
					Case "09" : value = "septembre" : Exit Select
					Case "10" : value = "octobre" : Exit Select
					Case "11" : value = "novembre" : Exit Select
					Case "12" : value = "décembre" : Exit Select
				End Select
				sTfVar = CInt(aValVar.Substring(0, iIdx1)) & " " & value & " " & aValVar.Substring(iIdx2 + 1)
			End If

		Catch ex As Exception
		End Try
		Return sTfVar
	End Function

	''' <summary>
	'''   Moulinette de la clause.
	'''   Modification de styles et autres.
	''' </summary>
	''' <param name="BlocRtf">   Texte à modifier.   </param>
	Public Function MoulRtf(ByVal BlocRtf As String) As String
		' Normalises clause RTF for the acte: CRLF removed, rtlch runs stripped, left alignment
		' turned to justified, page margins fixed, a light grey colour added after the 192 grey
		' entry when absent, "\_\_\_" turned to "---" and widow control switched off. With
		' gRetrait > 0 positive first-line indents are removed as well. Empty input is returned as
		' is.
		Dim i As Integer
		Dim j As Integer

		If BlocRtf = "" Then
			Return BlocRtf
		End If

		BlocRtf = BlocRtf.Replace(vbNewLine, "")

		BlocRtf = RemoveRtlchRtf(BlocRtf)

		BlocRtf = BlocRtf.Replace(" \ql", " \qj")
		BlocRtf = BlocRtf.Replace(" \ltrpar\ql", " \ltrpar\qj")

		i = BlocRtf.IndexOf("\margl")
		If i > 0 Then
			' \marglsxn is a section margin and is left alone; otherwise everything from \margl to
			' the next space, which normally spans all page margin words, becomes
			' 3119/567/1418/1418 twips, i.e. 5.5, 1, 2.5 and 2.5 cm at 567 twips per centimetre,
			' the same margins VBRazRao sets.
			If Not BlocRtf.Substring(i, 9) = "\marglsxn" Then
				j = BlocRtf.IndexOf(" ", i)
				BlocRtf = BlocRtf.Remove(i, j - i)
				BlocRtf = BlocRtf.Insert(i, "\margl3119\margr567\margt1418\margb1418")
			End If
		End If

		i = BlocRtf.IndexOf("\red230\green230\blue230;")
		If i < 0 Then
			BlocRtf = BlocRtf.Replace("\red192\green192\blue192;", "\red192\green192\blue192;\red230\green230\blue230;")
		End If

		' Modifications pour la gestion des tirets bas
		BlocRtf = BlocRtf.Replace("\_\_\_", "---")
		BlocRtf = BlocRtf.Replace("\widctlpar", "\nowidctlpar")

		If gRetrait > 0 Then
			' \field and "\fi-" are masked first so the "\fi" search below only meets first-line
			' indents with a positive value; both masks are undone after the loop.
			BlocRtf = BlocRtf.Replace("\field", "\dleif")
			BlocRtf = BlocRtf.Replace("\fi-", "\f-i")


			' Backward scan: the value is the text up to the next '\', accepted only when it
			' round-trips through CInt unchanged, e.g. "\fi720\li0" gives "720"; every "\fi720" in
			' the block is then removed and i moved back by the characters removed. A value like
			' "0720" fails the test and "720 x" throws, so both are kept.
			i = BlocRtf.LastIndexOf("\fi")
			While i > 1
				Dim IidxJstInt As Integer = BlocRtf.IndexOf("\", i + 1)
				If IidxJstInt - i - 3 > 0 Then
					Dim valFi As String = BlocRtf.Substring(i + 3, IidxJstInt - i - 3)
					Try
						If CStr(CInt(valFi)) = valFi Then
							Dim ibuff As Integer = BlocRtf.Length
							BlocRtf = BlocRtf.Replace("\fi" & valFi, "")
							i = i - (ibuff - BlocRtf.Length)
						End If
					Catch ex As Exception

					End Try
				End If
				If i > 1 Then
					i = BlocRtf.LastIndexOf("\fi", i - 1)
				End If
			End While
			BlocRtf = BlocRtf.Replace("\dleif", "\field")
			BlocRtf = BlocRtf.Replace("\f-i", "\fi-")


			' The right single quote escape becomes a plain apostrophe only under gRetrait > 0.
			BlocRtf = BlocRtf.Replace("\u8217", "'")
		End If
		Return BlocRtf
	End Function

	''' <summary>
	'''   Supprime tous les champs ADDIN du rtf.
	''' </summary>
	''' <param name="BlocRtf">   Contenu du clipboard.   </param>
	''' <returns>  Contenu Clipboard modifié   </returns>
	Public Function RemoveAddinRtf(ByVal BlocRtf As String) As String
		' Removes every ADDIN field group. Offsets come from the unchanged input and the scan runs
		' from the last ADDIN backwards, so removals in the builder never shift offsets still to
		' process. ADDIN INDEXE fields end after "GEFORMAT }}" plus an empty "{\fldrslt }}" when
		' one follows, others at the empty "{\fldrslt }}"; the removed length is j + 12 - i. On
		' error the part processed so far is returned.
		Dim i As Integer
		Dim j As Integer
		Dim vOldString As StringBuilder = Nothing
		Try

			vOldString = New StringBuilder(BlocRtf)
			i = BlocRtf.LastIndexOf("ADDIN")
			While (i > 0)
				If BlocRtf.IndexOf("ADDIN INDEXE", i) = i Then
					i = BlocRtf.LastIndexOf("{\field", i)
					j = BlocRtf.IndexOf("GEFORMAT }}", i)
					If BlocRtf.Substring(j + 11, 12) = "{\fldrslt }}" Then
						j += 11
					End If
				Else
					i = BlocRtf.LastIndexOf("{\field", i)
					j = BlocRtf.IndexOf("{\fldrslt }}", i)

				End If

				vOldString = vOldString.Remove(i, j + 12 - i)
				i = BlocRtf.LastIndexOf("ADDIN", i)

			End While
		Catch ex As Exception
			WriteTrace(" Echec RemoveAddinRtf")
			WriteTraceException(ex)
		End Try
		BlocRtf = vOldString.ToString
		Return BlocRtf
	End Function

	''' <summary>
	'''   Supprimer les data field
	''' </summary>
	''' <param name="BlocRtf">   Contenu du clipboard.   </param>
	''' <returns>  Contenu Clipboard modifié   </returns>
	Public Function RemoveDataFieldRtf(ByVal BlocRtf As String, ByVal PosDeb As Integer) As String
		Dim posA, posB, posC As Integer
		' Removes the group opening at the '{' before the first \insrsid after PosDeb, through the
		' first "}}" after PosDeb, only when a " {\*\datafield" lies between them; otherwise the
		' block is returned unchanged.
		posA = BlocRtf.IndexOf("\insrsid", PosDeb)
		posA = BlocRtf.LastIndexOf("{", posA)
		posB = BlocRtf.IndexOf(" {\*\datafield", PosDeb)
		posC = BlocRtf.IndexOf("}}", PosDeb)
		If posA < posB And posB < posC Then
			BlocRtf = BlocRtf.Remove(posA, posC - posA + 2)
		End If
		Return BlocRtf
	End Function

	''' <summary>
	'''   insertion de suite une balise 
	''' </summary>
	''' <param name="asNomMenu">   </param>
	''' <param name="aiIndexe">   </param>
	Public Sub VBInsertBalise(ByVal asNomMenu As String, ByVal aiIndexe As Integer)

		' Inserts a "menu-index-." marker for a menu without clauses: registered with
		' InsertMenuInTab, then pasted as an empty ADDIN field wrapped in the header template when
		' buffering is off and no provider is active, queued in gAglaeBuffer with a provider, or
		' handed to BufferBalise when buffering is on.
		InsertMenuInTab(asNomMenu, aiIndexe, ".", ModNewRao.gNewLastMenuRao, ModNewRao.gNewLastIndexRao)
		If gBufferActif = 0 Or gBufferFlag = 0 Then
			If gRaoAglaeProvider.Activated = False Then
				Dim strCode As String
				strCode = gStrDebClause & "{\field{\*\fldinst {\v\insrsid8653747  ADDIN " & asNomMenu & "-" & aiIndexe & "-" & ". \\* MERGEFORMAT }}{\fldrslt }}"
				strCode = strCode & "}"
				PutToClipRtf(gActe0Doc.Name, gActe0Win, strCode, "Balise:" & asNomMenu & "-" & aiIndexe & "-.", 0)
				Authentic.Utile.Design.Developpeur.ppancrace.ToDo("manque le bookmark Sel pour faire fonctionner NewPutToClipRtf", False)
			Else
				gAglaeBuffer.AddToBuffer(asNomMenu, aiIndexe)
			End If
		Else
			BufferBalise(asNomMenu, aiIndexe)
		End If

	End Sub

	''' <summary>
	'''   retrouve le nom menu-i de la clause courrante
	''' </summary>
	''' <returns>   0   </returns>
	Public Function VBRecupClauseName(ByVal aName As String, ByVal aiIndexe As Integer) As Integer
		' Hides gRaoTermo, cuts the document at the given menu with VBRecupClauseRtf, truncates
		' gTabInsertNomClause at the clause name it reports (nothing when it reports "") and sets
		' gRecupAsBeenMade; returns VBRecupClauseRtf's value.
		Dim Iret As Integer
		Dim RetRecup As String = Nothing

		gRaoTermo.HideMe()
		Iret = VBRecupClauseRtf(aName, aiIndexe, RetRecup)
		RemoveInsertClauseFromMenuClause(RetRecup)
		gRecupAsBeenMade = 1
		Return Iret

	End Function

	''' <summary>
	'''   retrouve le nom menu-i de la clause courrante
	''' </summary>
	''' <returns>   0   </returns>
	Public Function VBRecupClause() As Integer
		Dim aMenu As String
		Dim j As Integer
		Dim m As Integer

		' The native menu name is copied and released before use; the index comes from VBCIndex.
		aMenu = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(gpxRao.VBCWhatToAff.VbMenuNom)
		System.Runtime.InteropServices.Marshal.FreeCoTaskMem(gpxRao.VBCWhatToAff.VbMenuNom)
		j = gpxRao.VBCIndex.VbIdxNum


		m = VBRecupClauseName(aMenu, j)


		Return m

	End Function


	''' <summary>
	'''   init du Rtf au demarage
	''' </summary>
	Public Sub VBInitRtf()
		' Loads the header template once into gStrDebClause (ASCII) and normalises it like a
		' clause; the placeholder and marker blocks built elsewhere start with it, so this must
		' run before any clause is inserted.
		Dim StreamClause As New StreamReader("C:\Pelvimex\Authentic\exe\DebClauseNew.rtf", System.Text.Encoding.ASCII)
		gStrDebClause = StreamClause.ReadToEnd
		StreamClause.Close()
		gStrDebClause = MoulRtf(gStrDebClause)
		gStrDebClause = InsertRtfStyle(gStrDebClause)
	End Sub

	''' <summary>
	'''   Supprimer le "\par" en bout de rtf
	''' </summary>
	''' <param name="BlocRtf">   Contenu du clipboard.   </param>
	''' <returns>   </returns>
	Public Function RtfRemoveRcFin(ByVal BlocRtf As String) As String
		Dim posA As Integer
		' Removes the five characters "\par " of the last "\par }}", leaving the block ending in
		' "}}".
		posA = BlocRtf.LastIndexOf("\par }}")
		If posA > -1 Then
			BlocRtf = BlocRtf.Remove(posA, 5)
		End If
		Return BlocRtf
	End Function

	''' <summary>
	''' Copies the document as RTF, walks its ADDIN fields in order and memorises for each a
	''' standalone RTF of that clause (document header, paragraph properties, content up to the next
	''' field). It then cuts the document at the first field of menu-index or, failing that, at the
	''' field of the entry after gCurentMenu, by deleting everything and pasting back the part
	''' before it. aNomClauseToDel returns the name cut at, or "" and the cursor goes to the end.
	''' Clipboard and companion window are restored; the Integer default 0 is returned.
	''' </summary>
	Public Function VBRecupClauseRtf(ByVal aNomMenu As String, ByVal aiIndexe As Integer, ByRef aNomClauseToDel As String) As Integer

		Dim sResCA As String
		Dim BlocRtf As String = ""
		Dim posA, posB, posC, i, j As Integer
		Dim BlocRtfVal As String
		Dim posD, posE As Integer
		Dim posStyle, posLang, posEspace As Integer
		Dim ContentboundFirstClause As Integer = 0
		Dim ContentboundSecondClause As Integer = 0
		Dim sBlocRtfFile As String = ""

		MemoSwitchAff(True)
		'Get du contenu du clipboard
		Dim sClipBoard As String
		Dim BufVarIdx As Integer
		Dim iPosVarVal As Integer
		Dim sNumClause As Integer
		Dim iIsFirstClause As Integer
		Dim iNextIsFirstClause As Integer
		Dim sCurentMenuToDel As String
		Dim sNextMenuToDel As String

		' The user's clipboard is saved before the document is copied through it, and restored at
		' the end.
		sClipBoard = GetClipRtf()

		aNomClauseToDel = ""
		sCurentMenuToDel = ""
		sNextMenuToDel = ""

		' On copie le document dans le clipboard
		ContentCopySecure(gActe0Doc)

		BlocRtf = GetClipRtf()



		' Line breaks are removed so control words searched below are contiguous; RtfRemoveRcFin
		' then drops the final \par.
		BlocRtf = BlocRtf.Replace(vbNewLine, "")

		BlocRtf = RtfRemoveRcFin(BlocRtf)

		' IndexOf gives -1 when absent, so a missing ADDIN yields 5; the loop test j > 5 and the
		' tail test i > 5 rely on this. i and j are the starts of the names of the current and the
		' next field.
		i = BlocRtf.IndexOf("ADDIN ") + 6
		j = -1
		If i > -1 Then

			j = BlocRtf.IndexOf("ADDIN ", i) + 6
		End If


		sNumClause = -1
		iPosVarVal = 0
		iIsFirstClause = 0
		iNextIsFirstClause = 0


		While j > 5
			Rem 2 - Debut de la clause - Un field

			posA = BlocRtf.LastIndexOf("{\field", i)


			' posA and posB are the '{\field' starts of the current and next field; the current
			' clause's content lies between them.
			posB = BlocRtf.LastIndexOf("{\field", j)


			Rem 3 - Fin de la clause - un autre field
			Dim idxPremierCaractereNonVideAVantChamp As Integer = posA
			' Steps back over complete groups ending right before the field, to the first point
			' where other content precedes it; staying at posA means the field opens its
			' paragraph.
			While BlocRtf.Chars(idxPremierCaractereNonVideAVantChamp - 1) = "}"
				idxPremierCaractereNonVideAVantChamp = DebSequenceRtf(BlocRtf, idxPremierCaractereNonVideAVantChamp - 1)
			End While
			Rem 4 - ce qui précède le dernier field.
			If sBlocRtfFile = "" Then
				' The header is taken once: everything before the \pard\plain preceding the first
				' field, cut earlier at the \pard\plain before an "\{ENT:" label when one is
				' present.
				sBlocRtfFile = BlocRtf.Substring(0, BlocRtf.LastIndexOf("\pard\plain", idxPremierCaractereNonVideAVantChamp))
				posD = sBlocRtfFile.IndexOf("\{ENT:")
				If posD > 0 Then
					sBlocRtfFile = sBlocRtfFile.Substring(0, sBlocRtfFile.LastIndexOf("\pard\plain", posD)) ' mise en forme du début du menu
				End If
				' With gPolice = 1, the control words between the last space and
				' "\lang1036\langfe1036" in the first style definition are removed from the
				' header.
				If gPolice = 1 Then

					posStyle = sBlocRtfFile.IndexOf("{\stylesheet")
					posLang = sBlocRtfFile.IndexOf("\lang1036\langfe1036", posStyle)
					posEspace = sBlocRtfFile.LastIndexOf(" ", posLang)
					If posLang - posEspace - 1 > 0 Then
						sBlocRtfFile = sBlocRtfFile.Remove(posEspace + 1, posLang - posEspace - 1)
					End If
				End If
				sBlocRtfFile = RemoveAllCommentRtf(sBlocRtfFile)
			End If

			Rem 5 - Valeur de la variable

			BufVarIdx = BlocRtf.LastIndexOf("\pard", idxPremierCaractereNonVideAVantChamp)

			' Paragraph properties from the last \pard before the clause up to the space after its
			' \pararsid are put in front of the content; without \pararsid a single space is used.
			posE = BlocRtf.IndexOf("\pararsid", BufVarIdx)
			If posE < 0 Then
				BlocRtfVal = sBlocRtfFile & " " & BlocRtf.Substring(posA, posB - posA) & "}"
			Else
				posE = BlocRtf.IndexOf(" ", posE)
				BlocRtfVal = sBlocRtfFile & BlocRtf.Substring(BufVarIdx, posE + 1 - BufVarIdx) & BlocRtf.Substring(posA, posB - posA) & "}"
			End If

			Rem 6 - Nom de la clause
			posC = BlocRtf.IndexOf(" \\* MERGEFORMAT }}", i)
			' Name between "ADDIN " and " \\* MERGEFORMAT }}", with RTF-escaped backslashes
			' collapsed, e.g. "RAO-2-\\S\\ABC" gives "RAO-2-\S\ABC".
			sResCA = BlocRtf.Substring(i, posC - i)
			sResCA = sResCA.Replace("\\", "\")


			Rem On recherche le menu clause à supprimer

			If ContentboundFirstClause = 0 And sResCA.IndexOf(aNomMenu & "-" & aiIndexe.ToString & "-") = 0 Then
				' iIsFirstClause is set only when the target is the very first field and nothing
				' precedes it in its paragraph; the delete step then leaves the document empty
				' instead of pasting a prefix.
				If iPosVarVal = 0 Then
					If idxPremierCaractereNonVideAVantChamp = posA Then
						iIsFirstClause = 1
					End If
				End If
				ContentboundFirstClause = posA
				sCurentMenuToDel = sResCA
			End If


			' The fallback target is the entry right after gCurentMenu, read only while that
			' position is within gNbInsertClause.
			If gCurentMenu + 1 <= gNbInsertClause Then
				If ContentboundSecondClause = 0 And sResCA = gTabInsertNomClause(gCurentMenu + 1) Then
					If iPosVarVal = 0 Then
						iNextIsFirstClause = 1
					End If
					ContentboundSecondClause = posA
					sNextMenuToDel = sResCA
				End If
			End If

			'Sauvegarde de la clause en mémoire

			If gTabMemNomClause IsNot Nothing Then
				' Slot choice: the slot already holding this name, else the first blank slot, else
				' a new slot appended to both arrays.
				sNumClause = Array.IndexOf(gTabMemNomClause, sResCA)

				'On recupere le premier index vacant
				If sNumClause = -1 Then
					sNumClause = Array.IndexOf(gTabMemNomClause, "")
				End If
			End If

			If sNumClause = -1 Then
				gNbMemClause = gNbMemClause + 1
				ReDim Preserve gTabMemValClause(gNbMemClause)
				ReDim Preserve gTabMemNomClause(gNbMemClause)
				sNumClause = gNbMemClause
			End If

			' A clause whose visible text (hidden runs removed) is empty is skipped when the
			' chosen slot is not the last, keeping that slot's previous content; in the last slot
			' it is stored anyway.
			If gNbMemClause > sNumClause AndAlso RtfToTxt(BlocRtfVal) = "" Then
			Else
				gTabMemValClause(sNumClause) = BlocRtfVal
				gTabMemNomClause(sNumClause) = sResCA
			End If

			' The next field becomes the current one; iPosVarVal counts the fields seen.
			posA = posB
			posB = BlocRtf.IndexOf("{\field{\*\fldinst {\v\insrsid", posA + 1)
			i = j
			j = BlocRtf.IndexOf("ADDIN ", i) + 6
			iPosVarVal = iPosVarVal + 1

		End While


		' The last field has no successor, so its clause runs to the end of the document; the
		' header is computed here when the document holds a single field.
		If i > 5 Then

			posA = BlocRtf.LastIndexOf("{\field", i)

			If sBlocRtfFile = "" Then
				Dim idxDebChamp As Integer = i
				If BlocRtf.Chars(posA - 1) = "}" Then
					idxDebChamp = DebSequenceRtf(BlocRtf, posA - 1)
				End If


				sBlocRtfFile = BlocRtf.Substring(0, BlocRtf.LastIndexOf("\pard\plain", idxDebChamp))
				posD = sBlocRtfFile.IndexOf("\{ENT:")
				If posD > 0 Then
					sBlocRtfFile = sBlocRtfFile.Substring(0, sBlocRtfFile.LastIndexOf("\pard\plain", posD)) ' mise en forme du début du menu
				End If
				If gPolice = 1 Then
					posStyle = sBlocRtfFile.IndexOf("{\stylesheet")
					posLang = sBlocRtfFile.IndexOf("\lang1036\langfe1036", posStyle)
					posEspace = sBlocRtfFile.LastIndexOf(" ", posLang)
					If posLang - posEspace - 1 > 0 Then
						sBlocRtfFile = sBlocRtfFile.Remove(posEspace + 1, posLang - posEspace - 1)
					End If
				End If
			End If

			BufVarIdx = BlocRtf.LastIndexOf("\pard", i)


			posE = BlocRtf.IndexOf("\pararsid", BufVarIdx)
			If posE < 0 Then
				BlocRtfVal = sBlocRtfFile & " " & BlocRtf.Substring(posA)
			Else
				posE = BlocRtf.IndexOf(" ", posE)
				BlocRtfVal = sBlocRtfFile & BlocRtf.Substring(BufVarIdx, posE + 1 - BufVarIdx) & BlocRtf.Substring(posA)
			End If
			posC = BlocRtf.IndexOf(" \\* MERGEFORMAT }}", i)
			sResCA = BlocRtf.Substring(i, posC - i)
			sResCA = sResCA.Replace("\\", "\")

			If ContentboundFirstClause = 0 And sResCA.IndexOf(aNomMenu & "-" & aiIndexe.ToString & "-") = 0 Then
				If iPosVarVal = 0 Then
					iIsFirstClause = 1
				End If
				ContentboundFirstClause = posA
				sCurentMenuToDel = sResCA
			End If


			If gCurentMenu + 1 <= gNbInsertClause Then
				If ContentboundSecondClause = 0 And sResCA = gTabInsertNomClause(gCurentMenu + 1) Then
					If iPosVarVal = 0 Then
						iNextIsFirstClause = 1
					End If
					ContentboundSecondClause = posA
					sNextMenuToDel = sResCA
				End If
			End If

			'Sauvegarde de la clause en mémoire

			If gTabMemNomClause IsNot Nothing Then
				sNumClause = Array.IndexOf(gTabMemNomClause, sResCA)

				'On récupere le premier index vacant
				If sNumClause = -1 Then
					sNumClause = Array.IndexOf(gTabMemNomClause, "")
				End If
			End If

			If sNumClause = -1 Then
				gNbMemClause = gNbMemClause + 1
				ReDim Preserve gTabMemValClause(gNbMemClause)
				ReDim Preserve gTabMemNomClause(gNbMemClause)
				sNumClause = gNbMemClause
			End If

			If gNbMemClause > sNumClause AndAlso RtfToTxt(BlocRtfVal) = "" Then
			Else
				gTabMemValClause(sNumClause) = BlocRtfVal
				gTabMemNomClause(sNumClause) = sResCA
			End If


			iPosVarVal = iPosVarVal + 1

		End If

		Rem 7 - Delete
		If ContentboundFirstClause > 0 Then

			' The whole content is deleted; unless the cut field was first, the RTF before it,
			' closed with "}", is pasted back through EcritClip, so everything from the cut field
			' on disappears.
			gActe0Doc.Content.Delete()
			If iIsFirstClause = 0 Then
				BlocRtf = BlocRtf.Substring(0, ContentboundFirstClause) & "}"
				EcritClip(BlocRtf)
				Dim iRetVB1 As Integer = gActe0Doc.ActiveWindow.View.DisplaySmartTags
				' The smart-tag display settings are read before the paste and put back after it.
				Dim iRetVB2 As Integer = gMonWord.Options.LabelSmartTags
				Try
					gActe0Doc.ActiveWindow.Selection.Paste()
				Catch ex As Exception
				End Try
				gActe0Doc.ActiveWindow.View.DisplaySmartTags = iRetVB1
				gMonWord.Options.LabelSmartTags = iRetVB2
			End If
			aNomClauseToDel = sCurentMenuToDel

		Else

			' Same cut at the field of the following entry when the menu itself has no field in
			' the document.
			If ContentboundSecondClause > 0 Then ' Supprimer la clause suivante existante
				gActe0Doc.Content.Delete()
				If iNextIsFirstClause = 0 Then
					BlocRtf = BlocRtf.Substring(0, ContentboundSecondClause) & "}"

					EcritClip(BlocRtf)
					Dim iRetVB1 As Integer = gActe0Doc.ActiveWindow.View.DisplaySmartTags
					Dim iRetVB2 As Integer = gMonWord.Options.LabelSmartTags
					gActe0Doc.ActiveWindow.View.DisplaySmartTags = False
					gMonWord.Options.LabelSmartTags = False
					gActe0Doc.ActiveWindow.Selection.Paste()
					gActe0Doc.ActiveWindow.View.DisplaySmartTags = iRetVB1
					gMonWord.Options.LabelSmartTags = iRetVB2
				End If
				aNomClauseToDel = sNextMenuToDel
			Else
				' Nothing to cut: the selection is moved to the end of the document.
				gActe0Doc.ActiveWindow.Selection.EndKey(Word.WdUnits.wdStory, Word.WdMovementType.wdMove)
			End If

		End If

		SetClipRtf(sClipBoard)

		MemoSwitchAff(False)

	End Function

	''' <summary>
	'''   mets le pointeur en debut de document 
	''' </summary>
	''' <returns>   2    </returns>
	Public Function VBPosToStartDoc() As Integer
		' Moves the selection to the start of the acte window's story and returns the value
		' HomeKey reports.
		VBPosToStartDoc = gActe0Win.Selection.HomeKey(Word.WdUnits.wdStory, Word.WdMovementType.wdMove)
	End Function


	Public Sub VBSetCheck()
		' gCheckDoc = 1 makes VBPosToMenuName search the cached RTF copy instead of running the
		' Word macro.
		gCheckDoc = 1
	End Sub

	Public Sub VBResetCheck()
		' Clearing gStrDocRtf forces the next search to copy the document again.
		gCheckDoc = 0
		gStrDocRtf = ""
	End Sub

	''' <summary>
	'''   positionnement du texte au menu demandé
	''' </summary>
	''' <returns>   0   </returns>
	Public Function VBRaoPosToMenu(ByVal aName As String, ByVal aiIndexe As Integer) As Integer
		' A presence test that does not move the selection: the document RTF is copied into the
		' gStrDocRtf cache on first call, restoring the user's clipboard, and kept until
		' VBResetCheck; 1 is returned when "ADDIN name-index-" occurs in it, 0 otherwise. The
		' search ends at the dash after the index, so the backslash escaping of clause paths plays
		' no part.
		Dim PosDeb As Integer

		If gStrDocRtf = "" Then
			Dim sClipBoard As String = GetClipRtf()
			ContentCopySecure(gActe0Doc)
			Try
				gDataObjIn = ClipboardGetDataObjectSecure()
				gStrDocRtf = gDataObjIn.GetData(DataFormats.Rtf, True)
				gStrDocRtf = gStrDocRtf.Replace(vbNewLine, "")
			Catch ex As Exception

			End Try

			SetClipRtf(sClipBoard)
		End If

		Try
			PosDeb = gStrDocRtf.IndexOf("ADDIN " & aName & "-" & aiIndexe & "-")
		Catch
			WriteTrace(" Erreur VBRaoPosToMenu")
			Return 0
		End Try

		If PosDeb >= 0 Then
			Return 1
		Else
			Return 0
		End If
	End Function

	''' <summary>
	'''   positionnement du texte au menu demandé
	''' </summary>
	''' <param name="aName">   </param>
	''' <param name="aiIndexe">   </param>
	''' <returns>   0   </returns>
	Public Function VBPosToMenuName(ByVal aName As String, ByVal aiIndexe As Integer) As Integer
		Dim i As Integer

		' The name and index are remembered for VBDelUntilEndDoc, which deletes from the last menu
		' searched here.
		gPosMenuName = aName
		gPosNumIdx = aiIndexe
		If gCheckDoc = 1 Then
			i = VBRaoPosToMenu(aName, aiIndexe)

		Else
			' Without the check mode the Word macro RaoPosToMenu does the work and its return
			' value is passed on.
			i = gMonWord.Run("RaoPosToMenu", gActe0Doc, aName, aiIndexe)
		End If
		Return i

	End Function

	''' <summary>
	'''   positionnement du texte au menu demandé
	''' </summary>
	''' <returns>   0   </returns>
	Public Function VBPosToMenu() As Integer
		Dim aName As String
		Dim iIndexe As Integer
		Dim iRet As Integer

		aName = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(gpxRao.VBCWhatToAff.VbMenuNom)
		System.Runtime.InteropServices.Marshal.FreeCoTaskMem(gpxRao.VBCWhatToAff.VbMenuNom)
		iIndexe = gpxRao.VBCIndex.VbIdxNum
		iRet = VBPosToMenuName(aName, iIndexe)
		Return iRet
	End Function

	''' <summary>
	'''   efface à partir du curseur
	''' </summary>
	''' <returns>   0   </returns>
	Public Function VBDelUntilEndDoc() As Integer
		' Uses the menu remembered by the last VBPosToMenuName: truncates gTabInsertNomClause from
		' that menu, then deletes the document from its field. Returns the Integer default 0.
		RemoveInsertClauseFromMenu(gPosMenuName, gPosNumIdx)
		gActe0Doc.Activate()
		RtfDelToEnd(gActe0Doc, gPosMenuName, gPosNumIdx)

	End Function

	''' <summary>
	'''   Supprime du doc tout à partir du nom du menu passé en paramètre avec son index.
	''' </summary>
	''' <param name="aCurentDoc">   Document ciblé.   </param>
	''' <param name="aMenuName">   Nom du menu.   </param>
	''' <param name="aiIndexe">   Index du menu.   </param>
	Public Sub RtfDelToEnd(ByVal aCurentDoc As Word.Document, ByVal aMenuName As String, ByVal aiIndexe As Integer)
		' Copies the document RTF, removes everything from the start of the menu's field group up
		' to the final '}', and replaces the document content with the rest. Undo history is
		' cleared first, so when the paste reports failure (1) one Undo restores the deleted
		' content. A missing field leaves the document as is; the clipboard is restored either
		' way.
		Dim sClipBoard As String
		Dim BlocRtf As String
		Dim Pos As Integer
		Dim PosDeb As Integer
		Dim PosFin As Integer

		sClipBoard = GetClipRtf()
		'Récupère le contenu du doc dans le clipboard
		ContentCopySecure(aCurentDoc)

		'Recupère le contenu du document principal
		BlocRtf = LitClip()
		BlocRtf = BlocRtf.Replace(vbCrLf, "")

		Pos = BlocRtf.IndexOf("ADDIN " & aMenuName & "-" & aiIndexe.ToString & "-")
		If Pos >= 0 Then
			PosDeb = BlocRtf.LastIndexOf("{\field", Pos)
			PosFin = BlocRtf.LastIndexOf("}")
			If PosDeb >= 0 And PosFin >= 0 Then
				' Remove stops before the last '}', which stays to close the RTF document.
				BlocRtf = BlocRtf.Remove(PosDeb, PosFin - PosDeb)

				gMonWord.Application.ScreenUpdating = False
				aCurentDoc.UndoClear()
				aCurentDoc.Content.Delete()

				Dim sCodeDoc As String = aCurentDoc.Name
				Dim iRetVB As Integer = PutToClipRtf(sCodeDoc, aCurentDoc.ActiveWindow, BlocRtf, "", 0)
				If iRetVB = 1 Then
					aCurentDoc.Undo()
					MsgBoxTrace("Suppression impossible", MsgBoxStyle.OkOnly, "Authen.Tic")
				End If

				gMonWord.Application.ScreenUpdating = True
			End If
		End If

		SetClipRtf(sClipBoard)
	End Sub

	''' <summary>
	''' Checks that the clauses the native side lists for the current menu are exactly the
	''' contiguous run of "menu-index-" entries in gTabInsertNomClause: same count, same names, same
	''' order. On success gCurentMenu is set to the run's first position, or to the "." marker for a
	''' clause-less menu. Every native string and the table are released whatever the outcome, and
	''' the progress bar is updated. Returns 1 on a match, 0 otherwise.
	''' </summary>
	Public Function ClausesInDoc() As Integer
		Dim i As Integer
		Dim j As Integer
		Dim NomMenu As String
		Dim iIndexe As Integer
		Dim pTabClause As IntPtr
		Dim NomClause As String
		Dim NomClauseAnnexe As String
		Dim iLastClause As Integer
		Dim bMenuClause As Integer

		bMenuClause = 1
		NomMenu = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(gpxRao.VBCClause.VbClauseNomMenu)
		System.Runtime.InteropServices.Marshal.FreeCoTaskMem(gpxRao.VBCClause.VbClauseNomMenu)
		iIndexe = gpxRao.VBCClause.vbClauseIndex
		iLastClause = gpxRao.VBCClause.VbClauseNb - 1
		If iLastClause >= 0 Then
			j = 0
			Dim _curentMenuInTab As Integer = -1
			Dim _curentMenuInTabfirstElt As Integer = -1
			For i = 0 To gNbInsertClause
				' A match must be at the start of the entry; the first non-matching entry after
				' the run ends the scan.
				If gTabInsertNomClause(i).IndexOf(NomMenu & "-" & iIndexe & "-") = 0 Then
					If _curentMenuInTabfirstElt = -1 Then
						_curentMenuInTabfirstElt = i
					End If
					_curentMenuInTab += 1
					If iLastClause >= _curentMenuInTab Then
						pTabClause = System.Runtime.InteropServices.Marshal.ReadIntPtr(gpxRao.VBCClause.VbClauseTab, j)
						NomClauseAnnexe = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(pTabClause)
						System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pTabClause)
						NomClause = NomMenu & "-" & iIndexe & "-" & NomClauseAnnexe
						j += IntPtr.Size

						If gTabInsertNomClause(i) <> NomClause Then
							bMenuClause = 0
							Exit For
						End If
					Else
						bMenuClause = 0
						Exit For
					End If
				Else
					If _curentMenuInTab > -1 Then
						Exit For
					End If
				End If

			Next i
			' j is the byte offset of the next unread pointer; after an early exit the pointers up
			' to offset iLastClause * IntPtr.Size are released here.
			While j <= iLastClause * IntPtr.Size
				System.Runtime.InteropServices.Marshal.FreeCoTaskMem(System.Runtime.InteropServices.Marshal.ReadIntPtr(gpxRao.VBCClause.VbClauseTab, j))
				j += IntPtr.Size
			End While
			' _curentMenuInTab is the number of run entries minus one, so equality with
			' iLastClause means the counts agree.
			If iLastClause <> _curentMenuInTab Then
				bMenuClause = 0
			Else
				If bMenuClause = 1 Then
					gCurentMenu = _curentMenuInTabfirstElt
				End If
			End If


		Else
			Dim iFind As Integer = Array.IndexOf(gTabInsertNomClause, NomMenu & "-" & iIndexe & "-.")
			If iFind < 0 Then
				bMenuClause = 0
			Else
				gCurentMenu = iFind
			End If
		End If

		' Progress as a percentage of the list: gCurentMenu 3 with gNbInsertClause 12 gives 25; a
		' list of one entry or fewer, or a position out of range, shows 100.
		If gNbInsertClause > 0 And gCurentMenu >= 0 And gCurentMenu <= gNbInsertClause Then
			gRaoTermo.ProgressBar1.Value = 100 * gCurentMenu / gNbInsertClause
		Else
			gRaoTermo.ProgressBar1.Value = 100
		End If

		System.Runtime.InteropServices.Marshal.FreeCoTaskMem(gpxRao.VBCClause.VbClauseTab)
		Return bMenuClause

	End Function

	''' <summary>
	''' Drops from gTabInsertNomClause every name whose ADDIN field is absent from the cached
	''' document RTF (filled on first use as in VBRaoPosToMenu) and returns 0 when any was dropped,
	''' 1 otherwise. Backslashes are doubled to match their RTF escaping. i starts at the Integer
	''' default 0 and stays put after a removal, because the next entry shifts into its slot.
	''' </summary>
	Public Function ClausesInDocAndMem() As Integer
		Dim i As Integer
		Dim k As Integer
		Dim sClipBoard As String
		Dim iPosVarVal As Integer
		Dim iRet As Integer

		iRet = 1

		If gStrDocRtf = "" Then
			sClipBoard = GetClipRtf()

			ContentCopySecure(gActe0Doc)
			Try
				gDataObjIn = ClipboardGetDataObjectSecure()
				gStrDocRtf = gDataObjIn.GetData(DataFormats.Rtf, True)
				gStrDocRtf = gStrDocRtf.Replace(vbNewLine, "")
			Catch ex As Exception
				gStrDocRtf = ""
			End Try

			SetClipRtf(sClipBoard)
		End If

		While i <= gTabInsertNomClause.Length - 1
			iPosVarVal = gStrDocRtf.IndexOf("ADDIN " & gTabInsertNomClause(i).Replace("\", "\\"))
			If iPosVarVal = -1 Then
				iRet = 0
				gNbInsertClause -= 1
				For k = i To gTabInsertNomClause.Length - 2
					gTabInsertNomClause(k) = gTabInsertNomClause(k + 1)
				Next k
				' The array is resized to the decremented count, which relies on gNbInsertClause
				' being the length minus one.
				ReDim Preserve gTabInsertNomClause(gNbInsertClause)

			Else
				i += 1
			End If

		End While

		Return iRet

	End Function

	''' <summary>
	'''    Supprimer les addin avant lancement RAO . Ces addin doivent etre recree par le rao
	''' </summary>
	''' <returns>   </returns>
	Public Function RemoveAddinBeforeRao() As Integer
		' Finds, in the cached RTF, the field of the first list entry (in list order) that is
		' present, and removes every ADDIN field before that position, walking backwards so
		' offsets stay valid; when no recorded entry is found every ADDIN field is removed. If
		' anything was removed the document is replaced by the edited RTF through the clipboard,
		' and the cache keeps the edited text. Returns the Integer default 0.
		Dim i As Integer
		Dim sClipBoard As String

		If gStrDocRtf = "" Then
			sClipBoard = GetClipRtf()

			ContentCopySecure(gActe0Doc)

			Try
				gDataObjIn = ClipboardGetDataObjectSecure()
				gStrDocRtf = gDataObjIn.GetData(DataFormats.Rtf, True)
				gStrDocRtf = gStrDocRtf.Replace(vbNewLine, "")
			Catch exp As Exception
				WriteTrace("Echec Clipboard.GetDataObject " & exp.Message)
				WriteTraceException(exp)
			End Try

			SetClipRtf(sClipBoard)
		End If

		Rem 1 - Rechercher le menu courant puis son addin
		Dim posA As Integer
		Dim posF As Integer

		posA = -1
		If gNbInsertClause >= 0 Then
			For i = 0 To gTabInsertNomClause.Length - 1
				posA = gStrDocRtf.IndexOf("ADDIN " & gTabInsertNomClause(i).Replace("\", "\\"))
				If posA >= 0 Then
					Exit For
				End If
			Next i
		End If

		If posA = -1 Then
			posA = gStrDocRtf.Length
		End If

		Rem 3 - Supprimer les Addin
		Dim iWarmAddin As Integer
		Dim iFinField As Integer

		posF = 0
		iWarmAddin = gStrDocRtf.LastIndexOf("ADDIN", posA - 1)

		While iWarmAddin > 0
			posF = 1
			iWarmAddin = gStrDocRtf.LastIndexOf("{\field", iWarmAddin)
			' Each field is cut from its '{\field' to the end of its empty "{\fldrslt }}" (12
			' characters).
			iFinField = gStrDocRtf.IndexOf("{\fldrslt }}", iWarmAddin)

			gStrDocRtf = gStrDocRtf.Remove(iWarmAddin, iFinField + 12 - iWarmAddin)
			iWarmAddin = gStrDocRtf.LastIndexOf("ADDIN", iWarmAddin)
		End While

		If posF = 1 Then
			' réinsertion du document
			sClipBoard = GetClipRtf()
			gActe0Doc.Content.Delete()

			EcritClip(gStrDocRtf)

			Dim iRetVB1 As Integer = gActe0Doc.ActiveWindow.View.DisplaySmartTags
			Dim iRetVB2 As Integer = gMonWord.Options.LabelSmartTags
			gActe0Doc.ActiveWindow.View.DisplaySmartTags = False
			gMonWord.Options.LabelSmartTags = False
			gActe0Doc.ActiveWindow.Selection.Paste()
			gActe0Doc.ActiveWindow.View.DisplaySmartTags = iRetVB1
			gMonWord.Options.LabelSmartTags = iRetVB2
			SetClipRtf(sClipBoard)

		End If
	End Function


	''' <summary>
	''' Copies the acte's ClaSupp file to its _Tmp twin only when the twin does not exist yet, so an
	''' existing _Tmp is never overwritten. Both names derive from the type-25 file name without
	''' folder and ".doc", e.g. "X\ACTE1.doc" gives "ClaSupp_ACTE1.rtf" and "ClaSupp_ACTE1_Tmp.rtf".
	''' </summary>
	Public Sub ClauseNoUsedToTmp()

		Dim iRet As Integer
		Dim sNomFic As String = Nothing
		Dim sNomClauseSuppr, sNomClauseSupprTmp As String

		System.IO.Directory.CreateDirectory("C:\Pelvimex\ClauseSuppr")

		iRet = ModFtp.VBGetNameLocal(sNomFic, gpxGlo, 25)
		sNomFic = sNomFic.Substring(sNomFic.LastIndexOf("\") + 1)
		sNomFic = sNomFic.Replace(".doc", "")

		sNomClauseSuppr = "C:\Pelvimex\ClauseSuppr\ClaSupp_" & sNomFic & ".rtf"
		sNomClauseSupprTmp = "C:\Pelvimex\ClauseSuppr\ClaSupp_" & sNomFic & "_Tmp.rtf"


		If System.IO.File.Exists(sNomClauseSuppr) = True Then
			If System.IO.File.Exists(sNomClauseSupprTmp) = False Then
				System.IO.File.Copy(sNomClauseSuppr, sNomClauseSupprTmp)
			End If
		End If
	End Sub

	''' <summary>
	''' Copies the _Tmp file over the main ClaSupp file when it exists; the main file is deleted
	''' first because File.Copy without the overwrite argument throws on an existing target.
	''' </summary>
	Public Sub TmpToClauseNoUsed()

		Dim iRet As Integer
		Dim sNomFic As String = Nothing
		Dim sNomClauseSuppr, sNomClauseSupprTmp As String

		System.IO.Directory.CreateDirectory("C:\Pelvimex\ClauseSuppr")

		iRet = ModFtp.VBGetNameLocal(sNomFic, gpxGlo, 25)
		sNomFic = sNomFic.Substring(sNomFic.LastIndexOf("\") + 1)
		sNomFic = sNomFic.Replace(".doc", "")

		sNomClauseSuppr = "C:\Pelvimex\ClauseSuppr\ClaSupp_" & sNomFic & ".rtf"
		sNomClauseSupprTmp = "C:\Pelvimex\ClauseSuppr\ClaSupp_" & sNomFic & "_Tmp.rtf"


		If System.IO.File.Exists(sNomClauseSupprTmp) = True Then
			If System.IO.File.Exists(sNomClauseSuppr) = True Then
				System.IO.File.Delete(sNomClauseSuppr)
			End If
			System.IO.File.Copy(sNomClauseSupprTmp, sNomClauseSuppr)
		End If

	End Sub

	''' <summary>
	''' Deletes the _Tmp file; a failure is traced.
	''' </summary>
	Public Sub SupprTmpClauseNoUsed()

		Dim iRet As Integer
		Dim sNomFic As String = Nothing
		Dim sNomClauseSupprTmp As String

		System.IO.Directory.CreateDirectory("C:\Pelvimex\ClauseSuppr")

		iRet = ModFtp.VBGetNameLocal(sNomFic, gpxGlo, 25)
		sNomFic = sNomFic.Substring(sNomFic.LastIndexOf("\") + 1)
		sNomFic = sNomFic.Replace(".doc", "")

		sNomClauseSupprTmp = "C:\Pelvimex\ClauseSuppr\ClaSupp_" & sNomFic & "_Tmp.rtf"

		If System.IO.File.Exists(sNomClauseSupprTmp) Then
			Try
				File.Delete(sNomClauseSupprTmp)
			Catch exp As Exception
				WriteTrace("Echec suppression " & sNomClauseSupprTmp & " " & exp.Message)
			End Try
		End If

	End Sub

	''' <summary>
	''' Appends the memorised clauses no longer in gTabInsertNomClause to the content of the main
	''' ClaSupp file and writes the result to the _Tmp file, which TmpToClauseNoUsed copies over the
	''' main one. Nothing values and blank names are skipped, and ADDIN fields and hidden cf6 label
	''' groups are stripped before writing. When the _Tmp file cannot be opened the user is asked to
	''' close it, and the open is retried until it succeeds or Cancel ends the routine without
	''' writing.
	''' </summary>
	Public Sub ExportClauseNoUsed()
		Dim iRet As Integer
		Dim i As Integer
		Dim ii As Integer
		Dim udd As Integer
		Dim sNomFic As String = Nothing
		Dim sNomClauseSuppr As String
		Dim sNomClauseSupprTmp As String
		Dim sLibMenu As String
		Dim sMenuSuppr As String = ""
		Dim FicReadTmp As Stream
		Dim StreamTmp As StreamReader
		Dim FilWriteTmp As Stream = Nothing
		Dim StreamWr As StreamWriter
		Dim ivaleur As Integer

		System.IO.Directory.CreateDirectory("C:\Pelvimex\ClauseSuppr")

		iRet = ModFtp.VBGetNameLocal(sNomFic, gpxGlo, 25)
		sNomFic = sNomFic.Substring(sNomFic.LastIndexOf("\") + 1)
		sNomFic = sNomFic.Replace(".doc", "")

		sNomClauseSuppr = "C:\Pelvimex\ClauseSuppr\ClaSupp_" & sNomFic & ".rtf"
		sNomClauseSupprTmp = "C:\Pelvimex\ClauseSuppr\ClaSupp_" & sNomFic & "_Tmp.rtf"

		If System.IO.File.Exists(sNomClauseSuppr) = True Then
			FicReadTmp = File.Open(sNomClauseSuppr, FileMode.Open, System.IO.FileAccess.Read, FileShare.ReadWrite)
			StreamTmp = New StreamReader(FicReadTmp)
			sMenuSuppr = StreamTmp.ReadToEnd
			StreamTmp.Close()
			' The final character, the document's closing '}', is dropped so content can be
			' appended; it is added back before writing.
			sMenuSuppr = sMenuSuppr.Substring(0, sMenuSuppr.Length - 1)
		End If

		ivaleur = 1
		For ii = 0 To gNbMemClause
			If gTabMemValClause(ii) IsNot Nothing Then
				If gTabMemNomClause(ii) <> "" Then
					If Array.IndexOf(gTabInsertNomClause, gTabMemNomClause(ii)) < 0 Then

						i = gTabMemValClause(ii).IndexOf("ADDIN ") + 6
						udd = gTabMemValClause(ii).LastIndexOf("{\field", i)
						' With nothing yet, the first removed clause supplies the whole document
						' including its header. Otherwise a centred dashed separator paragraph is
						' added once, before the first clause appended to existing content, and
						' each clause contributes only the part from the last \pard before its
						' ADDIN field, without its closing '}'.
						If sMenuSuppr = "" Then
							sMenuSuppr = gTabMemValClause(ii).Substring(0, gTabMemValClause(ii).Length - 1)
						Else
							If ivaleur = 1 Then
								sMenuSuppr &= "\pard \qc \fi720\li0\ri0\widctlpar\aspalpha\aspnum\faauto\adjustright\rin0\lin0\itap0\pararsid12258407 {\insrsid12258407 -----------------------------------------------------------}{\insrsid12258407\charrsid5644901 \par }"
							End If
							sLibMenu = gTabMemValClause(ii).Substring(gTabMemValClause(ii).LastIndexOf("\pard", i))
							sLibMenu = sLibMenu.Substring(0, sLibMenu.Length - 1)

							sMenuSuppr = sMenuSuppr & vbNewLine & vbNewLine & sLibMenu
						End If
						ivaleur = 0
					End If
				End If
			End If
		Next ii

		Rem 2 - Ecrire le reste dans le fichier
		If sMenuSuppr <> "" Then
			sMenuSuppr = sMenuSuppr & "}"
			sMenuSuppr = RemoveAddinRtf(sMenuSuppr)
			sMenuSuppr = RemoveSequenceRtf(sMenuSuppr, "{\v\cf6\", 0)

			Try
				Dim i2 As Integer = 0
				While i2 = 0
					Try
						FilWriteTmp = File.Open(sNomClauseSupprTmp, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
						i2 = 1
					Catch exp As Exception
						If MsgBox("Ecriture impossible dans le fichier des clauses supprimées " & vbNewLine & "(" & sNomClauseSupprTmp & ")." & vbNewLine & "fermez le fichier et validez ce dialogue.", MsgBoxStyle.OkCancel, "Rédaction interactive") = MsgBoxResult.Cancel Then Exit Sub
					End Try
				End While
				StreamWr = New StreamWriter(FilWriteTmp)
				StreamWr.Write(sMenuSuppr)
				StreamWr.Close()
			Catch ex As Exception
				MsgBox("Ecriture impossible dans le fichier des clauses supprimées " & vbNewLine & "(" & sNomClauseSupprTmp & ")." & vbNewLine & ex.Message & vbNewLine & ex.Source & vbNewLine & ex.StackTrace, MsgBoxStyle.OkOnly, "Rédaction interactive")
			End Try


		End If
	End Sub


	''' <summary>
	'''   Recherche une propriété personnalisée avec son nom dans le document.
	''' </summary>
	''' <param name="aPropertyName">   Nom de la propriété.   </param>
	''' <returns>   1 si trouvée, 0 sinon.   </returns>
	Public Function FindCustomPropertyInDoc(ByVal aPropertyName As String) As Integer
		Dim customProperty As Object
		Try
			' Properties are read late-bound by Name; any COM error is logged as a warning and
			' reported as not found (0).
			For Each customProperty In gMonWord.ActiveDocument.CustomDocumentProperties
				If customProperty.Name = aPropertyName Then
					Return 1
				End If
			Next
		Catch ex As Exception
			log.Warn("FindCustomPropertyInDoc : " & ex.Message)
		End Try

		Return 0
	End Function

	''' <summary>
	'''   Recherche une variable avec son nom dans le document.
	''' </summary>
	''' <param name="aVarName">   Nom de la variable.   </param>
	''' <returns>   1 si trouvée, 0 sinon.   </returns>
	Public Function FindVarInDoc(ByVal aVarName As String) As Integer
		Dim curVar As Word.Variable

		' Linear scan of the document variables, without error handling.
		For Each curVar In gMonWord.ActiveDocument.Variables
			If curVar.Name = aVarName Then
				Return 1
			End If
		Next

		Return 0
	End Function

	''' <summary>
	'''   Supprime l'attribut lecture seule d'un fichier.
	''' </summary>
	''' <param name="pFile">   Nom du fichier.   </param>
	Public Sub RemoveLectureSeule(ByVal pFile As String)
		' Clears only the read-only bit and keeps the other attributes; a missing file or access
		' error is ignored.
		Try
			Dim attributes As FileAttributes = File.GetAttributes(pFile)
			If (attributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
				File.SetAttributes(pFile, File.GetAttributes(pFile) And (Not FileAttributes.ReadOnly))
			End If
		Catch ex As Exception
		End Try
	End Sub

	Public Sub InsertMobilier()

		Try
			' The GetVarMobilier table is wrapped in the header template and closed with '}'
			' before being pasted at the acte document's selection.
			Dim sVal As String = gStrDebClause & GetVarMobilier() & "}"
			If sVal <> "" Then
				Dim sCodeDoc As String = gActe0Doc.Name
				PutToClipRtf(sCodeDoc, Nothing, sVal, "Tableau mobilier", 0)
			End If
		Catch ex As Exception
			WriteTrace("ECHEC InsertMobilier")
			WriteTraceException(ex)
		End Try
	End Sub

	''' <summary>
	''' Pastes a library clause without registering it in gTabInsertNomClause. GetRtfClause may ask
	''' about a perso version; with pAvecVariable the variables are filled in aManu mode, which
	''' drops [CLAUSE] instead of adding an ADDIN field, otherwise only the marker is removed. A
	''' failure while filling is ignored and the block pasted as it stood; an empty block (load
	''' failure or content kept in gAglaeBuffer) pastes nothing.
	''' </summary>
	Public Sub InsertClauseRtf(ByVal pNomClause As String, ByVal pNomMenu As String, Optional pAvecVariable As Boolean = False, Optional pIndexe As Integer = 0)

		Try
			Dim strClause As String
			Dim iRetGVB As Integer
			Dim NomClauseOri As String = pNomClause
			Dim vFlatcurrentClause As Boolean = True
			strClause = GetRtfClause(NomClauseOri, iRetGVB, 0, "", 0, "", vFlatcurrentClause, False)

			If strClause = "" Then
			Else
				Try
					If pAvecVariable = True Then
						strClause = ReplaceVarRtf(strClause, pNomClause, pNomMenu, pIndexe, 1, 0, 0, True, False, "")
						strClause = InsertRtfStyle(strClause)
					Else
						strClause = strClause.Replace("[CLAUSE]", "")
					End If
				Catch ex As Exception

				End Try
				Dim sCodeDoc As String = gActe0Doc.Name
				PutToClipRtf(sCodeDoc, gActe0Win, strClause, pNomClause, 0)
			End If


		Catch ex As Exception
			WriteTrace("ECHEC InsertClauseRtf " & pNomClause)
			WriteTraceException(ex)
		End Try

	End Sub

	''' <summary>
	'''   Retourne l'index du premier string trouvé (on regarde tous les index et on prend le minimum différent de -1)
	''' </summary>
	Public Function IndexOfMultiple(ByVal pString As String, ByVal pStartIndex As Integer, ByVal ParamArray pRecherche() As String) As Integer
		' Returns the smallest index among the strings found, or -1. Example: "abcab" from 0 with
		' {"x","b","a"}: "x" gives -1, "b" then replaces the -1 with 1, "a" gives 0 < 1, so the
		' result is 0. An empty pRecherche returns -1.
		Dim iIndex As Integer = -1
		Dim iIndexTemp As Integer
		For Each strElement As String In pRecherche
			iIndexTemp = pString.IndexOf(strElement, pStartIndex)
			If iIndex = -1 Then
				iIndex = iIndexTemp
			Else
				If iIndexTemp >= 0 And iIndexTemp < iIndex Then
					iIndex = iIndexTemp
				End If
			End If
		Next
		Return iIndex
	End Function

	''' <summary>
	'''   Retourne le serveur du fichier de config Authentic
	''' </summary>
	Public Function GetServeurAuthentic() As String
		' Returns the whole configuration file text, trailing newline included; on any error the
		' function ends without Return and yields Nothing.
		Try
			Using Stream As New StreamReader("C:\Pelvimex\Authentic\Fichiers\serveurAuthentic.cfg")
				Return Stream.ReadToEnd
			End Using
		Catch ex As Exception
		End Try
	End Function

	''' <summary>
	'''   réactive les éléments désactivés par Word
	''' </summary>
	Public Sub ReactivationElementsWord()

		' For each Word version key in the current user hive, deletes the Resiliency\DisabledItems
		' subtree when it exists; each version has its own Try so one failure does not stop the
		' others.
		Dim iRetGVB As Integer

		Try
			WriteTrace("ReactivationElementsWord")
			'Office 2003
			Try
				' RegistryKeyExists answers True as soon as the key opens; the empty value name
				' only reads the default value, whose content is ignored. The Boolean converts to
				' the Integer -1 or 0 here, and If treats -1 as True.
				iRetGVB = RegistryKeyExists(Microsoft.Win32.Registry.CurrentUser, "Software\Microsoft\Office\11.0\Word\Resiliency\DisabledItems", "")
				If iRetGVB Then
					RegistryKeyDelete(Microsoft.Win32.Registry.CurrentUser, "Software\Microsoft\Office\11.0\Word\Resiliency", "DisabledItems")
					WriteTrace("-> Des éléments ont été réactivés")
				End If
			Catch ex As Exception
				WriteTrace("Erreur ReactivationElementsWord 11.0 : " & ex.Message)
			End Try
			'Office 2007
			Try
				iRetGVB = RegistryKeyExists(Microsoft.Win32.Registry.CurrentUser, "Software\Microsoft\Office\12.0\Word\Resiliency\DisabledItems", "")
				If iRetGVB Then
					RegistryKeyDelete(Microsoft.Win32.Registry.CurrentUser, "Software\Microsoft\Office\12.0\Word\Resiliency", "DisabledItems")
					WriteTrace("-> Des éléments ont été réactivés")
				End If
			Catch ex As Exception
				WriteTrace("Erreur ReactivationElementsWord 12.0 : " & ex.Message)
			End Try
			'Office 2010
			Try
				iRetGVB = RegistryKeyExists(Microsoft.Win32.Registry.CurrentUser, "Software\Microsoft\Office\14.0\Word\Resiliency\DisabledItems", "")
				If iRetGVB Then
					RegistryKeyDelete(Microsoft.Win32.Registry.CurrentUser, "Software\Microsoft\Office\14.0\Word\Resiliency", "DisabledItems")
					WriteTrace("-> Des éléments ont été réactivés")
				End If
			Catch ex As Exception
				WriteTrace("Erreur ReactivationElementsWord 14.0 : " & ex.Message)
			End Try
			'Office 2013
			Try
				iRetGVB = RegistryKeyExists(Microsoft.Win32.Registry.CurrentUser, "Software\Microsoft\Office\15.0\Word\Resiliency\DisabledItems", "")
				If iRetGVB Then
					RegistryKeyDelete(Microsoft.Win32.Registry.CurrentUser, "Software\Microsoft\Office\15.0\Word\Resiliency", "DisabledItems")
					WriteTrace("-> Des éléments ont été réactivés")
				End If
			Catch ex As Exception
				WriteTrace("Erreur ReactivationElementsWord 15.0 : " & ex.Message)
			End Try
			'Office 2016
			Try
				iRetGVB = RegistryKeyExists(Microsoft.Win32.Registry.CurrentUser, "Software\Microsoft\Office\16.0\Word\Resiliency\DisabledItems", "")
				If iRetGVB Then
					RegistryKeyDelete(Microsoft.Win32.Registry.CurrentUser, "Software\Microsoft\Office\16.0\Word\Resiliency", "DisabledItems")
					WriteTrace("-> Des éléments ont été réactivés")
				End If
			Catch ex As Exception
				WriteTrace("Erreur ReactivationElementsWord 16.0 : " & ex.Message)
			End Try
		Catch exp As Exception
		End Try
	End Sub

	''' <summary>
	''' When the regional option file exists, forces the decimal and currency decimal separators to
	''' ',' and the currency thousands separator to a space, for the current user and then for the
	''' .DEFAULT profile. A key that cannot be opened yields Nothing, and the resulting exception
	''' ends the routine silently, skipping the remaining settings.
	''' </summary>
	Public Sub ControleOptionsRegionales()
		Dim oRegitry As Microsoft.Win32.RegistryKey

		Try
			If System.IO.File.Exists("C:\Pelvimex\Authentic\Options\OptionsRegionales.txt") = True Then
				log.Info("ControleOptionsRegionales")
				oRegitry = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Control Panel\International", True)
				If oRegitry.GetValue("sDecimal") <> "," Then
					oRegitry.SetValue("sDecimal", ",")
				End If
				If oRegitry.GetValue("sMonDecimalSep") <> "," Then
					oRegitry.SetValue("sMonDecimalSep", ",")
				End If
				If oRegitry.GetValue("sMonThousandSep") <> " " Then
					oRegitry.SetValue("sMonThousandSep", " ")
				End If
				oRegitry.Close()
				oRegitry = Microsoft.Win32.Registry.Users.OpenSubKey(".DEFAULT\Control Panel\International", True)
				If oRegitry.GetValue("sDecimal") <> "," Then
					oRegitry.SetValue("sDecimal", ",")
				End If
				If oRegitry.GetValue("sMonDecimalSep") <> "," Then
					oRegitry.SetValue("sMonDecimalSep", ",")
				End If
				If oRegitry.GetValue("sMonThousandSep") <> " " Then
					oRegitry.SetValue("sMonThousandSep", " ")
				End If
				oRegitry.Close()

			End If

		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Returns True only when the key opens writable and the subtree is deleted; a missing path or
	''' subkey, or denied access, gives False.
	''' </summary>
	Public Function RegistryKeyDelete(ByVal pRoot As Microsoft.Win32.RegistryKey, ByVal pPath As String, ByVal pKey As String) As Boolean
		Dim oRegKey As Microsoft.Win32.RegistryKey
		Try
			oRegKey = pRoot.OpenSubKey(pPath, True)
			oRegKey.DeleteSubKeyTree(pKey)
			Return True
		Catch ex As Exception

		End Try

		Return False
	End Function


	''' <summary>
	''' Returns True whenever the key opens, whatever pValue holds; a missing key or an access error
	''' gives False.
	''' </summary>
	Public Function RegistryKeyExists(ByVal pRoot As Microsoft.Win32.RegistryKey, ByVal pPath As String, ByVal pValue As String) As Boolean
		Dim oRegKey As Microsoft.Win32.RegistryKey
		Dim oRegVal As String
		Try
			oRegKey = pRoot.OpenSubKey(pPath)
			If oRegKey IsNot Nothing Then
				oRegVal = oRegKey.GetValue(pValue)
				Return True
			End If
		Catch ex As Exception

		End Try

		Return False
	End Function

	''' <summary>
	'''   Recupérer le numéro de la clause dans le tableau de sauvegarde
	''' </summary>
	''' <param name="sNomMenu">   </param>
	''' <param name="iIndexe">   </param>
	''' <param name="sTabNomClause">   </param>
	''' <returns>   </returns>
	Public Function RechercheMenuTabMemNomClause(ByVal sNomMenu As String, ByVal iIndexe As Integer, ByVal sTabNomClause As String) As Integer
		' Finds the first memorised clause whose name ends with "-index-clause"; the menu name
		' takes no part, so "OLD-2-\S\ABC" matches a request for "RAO", 2, "\S\ABC", which is why
		' NewRtfClause rewrites the menu inside a reused field. Nothing slots are skipped; -1
		' means none.
		Dim i As Integer
		Dim vVarQualif As String

		vVarQualif = "-" & iIndexe & "-" & sTabNomClause
		If gTabMemNomClause IsNot Nothing Then
			For i = 0 To gTabMemNomClause.Length - 1
				If gTabMemNomClause(i) IsNot Nothing Then
					If gTabMemNomClause(i).EndsWith(vVarQualif) Then
						Return i
					End If

				End If
			Next i
		End If
		Return -1
	End Function

	''' <summary>
	'''   Converti un rtf en text (sans enlever le css si inline) 
	''' </summary>
	''' <param name="pRtf">   </param>
	''' <returns>   </returns>
	Public Function RtfToTxt(ByVal pRtf As String) As String
		Dim RtfBox As New RichTextBox
		' Hidden runs are removed first so ADDIN fields and hidden labels do not count as text;
		' VBRecupClauseRtf uses an empty result to detect clauses without visible content. The
		' RichTextBox is created per call and disposed.
		RtfBox.Rtf = RemoveAllHiddenRtf(pRtf)
		RtfToTxt = RtfBox.Text
		RtfBox.Dispose()
	End Function

End Module
