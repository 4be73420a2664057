' Maps an XML document rooted at acte onto plain classes that XmlSerializer reads and writes, and
' every type uses one shared element namespace. Data runs from the root through arrays of parties,
' properties, signature records, duties and formatted paragraphs. Paragraphs can hold tables, and
' table cells hold paragraphs again, so the text model is recursive. Polymorphic members use
' XmlInclude so that xsi:type names the concrete class. Optional value-type attributes use paired
' Specified flags, which must be set before writing. People and ownership records refer to each
' other through ID and IDREF strings, which these classes only store.
Imports System.Xml.Serialization
''' <summary>
''' Root element: with no ElementName it takes the class name, and IsNullable false means a Nothing
''' root is never written as xsi:nil. Each array below that has a single XmlElement name is written
''' as repeated sibling elements with no wrapper, in field declaration order. An array left as
''' Nothing writes no elements.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/"),  _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.adsn.fr/", IsNullable:=false)>  _
Public Class acte
    
    <System.Xml.Serialization.XmlElementAttribute("opaque")>  _
    Public opaque() As acteOpaque
    
    <System.Xml.Serialization.XmlElementAttribute("notaires")>  _
    Public notaires() As notairesType
    
    <System.Xml.Serialization.XmlElementAttribute("partie")>  _
    Public partie() As partieType
    
    <System.Xml.Serialization.XmlElementAttribute("immeuble")>  _
    Public immeuble() As immeubleType
    
    <System.Xml.Serialization.XmlElementAttribute("datesign")>  _
    Public datesign() As acteDatesign
    
    <System.Xml.Serialization.XmlElementAttribute("droits")>  _
    Public droits() As taxeType
    
    ''' <summary>
    ''' Unlike the other arrays, XmlArrayItem wraps these items inside one presentation element. On
    ''' read, the child name (marge, style or opaque) picks the class that is created. On write, an
    ''' item of any other class makes serialization fail.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("marge", GetType(margeType), IsNullable:=false),  _
     System.Xml.Serialization.XmlArrayItemAttribute("style", GetType(styleType), IsNullable:=false),  _
     System.Xml.Serialization.XmlArrayItemAttribute("opaque", GetType(opaqueType), IsNullable:=false)>  _
    Public presentation() As Object
    
    <System.Xml.Serialization.XmlElementAttribute("par")>  _
    Public par() As parType
    
    ''' <summary>
    ''' reference and titre are unqualified attributes on the root element; when left as Nothing
    ''' they are omitted.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public reference As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public titre As String
End Class

''' <summary>
''' Carries a foreign payload without interpreting it: an unknown child element lands in Item, and
''' attributes other than organisation and version land in AnyAttr, so they survive a read and write
''' round trip.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class acteOpaque
    
    ''' <summary>
    ''' Typed as one XmlElement rather than an array, so it holds a single arbitrary child element.
    ''' </summary>
    <System.Xml.Serialization.XmlAnyElementAttribute()>  _
    Public Item As System.Xml.XmlElement
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public organisation As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public version As String
    
    ''' <summary>
    ''' Collects every attribute that organisation and version do not match on read, and writes
    ''' those attributes back out on write.
    ''' </summary>
    <System.Xml.Serialization.XmlAnyAttributeAttribute()>  _
    Public AnyAttr() As System.Xml.XmlAttribute
End Class

''' <summary>
''' Signature record: present lists who attended by reference, and the attributes give the date, the
''' place and the clerk.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class acteDatesign
    
    <System.Xml.Serialization.XmlElementAttribute("present")>  _
    Public present() As presentType
    
    ''' <summary>
    ''' DataType date writes only the calendar part and drops any time of day. There is no Specified
    ''' flag, so the attribute is always written, and an unset field writes Date's default value.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="date")>  _
    Public datesign As Date
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public lieu As String
    
    ''' <summary>
    ''' A hyphenated XML name cannot be a VB identifier, so the attribute name is given explicitly;
    ''' every hyphenated attribute below does the same.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("clerc-habilite")>  _
    Public clerchabilite As String
End Class

<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class presentType
    
    ''' <summary>
    ''' IDREF value that should match the ID of a clientpp, clientpm or intervenant element; it is
    ''' kept as a plain string, and nothing in these classes resolves it or checks that the target
    ''' exists.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="IDREF")>  _
    Public idcli As String
