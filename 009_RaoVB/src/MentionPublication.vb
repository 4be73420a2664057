' Maps the mention-publication XML document onto plain classes for
' System.Xml.Serialization.XmlSerializer, in two parallel families: the _2008Type classes and the
' _2009Type classes, each bound to its own target namespace and rooted at a Mention_Publication
' class marked XmlRoot. From the root, data runs through conservateur, cosignataire and
' publication, and from publication into date-depot, lieu-depot, reference-depot, inscriptions,
' renewals, avenant, reference-enliassement, droits and the rejet/regul details. There are no
' methods. Attributes fix element names, value formats and polymorphic choices, and the serializer
' writes fields in declaration order, so renaming or reordering a field changes the XML that is
' read and written. Formality references live in a second namespace of their own.
Imports System.Xml.Serialization

''' <summary>
''' XmlRoot gives the document element name and namespace when this class is serialized at top
''' level, and IsNullable False means a Nothing root is never written as an xsi:nil element.
''' </summary>
<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l"),
 XmlRoot("mention-publication", Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l", IsNullable:=False)>
Public Class Mention_Publication_2008Type
    Public conservateur As Conservateur_2008Type
    Public cosignataire As Cosignataire_2008Type
    Public publication As Publication_2008Type
    ''' <summary>
    ''' Enum-typed attribute with no Specified companion, so it is always written, using the enum's
    ''' first value if never set.
    ''' </summary>
    <XmlAttribute("type-reponse-ch")>
    Public typereponsech As Mention_Publication_TypeTypereponsech
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l")>
Public Class Publication_2008Type
    <XmlElement("date-depot")>
    Public datedepot As Date_Depot_2008Type
    <XmlElement("lieu-depot")>
    Public lieudepot As Lieu_Depot_2008Type
    <XmlElement("reference-depot")>
    Public referencedepot As Reference_Depot_2008Type
    <XmlElement("inscription-initiale")>
    Public inscriptioninitiale As Inscription_Initiale_2008Type
    ''' <summary>
    ''' XmlElement on an array flattens it: each item becomes its own renouvellement-inscription
    ''' element with no wrapping element.
    ''' </summary>
    <XmlElement("renouvellement-inscription")>
    Public renouvellementinscription As Renouvellement_Inscription_2008Type()
    Public avenant As Avenant_2008Type
    <XmlElement("reference-enliassement")>
    Public referenceenliassement As Publication_2008TypeReferenceenliassement
    Public droits As Droits_2008Type
    Public nature As Publication_2008TypeNature
    <XmlElement("lib-regul-rejet")>
    Public libregulrejet As String
    ''' <summary>
    ''' Date is a value type with no Specified flag, so this element is always written, as
    ''' Date.MinValue if unset; with no DataType it uses the full dateTime form, unlike the 2009
    ''' field, which writes a date only.
    ''' </summary>
    <XmlElement("date-regul-rejet")>
    Public dateregulrejet As Date
    <XmlElement("reference-decision")>
    Public referencedecision As Reference_Rejet_Regul_2008Type
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l")>
Public Class Date_Depot_2008Type
    <XmlElement("lib-date-depot")>
    Public libdatedepot As String
    ''' <summary>
    ''' Same dateTime form as dateregulrejet, where Date_Depot_2009Type writes a date only.
    ''' </summary>
    <XmlElement("date-du-depot")>
    Public datedudepot As Date
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l")>
Public Class Lieu_Depot_2008Type
    <XmlElement("lib-lieu-depot")>
    Public liblieudepot As String
    <XmlElement("nom-conservation")>
    Public nomconservation As String
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l")>
Public Class Reference_Depot_2008Type
    ''' <summary>
    ''' XmlSerializer accepts DataType nonNegativeInteger only on a String field, so the number is
    ''' carried as text, and leading zeros survive a round trip.
    ''' </summary>
    <XmlElement(DataType:="nonNegativeInteger")>
    Public annee As String
    Public code As Reference_Depot_2008TypeCode
    <XmlElement(DataType:="nonNegativeInteger")>
    Public sequence As String
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l")>
Public Class Inscription_Initiale_2008Type
    <XmlElement("ch-depot")>
    Public chdepot As String
    <XmlElement("ref-inscription-initiale")>
    Public refinscriptioninitiale As ReferenceFormaliteType1ou22008
End Class

''' <summary>
''' TypeName keeps the hyphenated schema type name, which is not a valid class name, and the type
''' sits in the second namespace shared by both Ref_Type classes.
''' </summary>
<XmlType(TypeName:="Reference-Formalite-Type1ou2", Namespace:="http://teleactes.real.not/v2008l")>
Public Class ReferenceFormaliteType1ou22008
    ''' <summary>
    ''' A choice between two elements: on write, the runtime type of Item picks the element name; on
    ''' read, the element name picks the type. Any other type in Item makes serialization throw.
    ''' </summary>
    <XmlElement("reference-formalite-type1", GetType(Ref_Type1_2008Type)),
     XmlElement("reference-formalite-type2", GetType(Ref_Type2_2008Type))>
    Public Item As Object
End Class

<XmlType(Namespace:="http://teleactes.real.not/v2008l")>
Public Class Ref_Type1_2008Type
    ''' <summary>
    ''' gYear also needs a String field, so the year stays as text.
    ''' </summary>
    <XmlElement(DataType:="gYear")>
    Public annee As String
    <XmlElement("lettre-enliassement")>
    Public lettreenliassement As Enum_Lettre_Enliassement2008
    <XmlElement("numero-enliassement", DataType:="nonNegativeInteger")>
    Public numeroenliassement As String
End Class

<XmlType(Namespace:="http://teleactes.real.not/v2008l")>
Public Class Ref_Type2_2008Type
    ''' <summary>
    ''' The brackets escape the VB keyword Date; DataType date writes only the calendar date, with
    ''' no time part.
    ''' </summary>
    <XmlElement(DataType:="date")>
    Public [date] As Date
    <XmlElement(DataType:="nonNegativeInteger")>
    Public volume As String
    <XmlElement(DataType:="nonNegativeInteger")>
    Public numero As String
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l")>
Public Class Renouvellement_Inscription_2008Type
    <XmlElement("ch-depot")>
    Public chdepot As String
    <XmlElement("ref-renouv-inscription")>
    Public refrenouvinscription As Renouvellement_Inscription_2008TypeRefrenouvinscription
End Class

''' <summary>
''' The base class is empty, so this derived class alone carries the type1/type2 choice for a 2008
''' renewal reference.
''' </summary>
<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l")>
Public Class Renouvellement_Inscription_2008TypeRefrenouvinscription
    Inherits Ref_Renouv_Inscription_2008Type
    <XmlElement("reference-ref-type1", GetType(Ref1_2008Type)),
     XmlElement("reference-ref-type2", GetType(Ref2_2008Type))>
    Public Item As Object
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l")>
Public Class Ref1_2008Type
    <XmlElement(DataType:="nonNegativeInteger")>
    Public annee As String
    <XmlElement("lettre-enliassement")>
    Public lettreenliassement As Ref1_2008TypeLettreenliassement
    ''' <summary>
    ''' Named num-enliassement here, but numero-enliassement in Ref_Type1_2008Type and
    ''' Ref1_2009Type; each name must match its own schema.
    ''' </summary>
    <XmlElement("num-enliassement", DataType:="nonNegativeInteger")>
    Public numenliassement As String
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l")>
Public Class Ref2_2008Type
    <XmlElement(DataType:="date")>
    Public [date] As Date
    <XmlElement(DataType:="nonNegativeInteger")>
    Public volume As String
    <XmlElement(DataType:="nonNegativeInteger")>
    Public numero As String
End Class

''' <summary>
''' Empty class that serves only as a declared base; XmlInclude registers a derived type so the
''' serializer can handle it where this base is expected.
''' </summary>
<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l"),
 XmlInclude(GetType(Renouvellement_Inscription_TypeRefrenouvinscription))>
Public Class Ref_Renouv_Inscription_2008Type
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l")>
Public Class Avenant_2008Type
    <XmlElement("ch-depot")>
    Public chdepot As String
    <XmlElement("reference-avenant")>
    Public referenceavenant As Avenant_2008TypeReferenceavenant
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l")>
Public Class Avenant_2008TypeReferenceavenant
    Inherits Reference_Avenant_2008Type
    ''' <summary>
    ''' Only the type1 form is allowed here, so Item is strongly typed rather than Object.
    ''' </summary>
    <XmlElement("reference-ref-type1")>
    Public Item As Ref1_2008Type
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l"),
 XmlInclude(GetType(Avenant_2008TypeReferenceavenant))>
Public Class Reference_Avenant_2008Type
End Class

''' <summary>
''' Adds no members; annee, code and sequence come from Reference_Enliassement_2008Type.
''' </summary>
<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l")>
Public Class Publication_2008TypeReferenceenliassement
    Inherits Reference_Enliassement_2008Type
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l"),
 XmlInclude(GetType(Publication_TypeReferenceenliassement))>
Public Class Reference_Enliassement_2008Type
    <XmlElement(DataType:="nonNegativeInteger")>
    Public annee As String
    Public code As Reference_Enliassement_2008TypeCode
    <XmlElement(DataType:="nonNegativeInteger")>
    Public sequence As String
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l")>
Public Class Droits_2008Type
    ''' <summary>
    ''' Repeated detail-droits elements with no wrapper, one per Details_Droits_2008Type.
    ''' </summary>
    <XmlElement("detail-droits")>
    Public detaildroits As Details_Droits_2008Type()
    ''' <summary>
    ''' The Decimal amounts are value types, so they are always written, as 0 when unset.
    ''' </summary>
    <XmlElement("montant-total-droits")>
    Public montanttotaldroits As Decimal
    <XmlElement("montant-salaires")>
    Public montantsalaires As Decimal
    <XmlElement("montant-total-liquidation")>
    Public montanttotalliquidation As Decimal
    ''' <summary>
    ''' Unlike the other amounts, kept as a String, so its text passes through without numeric
    ''' parsing.
    ''' </summary>
    <XmlElement("montant-du-recu")>
    Public montantdurecu As String
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l")>
Public Class Details_Droits_2008Type
    <XmlElement("base-imposition")>
    Public baseimposition As Decimal
    Public taux As Decimal
    <XmlElement("montant-par-taux")>
    Public montantpartaux As Decimal
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2008l")>
Public Class Reference_Rejet_Regul_2008Type
    <XmlElement(DataType:="nonNegativeInteger")>
    Public annee As String
    Public code As Reference_Rejet_Regul_2008TypeCode
    <XmlElement(DataType:="nonNegativeInteger")>
    Public sequence As String
End Class

''' <summary>
''' No XmlType attribute, so its XML type name defaults to the class name and no type namespace is
''' set, unlike its siblings.
''' </summary>
Public Class Conservateur_2009Type
    <XmlElement("lib-conservateur")>
    Public libconservateur As String
    <XmlElement("prenom-conservateur")>
    Public prenomconservateur As String
    <XmlElement("nom-conservateur")>
    Public nomconservateur As String
End Class

Public Class Cosignataire_2009Type
    <XmlElement("prenom-cosignataire")>
    Public prenomcosignataire As String
    <XmlElement("nom-cosignataire")>
    Public nomcosignataire As String
    <XmlElement("lib-grade-cosignataire")>
    Public libgradecosignataire As String
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009"),
 XmlRoot("mention-publication", Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009", IsNullable:=False)>
Public Class Mention_Publication_2009Type
    Public conservateur As Conservateur_2009Type
    Public cosignataire As Cosignataire_2009Type
    Public publication As Publication_2009Type
    <XmlAttribute("type-reponse-ch")>
    Public typereponsech As Mention_Publication_2009TypeTypereponsech
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009")>
Public Class Publication_2009Type
    <XmlElement("date-depot")>
    Public datedepot As Date_Depot_2009Type
    <XmlElement("lieu-depot")>
    Public lieudepot As Lieu_Depot_2009Type
    <XmlElement("reference-depot")>
    Public referencedepot As Reference_Depot_2009Type
    ''' <summary>
    ''' In this family an array, so several inscription-initiale elements may appear; the 2008 field
    ''' holds one.
    ''' </summary>
    <XmlElement("inscription-initiale")>
    Public inscriptioninitiale As Inscription_Initiale_2009Type()
    <XmlElement("renouvellement-inscription")>
    Public renouvellementinscription As Renouvellement_Inscription_2009Type()
    Public avenant As Avenant_2009Type
    <XmlElement("reference-enliassement")>
    Public referenceenliassement As Publication_TypeReferenceenliassement2009
    Public droits As Droits_2009Type
    ''' <summary>
    ''' Written only when datesignatureSpecified is True; the serializer sets that flag to True when
    ''' it reads the element.
    ''' </summary>
    <XmlElement("date-signature", DataType:="date")>
    Public datesignature As Date
    ''' <summary>
    ''' XmlIgnore keeps the flag out of the XML, while the serializer still honours the
    ''' name-plus-Specified convention.
    ''' </summary>
    <XmlIgnore>
    Public datesignatureSpecified As Boolean
    Public nature As Publication_2009TypeNature
    <XmlElement("lib-regul-rejet")>
    Public libregulrejet As String
    ''' <summary>
    ''' DataType date writes yyyy-MM-dd only; the value is still always emitted.
    ''' </summary>
    <XmlElement("date-regul-rejet", DataType:="date")>
    Public dateregulrejet As Date
    <XmlElement("reference-decision")>
    Public referencedecision As Reference_Rejet_Regul_2009Type
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009")>
Public Class Date_Depot_2009Type
    <XmlElement("lib-date-depot")>
    Public libdatedepot As String
    <XmlElement("date-du-depot", DataType:="date")>
    Public datedudepot As Date
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009")>
Public Class Lieu_Depot_2009Type
    <XmlElement("lib-lieu-depot")>
    Public liblieudepot As String
    <XmlElement("nom-conservation")>
    Public nomconservation As String
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009")>
Public Class Reference_Depot_2009Type
    <XmlElement(DataType:="nonNegativeInteger")>
    Public annee As String
    Public code As Reference_Depot_2009TypeCode
    <XmlElement(DataType:="nonNegativeInteger")>
    Public sequence As String
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009")>
Public Class Inscription_Initiale_2009Type
    <XmlElement("ch-depot")>
    Public chdepot As String
    ''' <summary>
    ''' The element name is reference-inscription-initiale here but ref-inscription-initiale in the
    ''' 2008 family.
    ''' </summary>
    <XmlElement("reference-inscription-initiale")>
    Public referenceinscriptioninitiale As ReferenceFormalite2009Type1ou2
End Class

<XmlType(TypeName:="Reference-Formalite-Type1ou2", Namespace:="http://teleactes.real.not/v2009")>
Public Class ReferenceFormalite2009Type1ou2
    <XmlElement("reference-formalite-type1", GetType(Ref_Type1_2009Type)),
     XmlElement("reference-formalite-type2", GetType(Ref_Type2_2009Type))>
    Public Item As Object
End Class

<XmlType(Namespace:="http://teleactes.real.not/v2009")>
Public Class Ref_Type1_2009Type
    <XmlElement(DataType:="gYear")>
    Public annee As String
    <XmlElement("lettre-enliassement")>
    Public lettreenliassement As Enum_Lettre_Enliassement2009
    <XmlElement("numero-enliassement", DataType:="nonNegativeInteger")>
    Public numeroenliassement As String
End Class

<XmlType(Namespace:="http://teleactes.real.not/v2009")>
Public Class Ref_Type2_2009Type
    <XmlElement(DataType:="date")>
    Public [date] As Date
    <XmlElement(DataType:="nonNegativeInteger")>
    Public volume As String
    <XmlElement(DataType:="nonNegativeInteger")>
    Public numero As String
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009")>
Public Class Renouvellement_Inscription_2009Type
    <XmlElement("ch-depot")>
    Public chdepot As String
    ''' <summary>
    ''' Declared directly as the choice holder; the 2008 family routes this through a derived class
    ''' instead.
    ''' </summary>
    <XmlElement("ref-renouv-inscription")>
    Public refrenouvinscription As Ref_Renouv_Inscription_2009Type
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009")>
Public Class Ref_Renouv_Inscription_2009Type
    ''' <summary>
    ''' Same two-way choice as in the 2008 renewal reference: the Item type and the element name
    ''' must agree.
    ''' </summary>
    <XmlElement("reference-ref-type1", GetType(Ref1_2009Type)),
     XmlElement("reference-ref-type2", GetType(Ref2_2009Type))>
    Public Item As Object
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009")>
Public Class Ref1_2009Type
    <XmlElement(DataType:="nonNegativeInteger")>
    Public annee As String
    <XmlElement("lettre-enliassement")>
    Public lettreenliassement As Ref1_TypeLettreenliassement2009
    ''' <summary>
    ''' Element numero-enliassement, where Ref1_2008Type uses num-enliassement.
    ''' </summary>
    <XmlElement("numero-enliassement", DataType:="nonNegativeInteger")>
    Public numeroenliassement As String
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009")>
Public Class Ref2_2009Type
    <XmlElement(DataType:="date")>
    Public [date] As Date
    <XmlElement(DataType:="nonNegativeInteger")>
    Public volume As String
    <XmlElement(DataType:="nonNegativeInteger")>
    Public numero As String
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009")>
Public Class Avenant_2009Type
    <XmlElement("ch-depot")>
    Public chdepot As String
    <XmlElement("reference-avenant")>
    Public referenceavenant As Reference_Avenant_2009Type
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009")>
Public Class Reference_Avenant_2009Type
    ''' <summary>
    ''' A named field rather than Item, but it maps to the same single reference-ref-type1 element.
    ''' </summary>
    <XmlElement("reference-ref-type1")>
    Public referencereftype1 As Ref1_2009Type
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009")>
Public Class Publication_TypeReferenceenliassement2009
    Inherits Reference_Enliassement_2009Type
End Class

''' <summary>
''' XmlInclude registers the empty derived class used by Publication_2009Type.referenceenliassement.
''' </summary>
<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009"),
 XmlInclude(GetType(Publication_TypeReferenceenliassement2009))>
Public Class Reference_Enliassement_2009Type
    <XmlElement(DataType:="nonNegativeInteger")>
    Public annee As String
    Public code As Reference_Enliassement_2009TypeCode
    <XmlElement(DataType:="nonNegativeInteger")>
    Public sequence As String
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009")>
Public Class Droits_2009Type
    <XmlElement("detail-droits")>
    Public detaildroits As Details_Droits_2009Type()
    <XmlElement("montant-total-droits")>
    Public montanttotaldroits As Decimal
    <XmlElement("montant-salaires")>
    Public montantsalaires As Decimal
    <XmlElement("montant-total-liquidation")>
    Public montanttotalliquidation As Decimal
    <XmlElement("montant-du-recu")>
    Public montantdurecu As String
End Class

<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009")>
Public Class Details_Droits_2009Type
    <XmlElement("base-imposition")>
    Public baseimposition As Decimal
    Public taux As Decimal
    <XmlElement("montant-par-taux")>
    Public montantpartaux As Decimal
End Class

''' <summary>
''' Same annee/code/sequence shape as the deposit and enliassement references, with its own code
''' type.
''' </summary>
<XmlType(Namespace:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2009")>
Public Class Reference_Rejet_Regul_2009Type
    <XmlElement(DataType:="nonNegativeInteger")>
    Public annee As String
    Public code As Reference_Rejet_Regul_2009TypeCode
    <XmlElement(DataType:="nonNegativeInteger")>
    Public sequence As String
End Class
