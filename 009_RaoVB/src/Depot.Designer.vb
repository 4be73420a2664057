'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.adsn.fr/")> _
Partial Public Class partieType

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("clefapp")> _
    Public clefapp() As partieTypeClefapp

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public qualite As partieTypeQualite

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute("autre-qualite")> _
    Public autrequalite As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute("marchand-de-biens")> _
    Public marchanddebiens As bool

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public marchanddebiensSpecified As Boolean

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public sci As bool

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public sciSpecified As Boolean

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public safer As bool

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public saferSpecified As Boolean
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.adsn.fr/")> _
Partial Public Class notaireType

    '''<remarks/>
    Public adresse As adresseType

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public crpcen As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public nom As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute("raison-sociale")> _
    Public raisonsociale As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public telephone As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public fax As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public mel As String
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.adsn.fr/")> _
Partial Public Class notairesType

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("notaire")> _
    Public notaire() As notaireType

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public qualite As notairesTypeQualite

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public minute As bool
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute(TypeName:="Table-Cell")> _
Partial Public Class TableCell

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("par")> _
    Public par() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="nonNegativeInteger")> _
    Public width As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="nonNegativeInteger")> _
    Public height As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute("number-columns-spanned", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="positiveInteger"), _
     System.ComponentModel.DefaultValueAttribute("1")> _
    Public numbercolumnsspanned As String = "1"

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute("number-rows-spanned", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="positiveInteger"), _
     System.ComponentModel.DefaultValueAttribute("1")> _
    Public numberrowsspanned As String = "1"
End Class

'''<remarks/>
<System.Xml.Serialization.XmlRootAttribute("par", IsNullable:=False)> _
Partial Public Class Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.ComponentModel.DefaultValueAttribute(bool.non)> _
    Public normalise As bool = bool.non

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="positiveInteger")> _
    Public page As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.ComponentModel.DefaultValueAttribute("corps")> _
    Public niveau As String = "corps"

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public police As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="positiveInteger")> _
    Public taille As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public graisse As styleTypeGraisse

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public graisseSpecified As Boolean

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public italique As bool

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public italiqueSpecified As Boolean

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public souligne As bool

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public souligneSpecified As Boolean

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public interligne As styleTypeInterligne

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public interligneSpecified As Boolean

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public alignement As styleTypeAlignement

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public alignementSpecified As Boolean

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute("retrait-1ligne", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="positiveInteger")> _
    Public retrait1ligne As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute("interligne-avant", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="positiveInteger")> _
    Public interligneavant As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute("interligne-apres", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="positiveInteger")> _
    Public interligneapres As String

    '''<remarks/>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Text As String

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("par", GetType(Paragraphe)), _
     System.Xml.Serialization.XmlElementAttribute("table", GetType(Table)), _
     System.Xml.Serialization.XmlElementAttribute("br", GetType(br))> _
    Public Items() As Object
End Class

'''<remarks/>
Partial Public Class Table

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("table-column")> _
    Public tablecolumn() As TableColumn

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("table-body"), _
     System.Xml.Serialization.XmlArrayItemAttribute("table-row", IsNullable:=False)> _
    Public tablebody() As TableRow

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="nonNegativeInteger")> _
    Public width As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="nonNegativeInteger")> _
    Public height As String
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute(TypeName:="Table-Column")> _
Partial Public Class TableColumn

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute("column-width", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="nonNegativeInteger")> _
    Public columnwidth As String
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute(TypeName:="Table-Row")> _
Partial Public Class TableRow

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("table-cell")> _
    Public tablecell() As TableCell

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="nonNegativeInteger")> _
    Public height As String
End Class

'''<remarks/>
Partial Public Class Partie_normalisee

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("date-redacteur"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public dateredacteur() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("qualification-juridique"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public qualificationjuridique() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("etat-civil-parties"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public etatcivilparties() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("designation-immeuble"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public designationimmeuble() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("effet-relatif"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public effetrelatif() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("autres-operations-a-publier"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public autresoperationsapublier() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("charges-conditions"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public chargesconditions() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("propriete-entree-jouissance"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public proprieteentreejouissance() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("prix-modalites-paiement"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public prixmodalitespaiement() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("decl-fiscale"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public declfiscale() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("projet-liq-droits"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public projetliqdroits() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("mention-cloture"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public mentioncloture() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("renvois-in-fine"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public renvoisinfine() As Paragraphe
End Class

'''<remarks/>
Partial Public Class TAstyleType

    '''<remarks/>
    Public marge As TAmargeType

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public niveau As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public police As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="positiveInteger")> _
    Public taille As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public graisse As styleTypeGraisse

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public graisseSpecified As Boolean

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public italique As bool

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public italiqueSpecified As Boolean

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public souligne As bool

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public souligneSpecified As Boolean

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public interligne As styleTypeInterligne

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public interligneSpecified As Boolean

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public alignement As styleTypeAlignement

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public alignementSpecified As Boolean

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute("retrait-1ligne", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="positiveInteger")> _
    Public retrait1ligne As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute("interligne-avant", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="positiveInteger")> _
    Public interligneavant As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute("interligne-apres", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="positiveInteger")> _
    Public interligneapres As String
End Class

'''<remarks/>
Partial Public Class TAmargeType

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="positiveInteger")> _
    Public haut As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="positiveInteger")> _
    Public bas As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="positiveInteger")> _
    Public gauche As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="positiveInteger")> _
    Public droite As String