End Class

''' <summary>
''' Undivided share of a subdivision: the cadastre parcels it covers, plus a quote-part over total
''' pair.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class immeubleLotissementQpindivisecolotis
    
    <System.Xml.Serialization.XmlElementAttribute("cadastre")>  _
    Public cadastre() As cadastreType
    
    ''' <summary>
    ''' XmlSerializer maps positiveInteger to a String field. A share of 3 out of 10 therefore
    ''' travels as the texts "3" and "10", and any arithmetic must parse both first.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("quote-part", DataType:="positiveInteger")>  _
    Public quotepart As String
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="positiveInteger")>  _
    Public total As String
End Class

''' <summary>
''' Parcel reference in which every attribute is text and optional; a Nothing field is simply left
''' out of the element.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class cadastreType
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public commune As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public quartier As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public prefixe As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public section As String
    
    ''' <summary>
    ''' numero is positiveInteger text, so a leading zero or other formatting survives exactly as it
    ''' was read.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="positiveInteger")>  _
    Public numero As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("code-departement")>  _
    Public codedepartement As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("code-commune-insee")>  _
    Public codecommuneinsee As String
    
    ''' <summary>
    ''' The area is split over three nonNegativeInteger attributes, each kept as text. Combining
    ''' them means parsing all three, and an absent part is Nothing rather than zero.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("contenance-ha", DataType:="nonNegativeInteger")>  _
    Public contenanceha As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("contenance-ares", DataType:="nonNegativeInteger")>  _
    Public contenanceares As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("contenance-ca", DataType:="nonNegativeInteger")>  _
    Public contenanceca As String
End Class

''' <summary>
''' Tax line identified by article, paragraph and clause numbers.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class taxeType
    
    <System.Xml.Serialization.XmlAttributeAttribute("num-article-cgi")>  _
    Public numarticlecgi As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("num-paragraphe-cgi", DataType:="positiveInteger")>  _
    Public numparagraphecgi As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("num-alinea", DataType:="positiveInteger")>  _
    Public numalinea As String
    
    ''' <summary>
    ''' assiette is a Decimal with no Specified flag, so it is always written, as 0 when unset.
    ''' Reading a document without it also yields 0, so absent and zero cannot be told apart.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public assiette As Decimal
End Class

''' <summary>
''' adresse has no XmlElement attribute, so its child element takes the field name; nom is an
''' attribute beside it.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class syndicType
    
    Public adresse As adresseType
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public nom As String
End Class

''' <summary>
''' An address is one element made only of optional text attributes; no value is split or validated
''' here.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class adresseType
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public ligne2 As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public ligne3 As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("voie-numero")>  _
    Public voienumero As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("voie-extension")>  _
    Public voieextension As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("voie-type")>  _
    Public voietype As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public voie As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("lieu-dit")>  _
    Public lieudit As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public cdpostal As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public localite As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public pays As String
End Class

''' <summary>
''' Named formatting style placed in the presentation list: an optional marge child, then font, size
''' and spacing attributes.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class styleType
    
    Public marge As margeType
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public niveau As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public police As String
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="positiveInteger")>  _
    Public taille As String
    
    ''' <summary>
    ''' Specified pattern: XmlSerializer writes graisse only when graisseSpecified is True, and it
    ''' sets that flag when the attribute is read. Assigning graisse without setting the flag drops
    ''' the value on write. italique, souligne, interligne and alignement follow the same rule.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public graisse As styleTypeGraisse
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public graisseSpecified As Boolean
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public italique As bool
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public italiqueSpecified As Boolean
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public souligne As bool
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public souligneSpecified As Boolean
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public interligne As styleTypeInterligne
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public interligneSpecified As Boolean
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public alignement As styleTypeAlignement
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public alignementSpecified As Boolean
    
    ''' <summary>
    ''' Indent and spacing values are positiveInteger text and are omitted while Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("retrait-1ligne", DataType:="positiveInteger")>  _
    Public retrait1ligne As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("interligne-avant", DataType:="positiveInteger")>  _
    Public interligneavant As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("interligne-apres", DataType:="positiveInteger")>  _
    Public interligneapres As String
End Class

''' <summary>
''' Four margins as positiveInteger text; the same type serves both a top-level presentation item
''' and the marge child of styleType.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class margeType
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="positiveInteger")>  _
    Public haut As String
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="positiveInteger")>  _
    Public bas As String
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="positiveInteger")>  _
    Public gauche As String
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="positiveInteger")>  _
    Public droite As String
