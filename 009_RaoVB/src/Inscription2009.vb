Imports System.Xml.Serialization

''' <summary>
''' The Inscription element of a filing flux, as a receipt hands it back next to its mention (read by
''' ModEtiq and ModFacture for the label header): its depot gives the deed date and the nature of
''' the formality.
''' </summary>
<XmlType([Namespace]:="http://teleactes.real.not/v2009"), _
 XmlRoot("Inscription", [Namespace]:="http://teleactes.real.not/v2009", IsNullable:=False)> _
Public Class Inscription2009

    Public depot As DepotInscription2009

End Class

<XmlType([Namespace]:="http://teleactes.real.not/v2009")> _
Public Class DepotInscription2009

    <XmlElement("date-acte")> Public dateacte As String
    <XmlElement("nature-formalite")> Public natureformalite As Enum_Nature_Formalite_2009Inscription

End Class
