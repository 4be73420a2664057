' Declares the enumerations that XmlSerializer uses to read and write coded values in several
' versions of an XML exchange format, plus a small interface for line objects. Each enum with an
' XmlType attribute is tied to one XML namespace. Versions that share member names are therefore
' still separate .NET types, and converting between them has to be explicit. XmlEnum and TypeName
' attributes supply the exact XML text wherever that text cannot be a VB identifier. Members
' written without XmlEnum are serialized under their own names, and reading any other text makes
' deserialization fail.
Imports System.Xml.Serialization


#Region "Code généré"
''' <summary>
''' The interface has no serialization attributes, so it plays no part in the XML mapping.
''' Implementers supply a reset method and two read-only Boolean flags.
''' </summary>
Public Interface ILigneRao
    Sub ClearControl()
    ReadOnly Property IsFlag() As Boolean
    ReadOnly Property IsAuto() As Boolean
End Interface

''' <summary>
''' The type is bound to its namespace only through the attribute, which is why the next three enums
''' can repeat the same members and still map distinct schema types.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr"
)>
Public Enum Mention_PublicationTypeType_reponse_ch
    PB
    RG
    RJ
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://teleactes.real.not/v2007"
)>
Public Enum Mention_Publication_TypeTypereponsech
    PB
    RG
    RJ
End Enum

''' <summary>
''' RP is appended after the three members shared with the earlier version, so PB, RG and RJ keep
''' the values 0, 1 and 2, and an integer cast between the versions stays correct only for those
''' three.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l"
)>
Public Enum Mention_Publication_2008TypeTypereponsech
    PB
    RG
    RJ
    RP
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009"
)>
Public Enum Mention_Publication_2009TypeTypereponsech
    PB
    RG
    RJ
    RP
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://facture_dematerialisee.flux.teleactes.copernic.finances.gouv.fr/v2009"
)>
Public Enum Facture_Dematerialisee_TypeTypereponsech
    FT
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://facture_dematerialisee.flux.teleactes.copernic.finances.gouv.fr/v2009"
)>
Public Enum Facture_Dematerialisee_TypeLibellefacture
    Facture
    <XmlEnum("Facture rectificative")>
    Facturerectificative
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://teleactes.real.not/v2007"
)>
Public Enum Enum_Lettre_Enliassement
    P
    R
    S
    D
    V
    J
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://teleactes.real.not/v2008l"
)>
Public Enum Enum_Lettre_Enliassement2008
    P
    R
    S
    D
    V
    J
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://teleactes.real.not/v2009"
)>
Public Enum Enum_Lettre_Enliassement2009
    P
    R
    S
    D
    V
    J
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://teleactes.real.not/v2009"
)>
Public Enum Enum_Nature_Formalite_2009Inscription
    HCON
    PRPD
    PVEN
    PRIV
    HCOR
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://teleactes.real.not/v2007"
)>
Public Enum Enum_Nature_Formalite_Inscription
    HCON
    PRPD
    PVEN
    PRIV
    HCOR
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://teleactes.real.not/v2008l"
)>
Public Enum Enum_Nature_Formalite_Inscription2008
    HCON
    PRPD
    PVEN
    PRIV
    HCOR
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://teleactes.real.not/v2007"
)>
Public Enum Enum_Nature_Formalite_Radiation
    RAPA
    RATO
End Enum

''' <summary>
''' Neither this enum nor the next declares a namespace, so the serializer takes the namespace from
''' the context where the enum is used.
''' </summary>
Public Enum Enum_Nature_Formalite_Attestation_Apres_Deces
    ATTE
End Enum

Public Enum Enum_Nature_Formalite_Regularisation
    ATTR
    ACTR
    BORR
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://teleactes.real.not/v2007"
)>
Public Enum Enum_Nature_Immeuble
    bati
    <XmlEnum("non-bati")>
    nonbati
    copropriété
    lotissement
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://teleactes.real.not/v2007"
)>
Public Enum Enum_Regime_Matrimonial
    <XmlEnum("Cté réduite aux acquêts")>
    Ctéréduiteauxacquêts
    <XmlEnum("Cté de meubles et acquêts")>
    Ctédemeublesetacquêts
    <XmlEnum("Cté universelle")>
    Ctéuniverselle
    <XmlEnum("Rég de séparation de biens")>
    Régdeséparationdebiens
    <XmlEnum("Rég de participation aux acquêts")>
    Régdeparticipationauxacquêts
    <XmlEnum("Cté légale")>
    Ctélégale
    <XmlEnum("Cté conventionnelle")>
    Ctéconventionnelle
    <XmlEnum("Pacte civil de solidarité")>
    Pactecivildesolidarité
    Autre
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://teleactes.real.not/v2007"
)>
Public Enum Enum_Situation_RCS
    I
    C
    N
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://teleactes.real.not/v2007"
)>
Public Enum Enum_Type_Droit
    NI
    NP
    PI
    TP
    UH
    UI
    US
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://teleactes.real.not/v2007"
)>
Public Enum Enum_Type_Voies
    ACH
    AER
    AERG
    AGL
    AIRE
    ALL
    ANGL
    ARC
    ART
    AUT
    AV
    BASE
    BD
    BER
    BORD
    BRE
    BRG
    BRTL
    BSN
    CAE
    [CALL]
    CAMI
    CAMP
    CAN
    CAR
    CARE
    CASR
    CC
    CCAL
    CD
    CF
    CHA
    CHE
    CHEM
    CHL
    CHP
    CHS
    CHT
    CHV
    CITE
    CIVE
    CLOS
    CLR
    COIN
    COL
    COR
    CORO
    COTE
    COUR
    CPG
    CR
    CRS
    CRX
    CTR
    CTRE
    DARS
    DEVI
    DIG
    DOM
    DRA
    DSC
    ECA
    ECL
    EMBR
    EMP
    ENC
    ENV
    ESC
    ESP
    ESPA
    ETNG
    FD
    FG
    FON
    [FOR]
    FORT
    FOS
    FRM
    GAL
    GARE
    GBD
    GPL
    GR
    GREV
    HAB
    HAM
    HIP
    HLE
    HLG
    HLM
    HTR
    ILE
    ILOT
    IMM
    IMP
    JARD
    JTE
    LAC
    LD
    LEVE
    LICE
    LIGN
    LOT
    MAIL
    MAIS
    MAR
    MARE
    MAS
    MNE
    MRN
    MTE
    NTE
    PAE
    PARC
    PAS
    PCH
    PCHE
    PHAR
    PIST
    PKG
    PL
    PLA
    PLAG
    PLAN
    PLCI
    PLE
    PLN
    PLT
    PNT
    PONT
    PORT
    POST
    POT
    PROM
    PRT
    PRV
    PTA
    PTE
    PTR
    PTTE
    QUA
    QUAI
    RAC
    [REM]
    RES
    RIVE
    RLE
    ROC
    RPE
    RPT
    RTD
    RTE
    RUE
    RUET
    RUIS
    RULT
    RVE
    SAS
    SEN
    SQ
    STDE
    TER
    TOUR
    TPL
    TRA
    TRAB
    TRN
    TRT
    TSSE
    TUN
    VAL
    VALL
    VC
    VCHE
    VEN
    VIA
    VIAD
    VIL
    VGE
    VLA
    VOIE
    VOIR
    VOUT
    VOY
    VTE
    ZA
    ZAC
    ZAD
    ZI
    ZONE
    ZUP
    AEP
    BAT
    BOIS
    BOUC
    CA
    CERC
    CLO
    COMM
    COTT
    GAV
    GPE
    MLN
    PAL
    PAV
    PRA
    PRE
    PVE
    RD
    RN
    SENT
    GD
    STA
    HT
    PT
    ROND
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://teleactes.real.not/v2007"
)>
Public Enum Enum_Action_CH
    P
    H
    C
    F
    V
    W
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://teleactes.real.not/v2008l"
)>
Public Enum Enum_Action_CH2008
    P
    H
    C
    F
    V
    W
    A
    M
    R
    N
End Enum

''' <summary>
''' This has no XmlType attribute, unlike its two predecessors, and extends them with T, G and S at
''' positions 10 to 12.
''' </summary>
Public Enum Enum_Action_2009CH
    P
    H
    C
    F
    V
    W
    A
    M
    R
    N
    T
    G
    S
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://teleactes.real.not/v2007"
)>
Public Enum Enum_Civilite
    madame
    mademoiselle
    monsieur
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://teleactes.real.not/v2007"
)>
Public Enum Enum_Categorie_Juridique
    <XmlEnum("11")>
    Item11
    <XmlEnum("12")>
    Item12
    <XmlEnum("13")>
    Item13
    <XmlEnum("14")>
    Item14
    <XmlEnum("15")>
    Item15
    <XmlEnum("16")>
    Item16
    <XmlEnum("17")>
    Item17
    <XmlEnum("18")>
    Item18
    <XmlEnum("19")>
    Item19
    <XmlEnum("21")>
    Item21
    <XmlEnum("22")>
    Item22
    <XmlEnum("23")>
    Item23
    <XmlEnum("27")>
    Item27
    <XmlEnum("29")>
    Item29
    <XmlEnum("31")>
    Item31
    <XmlEnum("32")>
    Item32
    <XmlEnum("41")>
    Item41
    <XmlEnum("51")>
    Item51
    <XmlEnum("52")>
    Item52
    <XmlEnum("53")>
    Item53
    <XmlEnum("54")>
    Item54
    <XmlEnum("55")>
    Item55
    <XmlEnum("56")>
    Item56
    <XmlEnum("57")>
    Item57
    <XmlEnum("61")>
    Item61
    <XmlEnum("62")>
    Item62
    <XmlEnum("63")>
    Item63
    <XmlEnum("64")>
    Item64
    <XmlEnum("65")>
    Item65
    <XmlEnum("69")>
    Item69
    <XmlEnum("71")>
    Item71
    <XmlEnum("72")>
    Item72
    <XmlEnum("73")>
    Item73
    <XmlEnum("74")>
    Item74
    <XmlEnum("81")>
    Item81
    <XmlEnum("82")>
    Item82
    <XmlEnum("83")>
    Item83
    <XmlEnum("84")>
    Item84
    <XmlEnum("85")>
    Item85
    <XmlEnum("91")>
    Item91
    <XmlEnum("92")>
    Item92
    <XmlEnum("93")>
    Item93
    <XmlEnum("99")>
    Item99
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://teleactes.real.not/v2007"
)>
Public Enum Enum_Modalites_Paiement
    <XmlEnum("1")>
    Item1
    <XmlEnum("2")>
    Item2
    <XmlEnum("3")>
    Item3
    <XmlEnum("4")>
    Item4
    <XmlEnum("5")>
    Item5
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://label.flux.teleactes.copernic.finances.gouv.fr/v2007"
)>
Public Enum Code_Type_Action_Type
    P
    H
    F
    V
    W
    C
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://label.flux.teleactes.copernic.finances.gouv.fr/v2007"
)>
Public Enum Code_Type_Dossier_Type
    P
    H
    W
    V
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://label.flux.teleactes.copernic.finances.gouv.fr/v2007"
)>
Public Enum Code_Type_Usager_Type
    N
End Enum

''' <summary>
''' TypeName sets the XML type name to one containing a hyphen, which the VB enum name cannot
''' contain. Serialized values remain EUR and FRF.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://teleactes.real.not/v2007",
    TypeName:="Code_Devise_FRF-EUR"
)>
Public Enum Code_Devise_FRFEUR
    EUR
    FRF