End Class

''' <summary>
''' Row group holding repeated tr children; align and valign are optional through their Specified
''' flags, and char and charoff are free text.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class tbodyType
    
    <System.Xml.Serialization.XmlElementAttribute("tr")>  _
    Public tr() As trType
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public align As tbodyTypeAlign
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public alignSpecified As Boolean
    
    ''' <summary>
    ''' Brackets escape the VB keyword Char; the XML attribute name stays char.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public [char] As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public charoff As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public valign As tbodyTypeValign
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public valignSpecified As Boolean
End Class

''' <summary>
''' Table row: Items keeps header and data cells in one array, so their document order is preserved.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class trType
    
    ''' <summary>
    ''' Each child element name maps to one class, th to thType and td to tdType. Any other object
    ''' placed in Items makes serialization fail.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("th", GetType(thType)),  _
     System.Xml.Serialization.XmlElementAttribute("td", GetType(tdType))>  _
    Public Items() As Object
    
    ''' <summary>
    ''' DefaultValue and the initializer agree, so a rowspan of "1" is omitted on write, and a
    ''' missing attribute reads back as "1". The comparison is on the string, so "01" would still be
    ''' written.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(),  _
     System.ComponentModel.DefaultValueAttribute("1")>  _
    Public rowspan As String = "1"
    
    <System.Xml.Serialization.XmlAttributeAttribute(),  _
     System.ComponentModel.DefaultValueAttribute("1")>  _
    Public colspan As String = "1"
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public width As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public align As trTypeAlign
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public alignSpecified As Boolean
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public [char] As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public charoff As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public valign As trTypeValign
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public valignSpecified As Boolean
End Class

''' <summary>
''' Header cell: paragraphs as par children, plus the same span and alignment attributes as a data
''' cell.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class thType
    
    <System.Xml.Serialization.XmlElementAttribute("par")>  _
    Public par() As parType
    
    <System.Xml.Serialization.XmlAttributeAttribute(),  _
     System.ComponentModel.DefaultValueAttribute("1")>  _
    Public rowspan As String = "1"
    
    <System.Xml.Serialization.XmlAttributeAttribute(),  _
     System.ComponentModel.DefaultValueAttribute("1")>  _
    Public colspan As String = "1"
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public width As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public align As thTypeAlign
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public alignSpecified As Boolean
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public [char] As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public charoff As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public valign As thTypeValign
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public valignSpecified As Boolean
End Class

''' <summary>
''' Formatted paragraph: its body is a list of mixed children, and its attributes carry the
''' paragraph's own formatting.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class parType
    
    ''' <summary>
    ''' Children keep document order: nested par, br, table and opaque. A nested par makes
    ''' paragraphs recursive, and table cells lead back to parType, so the depth is unbounded.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("par", GetType(parType)),  _
     System.Xml.Serialization.XmlElementAttribute("br", GetType(br)),  _
     System.Xml.Serialization.XmlElementAttribute("table", GetType(tableType)),  _
     System.Xml.Serialization.XmlElementAttribute("opaque", GetType(opaqueType))>  _
    Public Items() As Object
    
    ''' <summary>
    ''' The initializer and DefaultValue both use bool.non. The attribute is written only for
    ''' another value, and reads as bool.non when absent.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(),  _
     System.ComponentModel.DefaultValueAttribute(bool.non)>  _
    Public normalise As bool = bool.non
    
    ''' <summary>
    ''' page is positiveInteger text; it is not checked against any actual pagination.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="positiveInteger")>  _
    Public page As String
    
    ''' <summary>
    ''' niveau defaults to "corps" in the same way, so only other levels appear in the XML.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(),  _
     System.ComponentModel.DefaultValueAttribute("corps")>  _
    Public niveau As String = "corps"
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public police As String
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="positiveInteger")>  _
    Public taille As String
    
    ''' <summary>
    ''' Paragraph-level copy of styleType's formatting attributes, with the same Specified rule for
    ''' each optional value-type attribute.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public graisse As parTypeGraisse
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public graisseSpecified As Boolean
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public italique As bool
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public italiqueSpecified As Boolean
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public souligne As bool
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public souligneSpecified As Boolean
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public interligne As parTypeInterligne
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public interligneSpecified As Boolean
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public alignement As parTypeAlignement
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public alignementSpecified As Boolean
    
    <System.Xml.Serialization.XmlAttributeAttribute("retrait-1ligne", DataType:="positiveInteger")>  _
    Public retrait1ligne As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("interligne-avant", DataType:="positiveInteger")>  _
    Public interligneavant As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("interligne-apres", DataType:="positiveInteger")>  _
    Public interligneapres As String
End Class

''' <summary>
''' Has no members, so each instance serializes as an empty element with no attributes or content.
''' </summary>
Public Class br
End Class