End Class

'''<remarks/>
Partial Public Class Presentation

    '''<remarks/>
    Public marge As TAmargeType

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("style")> _
    Public style() As TAstyleType
End Class

'''<remarks/>
Partial Public Class Image

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public mime As String

    '''<remarks/>
    <System.Xml.Serialization.XmlTextAttribute(DataType:="base64Binary")> _
    Public Value() As Byte
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute(TypeName:="Texte-Acte", [Namespace]:="http://teleactes.real.not")> _
Partial Public Class TexteActe2005

    '''<remarks/>
    Public presentation As Presentation

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("partie-normalisee")> _
    Public partienormalisee As Partie_normalisee

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("deuxieme-partie"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public deuxiemepartie() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("certificat-conformite"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public certificatconformite() As Paragraphe
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute(TypeName:="Texte-Acte", [Namespace]:="http://teleactes.real.not/v2007")> _
Partial Public Class TexteActe

    '''<remarks/>
    Public presentation As Presentation

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("partie-normalisee")> _
    Public partienormalisee As Partie_normalisee

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("deuxieme-partie"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public deuxiemepartie() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("renvois-in-fine"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public renvoisinfine() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("certificat-conformite"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public certificatconformite() As Paragraphe

    '''<remarks/>
    Public ImageduSceau As Image
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute(TypeName:="Texte-ActeDeuxiemepartie")> _
Partial Public Class TexteActeDeuxiemepartie

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("par")> _
    Public par() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("certificat-identite-parties"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public certificatidentiteparties() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("par1")> _
    Public par1() As Paragraphe
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute(TypeName:="texte-acte")> _
Partial Public Class TexteActe2008

    '''<remarks/>
    Public presentation As Presentation

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("partie-normalisee")> _
    Public partienormalisee As Partie_normalisee

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("deuxieme-partie")> _
    Public deuxiemepartie As TexteActeDeuxiemepartie

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("renvois-in-fine"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public renvoisinfine() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("certificat-conformite"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public certificatconformite() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("image-sceau")> _
    Public imagesceau As Image

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("image-signature")> _
    Public imagesignature As Image
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute(TypeName:="texte-acte")> _
Partial Public Class TexteActe2009

    '''<remarks/>
    Public presentation As Presentation

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("partie-normalisee")> _
    Public partienormalisee As Partie_normalisee2009

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("deuxieme-partie")> _
    Public deuxiemepartie As TexteActeDeuxiemepartie

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("renvois-in-fine"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public renvoisinfine() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("certificat-conformite"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public certificatconformite() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("image-sceau")> _
    Public imagesceau As Image

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("image-signature")> _
    Public imagesignature As Image
End Class

'''<remarks/>
Partial Public Class Partie_normalisee2009

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("date-redacteur"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public dateredacteur() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("qualification-juridique"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public qualificationjuridique() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("etat-civil-parties"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public etatcivilparties() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("designation-immeuble"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public designationimmeuble() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("effet-relatif"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public effetrelatif() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("autres-operations-a-publier")> _
    Public autresoperationsapublier As Partie_normaliseeAutresoperationsapublier

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("charges-conditions"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public chargesconditions() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("propriete-entree-jouissance"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public proprieteentreejouissance() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("prix-modalites-paiement"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public prixmodalitespaiement() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("decl-fiscale"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public declfiscale() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("projet-liq-droits"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public projetliqdroits() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("mention-cloture"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public mentioncloture() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("renvois-in-fine"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public renvoisinfine() As Paragraphe
End Class

'''<remarks/>
Partial Public Class TabparType

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("par")> _
    Public Tabpar() As Paragraphe
End Class

'''<remarks/>
Partial Public Class Partie_normaliseeAutresoperationsapublier

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("constitution-servitude")> _
    Public constitutionservitude() As TabparType

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("renonciation-extinction-charges")> _
    Public renonciationextinctioncharges() As TabparType

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("convention-indivision")> _
    Public conventionindivision() As TabparType

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("pacte-tontinier")> _
    Public pactetontinier() As TabparType

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("pacte-preference")> _
    Public pactepreference() As TabparType

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("droit-usage-habitation")> _
    Public droitusagehabitation() As TabparType

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("intervention")> _
    Public intervention() As TabparType

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("par")> _
    Public par() As Paragraphe
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute(TypeName:="texte-inscription", [Namespace]:="http://teleactes.real.not/v2007")> _
Partial Public Class TexteInscription

    '''<remarks/>
    Public presentation As Presentation

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("partie-normalisee")> _
    Public partienormalisee As PartieNormaliseeInscription
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute(TypeName:="Partie-Normalisee-Inscription", [Namespace]:="http://teleactes.real.not/v2007")> _
Partial Public Class PartieNormaliseeInscription

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("objet-inscription"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public objetinscription() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public creantier() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("proprietaire-greve"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public proprietairegreve() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("immeuble-greve"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public immeublegreve() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("creance-garantie"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public creancegarantie() As Paragraphe
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute(TypeName:="Texte-Radiation", [Namespace]:="http://teleactes.real.not/v2007")> _
Partial Public Class TexteRadiation

    '''<remarks/>
    Public presentation As Presentation

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("partie-normalisee")> _
    Public partienormalisee As PartieNormaliseeRadiation
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute(TypeName:="Partie-Normalisee-Radiation", [Namespace]:="http://teleactes.real.not/v2007")> _
Partial Public Class PartieNormaliseeRadiation

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("date-redacteur"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public dateredacteur() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("comparants-pouvoirs"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public comparantspouvoirs() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("indications-prealables"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public indicationsprealables() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public mainlevee() As Paragraphe
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2008l"), _
 System.Xml.Serialization.XmlRootAttribute("texte-inscription", [Namespace]:="http://teleactes.real.not/v2008l")> _
Partial Public Class TexteInscription2008

    '''<remarks/>
    Public presentation As Presentation

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("partie-normalisee")> _
    Public partienormalisee As PartieNormaliseeInscription2008

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("image-sceau")> _
    Public imagesceau As Image

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("image-signature")> _
    Public imagesignature As Image
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute(TypeName:="Partie-Normalisee-Inscription")> _
Partial Public Class PartieNormaliseeInscription2008

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("objet-inscription"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public objetinscription() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("domicile-elu"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public domicileelu() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("titre-creancier"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public titrecreancier() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public creancier() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("proprietaire-greve"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public proprietairegreve() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("immeuble-greve"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public immeublegreve() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("effet-relatif"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public effetrelatif() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("creance-garantie"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public creancegarantie() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("dispositions-particulieres-renvois"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public dispositionsparticulieresrenvois() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public certifications() As Paragraphe
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2008l"), _
 System.Xml.Serialization.XmlRootAttribute("texte-radiation", [Namespace]:="http://teleactes.real.not/v2008l")> _
Partial Public Class TexteRadiation2008

    '''<remarks/>
    Public presentation As Presentation

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("partie-normalisee")> _
    Public partienormalisee As PartieNormaliseeRadiation2008

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("image-sceau")> _
    Public imagesceau As Image

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("image-signature")> _
    Public imagesignature As Image
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute(TypeName:="Partie-Normalisee-Radiation", [Namespace]:="http://teleactes.real.not/v2008l")> _
Partial Public Class PartieNormaliseeRadiation2008

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("date-redacteur"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public dateredacteur() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("comparant-chaine-pouvoirs"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public comparantchainepouvoirs() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("indications-prealables-mainlevee"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public indicationsprealablesmainlevee() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public mainlevee() As Paragraphe
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://teleactes.real.not/v2008l"), _
 System.Xml.Serialization.XmlRootAttribute("texte-radiation-simplifiee", [Namespace]:="http://teleactes.real.not/v2008l")> _
Partial Public Class TexteRadiationSimplifiee2008

    '''<remarks/>
    Public presentation As Presentation

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("partie-normalisee")> _
    Public partienormalisee As PartieNormaliseeRadiationSimplifiee2008

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("image-sceau")> _
    Public imagesceau As Image

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("image-signature")> _
    Public imagesignature As Image
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute(TypeName:="Partie-Normalisee-Radiation-Simplifiee", [Namespace]:="http://teleactes.real.not/v2008l")> _
Partial Public Class PartieNormaliseeRadiationSimplifiee2008

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("date-redacteur"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public dateredacteur() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayAttribute("references-hypotheque-conventionnelle-mentions-marge-conventions-rechargement"), _
     System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public referenceshypothequeconventionnellementionsmargeconventionsrechargement() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public certification() As Paragraphe

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("par", IsNullable:=False)> _
    Public publication() As Paragraphe
End Class

'''<remarks/>
<System.Xml.Serialization.XmlRootAttribute("texte-radiation", IsNullable:=False)> _
Partial Public Class TexteRadiation2009

    '''<remarks/>
    Public presentation As Presentation

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("partie-normalisee")> _
    Public partienormalisee As PartieNormaliseeRadiation2009

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("image-sceau")> _
    Public imagesceau As Image

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("image-signature")> _
    Public imagesignature As Image
End Class
