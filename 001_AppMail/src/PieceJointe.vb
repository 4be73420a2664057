' XML-serializable item pairing an integer ID attribute with CONTENU element text.
Imports System.Xml.Serialization

<Serializable()> Public Class PieceJointe

    <XmlAttribute("ID")> Public Id As Integer
    <XmlElement("CONTENU")> Public Contenu As String

End Class
