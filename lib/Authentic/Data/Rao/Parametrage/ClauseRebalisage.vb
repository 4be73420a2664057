Imports System.Xml.Serialization

Namespace Authentic.Data.Rao.Parametrage

    ''' <summary>
    ''' La clause de rebalisage d'une section : son nom qualifié "REPERTOIRE:NOM", tel que l'acte l'écrit dans ses blocs &lt;$D...$&gt;.
    ''' </summary>
    Public Class ClauseRebalisage

        <XmlAttribute("NomQualifie")>
        Public Property NomQualifie As String = ""

    End Class

End Namespace
