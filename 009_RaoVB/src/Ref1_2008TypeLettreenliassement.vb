' Single-value XML enum whose one member V is written as V under the 2008 namespace.
Imports System.Xml.Serialization

<XmlType([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l")> _
Public Enum Ref1_2008TypeLettreenliassement
	V
End Enum
