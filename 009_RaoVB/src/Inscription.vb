Imports System.Xml.Serialization

''' <summary>
''' The Inscription element of a filing flux, as a receipt hands it back next to its mention (read by
''' ModEtiq and ModFacture for the label header): its depot gives the deed date and the nature of
''' the formality.
''' </summary>
<XmlType([Namespace]:="http://teleactes.real.not/v2007"), _
 XmlRoot("Inscription", [Namespace]:="http://teleactes.real.not/v2007", IsNullable:=False)> _
Public Class Inscription

    Public depot As DepotInscription

End Class

<XmlType([Namespace]:="http://teleactes.real.not/v2007")> _
Public Class DepotInscription

    <XmlElement("date-acte")> Public dateacte As String
    <XmlElement("nature-formalite")> Public natureformalite As Enum_Nature_Formalite_Inscription

End Class
