' One-member enum V under the 2009 namespace, a distinct type from the 2008 one with equal
' content.
Imports System.Xml.Serialization

<XmlType([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009")> _
Public Enum Ref1_TypeLettreenliassement2009
	V
End Enum
