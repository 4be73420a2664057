' Maps a mention_publication response onto XmlSerializer classes, one class per XML type, in two
' forms. The first form is rooted at Mention_PublicationType and uses underscore element names
' equal to the field names. The second is rooted at Mention_Publication_Type and uses hyphenated
' names that XmlElement attributes map onto hyphen-free fields. In both forms the root holds a
' conservateur, a cosignataire and a publication block, whose details hang off further classes.
' Empty or MustInherit base classes carry XmlInclude so the serializer recognises the derived
' classes that fields actually hold.
Imports System.Xml.Serialization
''' <summary>
''' The element name and namespace given here must match the incoming root exactly, or Deserialize
''' rejects the document.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr"), _
System.Xml.Serialization.XmlRootAttribute("mention_publication", [Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr", IsNullable:=False)> _
Public Class Mention_PublicationType

    ''' <summary>
    ''' A class-typed field left Nothing is not written, and reading leaves it Nothing when its
    ''' element is absent. This holds for every such field below.
    ''' </summary>
    Public conservateur As Conservateur_Type

    Public cosignataire As Cosignataire_Type

    Public publication As PublicationType

    ''' <summary>
    ''' Unqualified form writes the attribute without a namespace prefix, simply as type_reponse_ch.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public type_reponse_ch As Mention_PublicationTypeType_reponse_ch

End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr")> _
Public Class Conservateur_Type

    Public lib_conservateur As String

    Public prenom_conservateur As String

    Public nom_conservateur As String
End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr")> _
Public Class ReferenceAttrType

    ''' <summary>
    ''' XmlSerializer maps nonNegativeInteger to String rather than to a numeric type, so the
    ''' digits, e.g. "42", are held as text.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public annee As String

    ''' <summary>
    ''' Each of these reference classes gives code its own type, whereas ReferenceType further down
    ''' keeps code as a plain String.
    ''' </summary>
    Public code As ReferenceAttrTypeCode

    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public sequence As String
End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr")> _
Public Class AttrType

    Public lib_regularisation As String

    ''' <summary>
    ''' DataType date writes only the calendar date, with no time or offset. As a Date value type,
    ''' it is always written, so an unset field goes out as Date's default value.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public date_regularisation As Date

    Public reference_attr As ReferenceAttrType
End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr")> _
Public Class ReferenceActrType

    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public annee As String

    Public code As ReferenceActrTypeCode

    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public sequence As String
End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr")> _
Public Class ReferenceRepoType

    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public annee As String

    Public code As ReferenceRepoTypeCode

    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public sequence As String
End Class

''' <summary>
''' A member declared as this empty MustInherit type can hold an ActrType or a RepoType. The
''' XmlInclude attributes let the serializer write either one with an xsi:type naming it and read it
''' back.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr"), _
System.Xml.Serialization.XmlIncludeAttribute(GetType(ActrType)), _
System.Xml.Serialization.XmlIncludeAttribute(GetType(RepoType))> _
Public MustInherit Class RegularisationType

End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr")> _
Public Class ActrType
    Inherits RegularisationType

    ''' <summary>
    ''' ActrType has the same three-member shape as AttrType, differing only in the name of its
    ''' reference field. Only ActrType derives from RegularisationType.
    ''' </summary>
    Public lib_regularisation As String

    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public date_regularisation As Date

    Public reference_actr As ReferenceActrType
End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr")> _
Public Class RepoType
    Inherits RegularisationType

    ''' <summary>
    ''' RepoType renames its label lib_decision_repo but keeps date_regularisation, so both
    ''' RegularisationType subclasses share that date element name.
    ''' </summary>
    Public lib_decision_repo As String

    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public date_regularisation As Date

    Public reference_repo As ReferenceRepoType
End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr")> _
Public Class ReferenceRejetType

    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public annee As String

    Public code As ReferenceRejetTypeCode

    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public sequence As String
End Class

''' <summary>
''' Like AttrType, RejetType does not derive from RegularisationType. PublicationType.Item writes it
''' under the name rejet.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr")> _
Public Class RejetType

    Public lib_decision_rejet As String

    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public date_rejet As Date

    Public reference_decision As ReferenceRejetType
