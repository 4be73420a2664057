Imports Authentic.Notariat.Personnes

Namespace Authentic.Data

    ''' <summary>
    ''' Le magasin des objets chargés pendant une session : chaque objet n'y est qu'une fois, sous son identifiant,
    ''' quel que soit le fichier qui l'a lu.
    ''' </summary>
    Public Class Entrepot

        ''' <summary>Les contacts chargés, par identifiant.</summary>
        Public ReadOnly Property Contacts As New Dictionary(Of String, Contact)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>Le contact d'identifiant pId, créé et rangé s'il n'y est pas encore.</summary>
        Public Function GetOrAddContact(ByVal pId As String) As Contact
            Dim lContact As Contact = Nothing
            If Not Contacts.TryGetValue(pId, lContact) Then
                lContact = New Contact(pId)
                Contacts.Add(pId, lContact)
            End If
            Return lContact
        End Function

    End Class

End Namespace
