Imports System.IO
Imports System.Net
Imports System.Web.Services.Protocols
Imports ServiceReal
Imports Xunit

' Les proxies SOAP de 007 contre le stand-in CDC (stubs/Server, /cdc/ sur 127.0.0.1:18080, données dans
' .run/server/cdc) ; App.config donne les 16 clés que lit ModUtile.GetConfig.
Public Class ServicesCdcTests

    ''' <summary>
    ''' Ten hex characters from a fresh GUID. They are appended to accounts, references and DNs so
    ''' that this instance's data cannot collide with other runs on the shared server files, and
    ''' they are also sent as IdOpReal.
    ''' </summary>
    Private ReadOnly mId As String = Guid.NewGuid().ToString("N").Substring(0, 10)
    ''' <summary>
    ''' The server's data folder under RUN_FOLDER. The tests write habilitations.txt here and read
    ''' receptions from it.
    ''' </summary>
    Private ReadOnly mDossier As String = Path.Combine(Environment.GetEnvironmentVariable("RUN_FOLDER"), "server", "cdc")

    ''' <summary>
    ''' Each proxy gets its own header from here because ENTETE is InOut and the response overwrites
    ''' it.
    ''' </summary>
    Private Function Entete(Optional dn As String = "CN=Notaire Test (1234500001),O=Office,C=FR") As tENTETE
        Return New tENTETE With {.DN = dn, .IdVersionClient = "1", .IdOpReal = mId}
    End Function

    ''' <summary>
    ''' The dests arguments alternate between account and amount, so ("B1", 40D, "C1", 60.5D) gives
    ''' two destinations. MNTO is their sum (100.5), which keeps the origin consistent with the
    ''' destinations unless a test alters it afterwards.
    ''' </summary>
    Private Shared Function Virement(compte As String, refClt As String, ParamArray dests() As Object) As tVIREMENT
        Dim lDest As New List(Of tVIREMENTDEST)
        Dim total As Decimal = 0
        For i As Integer = 0 To dests.Length - 1 Step 2
            lDest.Add(New tVIREMENTDEST With {.CPTDEST = New tCPT With {.CPT = dests(i)}, .MNTDEST = dests(i + 1)})
            total += dests(i + 1)
        Next
        Return New tVIREMENT With {.DTCREAT = Now, .DTEFFET = Today, .DEVISE = "EUR",
            .ORIGINE = New tVIREMENTORIGINE With {.CPTO = New tCPT With {.CPT = compte}, .MNTO = total},
            .REFVIRT = New tREFVIRT With {.CODE = New tREFVIRTCODE With {.REFCLT = refClt}},
            .LIDEST = lDest.ToArray(), .LIBS = {New tLIB With {.IDLIB = "1", .TXTLIB = "Virement " & refClt}}}
    End Function

    ''' <summary>
    ''' Builds a one-element search key array for tDEM.CLEDEM, naming the field to look up and its
    ''' value.
    ''' </summary>
    Private Shared Function Cle(nom As String, valeur As String) As tDEMCLEDEM()
        Return {New tDEMCLEDEM With {.NOMCLEDEM = nom, .VCLEDEM = valeur}}
    End Function

    <Fact>
    Public Sub VirementsValidesFigurentALExtrait()
        Dim compte = "A" & mId
        Dim simple As New bValidationVirementBind With {.ENTETE = Entete()}
        Dim avis1 = simple.oValidationVirement(Virement(compte, "S" & mId, "B" & mId, 100D))
        Assert.Equal(tREFVIRTETAT.VALIDE, avis1.VIREMENT.REFVIRT.ETAT)
        ' ENTETE est InOut : la réponse le remplace (identifiant d'opération et horodatage de la banque).
        Assert.Equal(avis1.VIREMENT.REFVIRT.CODE.REFEDI, simple.ENTETE.IdOpGeode)
        Assert.True(simple.ENTETE.TimeStampCDCSpecified)

        Dim multi As New bValidationVirementMultiBind With {.ENTETE = Entete()}
        Dim avis2 = multi.oValidationVirementMulti(Virement(compte, "M" & mId, "B" & mId, 40D, "C" & mId, 60.5D))

        Dim extrait = New bExtraitCompteBind With {.ENTETE = Entete()}.oExtraitCompte(New tDEM With {.NUMCPT = compte})
        ' The lines come back in validation order, so the single transfer appears before the
        ' multi-destination one.
        Assert.Equal({avis1.VIREMENT.REFVIRT.CODE.REFEDI, avis2.VIREMENT.REFVIRT.CODE.REFEDI}, extrait.LIGNES.Select(Function(l) l.REFEDI))
        Assert.All(extrait.LIGNES, Sub(l) Assert.Equal("D", l.SENS))
        ' Account A was debited 100, then 40 and 60.5. That totals 200.5, so the balance is
        ' -200.5.
        Assert.Equal(-200.5D, extrait.SOLDE)
        Dim credit = New bExtraitCompteBind With {.ENTETE = Entete()}.oExtraitCompte(New tDEM With {.NUMCPT = "B" & mId})
        ' B receives 100 from the first transfer and 40 from the second. The 60.5 went to C, so
        ' B's balance is 140.
        Assert.Equal({100D, 40D}, credit.LIGNES.Select(Function(l) l.MNT))
        Assert.Equal(140D, credit.SOLDE)
    End Sub

    <Fact>
    Public Sub AffaireClotureeDonneSonEtatDeCloture()
        Dim affaire = "AFF" & mId
        Dim etat As New bEtatClotAffaireBind With {.ENTETE = Entete()}
        ' Before the closing call the affair reports OUVERT. The same etat proxy is queried again
        ' afterwards to see the change.
        Assert.Equal(tETAT.OUVERT, etat.oEtatClotAffaire(New tDEM With {.NUMCPT = affaire}).CLOTURE.REFCLOT.ETAT)

        Dim avis = New bClotureAffaireBind With {.ENTETE = Entete()}.oClotureAffaire(New tCLOTURE With {.DTCREAT = Now, .DTEFFET = Today,
            .REFCLOT = New tREFCLOT With {.NUMCPT = affaire, .IDCLT = "CLT1", .CODE = New tREFCLOTCODE With {.REFCLT = "K" & mId}}})
        Dim cloture = etat.oEtatClotAffaire(New tDEM With {.NUMCPT = affaire}).CLOTURE
        Assert.Equal(tETAT.CLOTURE, cloture.REFCLOT.ETAT)
        Assert.Equal(avis.CLOTURE.REFCLOT.CODE.REFEDI, cloture.REFCLOT.CODE.REFEDI)
        Assert.Equal("K" & mId, cloture.REFCLOT.CODE.REFCLT)
    End Sub

    <Fact>
    Public Sub AvisOpereDUnVirementValide()
        Dim avis = New bValidationVirementBind With {.ENTETE = Entete()}.oValidationVirement(Virement("A" & mId, "R" & mId, "B" & mId, 12.34D))
        Dim proxy As New bAvisOpereBind With {.ENTETE = Entete()}
        ' The transfer is found by the client reference given at validation, not by the bank's
        ' REFEDI.
        Dim opere = proxy.oAvisOpere(New tDEM With {.CLEDEM = Cle("REFCLT", "R" & mId)})
        Assert.Equal(avis.VIREMENT.REFVIRT.CODE.REFEDI, opere.VIREMENT.REFVIRT.CODE.REFEDI)
        Assert.Equal(12.34D, opere.VIREMENT.LIDEST(0).MNTDEST)
        ' An unknown REFEDI returns a message with code "1" instead of raising a SOAP fault.
        Assert.Equal("1", proxy.oAvisOpere(New tDEM With {.CLEDEM = Cle("REFEDI", "X" & mId)}).MSG(0).CODMSG)
    End Sub

    <Fact>
    Public Sub HabilitationSuitLeDNDeLEntete()
        Dim dn = "CN=Notaire " & mId & " (3990099001),O=Office,C=FR"
        Directory.CreateDirectory(mDossier)
        ' Each line has the form DN|rights, with the rights comma-separated. AppendAllText creates
        ' the file if absent, and the per-run DN keeps earlier lines from matching.
        File.AppendAllText(Path.Combine(mDossier, "habilitations.txt"), dn & "|VIREMENT,EXTRAIT" & vbLf)

        Dim msg = New bHabilitationBind With {.ENTETE = Entete(dn)}.oHabilitation(New tDEM())
        Assert.Equal("0", msg.CODMSG)
        ' CRPCEN is the number in parentheses in the DN, and the DROIT keys follow the file's
        ' order.
        Assert.Equal({"CRPCEN=3990099001", "DROIT=VIREMENT", "DROIT=EXTRAIT"}, msg.CLEMSG.Select(Function(c) c.NOMCLEMSG & "=" & c.VCLEMSG))
        ' Changing only "Notaire" to "Clerc" yields a DN with no line, so the answer is code "1".
        Assert.Equal("1", New bHabilitationBind With {.ENTETE = Entete(dn.Replace("Notaire", "Clerc"))}.oHabilitation(New tDEM()).CODMSG)
    End Sub

    <Fact>
    Public Sub AvisDeReceptionEnregistre()
        Dim proxy As New bAvisReceptionBind With {.ENTETE = Entete()}
        proxy.oAvisReception(New tMSG With {.CODMSG = "0", .LIBMSG = "Reçu " & mId})
        Dim dossier = Path.Combine(mDossier, "receptions")
        Dim recu As String = Nothing
        ' Polls up to 50 times at 100 ms (about 5 s), because the reception file may appear after
        ' the call returns and the folder may not exist yet.
        For i As Integer = 1 To 50
            If Directory.Exists(dossier) Then recu = Directory.GetFiles(dossier).Select(Function(f) File.ReadAllText(f)).FirstOrDefault(Function(t) t.Contains("Reçu " & mId))
            If recu IsNot Nothing Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' If nothing was found, recu stays Nothing and this assertion fails.
        Assert.Contains("DN=""CN=Notaire Test (1234500001),O=Office,C=FR""", recu)
    End Sub

    <Fact>
    Public Sub ServiceInjoignableEtFauteSoapRemontentEnException()
        Dim extrait As New bExtraitCompteBind With {.ENTETE = Entete()}
        ' Nothing listens on loopback port 1, so the failure is at the transport level: a
        ' WebException rather than a SoapException.
        extrait.Url = "http://127.0.0.1:1/cdc/ExtraitCompte"
        Assert.Throws(Of WebException)(Function() extrait.oExtraitCompte(New tDEM With {.NUMCPT = "A" & mId}))

        Dim faux = Virement("A" & mId, "F" & mId, "B" & mId, 10D)
        ' Makes the origin amount (11) differ from the destination total (10), so the server
        ' rejects the transfer with a fault citing the origin amount.
        faux.ORIGINE.MNTO = 11D
        Dim ex = Assert.Throws(Of SoapException)(Function() New bValidationVirementBind With {.ENTETE = Entete()}.oValidationVirement(faux))
        Assert.Contains("Montant d'origine 11", ex.Message)
    End Sub

End Class
