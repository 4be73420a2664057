''' <summary>
''' Une ligne de la liste à intégrer : un mail (nomPieceJointe vide) ou l'une de ses pièces
''' jointes. Les lignes d'un même mail portent le même indiceMail, son rang à partir de 1.
''' </summary>
Public Class infoFichierJoint

    ''' <summary>Texte : il entre dans le nom du fichier tmp\mailTmp_&lt;indiceMail&gt;.msg.</summary>
    Public indiceMail As String
    Public objet As String
    ''' <summary>Objet du mail tel que l'utilisateur l'a gardé ou renommé (FenListePieceJointe).</summary>
    Public objetModifie As String
    Public sender As String
    Public EntryId As String
    Public vers As String
    Public nbPieceJointe As Integer
    ''' <summary>yyyyMMdd</summary>
    Public dateRecue As String
    ''' <summary>HHmmss</summary>
    Public heureRecue As String
    Public nomPieceJointe As String
    ''' <summary>Nouveau nom de la pièce jointe, sans son extension (FenListePieceJointe).</summary>
    Public nomPieceJointeModifie As String
    Public aPrendreEnCompte As Boolean

End Class