End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr")> _
Public Class Details_DroitsType

    ''' <summary>
    ''' Decimals are written and read in invariant form with a dot separator, whatever the current
    ''' culture is.
    ''' </summary>
    Public base_imposition As Decimal

    Public taux As Decimal

    Public montant_par_taux As Decimal
End Class

''' <summary>
''' Unlike RegularisationType, this base is not MustInherit, so it can be created even though it has
''' no members of its own.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr"), _
System.Xml.Serialization.XmlIncludeAttribute(GetType(PublicationTypeDroits))> _
Public Class DroitsType

End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr")> _
Public Class PublicationTypeDroits
    Inherits DroitsType

    ''' <summary>
    ''' An array marked XmlElement writes one detail_droits element per entry with no wrapper. A
    ''' Nothing or empty array writes none, and reading leaves the field Nothing when no such
    ''' element exists.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("detail_droits")> _
    Public detail_droits() As Details_DroitsType

    Public montant_total_droits As Decimal

    Public montant_total_tva As Decimal

    ''' <summary>
    ''' XmlSerializer pairs this Boolean with montant_total_tva: the amount is written only when the
    ''' flag is True, and reading sets the flag True when the element is present. XmlIgnore keeps
    ''' the flag itself out of the XML. Setting montant_total_tva alone therefore writes nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public montant_total_tvaSpecified As Boolean

    ''' <summary>
    ''' The other amounts have no such flag, so they are always written, as 0 when unset.
    ''' </summary>
    Public montant_salaires As Decimal

    Public montant_total_liquidation As Decimal

    ''' <summary>
    ''' Unlike the Decimal amounts, this one is held as a String, so its text passes through with no
    ''' number formatting.
    ''' </summary>
    Public montant_du_recu As String
End Class

''' <summary>
''' The XmlInclude list names both levels of each derived chain, so any of those classes can appear
''' where ReferenceType is declared.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr"), _
System.Xml.Serialization.XmlIncludeAttribute(GetType(Reference_EnliassementType)), _
System.Xml.Serialization.XmlIncludeAttribute(GetType(PublicationTypeReference_enliassement)), _
System.Xml.Serialization.XmlIncludeAttribute(GetType(Reference_DepotType)), _
System.Xml.Serialization.XmlIncludeAttribute(GetType(PublicationTypeReference_depot))> _
Public MustInherit Class ReferenceType

    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public annee As String

    Public code As String

    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public sequence As String
End Class

''' <summary>
''' Adds no members and only gives annee, code and sequence a distinct XML type name.
''' PublicationType's field is declared as the further subclass, which is what reading creates.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr"), _
System.Xml.Serialization.XmlIncludeAttribute(GetType(PublicationTypeReference_enliassement))> _
Public Class Reference_EnliassementType
    Inherits ReferenceType

End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr")> _
Public Class PublicationTypeReference_enliassement
    Inherits Reference_EnliassementType

End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr"), _
System.Xml.Serialization.XmlIncludeAttribute(GetType(PublicationTypeReference_depot))> _
Public Class Reference_DepotType
    Inherits ReferenceType

End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr")> _
Public Class PublicationTypeReference_depot
    Inherits Reference_DepotType

End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr")> _
Public Class Lieu_DepotType

    Public lib_lieu_depot As String

    Public nom_conservation As String
