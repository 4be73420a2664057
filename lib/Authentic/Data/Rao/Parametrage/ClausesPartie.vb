Imports System.Xml.Serialization

Namespace Authentic.Data.Rao.Parametrage

    ''' <summary>
    ''' Le paramétrage qui range les clauses d'un acte dans les sections de l'acte télétransmis (Paradi.xml, ParaVefa2009.xml, ...),
    ''' lu par XmlSerializer :
    ''' &lt;ClausesPartie&gt;&lt;ClauseSection NumPartieTeleActe="1" NumSectionTeleActe="3"&gt;&lt;ClauseRebalisage NomQualifie="ZZZ:ETATCIVIL"/&gt;{VIDU:VO1}{VIDU:VO2}&lt;/ClauseSection&gt;...&lt;/ClausesPartie&gt;
    ''' </summary>
    <XmlRoot("ClausesPartie")>
    Public Class ClausesPartie

        <XmlElement("ClauseSection")>
        Public Property ClauseSection As New List(Of clausesection)

    End Class

End Namespace
