' Shapes for XmlSerializer, which turns each kind of text into an object graph of public fields
' and back; there is no logic here, only field declarations and mapping attributes. Classes marked
' XmlRoot are the top-level documents, and many of them hold a presentation element, a nested part
' object or their sections directly, and image-sceau and image-signature elements. Each section is
' a Paragraphe array written as a wrapper element holding one par element per item.
' Texte_Regularisation_Type selects one of the three regularisation documents by element name.
' Fields are written in declaration order, so moving a field moves its element in the output.
Imports System.Xml.Serialization
Imports System.Xml
''' <summary>
''' Four sections, each a Paragraphe array; a Nothing array writes no element at all, while an empty
''' array writes its wrapper element with no par inside.
''' </summary>
Public Class PartieNormaliseeRadiation2009
    
    ''' <summary>
    ''' XmlArray names the wrapper element date-redacteur and XmlArrayItem names each entry par, so
    ''' two items give a date-redacteur element holding two par elements.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute("date-redacteur"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public dateredacteur() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("comparant-chaine-pouvoirs"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public comparantchainepouvoirs() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("indications-prealables-mainlevee"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public indicationsprealablesmainlevee() As Paragraphe
    
    ''' <summary>
    ''' No XmlArray name is given, so the wrapper element takes the field name, mainlevee; renaming
    ''' the field changes the XML, and existing documents would no longer fill it.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public mainlevee() As Paragraphe
    
End Class

''' <summary>
''' The XmlRoot name applies only when this class is the object handed to the serializer; nested
''' elsewhere, the containing field's name is used instead.
''' </summary>
<System.Xml.Serialization.XmlRootAttribute("texte-radiation-simplifiee", IsNullable:=false)>  _
Public Class TexteRadiationSimplifiee2009
    
    ''' <summary>
    ''' No attribute, so the element is named after the field, presentation, and its content follows
    ''' the Presentation type's own mapping.
    ''' </summary>
    Public presentation As Presentation
    
    ''' <summary>
    ''' The element name partie-normalisee is reused by several document kinds; the field's declared
    ''' type, not the name, decides which part class is built on reading.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("partie-normalisee")>  _
    Public partienormalisee As PartieNormaliseeRadiationSimplifiee2009
    
    ''' <summary>
    ''' A Nothing image writes no image-sceau element, and reading a document that lacks it leaves
    ''' this field Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("image-sceau")>  _
    Public imagesceau As Image
    
    <System.Xml.Serialization.XmlElementAttribute("image-signature")>  _
    Public imagesignature As Image
    
End Class