''' <summary>
''' Table whose children are written in field declaration order: caption, then col or colgroup
''' entries, thead, tfoot, and finally tbody groups or bare rows.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class tableType
    
    ''' <summary>
    ''' caption, thead and tfoot have no XmlElement attribute, so their element names are the field
    ''' names.
    ''' </summary>
    Public caption As String
    
    ''' <summary>
    ''' Column definitions and body rows sit at different points in the sequence, so they need two
    ''' separate choice arrays, Items and Items1.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("col", GetType(colType)),  _
     System.Xml.Serialization.XmlElementAttribute("colgroup", GetType(colgroupType))>  _
    Public Items() As Object
    
    Public thead As theadType
    
    Public tfoot As tfootType
    
    ''' <summary>
    ''' Rows may come grouped in tbody or as bare tr children; both kinds share Items1 in document
    ''' order.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("tbody", GetType(tbodyType)),  _
     System.Xml.Serialization.XmlElementAttribute("tr", GetType(trType))>  _
    Public Items1() As Object
    
    ''' <summary>
    ''' width, border, cellspacing and cellpadding are plain text passed through without parsing.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public width As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public border As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public cellspacing As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public cellpadding As String
End Class

''' <summary>
''' Column definition: span defaults to "1" and is omitted at that value, while align and valign
''' depend on their Specified flags.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class colType
    
    <System.Xml.Serialization.XmlAttributeAttribute(),  _
     System.ComponentModel.DefaultValueAttribute("1")>  _
    Public span As String = "1"
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public width As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public align As colTypeAlign
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public alignSpecified As Boolean
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public [char] As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public charoff As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public valign As colTypeValign
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public valignSpecified As Boolean
End Class

''' <summary>
''' Column group: its own col children plus a group-level span that defaults to "1" in the same way.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class colgroupType
    
    <System.Xml.Serialization.XmlElementAttribute("col")>  _
    Public col() As colType
    
    <System.Xml.Serialization.XmlAttributeAttribute(),  _
     System.ComponentModel.DefaultValueAttribute("1")>  _
    Public span As String = "1"
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public width As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public align As colgroupTypeAlign
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public alignSpecified As Boolean
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public [char] As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public charoff As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public valign As colgroupTypeValign
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public valignSpecified As Boolean
End Class

''' <summary>
''' Header row group, shaped like tbodyType.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class theadType
    
    <System.Xml.Serialization.XmlElementAttribute("tr")>  _
    Public tr() As trType
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public align As theadTypeAlign
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public alignSpecified As Boolean
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public [char] As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public charoff As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public valign As theadTypeValign
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public valignSpecified As Boolean
End Class

''' <summary>
''' Footer row group, shaped like tbodyType.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class tfootType
    
    <System.Xml.Serialization.XmlElementAttribute("tr")>  _
    Public tr() As trType
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public align As tfootTypeAlign
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public alignSpecified As Boolean
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public [char] As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public charoff As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public valign As tfootTypeValign
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public valignSpecified As Boolean
End Class

