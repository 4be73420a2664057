Namespace Authentic.Outils

    ''' <summary>
    ''' L'environnement d'un poste. Les environnements de développement et de recette ont une valeur
    ''' plus petite que la production : l'éditeur de clauses ne s'ouvre qu'en dessous de 40.
    ''' </summary>
    Public Enum EnvironmentKind
        MiseEnProduction = 40
    End Enum

End Namespace
