Imports System.Xml.Serialization

''' <summary>
''' The invoice element that heads a 2009 invoice receipt (its v201 prefix removed as for the
''' mentions).
''' </summary>
<XmlType([Namespace]:="http://facture_dematerialisee.flux.teleactes.copernic.finances.gouv.fr/v2009"), _
 XmlRoot("facture-dematerialisee", [Namespace]:="http://facture_dematerialisee.flux.teleactes.copernic.finances.gouv.fr/v2009", IsNullable:=False)> _
Public Class Facture_Dematerialisee_2009Type

End Class
