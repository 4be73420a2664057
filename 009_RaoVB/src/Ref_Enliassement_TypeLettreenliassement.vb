' Seven letters in the same namespace as Ref_Depot_TypeCode; order sets values, V being 0 and U 6.
Imports System.Xml.Serialization

<XmlType([Namespace]:="http://facture_dematerialisee.flux.teleactes.copernic.finances.gouv.fr/v2009")> _
Public Enum Ref_Enliassement_TypeLettreenliassement
	V
	P
	D
	J
	R
	S
	U
End Enum
