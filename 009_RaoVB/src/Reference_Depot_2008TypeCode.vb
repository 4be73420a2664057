Imports System.Xml.Serialization

''' <summary>
''' Lone D code bound to the 2008 namespace; the 2009 type repeats it.
''' </summary>
<XmlType([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l") _
 > _
Public Enum Reference_Depot_2008TypeCode
	D
End Enum
