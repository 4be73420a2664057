Imports Authentic.Rao.Variables

Namespace Authentic.Rao.Data.Variables.Notariat.Actes

    ''' <summary>
    ''' Les variables de l'acte que le code désigne par leur rôle. Elles vivent dans
    ''' <see cref="Dictionnaire"/> : un dictionnaire construit sur celui-ci rend ces mêmes instances
    ''' pour ces noms, ce qui permet de les reconnaître par référence.
    ''' Le montant du mobilier est le couple de montants "*CV9" (chiffres) et "*LV9" (lettres) que
    ''' le moteur calcule ; ses versions modifiables dans la clause sont ":V_9" et ":V_46", les
    ''' variables de la saisie dont la clause RTF tirait ces deux montants.
    ''' </summary>
    Public NotInheritable Class Acte

        Private Sub New()
        End Sub

        Public Shared ReadOnly Dictionnaire As New Dictionnaire()

        Public Shared ReadOnly MontantMobilier As Variable = Dictionnaire.GetOrAddVariable("*CV9")
        Public Shared ReadOnly MontantMobilierEnLettres As Variable = Dictionnaire.GetOrAddVariable("*LV9")
        Public Shared ReadOnly MontantMobilierModifiable As Variable = Dictionnaire.GetOrAddVariable(":V_9")
        Public Shared ReadOnly MontantMobilierEnLettresModifiable As Variable = Dictionnaire.GetOrAddVariable(":V_46")

    End Class

End Namespace
