Imports System.Xml.Serialization

''' <summary>
''' P and V under the 2009 namespace, with the same order and values as 2008.
''' </summary>
<XmlType([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009") _
 > _
Public Enum Reference_Enliassement_2009TypeCode
	P
	V
End Enum