''' <summary>
''' Text-only payload: unlike acteOpaque it holds element text rather than a child element, and it
''' keeps no unknown attributes.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class opaqueType
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public organisation As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public version As String
    
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Value As String
End Class

''' <summary>
''' Data cell: Items may hold only par children, which is the route back from tables into
''' paragraphs.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class tdType
    
    <System.Xml.Serialization.XmlElementAttribute("par")>  _
    Public Items() As parType
    
    <System.Xml.Serialization.XmlAttributeAttribute(),  _
     System.ComponentModel.DefaultValueAttribute("1")>  _
    Public rowspan As String = "1"
    
    <System.Xml.Serialization.XmlAttributeAttribute(),  _
     System.ComponentModel.DefaultValueAttribute("1")>  _
    Public colspan As String = "1"
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public width As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public align As tdTypeAlign
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public alignSpecified As Boolean
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public [char] As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public charoff As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public valign As tdTypeValign
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public valignSpecified As Boolean
End Class

''' <summary>
''' Sale side of a transfer: the sellers as proprio records and a price that is always written, as 0
''' when unset.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class venteType
    
    <System.Xml.Serialization.XmlElementAttribute("proprio")>  _
    Public proprio() As venteTypeProprio
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public prix As Decimal
End Class

''' <summary>
''' Seller record: inherits every owner attribute and adds repeated effet-relatif text elements,
''' which are written after the base members.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class venteTypeProprio
    Inherits proprioType
    
    <System.Xml.Serialization.XmlElementAttribute("effet-relatif")>  _
    Public effetrelatif() As String
End Class

''' <summary>
''' XmlInclude registers the derived seller class, so a field typed proprioType can hold one; the
''' serializer then writes an xsi:type to say which class to rebuild.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/"),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(venteTypeProprio))>  _
Public Class proprioType
    
    ''' <summary>
    ''' IDREF naming the ID of the client who owns this share, stored as a string and not resolved
    ''' here.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="IDREF")>  _
    Public id As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("type-propriete")>  _
    Public typepropriete As proprioTypeTypepropriete
    
    ''' <summary>
    ''' quote-part-type and total-type are Decimals with no Specified flag, so both are always
    ''' written. A half share would be 1 and 2, and an absent value reads as 0.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("quote-part-type")>  _
    Public quoteparttype As Decimal
    
    <System.Xml.Serialization.XmlAttributeAttribute("total-type")>  _
    Public totaltype As Decimal
    
    ''' <summary>
    ''' indivision is written only when indivisionSpecified is True.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public indivision As bool
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public indivisionSpecified As Boolean
End Class

''' <summary>
''' Condominium lot: an optional description element, the sale and purchase records, then the lot's
''' identifying attributes.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class lotCopro
    
    Public description As String
    
    <System.Xml.Serialization.XmlElementAttribute("vente")>  _
    Public vente() As venteType
    
    <System.Xml.Serialization.XmlElementAttribute("achat")>  _
    Public achat() As achatType
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public numero As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public nature As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("nb-tantieme")>  _
    Public nbtantieme As String
    
    ''' <summary>
    ''' surface is optional through surfaceSpecified; without the flag it stays out of the XML even
    ''' when nonzero.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public surface As Decimal
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public surfaceSpecified As Boolean
End Class

''' <summary>
''' Purchase side of a transfer: the buyers as proprio records and the use of the property as
''' destination strings.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class achatType
    
    <System.Xml.Serialization.XmlElementAttribute("proprio")>  _
    Public proprio() As proprioType
    
    <System.Xml.Serialization.XmlElementAttribute("destination")>  _
    Public destination() As String
    
    ''' <summary>
    ''' prix-global, prix-immeuble and prix-meuble have no Specified flags and are always written,
    ''' as 0 when unset.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("prix-global")>  _
    Public prixglobal As Decimal
    
    <System.Xml.Serialization.XmlAttributeAttribute("prix-immeuble")>  _
    Public priximmeuble As Decimal
    
    <System.Xml.Serialization.XmlAttributeAttribute("prix-meuble")>  _
    Public prixmeuble As Decimal
    
    ''' <summary>
    ''' prixht and prixttc appear only when their Specified flags are set. tva has no flag, so it is
    ''' always written with whatever value the field holds.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public prixht As Decimal
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public prixhtSpecified As Boolean
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public prixttc As Decimal
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public prixttcSpecified As Boolean
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public tva As achatTypeTva
End Class

''' <summary>
''' Accepts only br children; each entry in Items writes one empty br element.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class fiscType
    
    <System.Xml.Serialization.XmlElementAttribute("br")>  _
    Public Items() As br
