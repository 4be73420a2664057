' Five nature codes, without REDP, under the 2007 namespace; XmlSerializer writes member names.
Imports System.Xml.Serialization

<XmlType([Namespace]:="http://teleactes.real.not/v2007")>
Public Enum Publication_TypeNature
    REDE
    REPO
    ATTR
    ACTR
    BORR
End Enum
