Imports System.Xml.Serialization

''' <summary>
''' Lone D code bound to the 2009 namespace, mirroring the 2008 type.
''' </summary>
<XmlType([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009") _
 > _
Public Enum Reference_Depot_2009TypeCode
	D
End Enum
