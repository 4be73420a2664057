Imports System.Xml.Serialization

''' <summary>
''' Holds a lone D like ReferenceRejetTypeCode, but is a separate XML type.
''' </summary>
<XmlType([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr") _
 > _
Public Enum ReferenceRepoTypeCode
	D
End Enum
