Imports System.Xml.Serialization

''' <summary>
''' One-member D enum in the unversioned namespace; XmlSerializer writes it as D.
''' </summary>
<XmlType([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr") _
> _
Public Enum ReferenceRejetTypeCode
	D
End Enum