End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr")> _
Public Class Date_DepotType

    Public lib_date_depot As String

    ''' <summary>
    ''' A Date that carries a time of day loses that time when written, because only the date part
    ''' is kept.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public date_du_depot As Date
End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr")> _
Public Class PublicationType

    Public date_depot As Date_DepotType

    Public lieu_depot As Lieu_DepotType

    ''' <summary>
    ''' The field is declared as the concrete leaf class rather than ReferenceType, so reading can
    ''' create it directly; a MustInherit declaration could not be instantiated.
    ''' </summary>
    Public reference_depot As PublicationTypeReference_depot

    Public reference_enliassement As PublicationTypeReference_enliassement

    Public droits As PublicationTypeDroits

    ''' <summary>
    ''' The runtime type of Item picks the element name: RejetType writes &lt;rejet&gt;, RepoType
    ''' &lt;repo&gt;, AttrType &lt;attr&gt; and ActrType &lt;actr&gt;. Reading maps the name back to
    ''' the type. Nothing writes no element, and the serializer rejects an object of any other type.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("rejet", GetType(RejetType)), _
    System.Xml.Serialization.XmlElementAttribute("repo", GetType(RepoType)), _
    System.Xml.Serialization.XmlElementAttribute("attr", GetType(AttrType)), _
    System.Xml.Serialization.XmlElementAttribute("actr", GetType(ActrType))> _
    Public Item As Object
End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://mention_publication.flux.teleactes.copernic.finances.gouv.fr")> _
Public Class Cosignataire_Type

    Public prenom_cosignataire As String

    Public nom_cosignataire As String

    Public lib_grade_cosignataire As String
End Class

''' <summary>
''' Second form, with its own namespace and a root named mention-publication rather than
''' mention_publication. An XmlSerializer built for one root class therefore reads only its own
''' form.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2007"), _
System.Xml.Serialization.XmlRootAttribute("mention-publication", [Namespace]:="http://teleactes.real.not/v2007", IsNullable:=False)> _
Public Class Mention_Publication_Type

    Public conservateur As Conservateur2007_Type

    Public cosignataire As Cosignataire2007_Type

    Public publication As Publication_Type

    ''' <summary>
    ''' With no Form setting, the attribute is still written unqualified, as type-reponse-ch.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("type-reponse-ch")> _
    Public typereponsech As Mention_Publication_TypeTypereponsech

End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2007")> _
Public Class Conservateur2007_Type

    ''' <summary>
    ''' VB identifiers cannot contain hyphens, so each field drops them and XmlElement restores the
    ''' XML name; for example, libconservateur maps to lib-conservateur.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("lib-conservateur")> _
    Public libconservateur As String

    <System.Xml.Serialization.XmlElementAttribute("prenom-conservateur")> _
    Public prenomconservateur As String

    <System.Xml.Serialization.XmlElementAttribute("nom-conservateur")> _
    Public nomconservateur As String
End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2007")> _
Public Class Cosignataire2007_Type

    <System.Xml.Serialization.XmlElementAttribute("prenom-cosignataire")> _
    Public prenomcosignataire As String

    <System.Xml.Serialization.XmlElementAttribute("nom-cosignataire")> _
    Public nomcosignataire As String

    <System.Xml.Serialization.XmlElementAttribute("lib-grade-cosignataire")> _
    Public libgradecosignataire As String
End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2007")> _
Public Class Reference_Rejet_Regul_Type

    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public annee As String

    Public code As Reference_Rejet_Regul_TypeCode

    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public sequence As String
End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2007")> _
Public Class Details_Droits_Type

    <System.Xml.Serialization.XmlElementAttribute("base-imposition")> _
    Public baseimposition As Decimal

    Public taux As Decimal

    <System.Xml.Serialization.XmlElementAttribute("montant-par-taux")> _
    Public montantpartaux As Decimal
End Class

''' <summary>
''' Holds the same amounts as PublicationTypeDroits but has no montant_total_tva counterpart and no
''' Specified flag, so every Decimal here is always written.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2007")> _
Public Class Droits_Type

    <System.Xml.Serialization.XmlElementAttribute("detail-droits")> _
    Public detaildroits() As Details_Droits_Type

    <System.Xml.Serialization.XmlElementAttribute("montant-total-droits")> _
    Public montanttotaldroits As Decimal

    <System.Xml.Serialization.XmlElementAttribute("montant-salaires")> _
    Public montantsalaires As Decimal

    <System.Xml.Serialization.XmlElementAttribute("montant-total-liquidation")> _
    Public montanttotalliquidation As Decimal

    <System.Xml.Serialization.XmlElementAttribute("montant-du-recu")> _
    Public montantdurecu As String
End Class

''' <summary>
''' This empty base exists to carry the XmlInclude that registers the subclass below.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2007"), _
System.Xml.Serialization.XmlIncludeAttribute(GetType(Renouvellement_Inscription_TypeRefrenouvinscription))> _
Public Class Ref_Renouv_Inscription_Type

End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2007")> _
Public Class Renouvellement_Inscription_TypeRefrenouvinscription
    Inherits Ref_Renouv_Inscription_Type

    ''' <summary>
    ''' Choice element: a Ref2_Type writes &lt;ref-type2&gt; and a Ref1_Type writes
    ''' &lt;ref-type1&gt;. Reading picks the type from the element name.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ref-type2", GetType(Ref2_Type)), _
    System.Xml.Serialization.XmlElementAttribute("ref-type1", GetType(Ref1_Type))> _
    Public Item As Object
