' Six letter codes under the 2007 namespace; numeric values follow declaration order, J being 0.
Imports System.Xml.Serialization


<XmlType([Namespace]:="http://teleactes.real.not/v2007") _
 > _
Public Enum Ref1_TypeLettreenliassement
	J
	V
	P
	R
	S
	D
End Enum
