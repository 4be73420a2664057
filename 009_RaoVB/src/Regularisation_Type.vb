Imports System.Xml.Serialization

''' <summary>
''' The Regularisation element of a filing flux, as a receipt hands it back next to its mention (read by
''' ModEtiq and ModFacture for the label header): its depot gives the deed date and the nature of
''' the formality.
''' </summary>
<XmlType([Namespace]:="http://teleactes.real.not/v2009"), _
 XmlRoot("Regularisation", [Namespace]:="http://teleactes.real.not/v2009", IsNullable:=False)> _
Public Class Regularisation_Type

    Public depot As DepotRegularisation

End Class

<XmlType([Namespace]:="http://teleactes.real.not/v2009")> _
Public Class DepotRegularisation

    <XmlElement("date-acte")> Public dateacte As String
    <XmlElement("nature-formalite")> Public natureformalite As Enum_Nature_Formalite_Regularisation

End Class