End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2007")> _
Public Class Ref2_Type

    ''' <summary>
    ''' Brackets are needed because Date is a VB keyword. The element is still named date and holds
    ''' only the calendar date.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public [date] As Date

    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public volume As String

    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public numero As String
End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2007")> _
Public Class Ref1_Type

    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public annee As String

    <System.Xml.Serialization.XmlElementAttribute("lettre-enliassement")> _
    Public lettreenliassement As Ref1_TypeLettreenliassement

    ''' <summary>
    ''' One attribute sets both the hyphenated name and the nonNegativeInteger mapping, which is why
    ''' the field is a String.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("num-enliassement", DataType:="nonNegativeInteger")> _
    Public numenliassement As String
End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2007")> _
Public Class Renouvellement_Inscription_Type

    <System.Xml.Serialization.XmlElementAttribute("ch-depot")> _
    Public chdepot As String

    <System.Xml.Serialization.XmlElementAttribute("ref-renouv-inscription")> _
    Public refrenouvinscription As Renouvellement_Inscription_TypeRefrenouvinscription
End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2007"), _
System.Xml.Serialization.XmlIncludeAttribute(GetType(Inscription_Initiale_TypeRefinscriptioninitiale))> _
Public Class Ref_Inscription_Initiale_Type

End Class

''' <summary>
''' Same choice shape as Renouvellement_Inscription_TypeRefrenouvinscription, but declared as a
''' separate class so the two references remain distinct XML types.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2007")> _
Public Class Inscription_Initiale_TypeRefinscriptioninitiale
    Inherits Ref_Inscription_Initiale_Type

    <System.Xml.Serialization.XmlElementAttribute("ref-type2", GetType(Ref2_Type)), _
    System.Xml.Serialization.XmlElementAttribute("ref-type1", GetType(Ref1_Type))> _
    Public Item As Object
End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2007")> _
Public Class Inscription_Initiale_Type

    <System.Xml.Serialization.XmlElementAttribute("ch-depot")> _
    Public chdepot As String

    <System.Xml.Serialization.XmlElementAttribute("ref-inscription-initiale")> _
    Public refinscriptioninitiale As Inscription_Initiale_TypeRefinscriptioninitiale
End Class

''' <summary>
''' Mirrors ReferenceType in the second namespace: annee and sequence are digit strings and code is
''' free text.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2007"), _
System.Xml.Serialization.XmlIncludeAttribute(GetType(Reference_Depot_Type)), _
System.Xml.Serialization.XmlIncludeAttribute(GetType(Publication_TypeReferencedepot)), _
System.Xml.Serialization.XmlIncludeAttribute(GetType(Reference_Enliassement_Type)), _
System.Xml.Serialization.XmlIncludeAttribute(GetType(Publication_TypeReferenceenliassement))> _
Public MustInherit Class Reference_Type

    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public annee As String

    Public code As String

    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public sequence As String
End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2007"), _
System.Xml.Serialization.XmlIncludeAttribute(GetType(Publication_TypeReferencedepot))> _
Public Class Reference_Depot_Type
    Inherits Reference_Type

End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2007")> _
Public Class Publication_TypeReferencedepot
    Inherits Reference_Depot_Type

End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2007"), _
System.Xml.Serialization.XmlIncludeAttribute(GetType(Publication_TypeReferenceenliassement))> _
Public Class Reference_Enliassement_Type
    Inherits Reference_Type

