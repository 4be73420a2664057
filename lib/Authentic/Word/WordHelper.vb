Imports System.Runtime.InteropServices
Imports System.Threading
Imports Common.Logging
Imports Microsoft.Office.Interop.Word

Namespace Authentic.Word

    ''' <summary>
    ''' Appels à Word qui tolèrent un Word occupé : chaque Try* refait l'appel jusqu'à pEssais fois,
    ''' 200 ms d'écart, trace l'échec et rend False (ou Nothing) au lieu de lever.
    ''' </summary>
    Public NotInheritable Class WordHelper

        ''' <summary>
        ''' Logger shared by Essayer and TryGetOrAddVariable; failed COM calls are logged as
        ''' warnings only and never rethrown.
        ''' </summary>
        Private Shared ReadOnly log As ILog = LogManager.GetLogger(GetType(WordHelper))

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Runs pAppel up to Math.Max(1, pEssais) times and returns True on the first success. Only
        ''' a COMException is caught; any other exception leaves at once. On failure pResultat is
        ''' never assigned, so it keeps the caller's value. For example, with pEssais = 3 and every
        ''' call failing, there are three warnings and two 200 ms pauses, and the result is False.
        ''' With pEssais = 0 or less, there is a single attempt and no pause.
        ''' </summary>
        Private Shared Function Essayer(Of T)(ByVal pQuoi As String, ByVal pEssais As Integer, ByVal pAppel As Func(Of T), ByRef pResultat As T) As Boolean
            For i As Integer = 1 To Math.Max(1, pEssais)
                Try
                    pResultat = pAppel()
                    Return True
                Catch ex As COMException
                    log.Warn(pQuoi & " : essai " & i & " en échec", ex)
                    ' No pause after the last attempt, because the loop ends there anyway.
                    If i < pEssais Then Thread.Sleep(200)
                End Try
            Next
            Return False
        End Function

        ''' <summary>Une nouvelle application Word (CreateObject "Word.Application").</summary>
        Public Shared Function CreateApplication() As Application
            ' The ProgID is resolved at run time through COM, and the returned object is cast to
            ' the interop Application type.
            Return CType(CreateObject("Word.Application"), Application)
        End Function

        ''' <summary>Ouvre le fichier dans l'application ; Nothing si Word n'y arrive pas.</summary>
        Public Shared Function TryOpen(ByVal pApplication As Application, ByVal pFichier As String, ByVal pVisible As Boolean,
                                       ByVal pAjouterAuxRecents As Boolean, ByVal pReparer As Boolean, ByVal pEssais As Integer) As Document
            Dim lDoc As Document = Nothing
            ' Essayer's Boolean is not used: on failure lDoc stays Nothing, and that Nothing is
            ' the failure signal. ConfirmConversions:=False keeps Word from asking which converter
            ' to use.
            Essayer("TryOpen " & pFichier, pEssais, Function() pApplication.Documents.Open(FileName:=pFichier, ConfirmConversions:=False, AddToRecentFiles:=pAjouterAuxRecents,
                                                                                           Visible:=pVisible, OpenAndRepair:=pReparer), lDoc)
            Return lDoc
        End Function

        ''' <summary>Un nouveau document vide, activé si demandé ; Nothing si Word n'y arrive pas.</summary>
        Public Shared Function TryOpenNew(ByVal pApplication As Application, ByVal pVisible As Boolean, ByVal pActiver As Boolean, ByVal pEssais As Integer) As Document
            Dim lDoc As Document = Nothing
            ' Activation runs only if Add succeeded and pActiver is set. Its result is not
            ' checked, so the new document is returned even when activation fails.
            If Essayer("TryOpenNew", pEssais, Function() pApplication.Documents.Add(Visible:=pVisible), lDoc) AndAlso pActiver Then TryActivate(lDoc, pEssais)
            Return lDoc
        End Function

        Public Shared Function TrySave(ByVal pDocument As Document, ByVal pEssais As Integer) As Boolean
            ' The lambda returns True only to fit Func(Of T). The literal True passed ByRef goes
            ' into a temporary, so only the returned Boolean carries the outcome.
            Return Essayer("TrySave", pEssais, Function()
                                                   pDocument.Save()
                                                   Return True
                                               End Function, True)
        End Function

        ''' <summary>Enregistre sous pFichier, au format pFormat (celui du nom sinon).</summary>
        Public Shared Function TrySaveAs(ByVal pDocument As Document, ByVal pFichier As String, Optional ByVal pFormat As Object = Nothing, Optional ByVal pEssais As Integer = 1) As Boolean
            ' The default pEssais = 1 gives a single attempt with no pause.
            Return Essayer("TrySaveAs " & pFichier, pEssais, Function()
                                                                 pDocument.SaveAs(FileName:=pFichier, FileFormat:=pFormat)
                                                                 Return True
                                                             End Function, True)
        End Function

        Public Shared Function TryActivate(ByVal pDocument As Document, ByVal pEssais As Integer) As Boolean
            Return Essayer("TryActivate", pEssais, Function()
                                                       pDocument.Activate()
                                                       Return True
                                                   End Function, True)
        End Function

        Public Shared Function TryGetFullName(ByVal pDocument As Document, ByRef pNomComplet As String, ByVal pEssais As Integer) As Boolean
            ' If every attempt fails, pNomComplet keeps the value the caller passed in.
            Return Essayer("TryGetFullName", pEssais, Function() pDocument.FullName, pNomComplet)
        End Function

        ''' <summary>Lance la macro du modèle avec les arguments donnés (aucun si Nothing) ; pResultat reçoit ce qu'elle rend.</summary>
        Public Shared Function TryRun(ByVal pApplication As Application, ByVal pMacro As String, ByRef pResultat As Object, ByVal pArguments As Object()) As Boolean
            ' Pads the list to 30 entries with Missing.Value, so the positions not given count as
            ' omitted in the Run call. Two arguments get 28 Missing; Nothing gets 30. Only indices
            ' 0 to 29 are passed, so any arguments past the thirtieth are dropped.
            Dim lArgs As New List(Of Object)(If(pArguments, New Object() {}))
            While lArgs.Count < 30
                lArgs.Add(Reflection.Missing.Value)
            End While
            ' A single attempt is fixed here, so a failing macro is never retried.
            Return Essayer("TryRun " & pMacro, 1, Function() pApplication.Run(pMacro, lArgs(0), lArgs(1), lArgs(2), lArgs(3), lArgs(4), lArgs(5), lArgs(6), lArgs(7), lArgs(8), lArgs(9),
                                                                                   lArgs(10), lArgs(11), lArgs(12), lArgs(13), lArgs(14), lArgs(15), lArgs(16), lArgs(17), lArgs(18), lArgs(19),
                                                                                   lArgs(20), lArgs(21), lArgs(22), lArgs(23), lArgs(24), lArgs(25), lArgs(26), lArgs(27), lArgs(28), lArgs(29)), pResultat)
        End Function

        ''' <summary>La valeur de la variable de document.</summary>
        Public Shared Function GetValue(ByVal pVariable As Variable) As String
            ' Neither GetValue nor SetValue retries or catches anything, so a COMException reaches
            ' the caller.
            Return pVariable.Value
        End Function

        Public Shared Sub SetValue(ByVal pVariable As Variable, ByVal pValeur As String)
            pVariable.Value = pValeur
        End Sub

        ''' <summary>La variable de document de ce nom, ajoutée vide si le document ne l'a pas ; False si Word refuse.</summary>
        Public Shared Function TryGetOrAddVariable(ByVal pDocument As Document, ByVal pNom As String, ByRef pVariable As Variable) As Boolean
            Try
                ' A linear, case-insensitive scan: "Ref" finds a variable stored as "REF", and the
                ' first match wins.
                For Each lVariable As Variable In pDocument.Variables
                    If String.Equals(lVariable.Name, pNom, StringComparison.OrdinalIgnoreCase) Then
                        pVariable = lVariable
                        Return True
                    End If
                Next
                ' Adds the variable with an empty value. If Word refuses, pVariable stays
                ' unchanged and False is returned.
                pVariable = pDocument.Variables.Add(pNom, "")
                Return True
            Catch ex As COMException
                log.Warn("TryGetOrAddVariable " & pNom, ex)
                Return False
            End Try
        End Function

    End Class

End Namespace
