Imports System.IO
Imports System.Text.RegularExpressions
Imports Authentic.Notariat.Personnes

Namespace Authentic.Data.Rao.Fichiers.Contacts

    ''' <summary>
    ''' La fiche des contacts d'un dossier (Fichiers\Contacts.txt), que le moteur RaoC lit aussi : une variable
    ''' par ligne, &lt;K_champ.n&gt;valeur&lt;/K_champ.n&gt; pour le contact n (champ 0 son identifiant, 3 son
    ''' prénom, 4 son nom), en ISO-8859-1 (lib/RaoC/README.md).
    ''' </summary>
    Public Class FichierContacts

        Private Shared ReadOnly Variable As New Regex("<K_(\d+)\.(\d+)>(.*?)</K_\1\.\2>", RegexOptions.Singleline)

        Private ReadOnly mFichier As FileInfo

        Public Sub New(ByVal pFichier As FileInfo)
            mFichier = pFichier
        End Sub

        ''' <summary>
        ''' Les contacts de la fiche, dans l'ordre de leur numéro, rangés dans l'entrepôt sous leur identifiant
        ''' (leur numéro quand la fiche n'en donne pas) ; aucun quand la fiche n'existe pas.
        ''' </summary>
        Public Function ChargerContact(ByVal pEntrepot As Entrepot) As List(Of Contact)
            Dim lChamps As New SortedDictionary(Of Integer, Dictionary(Of Integer, String))
            If mFichier.Exists Then
                For Each lVariable As Match In Variable.Matches(File.ReadAllText(mFichier.FullName, Text.Encoding.GetEncoding(28591)))
                    Dim lNumero As Integer = CInt(lVariable.Groups(2).Value)
                    If Not lChamps.ContainsKey(lNumero) Then lChamps(lNumero) = New Dictionary(Of Integer, String)
                    lChamps(lNumero)(CInt(lVariable.Groups(1).Value)) = lVariable.Groups(3).Value.Trim()
                Next
            End If

            Dim lContacts As New List(Of Contact)
            For Each lFiche In lChamps
                Dim Champ = Function(pChamp As Integer) If(lFiche.Value.ContainsKey(pChamp), lFiche.Value(pChamp), "")
                Dim lContact As Contact = pEntrepot.GetOrAddContact(If(Champ(0) <> "", Champ(0), CStr(lFiche.Key)))
                lContact.Prenom = Champ(3)
                lContact.Nom = Champ(4)
                lContacts.Add(lContact)
            Next
            Return lContacts
        End Function

    End Class

End Namespace