End Class

''' <summary>
''' Group of clients under one positiveInteger numero; each child name, clientpp or clientpm, picks
''' the class that is created on read.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class clefappType
    
    <System.Xml.Serialization.XmlElementAttribute("clientpp", GetType(clientppType)),  _
     System.Xml.Serialization.XmlElementAttribute("clientpm", GetType(clientpmType))>  _
    Public Items() As Object
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="positiveInteger")>  _
    Public numero As String
End Class

''' <summary>
''' Natural person: the child elements adresse, etat-civil, regimemat and lienclient come in that
''' order, followed by the attributes.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class clientppType
    
    Public adresse As adresseType
    
    <System.Xml.Serialization.XmlElementAttribute("etat-civil")>  _
    Public etatcivil As clientppTypeEtatcivil
    
    Public regimemat As regimematType
    
    Public lienclient As lienclientType
    
    ''' <summary>
    ''' ID that presentType.idcli, proprioType.id and lienclientType.id refer to; it is stored as a
    ''' string, and this class does not check that it is unique.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="ID")>  _
    Public id As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("nom-conjoint")>  _
    Public nomconjoint As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public profession As String
    
    ''' <summary>
    ''' statut-matri has no Specified flag and is always written; incapacite appears only when
    ''' incapaciteSpecified is True.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("statut-matri")>  _
    Public statutmatri As clientppTypeStatutmatri
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public incapacite As clientppTypeIncapacite
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public incapaciteSpecified As Boolean
End Class

''' <summary>
''' Adds no members; it gives the etat-civil element under clientpp its own class, and the
''' XmlInclude on the base makes it known to the serializer.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class clientppTypeEtatcivil
    Inherits etatcivilType
End Class

''' <summary>
''' TypeName sets the XML type name to etat-civilType, which is the name xsi:type uses, in place of
''' the VB class name.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(TypeName:="etat-civilType", Namespace:="http://www.adsn.fr/"),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(clientppTypeEtatcivil))>  _
Public Class etatcivilType
    
    <System.Xml.Serialization.XmlElementAttribute("prenom")>  _
    Public prenom() As prenomType
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public civilite As etatcivilTypeCivilite
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public nom As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public titre As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("prenom-usuel")>  _
    Public prenomusuel As String
    
    ''' <summary>
    ''' dtnaissance is a String, unlike dtdeces, so any birth-date format passes through unchecked.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public dtnaissance As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("commune-naissance")>  _
    Public communenaissance As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("depart-naissance")>  _
    Public departnaissance As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("pays-naissance")>  _
    Public paysnaissance As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public nationalite As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public filiation As String
    
    ''' <summary>
    ''' dtdeces is written as a date only, and only when dtdecesSpecified is True.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="date")>  _
    Public dtdeces As Date
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public dtdecesSpecified As Boolean
End Class

''' <summary>
''' One given name: a positiveInteger numero paired with the name text; etatcivilType repeats it as
''' prenom elements.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class prenomType
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="positiveInteger")>  _
    Public numero As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public prenom As String
End Class

''' <summary>
''' Marital regime record: regime is always written, while the date appears only when dateSpecified
''' is True.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class regimematType
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public regime As regimematTypeRegime
    
    ''' <summary>
    ''' Brackets escape the VB keyword Date; the XML attribute is named date.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="date")>  _
    Public [date] As Date
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public dateSpecified As Boolean
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public lieu As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public commentaire As String
End Class

''' <summary>
''' Link from one client to another: the nature attribute, an IDREF to the other client, and free
''' text content.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class lienclientType
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public nature As lienclientTypeNature
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="IDREF")>  _
    Public id As String
    
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Value As String
End Class

''' <summary>
''' Legal entity: adresse and lienclient as child elements, then an ID and the registration details
''' as attributes.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class clientpmType
    
    Public adresse As adresseType
    
    Public lienclient As lienclientType
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="ID")>  _
    Public id As String
    
    ''' <summary>
    ''' categorie and situationRCS have no Specified flags and are always written.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public categorie As clientpmTypeCategorie
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public situationRCS As clientpmTypeSituationRCS
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="positiveInteger")>  _
    Public immatriculation As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public sigle As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("raison-sociale")>  _
    Public raisonsociale As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public capital As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public devisecap As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("forme-juridique")>  _
    Public formejuridique As String
    
    ''' <summary>
    ''' The two dates are written as dates only, each only when its Specified flag is True.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("date-depot-statuts", DataType:="date")>  _
    Public datedepotstatuts As Date
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public datedepotstatutsSpecified As Boolean
    
    <System.Xml.Serialization.XmlAttributeAttribute("lieu-depot-statuts")>  _
    Public lieudepotstatuts As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("date-dissolution", DataType:="date")>  _
    Public datedissolution As Date
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public datedissolutionSpecified As Boolean
End Class

