Imports System.Xml.Serialization

''' <summary>
''' D, P, V codes in the 2008 namespace, numbered 0 to 2 in order.
''' </summary>
<XmlType([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l") _
 > _
Public Enum Reference_Rejet_Regul_2008TypeCode
	D
	P
	V
End Enum
