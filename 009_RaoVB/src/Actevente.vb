Imports System.Xml.Serialization

''' <summary>
''' The Acte-vente element of a 2007 filing flux, as a receipt hands it back next to its mention.
''' </summary>
<XmlType([Namespace]:="http://teleactes.real.not/v2007"), _
 XmlRoot("Acte-vente", [Namespace]:="http://teleactes.real.not/v2007", IsNullable:=False)> _
Public Class Actevente

End Class
