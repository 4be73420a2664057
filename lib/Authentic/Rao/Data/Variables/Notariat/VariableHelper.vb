Imports System.Text.RegularExpressions
Imports Authentic.Rao.Variables

Namespace Authentic.Rao.Data.Variables.Notariat

    ''' <summary>
    ''' Les règles de nommage des variables de l'acte. Une variable de la saisie s'écrit
    ''' ":" + [numéro de l'entité] + type + "_" + numéro [+ "_" + lot] :
    ''' V acte (":V_6"), D dossier (":D_8"), S constante de l'étude (":S_12"), B immeuble
    ''' (":1B_41", ":1B_800"), H monsieur, F madame, M personne morale, HP partenaire de monsieur,
    ''' FP partenaire de madame (":1H_6", ":2FP_6"), C intervenant (":1C_2"). Les champs 600 à 699 d'un immeuble
    ''' sont ceux de ses lots : la variable porte en plus le numéro du lot (":1B_608_3") ; sa forme
    ''' indexée, la collection de tous les lots, porte "@" ou rien à la place (":1B_608_@",
    ''' ":1B_608_"). Les autres champs suivis d'un numéro sont des lignes (parcelles ":1B_41_2").
    ''' Les autres variables n'ont pas de ":" : montants en chiffres "*C…" et en lettres "*L…"
    ''' ("*CV91" et "*LV91"), variables de calcul ("CALCUL…") et de fiscalité ("…FISC…").
    ''' </summary>
    Public NotInheritable Class VariableHelper

        Private Sub New()
        End Sub

        Private Shared ReadOnly Modele As New Regex("^:(?<ent>\d*)(?<type>[A-Z]+)_(?<num>\d+)(?<sep>_(?<lot>\d+|@)?)?$", RegexOptions.Compiled)

        Private Shared Function Analyse(ByVal variable As Variable) As Match
            If variable Is Nothing OrElse variable.Nom Is Nothing Then Return Match.Empty
            Return Modele.Match(variable.Nom)
        End Function

        Private Shared Function EstDuType(ByVal variable As Variable, ByVal type As String, ByVal numero As Integer?) As Boolean
            Dim m As Match = Analyse(variable)
            Return m.Success AndAlso m.Groups("type").Value = type AndAlso
                (Not numero.HasValue OrElse Integer.Parse(m.Groups("num").Value) = numero.Value)
        End Function

        ''' <summary>True pour une variable de la saisie (son nom commence par ":").</summary>
        Public Shared Function IsDeuxPoints(ByVal variable As Variable) As Boolean
            Return variable?.Nom IsNot Nothing AndAlso variable.Nom.StartsWith(":")
        End Function

        Public Shared Function IsActe(ByVal variable As Variable, Optional ByVal numero As Integer? = Nothing) As Boolean
            Return EstDuType(variable, "V", numero)
        End Function

        Public Shared Function IsDossier(ByVal variable As Variable, Optional ByVal numero As Integer? = Nothing) As Boolean
            Return EstDuType(variable, "D", numero)
        End Function

        Public Shared Function IsConstanteEtude(ByVal variable As Variable, Optional ByVal numero As Integer? = Nothing) As Boolean
            Return EstDuType(variable, "S", numero)
        End Function

        ''' <summary>True pour une variable d'immeuble, lots compris.</summary>
        Public Shared Function IsImmeuble(ByVal variable As Variable, Optional ByVal numero As Integer? = Nothing) As Boolean
            Return EstDuType(variable, "B", numero)
        End Function

        Public Shared Function IsMonsieur(ByVal variable As Variable, Optional ByVal numero As Integer? = Nothing) As Boolean
            Return EstDuType(variable, "H", numero)
        End Function

        Public Shared Function IsMadame(ByVal variable As Variable, Optional ByVal numero As Integer? = Nothing) As Boolean
            Return EstDuType(variable, "F", numero)
        End Function

        Public Shared Function IsPersonneMorale(ByVal variable As Variable, Optional ByVal numero As Integer? = Nothing) As Boolean
            Return EstDuType(variable, "M", numero)
        End Function

        Public Shared Function IsPartenaireMonsieur(ByVal variable As Variable, Optional ByVal numero As Integer? = Nothing) As Boolean
            Return EstDuType(variable, "HP", numero)
        End Function

        Public Shared Function IsPartenaireMadame(ByVal variable As Variable, Optional ByVal numero As Integer? = Nothing) As Boolean
            Return EstDuType(variable, "FP", numero)
        End Function

        Public Shared Function IsIntervenant(ByVal variable As Variable, Optional ByVal numero As Integer? = Nothing) As Boolean
            Return EstDuType(variable, "C", numero)
        End Function

        ''' <summary>True pour une variable de lot d'immeuble, sous sa forme d'un lot (":1B_608_3") ou indexée (":1B_608_@").</summary>
        Public Shared Function IsLotImmeuble(ByVal variable As Variable, Optional ByVal numero As Integer? = Nothing) As Boolean
            Dim m As Match = Analyse(variable)
            Return IsImmeuble(variable, numero) AndAlso m.Groups("sep").Success AndAlso m.Groups("num").Value.Length = 3 AndAlso m.Groups("num").Value.StartsWith("6")
        End Function

        ''' <summary>True pour la forme indexée d'une variable de lot (":1B_608_@" ou ":1B_608_").</summary>
        Public Shared Function IsLotImmeubleIndexe(ByVal variable As Variable) As Boolean
            Dim m As Match = Analyse(variable)
            Return IsLotImmeuble(variable) AndAlso (m.Groups("lot").Value = "@" OrElse Not m.Groups("lot").Success)
        End Function

        ''' <summary>
        ''' Le nom de la forme indexée d'une variable de lot, et dans <paramref name="position"/> son
        ''' numéro de lot : ":1B_608_3" donne ":1B_608_@" et 3. Une autre variable rend son nom et
        ''' laisse <paramref name="position"/> inchangé.
        ''' </summary>
        Public Shared Function AsLotImmeubleIndexe(ByVal variable As Variable, ByRef position As Integer) As String
            Dim m As Match = Analyse(variable)
            If Not IsLotImmeuble(variable) OrElse IsLotImmeubleIndexe(variable) Then Return variable.Nom
            position = Integer.Parse(m.Groups("lot").Value)
            Return variable.Nom.Substring(0, m.Groups("lot").Index) & "@"
        End Function

        ''' <summary>True pour un montant en chiffres ("*CV91").</summary>
        Public Shared Function IsMontant(ByVal variable As Variable) As Boolean
            Return variable?.Nom IsNot Nothing AndAlso variable.Nom.StartsWith("*C")
        End Function

        ''' <summary>True pour un montant en lettres ("*LV91").</summary>
        Public Shared Function IsMontantEnLettre(ByVal variable As Variable) As Boolean
            Return variable?.Nom IsNot Nothing AndAlso variable.Nom.StartsWith("*L")
        End Function

        ''' <summary>Le nom du montant en chiffres d'un montant : "*LV91" donne "*CV91".</summary>
        Public Shared Function AsMontant(ByVal variable As Variable) As String
            If IsMontantEnLettre(variable) Then Return "*C" & variable.Nom.Substring(2)
            Return variable.Nom
        End Function

        Public Shared Function IsCalcul(ByVal variable As Variable) As Boolean
            Return variable?.Nom IsNot Nothing AndAlso variable.Nom.Contains("CALCUL")
        End Function

        Public Shared Function IsFISC(ByVal variable As Variable) As Boolean
            Return variable?.Nom IsNot Nothing AndAlso variable.Nom.Contains("FISC")
        End Function

    End Class

End Namespace
