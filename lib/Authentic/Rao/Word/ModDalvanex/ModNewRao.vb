Option Strict Off

Namespace Authentic.Rao.Word.ModDalvanex

    ''' <summary>Le module ModNewRao du complément Word : les traitements du document de l'acte.</summary>
    Public Class ModNewRao

        ''' <summary>Le code de retour d'un traitement réussi.</summary>
        Public Const Fait As Integer = 999

        Private ReadOnly mDocManager As Object

        Friend Sub New(ByVal pDocManager As Object)
            mDocManager = pDocManager
        End Sub

        ''' <summary>
        ''' Copie dans le presse-papiers (en RTF) la partie du document qui va du champ de début DEB_n de l'acte n
        ''' jusqu'au champ de fin FIN_n exclu ; 999 si c'est fait, 0 si le document n'a pas ces deux champs.
        ''' </summary>
        Public Function SauvePartieDocDebFinDansPressePapier(ByVal pNumActe As String) As Integer
            Dim lDocument As Object = mDocManager.Document
            Dim lTexte As String = lDocument.Content.Text
            Dim lDebut As Integer = DebutChamp(lTexte, "DEB_" & pNumActe, 0)
            If lDebut < 0 Then Return 0
            Dim lFin As Integer = DebutChamp(lTexte, "FIN_" & pNumActe, lDebut)
            If lFin < 0 Then Return 0
            lDocument.Range(lDebut, lFin).Copy()
            Return Fait
        End Function

        ''' <summary>
        ''' La position du champ (caractère 19 de début de champ) dont le code nomme pNom (suivi d'un caractère qui n'est ni
        ''' chiffre ni lettre : DEB_1 ne se trouve pas dans DEB_12), à partir de pDepart ; la position du nom hors champ ; -1 sans lui.
        ''' </summary>
        Private Shared Function DebutChamp(ByVal pTexte As String, ByVal pNom As String, ByVal pDepart As Integer) As Integer
            Dim lPos As Integer = pTexte.IndexOf(pNom, pDepart, StringComparison.Ordinal)
            While lPos >= 0
                Dim lApres As Integer = lPos + pNom.Length
                If lApres >= pTexte.Length OrElse Not Char.IsLetterOrDigit(pTexte(lApres)) Then
                    Dim lChamp As Integer = pTexte.LastIndexOf(ChrW(19), lPos)
                    Dim lFinChamp As Integer = If(lChamp < 0, -1, pTexte.IndexOf(ChrW(21), lChamp))
                    If lChamp >= pDepart AndAlso lFinChamp > lPos Then Return lChamp
                    Return lPos
                End If
                lPos = pTexte.IndexOf(pNom, lApres, StringComparison.Ordinal)
            End While
            Return -1
        End Function

    End Class

End Namespace
