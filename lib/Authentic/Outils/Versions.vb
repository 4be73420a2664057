Namespace Authentic.Outils

    ''' <summary>
    ''' Les versions juridiques (de la bible) que le code compare : Jaa_bb_cc est la version aa.bb.cc,
    ''' soit "aabbcc" dans l'historique du serveur.
    ''' </summary>
    Public Class Versions

        ''' <summary>La version prise quand celle de l'acte ne peut pas être lue.</summary>
        Public Shared ReadOnly J2_2_13 As New Version(2, 2, 13)

        ''' <summary>La première version où la gestion des styles AGLAE peut être active.</summary>
        Public Shared ReadOnly J20_19_06 As New Version(20, 19, 6)

    End Class

End Namespace
