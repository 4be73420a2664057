Imports System.Xml.Serialization

''' <summary>
''' Same one-member P enum as ReferenceActrTypeCode, kept as its own XML type.
''' </summary>
<XmlType([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr") _
 > _
Public Enum ReferenceAttrTypeCode
	P
End Enum
