Imports System.Xml.Serialization

''' <summary>
''' Same three codes as the 2008 variant, bound to the 2009 namespace.
''' </summary>
<XmlType([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009") _
 > _
Public Enum Reference_Rejet_Regul_2009TypeCode
	D
	P
	V
End Enum
