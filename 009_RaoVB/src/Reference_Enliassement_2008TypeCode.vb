Imports System.Xml.Serialization

''' <summary>
''' P then V under the 2008 namespace, so P is 0 and V is 1.
''' </summary>
<XmlType([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l") _
 > _
Public Enum Reference_Enliassement_2008TypeCode
	P
	V
End Enum
