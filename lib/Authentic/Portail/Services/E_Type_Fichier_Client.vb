Namespace Authentic.Portail.Services

    ''' <summary>Type des fichiers de l'étude rangés sur le portail.</summary>
    Public Enum E_Type_Fichier_Client
        Modele = 1
    End Enum

End Namespace
