Imports System.Xml.Serialization

Namespace Authentic.Data.Rao.Parametrage

    ''' <summary>La partie de l'acte télétransmis : 1 la partie normalisée, 2 la deuxième partie.</summary>
    Public Enum clausesectionNumPartieTeleActe
        <XmlEnum("1")> Item1 = 1
        <XmlEnum("2")> Item2 = 2
    End Enum

End Namespace
