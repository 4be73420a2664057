Namespace Asp

    ''' <summary>
    ''' Constantes de l'accès aux fichiers du serveur AUTHENTIC.
    ''' </summary>
    Public Module ModAsp

        ''' <summary>
        ''' Zone du serveur de fichiers où un fichier est lu ou écrit : un répertoire du serveur, nommé
        ''' par le premier nom déclaré de sa valeur. AppMail passe 1 pour les modèles 1
        ''' (./Pelvimex/MODELE1_ATRAITER/) et 4 pour les mails et pièces jointes classés dans un dossier.
        ''' Les fichiers des dossiers (chemins « container », formés par AspFormatCheminContainers ou
        ''' tirés de Fparam) sont une seule zone sous quatre noms ; les accusés des étiquettes
        ''' (f_etiquette_si) une autre sous deux noms.
        ''' </summary>
        Public Enum E_ASP_ZONE
            DEFAUT = 0
            _1_modele = 1
            CONTAINER = 3
            Containers = CONTAINER
            ZONE_FICHIER = CONTAINER
            A0 = CONTAINER
            E_ASP_STOCK_IN = 4
            DATA = 5
            DOSSIER_ENVOI = 6
            RAO_XML = DOSSIER_ENVOI
            E_ASP_ZONE_AUTRES = 7
            E_ASP_ZONE_ETATS = 8
            ZONE_IMPORT = 10
            INIT = 11
            TEMP = 12
            ZONE_PROGRAMME = 13
        End Enum

        ''' <summary>Issue d'un transfert de fichier.</summary>
        Public Enum E_ASP_RETOUR
            _0_Echec = 0
            _7_Done = 7
        End Enum

        ''' <summary>La zone nommée par son nom ou par son numéro (« CONTAINER », « 3 »).</summary>
        Public Function StringToZone(ByVal pZone As String) As E_ASP_ZONE
            Return CType([Enum].Parse(GetType(E_ASP_ZONE), pZone.Trim(), True), E_ASP_ZONE)
        End Function

    End Module

End Namespace
