' Three code letters D, U, F in their 2009 namespace, valued 0 to 2 by order.
Imports System.Xml.Serialization

<XmlType([Namespace]:="http://facture_dematerialisee.flux.teleactes.copernic.finances.gouv.fr/v2009")> _
Public Enum Ref_Depot_TypeCode
	D
	U
	F
End Enum
