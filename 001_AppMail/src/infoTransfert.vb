Imports System.Xml.Serialization

''' <summary>
''' Contenu de Fichiers\outlookTransfertFichier.xml : les mails sélectionnés dans Outlook, dans
''' l'ordre de la sélection, tels que le complément Outlook les écrit avant d'appeler RECEPTION
''' (chaque mail est aussi enregistré en tmp\mailTmp_&lt;rang&gt;.msg).
''' </summary>
<XmlRoot("TRANSFERT", Namespace:="", IsNullable:=False)> Public Class infoTransfert

    <XmlArray("EMAILS"), XmlArrayItem("EMAIL", GetType(Email))> Public Emails As New ArrayList

End Class
