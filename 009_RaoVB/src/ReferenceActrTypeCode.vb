Imports System.Xml.Serialization

''' <summary>
''' Single P code under the unversioned mention namespace, shared with the Attr, Rejet and Repo
''' enums.
''' </summary>
<XmlType([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr") _
 > _
Public Enum ReferenceActrTypeCode
	P
End Enum
