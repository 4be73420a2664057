' XML enum of six nature codes, written by member name under the 2008 namespace.
Imports System.Xml.Serialization

<XmlType([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l")>
Public Enum Publication_2008TypeNature
    REDE
    REPO
    ATTR
    ACTR
    BORR
    REDP
End Enum