''' <summary>
''' Volume subdivision: a volume numero and the cadastre parcels it covers.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class volumeType
    
    <System.Xml.Serialization.XmlElementAttribute("cadastre")>  _
    Public cadastre() As cadastreType
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public numero As String
End Class

''' <summary>
''' MustInherit base for properties, with four concrete subclasses registered by XmlInclude. Each
''' immeuble element must carry an xsi:type naming one of them, because an abstract class cannot be
''' created on read. Base elements are written before a subclass's own elements.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/"),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(immeubleLotissement)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(immeubleCopro)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(immeubleNonBati)),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(immeubleBati))>  _
Public MustInherit Class immeubleType
    
    Public description As String
    
    Public adresse As adresseType
    
    <System.Xml.Serialization.XmlElementAttribute("volume")>  _
    Public volume() As volumeType
    
    ''' <summary>
    ''' servitude is typed Object with no list of types, so each entry needs an xsi:type the
    ''' serializer knows. An entry without one reads back as an array of XmlNode.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("servitude")>  _
    Public servitude() As Object
    
    <System.Xml.Serialization.XmlElementAttribute("vente")>  _
    Public vente() As venteType
    
    <System.Xml.Serialization.XmlElementAttribute("achat")>  _
    Public achat() As achatType
    
    ''' <summary>
    ''' nature has no Specified flag and is always written.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public nature As immeubleTypeNature
    
    <System.Xml.Serialization.XmlAttributeAttribute("complement-nature")>  _
    Public complementnature As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public nom As String
    
    ''' <summary>
    ''' total-tantieme is positiveInteger text.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("total-tantieme", DataType:="positiveInteger")>  _
    Public totaltantieme As String
End Class

''' <summary>
''' Subdivision property: adds a syndic and an undivided share after the inherited elements.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class immeubleLotissement
    Inherits immeubleType
    
    Public syndic As syndicType
    
    <System.Xml.Serialization.XmlElementAttribute("qp-indivise-colotis")>  _
    Public qpindivisecolotis As immeubleLotissementQpindivisecolotis
End Class

''' <summary>
''' Condominium property: adds the lot list, a syndic and the reglement text after the inherited
''' elements.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class immeubleCopro
    Inherits immeubleType
    
    <System.Xml.Serialization.XmlElementAttribute("lot")>  _
    Public lot() As lotCopro
    
    Public syndic As syndicType
    
    Public reglement As String
End Class

''' <summary>
''' Adds no members; it exists so that xsi:type can name this kind of property.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class immeubleNonBati
    Inherits immeubleType
End Class

''' <summary>
''' Adds no members; it exists so that xsi:type can name this kind of property.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class immeubleBati
    Inherits immeubleType
End Class

''' <summary>
''' Participant who is neither a clientpp nor a clientpm: an ID that IDREFs can target, and free
''' text as content.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class partieTypeClefappIntervenant
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="ID")>  _
    Public id As String
    
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Value As String
End Class

''' <summary>
''' One party: a choice of clientpp, clientpm and intervenant children kept in document order, plus
''' a positiveInteger numero and the party's own ID.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.adsn.fr/")>  _
Public Class partieTypeClefapp
    
    <System.Xml.Serialization.XmlElementAttribute("clientpp", GetType(clientppType)),  _
     System.Xml.Serialization.XmlElementAttribute("clientpm", GetType(clientpmType)),  _
     System.Xml.Serialization.XmlElementAttribute("intervenant", GetType(partieTypeClefappIntervenant))>  _
    Public Items() As Object
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="positiveInteger")>  _
    Public numero As String
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="ID")>  _
    Public id As String
End Class
