Imports System.Xml.Serialization

''' <summary>
''' Le fichier de configuration d'un programme (ServiceReal2009.exe.config) lu par GetFileConfig :
''' seules les clés et valeurs de appSettings sont retenues.
''' </summary>
<XmlRoot("configuration")>
Public Class configuration

    <XmlArray("appSettings"), XmlArrayItem("add")>
    Public appSettings() As configurationAdd

End Class

''' <summary>Une entrée &lt;add key="..." value="..." /&gt; de appSettings.</summary>
Public Class configurationAdd

    <XmlAttribute("key")>
    Public key As String

    <XmlAttribute("value")>
    Public value As String

End Class
