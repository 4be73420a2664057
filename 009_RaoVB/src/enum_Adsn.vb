' XML enums for one serializer namespace, used as value lists for element and attribute types.
' Plain members serialize under their own names, while XmlEnum supplies hyphenated text that a VB
' identifier cannot hold, so incoming XML must use exactly that spelling or deserialization fails.
' The table-element align and valign enums repeat the same members but stay distinct types, so one
' cannot be assigned to another without a conversion.
Imports System.Xml.Serialization

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum achatTypeTva
	sans
	''' <summary>
	''' A hyphen is not legal in an identifier, so XmlEnum gives the XML text; the member name only
	''' matters in code.
	''' </summary>
	<XmlEnum("payé-acquéreur")> _
	payéacquéreur
	<XmlEnum("payé-vendeur")> _
	payévendeur
End Enum

''' <summary>
''' Serialized as the words oui or non, not as true or false; oui is 0 and non is 1.
''' </summary>
<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum bool
	oui
	non
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum clientpmTypeCategorie
	societe
	<XmlEnum("collectivite-publique")> _
	collectivitepublique
	association
	<XmlEnum("societe-etrangere")> _
	societeetrangere
	autre
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum clientpmTypeSituationRCS
	I
	C
	N
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum clientppTypeIncapacite
	''' <summary>
	''' Each hyphenated value needs its own XmlEnum, whereas unmarked members such as tutelle use
	''' their own name.
	''' </summary>
	<XmlEnum("adm-légale-sous-controle")> _
	admlégalesouscontrole
	<XmlEnum("adm-légale")> _
	admlégale
	tutelle
	curatelle
	<XmlEnum("sauvegarde-justice")> _
	sauvegardejustice
	<XmlEnum("mineur-emancipé")> _
	mineuremancipé
	autre
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum clientppTypeStatutmatri
	''' <summary>
	''' Accented names are legal identifiers and serialize unchanged, for example célibataire.
	''' </summary>
	célibataire
	marié
	divorcé
	veuf
	pacsé
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum colTypeAlign
	left
	center
	right
	justify
	''' <summary>
	''' Brackets escape the Char keyword; the XML text is still char, value 4.
	''' </summary>
	[char]
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum colTypeValign
	top
	middle
	bottom
	baseline
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum colgroupTypeAlign
	left
	center
	right
	justify
	[char]
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum colgroupTypeValign
	top
	middle
	bottom
	baseline
End Enum

''' <summary>
''' TypeName puts back the hyphen in the schema type name, which the VB name cannot carry.
''' </summary>
<XmlType(TypeName:="etat-civilTypeCivilite", [Namespace]:="http://www.adsn.fr/")> _
Public Enum etatcivilTypeCivilite
	monsieur
	madame
	mademoiselle
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum immeubleTypeNature
	bati
	<XmlEnum("non-bati")> _
	nonbati
	copropriété
	lotissement
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum lienclientTypeNature
	conjoint
	representant
	autre
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum notairesTypeQualite
	participant
	substituant
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum parTypeAlignement
	gauche
	droite
	centre
	justifie
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum parTypeGraisse
	normal
	gras
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum parTypeInterligne
	auto
	''' <summary>
	''' CDATA is an ordinary member name here, serialized as the text CDATA, with auto as 0.
	''' </summary>
	CDATA
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum partieTypeQualite
	vendeur
	acquéreur
	<XmlEnum("caution-solidaire")> _
	cautionsolidaire
	<XmlEnum("caution-hypothecaire")> _
	cautionhypothecaire
	''' <summary>
	''' XmlEnum keeps both the hyphens and the accent in the written text.
	''' </summary>
	<XmlEnum("caution-solidaire-hypothécaire")> _
	cautionsolidairehypothécaire
	préteur
	donateur
	<XmlEnum("héritier-réservataire")> _
	héritierréservataire
	<XmlEnum("co-partageant")> _
	copartageant
	<XmlEnum("conjoint-vendeur")> _
	conjointvendeur
	<XmlEnum("conjoint-acheteur")> _
	conjointacheteur
	autre
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum proprioTypeTypepropriete
	pleine
	nue
	usufruit
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum regimematTypeRegime
	''' <summary>
	''' Every regime with hyphens maps through XmlEnum; autre comes last with value 5.
	''' </summary>
	<XmlEnum("communaute-biens-meubles-acquets")> _
	communautebiensmeublesacquets
	<XmlEnum("communaute-reduit-acquets")> _
	communautereduitacquets
	<XmlEnum("separation-pure-simple")> _
	separationpuresimple
	<XmlEnum("participation-acquets")> _
	participationacquets
	<XmlEnum("communaute-universelle")> _
	communauteuniverselle
	autre
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum styleTypeAlignement
	''' <summary>
	''' Same four members as parTypeAlignement, but a separate type, gauche 0 through justifie 3.
	''' </summary>
	gauche
	droite
	centre
	justifie
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum styleTypeGraisse
	normal
	gras
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum styleTypeInterligne
	auto
	CDATA
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum tbodyTypeAlign
	''' <summary>
	''' Same five members as colTypeAlign, one type per table element, left 0 through char 4.
	''' </summary>
	left
	center
	right
	justify
	[char]
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum tbodyTypeValign
	''' <summary>
	''' Valign counterpart, top 0 through baseline 3, identical for every table element.
	''' </summary>
	top
	middle
	bottom
	baseline
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum tdTypeAlign
	left
	center
	right
	justify
	[char]
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum tdTypeValign
	top
	middle
	bottom
	baseline
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum tfootTypeAlign
	left
	center
	right
	justify
	[char]
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum tfootTypeValign
	top
	middle
	bottom
	baseline
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum thTypeAlign
	left
	center
	right
	justify
	[char]
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum thTypeValign
	top
	middle
	bottom
	baseline
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum theadTypeAlign
	left
	center
	right
	justify
	[char]
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum theadTypeValign
	top
	middle
	bottom
	baseline
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum trTypeAlign
	left
	center
	right
	justify
	[char]
End Enum

<XmlType([Namespace]:="http://www.adsn.fr/")> _
Public Enum trTypeValign
	top
	middle
	bottom
	baseline
End Enum
