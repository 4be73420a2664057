' Code enums for the label namespace, each written by member name, with values following
' declaration order.
Imports System.Xml.Serialization

<XmlType([Namespace]:="http://label.flux.teleactes.copernic.finances.gouv.fr")> _
Public Enum cd_Systeme_Emetteur
	P
End Enum

<XmlType([Namespace]:="http://label.flux.teleactes.copernic.finances.gouv.fr")> _
Public Enum cd_Type_ActionType
	P
	H
	F
	V
	W
	C
End Enum

<XmlType([Namespace]:="http://label.flux.teleactes.copernic.finances.gouv.fr")> _
Public Enum cd_Type_DossierType
	P
	H
End Enum

<XmlType([Namespace]:="http://label.flux.teleactes.copernic.finances.gouv.fr")> _
Public Enum cd_Type_FluxType
	''' <summary>
	''' Brackets escape the Do keyword; XmlSerializer still writes DO, which has value 0.
	''' </summary>
	[DO]
	AR
	RI
	SI
	AQ
	DP
	DF
	RH
	PU
End Enum

<XmlType([Namespace]:="http://label.flux.teleactes.copernic.finances.gouv.fr")> _
Public Enum cd_Type_UsagerType
	N
End Enum