End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2007")> _
Public Class Publication_TypeReferenceenliassement
    Inherits Reference_Enliassement_Type

End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2007")> _
Public Class Lieu_Depot_Type

    <System.Xml.Serialization.XmlElementAttribute("lib-lieu-depot")> _
    Public liblieudepot As String

    <System.Xml.Serialization.XmlElementAttribute("nom-conservation")> _
    Public nomconservation As String
End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2007")> _
Public Class Date_Depot_Type

    <System.Xml.Serialization.XmlElementAttribute("lib-date-depot")> _
    Public libdatedepot As String

    ''' <summary>
    ''' No DataType is set here, so the serializer writes and reads a full xsd dateTime rather than
    ''' the date-only form that Date_DepotType uses.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("date-du-depot")> _
    Public datedudepot As Date
End Class

<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2007")> _
Public Class Publication_Type

    <System.Xml.Serialization.XmlElementAttribute("date-depot")> _
    Public datedepot As Date_Depot_Type

    <System.Xml.Serialization.XmlElementAttribute("lieu-depot")> _
    Public lieudepot As Lieu_Depot_Type

    <System.Xml.Serialization.XmlElementAttribute("reference-depot")> _
    Public referencedepot As Publication_TypeReferencedepot

    <System.Xml.Serialization.XmlElementAttribute("inscription-initiale")> _
    Public inscriptioninitiale As Inscription_Initiale_Type

    ''' <summary>
    ''' An array marked XmlElement writes repeated renouvellement-inscription elements directly
    ''' under the publication, with no wrapper. Nothing writes none.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("renouvellement-inscription")> _
    Public renouvellementinscription() As Renouvellement_Inscription_Type

    <System.Xml.Serialization.XmlElementAttribute("reference-enliassement")> _
    Public referenceenliassement As Publication_TypeReferenceenliassement

    ''' <summary>
    ''' Without XmlElement, the element keeps the field name, droits; the same applies to nature.
    ''' </summary>
    Public droits As Droits_Type

    Public nature As Publication_TypeNature

    <System.Xml.Serialization.XmlElementAttribute("lib-regul-rejet")> _
    Public libregulrejet As String

    ''' <summary>
    ''' A Date with no Specified flag is always written, so an unset value goes out as Date's
    ''' default.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("date-regul-rejet")> _
    Public dateregulrejet As Date

    <System.Xml.Serialization.XmlElementAttribute("reference-decision")> _
    Public referencedecision As Reference_Rejet_Regul_Type

	''' <summary>
	''' Wrapped list: &lt;information-pvi&gt; contains one &lt;reference-ext-pvi&gt; per string.
	''' Because IsNullable is False, Nothing entries are skipped instead of written as nil, and a
	''' Nothing array omits the wrapper.
	''' </summary>
	<XmlArrayAttribute("information-pvi"), XmlArrayItemAttribute("reference-ext-pvi", DataType:="nonNegativeInteger", IsNullable:=False)> _
	Public informationpvi() As String
End Class

''' <summary>
''' Repeats Conservateur2007_Type's element names but has no XmlType attribute, so it is not tied to
''' the second form's namespace.
''' </summary>
Public Class Conservateur_2008Type
	
	<System.Xml.Serialization.XmlElementAttribute("lib-conservateur")> _
	Public libconservateur As String
	
	<System.Xml.Serialization.XmlElementAttribute("prenom-conservateur")> _
	Public prenomconservateur As String
	
	<System.Xml.Serialization.XmlElementAttribute("nom-conservateur")> _
	Public nomconservateur As String
End Class

''' <summary>
''' Relates to Cosignataire2007_Type the same way Conservateur_2008Type relates to
''' Conservateur2007_Type.
''' </summary>
Public Class Cosignataire_2008Type
	
	<System.Xml.Serialization.XmlElementAttribute("prenom-cosignataire")> _
	Public prenomcosignataire As String
	
	<System.Xml.Serialization.XmlElementAttribute("nom-cosignataire")> _
	Public nomcosignataire As String
	
	<System.Xml.Serialization.XmlElementAttribute("lib-grade-cosignataire")> _
	Public libgradecosignataire As String
End Class
