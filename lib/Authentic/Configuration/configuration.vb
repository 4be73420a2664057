Imports System.Xml.Serialization

Namespace Authentic.Configuration

    ''' <summary>
    ''' Le fichier de configuration du poste, C:\Fichorga\Authentic.Config :
    ''' &lt;configuration&gt;&lt;appSettings&gt;&lt;add key="..." value="..." /&gt;...&lt;/appSettings&gt;&lt;/configuration&gt;.
    ''' </summary>
    <XmlRoot("configuration")>
    Public Class configuration

        <XmlArray("appSettings"), XmlArrayItem("add")>
        Public appSettings As configurationAdd()

        ''' <summary>Un réglage : sa clé et sa valeur.</summary>
        Public Class configurationAdd

            <XmlAttribute()>
            Public key As String

            <XmlAttribute()>
            Public value As String

        End Class

    End Class

End Namespace
