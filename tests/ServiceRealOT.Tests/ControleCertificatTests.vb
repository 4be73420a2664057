Imports Xunit

''' <summary>
''' Le contrôle WSOID à l'ouverture d'une session de signature (VBInitSignActeOT) : la carte d'un clerc
''' refusée pour signer en notaire, un certificat expiré refusé par le service.
''' </summary>
Public Class ControleCertificatTests

    <Fact>
    Public Sub CarteDeClerc_RefuseeEnNotaire_AccepteeEnCollaborateur()
        Using New Lecteur("clerc")
            Dim dn As IntPtr = IntPtr.Zero
            Dim notaire As Integer = -1
            Dim code As Integer
            Dim dialogues = Lecteur.Dialogues(Sub() code = VBInitSignActeOT(1, dn, 0, notaire))
            Assert.Equal(-1, code)
            Assert.Equal({"Le certificat sélectionné sur la carte est invalide.|"}, dialogues.Select(Function(d) d.Substring(0, d.IndexOf("|") + 1)))

            Assert.Equal(0, VBInitSignActeOT(0, dn, 0, notaire))
            Assert.Equal(0, notaire)
        End Using
    End Sub

    <Fact>
    Public Sub CertificatExpire_RefuseParLeServiceWsoid()
        Using New Lecteur("expire")
            Dim dn As IntPtr = IntPtr.Zero
            Dim code As Integer
            Dim dialogues = Lecteur.Dialogues(Sub() code = VBInitSignActeOT(0, dn, 0))
            Assert.Equal(-1, code)
            Assert.Equal({"Un problème technique est survenu.|WSOID -KO- : certificat valide du 01/01/2015 au 31/12/2018"}, dialogues)
        End Using
    End Sub

End Class
