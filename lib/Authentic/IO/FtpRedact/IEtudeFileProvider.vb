Imports Authentic.Utile.IO

Namespace Authentic.IO.FtpRedact

    ''' <summary>
    ''' Les fichiers de rédaction d'une étude, sur le poste : la matière juridique (arborescences,
    ''' produits, clauses, paramétrages, calcul, fiscalité), dans la version demandée, et ce que l'étude
    ''' s'est fait (clauses personnelles, présélections, modèles). vFinal vrai : le fichier est d'abord
    ''' mis à jour depuis le serveur ; faux : le fichier du poste tel qu'il est.
    ''' </summary>
    Public Interface IEtudeFileProvider
        Function GetArbor(ByVal pNature As String, ByVal vFinal As Boolean, ByVal binaryVersion As String) As AutoRefreshFileInfo
        Function GetProduit(ByVal pNature As String, ByVal vFinal As Boolean) As AutoRefreshFileInfo
        Function GetCalcul(ByVal binaryVersion As String, ByVal vFinal As Boolean) As AutoRefreshFileInfo
        Function GetFisc(ByVal binaryVersion As String, ByVal vFinal As Boolean) As AutoRefreshFileInfo
        Function GetFiscTaxDep(ByVal vFinal As Boolean) As AutoRefreshFileInfo
        Function GetParadi(ByVal pNom As String, ByVal vFinal As Boolean) As AutoRefreshFileInfo
        ''' <summary>Les variables des télé@ctes, toujours mises à jour.</summary>
        Function GetVarTeleactes() As AutoRefreshFileInfo
        Function GetPreselectionFichorga(ByVal pNature As String, ByVal pNumero As String, ByVal vFinal As Boolean) As AutoRefreshFileInfo
        Function GetPreselectionEtude(ByVal pNature As String, ByVal pNumero As String, ByVal vFinal As Boolean) As AutoRefreshFileInfo
        Function GetListeClausesPerso(ByVal vFinal As Boolean) As AutoRefreshFileInfo
        Function GetListeClausesParticulieres(ByVal vFinal As Boolean) As AutoRefreshFileInfo
        ''' <summary>La liste des clauses personnelles, avec chacune des clauses qu'elle nomme.</summary>
        Function GetModeleClausesPerso(ByVal vFinal As Boolean) As AutoRefreshFileInfo
        Function GetModeleEtiquette(ByVal vFinal As Boolean) As AutoRefreshFileInfo
        Function GetSmodel(ByVal pModele As String, ByVal vFinal As Boolean) As AutoRefreshFileInfo
        ''' <summary>Le texte d'une clause de la matière juridique ("/A/ABC/Clause.rtf") dans sa version ; ISO-8859-1 sans pEncodage.</summary>
        Function LoadClauseContent(ByVal pNom As String, ByVal pVersion As String, ByVal pEncodage As Text.Encoding) As String
        ''' <summary>Le texte (ISO-8859-1) d'une clause personnelle de l'étude ("/A/ABC/Clause_o.rtf").</summary>
        Function LoadClausePersoContent(ByVal pNom As String) As String
        Function CreateDossierProvider(ByVal pDossier As String, ByVal pContainer As String) As IDossierFileProvider
    End Interface

End Namespace
