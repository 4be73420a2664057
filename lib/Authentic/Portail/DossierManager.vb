Imports Authentic.Notariat
Imports Authentic.Notariat.Actes
Imports Authentic.Portail.Data

Namespace Authentic.Portail

    ''' <summary>
    ''' Fait des actes et des dossiers que le portail donne ceux de la rédaction : l'acte rangé dans
    ''' son sous-dossier, le dossier dans son container.
    ''' </summary>
    Public Class DossierManager

        Public Function ChargerActePortail(ByVal pActe As ActePortail) As Acte
            Return New Acte(pActe.id) With {.SousDossier = New SousDossier(pActe.sousDossier), .DateSignature = pActe.dateSignature}
        End Function

        Public Function ChargerDossierPortail(ByVal pDossier As DossierPortail) As Dossier
            Return New Dossier(pDossier.container, pDossier.repertoire)
        End Function

    End Class

End Namespace
