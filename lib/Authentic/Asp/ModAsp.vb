Namespace Asp

    ''' <summary>
    ''' Constantes de l'accès aux fichiers du serveur AUTHENTIC.
    ''' </summary>
    Public Module ModAsp

        ''' <summary>
        ''' Zone du serveur de fichiers où un fichier est lu ou écrit. AppMail passe 1 pour les
        ''' modèles 1 (./Pelvimex/MODELE1_ATRAITER/) et 4 pour les mails et pièces jointes classés
        ''' dans un dossier.
        ''' </summary>
        Public Enum E_ASP_ZONE
            _1_modele = 1
            E_ASP_STOCK_IN = 4
            ZONE_IMPORT = 10
        End Enum

    End Module

End Namespace
