Imports System.Xml.Serialization

''' <summary>
''' The Attestation-apres-deces element of a filing flux, as a receipt hands it back next to its mention (read by
''' ModEtiq and ModFacture for the label header): its depot gives the deed date and the nature of
''' the formality.
''' </summary>
<XmlType([Namespace]:="http://teleactes.real.not/v2009"), _
 XmlRoot("Attestation-apres-deces", [Namespace]:="http://teleactes.real.not/v2009", IsNullable:=False)> _
Public Class Attestation_Apres_Deces_Type

    Public depot As DepotAttestationApresDeces

End Class

<XmlType([Namespace]:="http://teleactes.real.not/v2009")> _
Public Class DepotAttestationApresDeces

    <XmlElement("date-acte")> Public dateacte As String
    <XmlElement("nature-formalite")> Public natureformalite As Enum_Nature_Formalite_Attestation_Apres_Deces

End Class
