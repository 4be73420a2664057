Imports ServiceReal

' Exemple (./start ServiceReal [compte] [montant]) : valide un virement auprès de la banque (le stand-in
' CDC de stubs/Server, adresses dans App.config) puis affiche l'extrait du compte débité.
Module Program
    ''' <summary>
    ''' Main takes two optional arguments, the account to debit and the amount, each with a default
    ''' when absent.
    ''' </summary>
    Sub Main(args As String())
        Dim compte = If(args.Length > 0, args(0), "ETUDE01")
        ' The amount is parsed with the invariant culture, so "150.50" gives 150.5; text that is
        ' not a number throws FormatException.
        Dim montant = If(args.Length > 1, Decimal.Parse(args(1), Globalization.CultureInfo.InvariantCulture), 150D)
        ' Both service calls below use this same header.
        Dim entete As New tENTETE With {.DN = "CN=Notaire Exemple (1234500001),O=Office,C=FR", .IdVersionClient = "1"}

        ' A single destination receives the whole amount, so the origin and destination amounts
        ' match.
        Dim avis = New bValidationVirementBind With {.ENTETE = entete}.oValidationVirement(New tVIREMENT With {
            .DTCREAT = Now, .DTEFFET = Now, .DEVISE = "EUR",
            .ORIGINE = New tVIREMENTORIGINE With {.CPTO = New tCPT With {.CPT = compte}, .MNTO = montant},
            .LIDEST = {New tVIREMENTDEST With {.CPTDEST = New tCPT With {.CPT = "CLIENT01"}, .MNTDEST = montant, .NOMBENEFULT = "Client"}}})
        Console.WriteLine("Virement validé : " & avis.VIREMENT.REFVIRT.CODE.REFEDI)

        Dim extrait = New bExtraitCompteBind With {.ENTETE = entete}.oExtraitCompte(New tDEM With {.NUMCPT = compte})
        Console.WriteLine("Extrait du compte " & extrait.NUMCPT)
        For Each ligne In extrait.LIGNES
            ' Each line shows the operation date, reference, label and direction, then the amount
            ' right-aligned over 12 characters with two decimals.
            Console.WriteLine(String.Format("  {0:dd/MM/yyyy HH:mm}  {1}  {2}  {3} {4,12:N2}", ligne.DTOPE, ligne.REFEDI, ligne.LIBOPE, ligne.SENS, ligne.MNT))
        Next
        Console.WriteLine(String.Format("Solde : {0:N2} {1}", extrait.SOLDE, extrait.DEVISE))
    End Sub
End Module
