' Same six nature codes as the 2008 enum, bound to the 2009 namespace instead.
Imports System.Xml.Serialization

<XmlType([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009")>
Public Enum Publication_2009TypeNature
    REDE
    REPO
    ATTR
    ACTR
    BORR
    REDP
End Enum
