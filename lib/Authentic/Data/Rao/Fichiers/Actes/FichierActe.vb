Imports System.IO
Imports System.Text.RegularExpressions
Imports Authentic.Notariat
Imports Authentic.Notariat.Actes

Namespace Authentic.Data.Rao.Fichiers.Actes

    ''' <summary>
    ''' Le fichier des paramètres d'un acte (Fichiers\Fparam.txt), que le portail écrit avant de lancer la
    ''' rédaction et que le moteur RaoC lit aussi : une balise par ligne, &lt;Balise&gt;valeur&lt;/Balise&gt;,
    ''' en ISO-8859-1 (lib/RaoC/README.md).
    ''' </summary>
    Public Class FichierActe

        Private Shared ReadOnly Balise As New Regex("<([^/>][^>]*)>(.*?)</\1>", RegexOptions.Singleline)

        Private ReadOnly mFichier As FileInfo

        ''' <summary>L'étude pour laquelle l'acte est rédigé.</summary>
        Private ReadOnly mEtude As Etude

        Public Sub New(ByVal pFichier As FileInfo, ByVal pEtude As Etude)
            mFichier = pFichier
            mEtude = pEtude
        End Sub

        ''' <summary>
        ''' L'acte que le fichier décrit : IdActe, sa nature (Nature, SousNature, RefNat, LibNature), son
        ''' sous-dossier (Container, Dossier, SousDossier) et sa date de signature (DateSignature, jj/mm/aaaa).
        ''' </summary>
        ''' <exception cref="FileNotFoundException">Le fichier n'existe pas.</exception>
        Public Function Lire() As Acte
            Dim lValeurs As New Dictionary(Of String, String)
            For Each lBalise As Match In Balise.Matches(File.ReadAllText(mFichier.FullName, Text.Encoding.GetEncoding(28591)))
                lValeurs(lBalise.Groups(1).Value) = lBalise.Groups(2).Value.Trim()
            Next
            Dim Valeur = Function(pBalise As String) If(lValeurs.ContainsKey(pBalise), lValeurs(pBalise), "")

            Dim lActe As New Acte(Valeur("IdActe"))
            lActe.Nature.Libelle = Valeur("LibNature")
            lActe.Nature.Code.Nature = Valeur("Nature")
            lActe.Nature.Code.SousNature = Valeur("SousNature")
            lActe.Nature.Code.Reference = Valeur("RefNat")
            If Valeur("SousDossier") <> "" Then
                lActe.SousDossier = New SousDossier(Valeur("SousDossier"))
                If Valeur("Dossier") <> "" Then Call New Dossier(Valeur("Container"), Valeur("Dossier")).AddSousDossier(lActe.SousDossier)
            End If
            Dim lDate As Date
            If Date.TryParseExact(Valeur("DateSignature"), "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, lDate) Then
                lActe.DateSignature = lDate
            End If
            Return lActe
        End Function

    End Class

End Namespace
