Imports System.Xml.Serialization

''' <summary>
''' The Inscription element of a filing flux, as a receipt hands it back next to its mention (read by
''' ModEtiq and ModFacture for the label header): its depot gives the deed date and the nature of
''' the formality.
''' </summary>
<XmlType([Namespace]:="http://teleactes.real.not/v2008l"), _
 XmlRoot("Inscription", [Namespace]:="http://teleactes.real.not/v2008l", IsNullable:=False)> _
Public Class Inscription2008

    Public depot As DepotInscription2008

End Class

<XmlType([Namespace]:="http://teleactes.real.not/v2008l")> _
Public Class DepotInscription2008

    <XmlElement("date-acte")> Public dateacte As String
    <XmlElement("nature-formalite")> Public natureformalite As Enum_Nature_Formalite_Inscription2008

End Class
