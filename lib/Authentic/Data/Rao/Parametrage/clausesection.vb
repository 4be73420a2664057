Imports System.Xml.Serialization

Namespace Authentic.Data.Rao.Parametrage

    ''' <summary>
    ''' Une section de l'acte télétransmis : les codes de clause qui y vont, chacun écrit {code} dans Value,
    ''' et la clause de rebalisage dont la présence dans l'acte marque elle-même le début de la section.
    ''' </summary>
    Public Class clausesection

        <XmlAttribute("NumPartieTeleActe")>
        Public Property NumPartieTeleActe As clausesectionNumPartieTeleActe = clausesectionNumPartieTeleActe.Item1

        <XmlAttribute("NumSectionTeleActe")>
        Public Property NumSectionTeleActe As clausesectionNumSectionTeleActe = clausesectionNumSectionTeleActe.Item1

        <XmlElement("ClauseRebalisage")>
        Public Property ClauseRebalisage As New ClauseRebalisage

        ''' <summary>Les codes de clause de la section, "{VIDU:VO1}{VIDU:VO2}" ; Nothing si la section n'en a pas.</summary>
        <XmlText>
        Public Property Value As String

    End Class

End Namespace
