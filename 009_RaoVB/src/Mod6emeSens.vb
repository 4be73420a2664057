''' <summary>
''' Asks the sixthSense/ web endpoint for a probable answer number and shows a Fen6emeSens window
''' over the question panel. Callers queue choices with AjouterChoix6emeSens. GetChoix6emeSens sends
''' those choices, the allowed answer numbers and gNumActe through gAsp.SendWebRequest, empties the
''' queue, and scans the reply for an integer, returning -1 on any failure. ShowFen6emeSens starts a
''' thread that creates or reuses the window and pumps messages until HideFen6emeSens sets
''' cExitThread or clears gwFen6emeSens.
''' </summary>
Module Mod6emeSens

    ''' <summary>
    ''' One queued choice; GetInfoAAjouter turns each into an object in the infoAAjouter list.
    ''' </summary>
    Private Class clsChoix
        Public menu As String
        Public index As String
        Public valeur As Integer

        Public Sub New(ByVal pMenu As String, ByVal pIndex As String, ByVal pValeur As Integer)
            menu = pMenu
            index = pIndex
            valeur = pValeur
        End Sub
    End Class

    Private log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(Mod6emeSens))
    Private UrlTemplate As String = "sixthSense/"

    Private cTh As Threading.Thread

    ''' <summary>
    ''' Choices queued since the last request; GetInfoAAjouter swaps in a new list, so each choice
    ''' is sent at most once.
    ''' </summary>
    Private cListeChoix As New ArrayList
    Private gwFen6emeSens As Fen6emeSens = Nothing
    ''' <summary>
    ''' Reset by ShowFen6emeSens, set by HideFen6emeSens, and polled by the ShowMeThread loop.
    ''' </summary>
    Private cExitThread As Boolean = False

    Public Sub AjouterChoix6emeSens(ByVal pMenu As String, ByVal pIndex As String, ByVal pValeur As Integer)
        Dim lChoix As New clsChoix(pMenu, pIndex, pValeur)
        cListeChoix.Add(lChoix)
    End Sub
    Public Function GetChoix6emeSens(ByVal pMenu As String, ByVal pIndex As String, ByVal pTabNumRepRao As Integer()) As Integer
        Try
            ModTrace.WriteTrace("GetChoix6emeSens " & pMenu & "-" & pIndex)
            Dim lReponse As String
            Dim lParam As String

            lParam = "commande={0}&idActe={1}&menuDemand={2}&valeurAutorisee={3}&infoAAjouter={4}"
            ' Values are inserted as-is, with no URL encoding. Calling GetInfoAAjouter here
            ' empties the queue before the request is sent, so queued choices are gone even if the
            ' request throws.
            lParam = String.Format(lParam, "find", gNumActe, pMenu & "-" & pIndex, GetValeurAutorisee(pTabNumRepRao), GetInfoAAjouter())
            ModTrace.WriteTrace("    => Params : " & lParam)
            lReponse = gAsp.SendWebRequest(UrlTemplate, lParam, True)
            ModTrace.WriteTrace("    => Réponse [" & lReponse & "]")
            If lReponse = "" Then
                Return -1
            End If
            Return GetNumFromReponseJson(lReponse)

        Catch ex As Exception
            ModTrace.WriteTrace(" ERREUR GetChoix6emeSens : ")
            ModTrace.WriteTraceException(ex)
        End Try
        Return -1
    End Function
    ''' <summary>
    ''' A plain text scan, not a JSON parse. It finds "choixProbable", then the next "choix" key
    ''' after it, then the colon, and reads up to the next comma. For
    ''' {"choixProbable":{"choix":4,"x":1}} it reads "4" and returns 4.
    ''' </summary>
    Private Function GetNumFromReponseJson(pReponse As String) As Integer
        Dim lPos As Integer = -1

        lPos = pReponse.IndexOf("""choixProbable""")
        If lPos = -1 Then
            ModTrace.WriteTrace("Pas de choixProbable")
            Return -1
        End If
        lPos = pReponse.IndexOf("""choix""", lPos)
        If lPos = -1 Then
            ModTrace.WriteTrace("Pas de choix")
            Return -1
        End If
        lPos = pReponse.IndexOf(":", lPos)
        If lPos = -1 Then
            ModTrace.WriteTrace("Pas de choix")
            Return -1
        End If
        Dim lSNum As String
        Dim lNum As Integer

        ' If no comma follows, IndexOf gives -1, the length goes negative and Substring throws;
        ' GetChoix6emeSens catches that and returns -1.
        lSNum = pReponse.Substring(lPos + 1, pReponse.IndexOf(",", lPos) - lPos - 1)
        If Integer.TryParse(lSNum, lNum) = False Then
            ModTrace.WriteTrace("Erreur de syntaxe de la réponse : " & lSNum)
            Return -1
        End If
        Return lNum
    End Function
    ''' <summary>
    ''' For {2,5} it returns {'autorisee': [{'valeur':2}, {'valeur':5}]}; an empty array gives
    ''' {'autorisee': []}.
    ''' </summary>
    Private Function GetValeurAutorisee(pTabNumRepRao As Integer()) As String
        Dim lTab As String = ""

        If pTabNumRepRao.Length > 0 Then
            lTab = "{'valeur':" & pTabNumRepRao(0) & "}"
        End If
        If pTabNumRepRao.Length > 1 Then
            For lI As Integer = 1 To pTabNumRepRao.Length - 1
                lTab = lTab & ", {'valeur':" & pTabNumRepRao(lI) & "}"
            Next
        End If
        Return "{'autorisee': [" & lTab & "]}"
    End Function
    ''' <summary>
    ''' Builds one object per queued choice in insertion order, with menu quoted and index unquoted;
    ''' an empty queue gives {'infoAAjouter': []}.
    ''' </summary>
    Private Function GetInfoAAjouter() As String
        Dim lInfo As String = ""

        For Each lChoix As clsChoix In cListeChoix
            If lInfo = "" Then
                lInfo = "{'menu':'" & lChoix.menu & "', 'index'=" & lChoix.index & ", 'valeur':" & lChoix.valeur & "}"
            Else
                lInfo = lInfo & ", {'menu':'" & lChoix.menu & "', 'index'=" & lChoix.index & ", 'valeur':" & lChoix.valeur & "}"
            End If
        Next
        cListeChoix = New ArrayList
        Return "{'infoAAjouter': [" & lInfo & "]}"
    End Function

    ''' <summary>
    ''' True only while a window object is recorded; HideFen6emeSens clears it before the thread has
    ''' closed the window.
    ''' </summary>
    Public Function Fen6emeSensVisible() As Boolean
        If gwFen6emeSens Is Nothing Then
            Return False
        End If
        Return True
    End Function
    Public Sub ShowFen6emeSens()
        Dim lLoca As System.Drawing.Point = gwNewRao.OngletRaoModif1.pnlQuestionRao.PointToScreen(New System.Drawing.Point(0, 0))
        Dim lSize As New Size(gwNewRao.OngletRaoModif1.pnlQuestionRao.Width, gwNewRao.OngletRaoModif1.pnlQuestionRao.Height)

        ' Moves the rectangle up 5 px and makes it 5 px taller, so it starts above the panel but
        ' still ends at its bottom edge: a panel at (100,200) of 400x80 gives (100,195) with size
        ' 400x85.
        lLoca.Y -= 5
        lSize.Height += 5

        cExitThread = False
        cTh = New Threading.Thread(AddressOf ShowMeThread)
        cTh.Start(New Rectangle(lLoca, lSize))
    End Sub
    ''' <summary>
    ''' The window is created on this thread, so this thread's DoEvents loop must pump its messages.
    ''' </summary>
    Private Sub ShowMeThread(pRect As Rectangle)
        Dim lFen As Fen6emeSens = gwFen6emeSens
        If lFen Is Nothing Then
            lFen = New Fen6emeSens()
            gwFen6emeSens = lFen
        End If
        ModWindows.SetParent(lFen.Handle, gwNewRao.OngletRaoModif1.pnlQuestionRao.Handle)

        lFen.Show()
        ' Busy loop. It also ends if another call replaces or clears gwFen6emeSens.
        While cExitThread = False AndAlso gwFen6emeSens Is lFen
            Windows.Forms.Application.DoEvents()
        End While
        lFen.Close()
        lFen.Dispose()
        ' Clears the shared reference only if it still points to this window, so a newer window is
        ' not lost.
        If gwFen6emeSens Is lFen Then
            gwFen6emeSens = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Either step alone ends the ShowMeThread loop; clearing the field also makes
    ''' Fen6emeSensVisible return False at once.
    ''' </summary>
    Public Sub HideFen6emeSens()
        cExitThread = True
        gwFen6emeSens = Nothing
    End Sub

End Module