''' <summary>
''' Sections of the radiation-simplifiee part, written in the order date-redacteur, suretes-radiees,
''' certification, publication.
''' </summary>
Public Class PartieNormaliseeRadiationSimplifiee2009
    
    <System.Xml.Serialization.XmlArrayAttribute("date-redacteur"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public dateredacteur() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("suretes-radiees"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public suretesradiees() As Paragraphe
    
    ''' <summary>
    ''' certification and publication have no XmlArray name, so their wrapper elements are the field
    ''' names themselves, with the same spelling and case.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public certification() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public publication() As Paragraphe
    
End Class

''' <summary>
''' Root texte-attestation document holding nine sections directly, rather than through a
''' partie-normalisee field, between presentation and the two image elements.
''' </summary>
<System.Xml.Serialization.XmlRootAttribute("texte-attestation", IsNullable:=false)>  _
Public Class Texte_Att_Deces_2009Type
    
    Public presentation As Presentation
    
    ''' <summary>
    ''' titre, succession, immeubles and certifications take their wrapper names from the field
    ''' names, so these fields must keep their exact spelling and case.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public titre() As Paragraphe
    
    ''' <summary>
    ''' IsNullable false on the items means a Nothing entry is skipped on writing: an array of three
    ''' with Nothing in the middle comes back from a round trip with two entries.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute("date-lieu-redaction-qualification-juridique"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public datelieuredactionqualificationjuridique() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public succession() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("intervention-ayants-droit"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public interventionayantsdroit() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public immeubles() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("formalites-publicite-fonciere"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public formalitespublicitefonciere() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("certification-identite"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public certificationidentite() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public certifications() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("droits-declarations-fiscales"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public droitsdeclarationsfiscales() As Paragraphe
    
    <System.Xml.Serialization.XmlElementAttribute("image-sceau")>  _
    Public imagesceau As Image
    
    <System.Xml.Serialization.XmlElementAttribute("image-signature")>  _
    Public imagesignature As Image
    
End Class

''' <summary>
''' Eight sections; titre, redacteur and precisions use their field names as wrapper elements, the
''' rest use the names in their XmlArray attributes. It carries no XmlRoot.
''' </summary>
Public Class Partie_Normalisee_Att_Deces_2009Type
    
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public titre() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public redacteur() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("attendu-vu"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public attenduvu() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("etat-civil"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public etatcivil() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("nouveaux-proprietaires"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public nouveauxproprietaires() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("designation-immeubles"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public designationimmeubles() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public precisions() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("acceptation-requisition-publication"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public acceptationrequisitionpublication() As Paragraphe
    
End Class

''' <summary>
''' Same four-field layout as TexteRadiationSimplifiee2009 and TexteRenouvellement2009, differing
''' only in root name and part class.
''' </summary>
<System.Xml.Serialization.XmlRootAttribute("texte-inscription", IsNullable:=false)>  _
Public Class TexteInscription2009
    
    Public presentation As Presentation
    
    ''' <summary>
    ''' Reading parses partie-normalisee as PartieNormaliseeInscription2009 because that is this
    ''' field's type.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("partie-normalisee")>  _
    Public partienormalisee As PartieNormaliseeInscription2009
    
    <System.Xml.Serialization.XmlElementAttribute("image-sceau")>  _
    Public imagesceau As Image
    
    <System.Xml.Serialization.XmlElementAttribute("image-signature")>  _
    Public imagesignature As Image
    
End Class

''' <summary>
''' Ten sections, written in declaration order; creancier and certifications use their field names
''' as element names.
''' </summary>
Public Class PartieNormaliseeInscription2009
    
    <System.Xml.Serialization.XmlArrayAttribute("objet-inscription"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public objetinscription() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("domicile-elu"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public domicileelu() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("titre-creancier"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public titrecreancier() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public creancier() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("proprietaire-greve"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public proprietairegreve() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("immeuble-greve"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public immeublegreve() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("effet-relatif"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public effetrelatif() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("creance-garantie"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public creancegarantie() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("dispositions-particulieres-renvois"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public dispositionsparticulieresrenvois() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public certifications() As Paragraphe
    
End Class

''' <summary>
''' Root texte-servitude document carrying six sections directly rather than a partie-normalisee
''' child, placed between presentation and the image elements.
''' </summary>
<System.Xml.Serialization.XmlRootAttribute("texte-servitude", IsNullable:=false)>  _
Public Class Texte_Servitude_2009Type
    
    Public presentation As Presentation
    
    <System.Xml.Serialization.XmlArrayAttribute("intitule-nature-acte-comparution"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public intitulenatureactecomparution() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("convention-de-servitude"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public conventiondeservitude() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("droits-declarations-fiscales"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public droitsdeclarationsfiscales() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("fin-acte"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public finacte() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("certificat-identite"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public certificatidentite() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("certificat-conformite"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public certificatconformite() As Paragraphe
    
    <System.Xml.Serialization.XmlElementAttribute("image-sceau")>  _
    Public imagesceau As Image
    
    <System.Xml.Serialization.XmlElementAttribute("image-signature")>  _
    Public imagesignature As Image
    
End Class

''' <summary>
''' XmlType sets the XML type name and namespace rather than an element name; its thirteen sections
''' are written in that namespace, so documents must use it for those sections to be read.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(TypeName:="partie-normalisee", [Namespace]:="http://teleactes.real.not/v2009")>  _
Public Class Partie_Normalisee_Servitude_2009Type
    
    <System.Xml.Serialization.XmlArrayAttribute("date-redacteur"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public dateredacteur() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("qualification-juridique"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public qualificationjuridique() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("etat-civil-parties"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public etatcivilparties() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("expose-prealable-objet-convention"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public exposeprealableobjetconvention() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("designation-immeuble"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public designationimmeuble() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("effet-relatif"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public effetrelatif() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("clauses-conditions-generales-particulieres"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public clausesconditionsgeneralesparticulieres() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("prix-paiement"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public prixpaiement() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("declarations-fiscales"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public declarationsfiscales() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("projet-liquidation-droits"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public projetliquidationdroits() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("pouvoirs-frais"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public pouvoirsfrais() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("election-domicile"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public electiondomicile() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("affirmation-sincerite"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public affirmationsincerite() As Paragraphe
    
End Class

''' <summary>
''' Reading a document whose root element has any other name into this type throws rather than
''' returning a partial object.
''' </summary>
<System.Xml.Serialization.XmlRootAttribute("texte-renouvellement", IsNullable:=false)>  _
Public Class TexteRenouvellement2009
    
    Public presentation As Presentation
    
    ''' <summary>
    ''' Typed as PartieNormaliseeRenouvellement2009, so partie-normalisee is read here with the nine
    ''' renouvellement sections.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("partie-normalisee")>  _
    Public partienormalisee As PartieNormaliseeRenouvellement2009
    
    <System.Xml.Serialization.XmlElementAttribute("image-sceau")>  _
    Public imagesceau As Image
    
    <System.Xml.Serialization.XmlElementAttribute("image-signature")>  _
    Public imagesignature As Image
    
End Class

Public Class PartieNormaliseeRenouvellement2009
    
    <System.Xml.Serialization.XmlArrayAttribute("nature-date-effet-date-echeance"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public naturedateeffetdateecheance() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("inscription-initiale"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public inscriptioninitiale() As Paragraphe
    
    ''' <summary>
    ''' rappel and modifications have no XmlArray name, so their wrapper elements are rappel and
    ''' modifications, lower case as declared.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public rappel() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public modifications() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("personne-notifiee"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public personnenotifiee() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("proprietaire-greve-actuel"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public proprietairegreveactuel() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("immeuble-greve"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public immeublegreve() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("dispositions-particulieres-renvois"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public dispositionsparticulieresrenvois() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public certifications() As Paragraphe
    
End Class

''' <summary>
''' Wrapper whose single Item holds one of the three regularisation documents; XmlType gives it a
''' namespace, which also qualifies the texte-ATTR, texte-BORR and texte-ACTR elements it writes.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2009")>  _
Public Class Texte_Regularisation_Type
    
    ''' <summary>
    ''' On reading, the child element name picks the class, so texte-BORR yields a
    ''' Texte_Regularisation_BORR_Type; on writing, the runtime type of Item picks the name, an Item
    ''' of any other type makes serialization fail, and Nothing writes no element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("texte-ATTR", GetType(Texte_Regularisation_ATTR_Type)),  _
     System.Xml.Serialization.XmlElementAttribute("texte-BORR", GetType(Texte_Regularisation_BORR_Type)),  _
     System.Xml.Serialization.XmlElementAttribute("texte-ACTR", GetType(Texte_Regularisation_ACTR_Type))>  _
    Public Item As Object
    
End Class

''' <summary>
''' Its root name matches the texte-ATTR choice in Texte_Regularisation_Type; when nested there,
''' that choice attribute, not this XmlRoot, sets the element name.
''' </summary>
<System.Xml.Serialization.XmlRootAttribute("texte-ATTR", IsNullable:=false)>  _
Public Class Texte_Regularisation_ATTR_Type
    
    Public presentation As Presentation
    
    ''' <summary>
    ''' The partie-normalisee-ATTR element holds a further partie-normalisee element, so the ATTR
    ''' sections sit two levels below the root.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("partie-normalisee-ATTR")>  _
    Public partienormaliseeATTR As Partie_Normalisee_Regularisation_ATTR_Type
    
    <System.Xml.Serialization.XmlElementAttribute("image-sceau")>  _
    Public imagesceau As Image
    
    <System.Xml.Serialization.XmlElementAttribute("image-signature")>  _
    Public imagesignature As Image
    
End Class

''' <summary>
''' certificat-conformite sits beside the nested partie-normalisee and is written after it because
''' it is declared after it.
''' </summary>
Public Class Partie_Normalisee_Regularisation_ATTR_Type
    
    <System.Xml.Serialization.XmlElementAttribute("partie-normalisee")>  _
    Public partienormalisee As Partie_Normalisee_Regularisation_ATTR_TypePartienormalisee
    
    <System.Xml.Serialization.XmlArrayAttribute("certificat-conformite"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public certificatconformite() As Paragraphe
    
End Class

''' <summary>
''' Three sections: attestation-rectificative, rejet-formalite and rectifications, the last named
''' after its field.
''' </summary>
Public Class Partie_Normalisee_Regularisation_ATTR_TypePartienormalisee
    
    <System.Xml.Serialization.XmlArrayAttribute("attestation-rectificative"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public attestationrectificative() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("rejet-formalite"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public rejetformalite() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public rectifications() As Paragraphe
    
End Class

''' <summary>
''' Mirrors Texte_Regularisation_ATTR_Type; only the root name, the partie-normalisee-BORR element
''' name and the part class differ.
''' </summary>
<System.Xml.Serialization.XmlRootAttribute("texte-BORR", IsNullable:=false)>  _
Public Class Texte_Regularisation_BORR_Type
    
    Public presentation As Presentation
    
    <System.Xml.Serialization.XmlElementAttribute("partie-normalisee-BORR")>  _
    Public partienormaliseeBORR As Partie_Normalisee_Regularisation_BORR_Type
    
    <System.Xml.Serialization.XmlElementAttribute("image-sceau")>  _
    Public imagesceau As Image
    
    <System.Xml.Serialization.XmlElementAttribute("image-signature")>  _
    Public imagesignature As Image
    
End Class

''' <summary>
''' Differs from the ATTR part by an extra date-signature section, written after
''' certificat-conformite.
''' </summary>
Public Class Partie_Normalisee_Regularisation_BORR_Type
    
    <System.Xml.Serialization.XmlElementAttribute("partie-normalisee")>  _
    Public partienormalisee As Partie_Normalisee_Regularisation_BORR_TypePartienormalisee
    
    <System.Xml.Serialization.XmlArrayAttribute("certificat-conformite"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public certificatconformite() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("date-signature"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public datesignature() As Paragraphe
    
End Class

''' <summary>
''' bordereau-rectificatif takes the place of the ATTR part's attestation-rectificative;
''' rejet-formalite and rectifications are mapped the same way.
''' </summary>
Public Class Partie_Normalisee_Regularisation_BORR_TypePartienormalisee
    
    <System.Xml.Serialization.XmlArrayAttribute("bordereau-rectificatif"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public bordereaurectificatif() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("rejet-formalite"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public rejetformalite() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public rectifications() As Paragraphe
    
End Class

''' <summary>
''' Unlike the ATTR and BORR documents it has no image fields of its own; the images are carried
''' inside each of its two nested parts.
''' </summary>
<System.Xml.Serialization.XmlRootAttribute("texte-ACTR", IsNullable:=false)>  _
Public Class Texte_Regularisation_ACTR_Type
    
    Public presentation As Presentation
    
    ''' <summary>
    ''' This field's XmlElement name governs here; the XmlRoot on the child class applies only when
    ''' that class is serialized alone, and the two names agree.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("texte-acte-regularisation")>  _
    Public texteacteregularisation As Texte_Regularisation_ACTR_TypeTexteacteregularisation
    
    ''' <summary>
    ''' Read into Partie_Normalisee_Regularisation_ACTR_Type, whose XmlRoot carries the same name
    ''' for standalone use.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("texte-acte-a-regulariser")>  _
    Public texteactearegulariser As Partie_Normalisee_Regularisation_ACTR_Type
    
End Class

''' <summary>
''' Three sections followed by the two image elements, written in that order.
''' </summary>
<System.Xml.Serialization.XmlRootAttribute("texte-acte-regularisation", IsNullable:=false)>  _
Public Class Texte_Regularisation_ACTR_TypeTexteacteregularisation
    
    <System.Xml.Serialization.XmlArrayAttribute("date-redacteur"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public dateredacteur() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("acte-rectificatif"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public acterectificatif() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("rejet-formalite"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public rejetformalite() As Paragraphe
    
    <System.Xml.Serialization.XmlElementAttribute("image-sceau")>  _
    Public imagesceau As Image
    
    <System.Xml.Serialization.XmlElementAttribute("image-signature")>  _
    Public imagesignature As Image
    
End Class

''' <summary>
''' Holds the partie-normalisee and deuxieme-partie objects, two sections and the images; it also
''' serves as a root element when serialized by itself.
''' </summary>
<System.Xml.Serialization.XmlRootAttribute("texte-acte-a-regulariser", IsNullable:=false)>  _
Public Class Partie_Normalisee_Regularisation_ACTR_Type
    
    <System.Xml.Serialization.XmlElementAttribute("partie-normalisee")>  _
    Public partienormalisee As Partie_Normalisee_Regularisation_ACTR_TypePartienormalisee
    
    ''' <summary>
    ''' deuxieme-partie carries only the certificat-identite-parties section.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("deuxieme-partie")>  _
    Public deuxiemepartie As Partie_Normalisee_Regularisation_ACTR_TypeDeuxiemepartie
    
    ''' <summary>
    ''' renvois-in-fine and certificat-conformite follow the two child objects in output order.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute("renvois-in-fine"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public renvoisinfine() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("certificat-conformite"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public certificatconformite() As Paragraphe
    
    <System.Xml.Serialization.XmlElementAttribute("image-sceau")>  _
    Public imagesceau As Image
    
    <System.Xml.Serialization.XmlElementAttribute("image-signature")>  _
    Public imagesignature As Image
    
End Class

''' <summary>
''' Eleven sections in declaration order; decl-fiscale and projet-liq-droits are shorter element
''' names than the matching sections of the servitude part, so the names are not interchangeable
''' between the two classes.
''' </summary>
Public Class Partie_Normalisee_Regularisation_ACTR_TypePartienormalisee
    
    <System.Xml.Serialization.XmlArrayAttribute("date-redacteur"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public dateredacteur() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("etat-civil-parties"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public etatcivilparties() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("designation-immeuble"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public designationimmeuble() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("effet-relatif"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public effetrelatif() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("autres-operations-a-publier"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public autresoperationsapublier() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("charges-conditions"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public chargesconditions() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("propriete-entree-jouissance"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public proprieteentreejouissance() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("prix-modalites-paiement"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public prixmodalitespaiement() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("decl-fiscale"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public declfiscale() As Paragraphe
    
    <System.Xml.Serialization.XmlArrayAttribute("projet-liq-droits"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public projetliqdroits() As Paragraphe
    
    ''' <summary>
    ''' mention-cloture is the last section written for this part.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute("mention-cloture"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public mentioncloture() As Paragraphe
    
End Class

''' <summary>
''' A non-Nothing instance whose array is Nothing still writes an empty deuxieme-partie element.
''' </summary>
Public Class Partie_Normalisee_Regularisation_ACTR_TypeDeuxiemepartie
    
    <System.Xml.Serialization.XmlArrayAttribute("certificat-identite-parties"),  _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=false)>  _
    Public certificatidentiteparties() As Paragraphe
    
End Class
