Imports System.Xml.Serialization

''' <summary>
''' D, P, V again, under the 2007 namespace shared with the other 2007 enums.
''' </summary>
<XmlType([Namespace]:="http://teleactes.real.not/v2007") _
 > _
Public Enum Reference_Rejet_Regul_TypeCode
	D
	P
	V
End Enum
