Imports System.Xml.Serialization

Namespace Authentic.Data.Rao.Parametrage

    ''' <summary>
    ''' Une règle d'initialisation de variable : dans la clause Clause ("SDP:SDP", ou "*" pour toutes), la variable Cible
    ''' prend la valeur de la variable Source de même indice (Cible.2 reçoit Source.2).
    ''' &lt;InitVariable Cible="*CV9" Source="*CV1" Clause="*"/&gt;
    ''' </summary>
    Public Class InitVariable

        <XmlAttribute("Cible")>
        Public Property Cible As String = ""

        <XmlAttribute("Source")>
        Public Property Source As String = ""

        <XmlAttribute("Clause")>
        Public Property Clause As String = "*"

    End Class

End Namespace
