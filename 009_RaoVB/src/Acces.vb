Imports System.Xml.Serialization

''' <summary>
''' Content of the server file Pelvimex/tmp/Access.xml that ModActe.WriteAcess keeps: one entry per
''' user, machine and profile, each with its latest deed openings.
''' </summary>
<XmlRoot(Namespace:="", IsNullable:=False)> _
Public Class Acces

    <XmlElement("Utilisateur")> Public Utilisateurs() As Utilisateur

End Class