End Enum

''' <summary>
''' TypeName restores the hyphenated schema type name here and in the next enum. The members are
''' single letters serialized as written.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://teleactes.real.not/v2007",
    TypeName:="Enum_Qualite-intervention"
)>
Public Enum Enum_Qualiteintervention
    D
    B
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://teleactes.real.not/v2007",
    TypeName:="Enum_Qualite-intervention-inscription"
)>
Public Enum Enum_Qualiteinterventioninscription
    T
    C
    A
    Y
End Enum


<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://label.flux.teleactes.copernic.finances.gouv.fr/v2008l"
)>
Public Enum Code_Type_Action_2008Type
    P
    H
    F
    V
    W
    C
    A
    R
    N
    M
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://label.flux.teleactes.copernic.finances.gouv.fr/v2008l"
)>
Public Enum Code_Type_Dossier_2008Type
    P
    H
    W
    V
    A
    R
    N
    M
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://label.flux.teleactes.copernic.finances.gouv.fr/v2008l"
)>
Public Enum Code_Type_Usager_2008Type
    N
    A
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://label.flux.teleactes.copernic.finances.gouv.fr/v2009"
)>
Public Enum Code_Type_Action_2009Type
    P
    H
    F
    V
    W
    C
    A
    R
    N
    M
    G
    T
    S
    D
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://label.flux.teleactes.copernic.finances.gouv.fr/v2009"
)>
Public Enum Code_Type_Dossier_2009Type
    P
    H
    W
    V
    A
    R
    N
    M
    G
    T
    S
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://label.flux.teleactes.copernic.finances.gouv.fr/v2008l"
)>
Public Enum Code_Type_Usager_2009Type
    N
    A
End Enum

<System.Xml.Serialization.XmlTypeAttribute(
    Namespace:="http://facture_dematerialisee.flux.teleactes.copernic.finances.gouv.fr/v2009"
)>
Public Enum Coordonnees_Usager_TypeTypeusager
    Maître
    SCP
    AUT
End Enum

#End Region
