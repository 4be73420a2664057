' User preferences serialized as a namespace-less ROOT element with every field as an attribute;
' absent attributes keep the initializer defaults, empty strings and True flags.
Imports System
Imports System.Xml.Serialization

<XmlRoot("ROOT", Namespace:="", IsNullable:=False)> Public Class Preference

    <XmlAttribute("NOM")> Public Nom As String = ""
    <XmlAttribute("PRENOM")> Public Prenom As String = ""
    <XmlAttribute("DOSSIER1")> Public NumDossier1 As String = ""
    <XmlAttribute("DOSSIER2")> Public NumDossier2 As String = ""
    <XmlAttribute("DOSSIER3")> Public NumDossier3 As String = ""

    <XmlAttribute("LIBDOSSIER")> Public LibDossier As String = ""
    <XmlAttribute("CONSERVATION")> Public ConservationCourrier As Boolean = True
    <XmlAttribute("ENVOICOURRIER")> Public EnvoiCourrier As Boolean = True
    <XmlAttribute("ENVOIPIECEJOINTE")> Public EnvoiPieceJointe As Boolean = True

End Class
