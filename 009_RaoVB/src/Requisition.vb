' Defines XML shapes that XmlSerializer reads and writes through public fields, with no behaviour
' of their own. Serveur, Depotacte and Requisition are small records, and Teleenvoi nests them
' under one root: one server plus any number of Depotacte and Requisition entries. The remaining
' classes come in flux/label pairs, one pair per namespace generation. Each flux holds one typed
' label and keeps every other child element as raw XML, so unknown content survives a read and
' write. The generations differ in namespace, element names and enum types, so a document must be
' read with the pair that matches its namespace.
Imports Authentic.Configuration.AppConfig
Imports Authentic.FtpRedact
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices
Imports Microsoft.Office
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports pop = Microsoft.Office.Interop.Word

Imports Authentic.Rao.Data
Imports Authentic.Rao.Data.IO

#Region "Modèle fichier XML auto generer par XSD"

''' <summary>
''' With no namespace and no element attributes, each field becomes a child element named after the
''' field, in declaration order.
''' </summary>
<System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Public Class Serveur

    ''' <summary>
    ''' The anyURI data type only sets the schema type; the value is still handled as a string.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="anyURI")> _
    Public Nom As String

    Public Log As String

    Public Paswd As String
End Class


''' <summary>
''' This type is only named "Depotacte" when serialized as the root; inside Teleenvoi the element
''' name comes from the field.
''' </summary>
<System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Public Class Depotacte

    <System.Xml.Serialization.XmlElementAttribute(DataType:="anyURI")> _
    Public Dossier As String

    Public Acte As String

    Public Depot As String
End Class

''' <summary>
''' A class and a Teleenvoi field share this name; the field is an array of this class.
''' </summary>
<System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Public Class Requisition

    ''' <summary>
    ''' Declared as anyURI, but it stays a plain string in code.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="anyURI")> _
    Public Crpcen As String

    Public Dossier As String

    Public Fichier As String
End Class

''' <summary>
''' The root of one batch: the server block first, then all Depotacte entries, then all Requisition
''' entries, following field order.
''' </summary>
<System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Public Class Teleenvoi

    ''' <summary>
    ''' When nested, the element is named ServeurFtp, and the XmlRoot on Serveur is ignored.
    ''' </summary>
    Public ServeurFtp As Serveur

    ''' <summary>
    ''' XmlElement on an array writes each item as a sibling Depotacte element directly under
    ''' Teleenvoi, with no wrapping list element. An array left as Nothing writes nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Depotacte")> _
    Public Depotacte() As Depotacte

    <System.Xml.Serialization.XmlElementAttribute("Requisition")> _
    Public Requisition() As Requisition
End Class


#End Region

#Region "Teleactes Parapheur Copernic"

''' <summary>
''' The root element is in the flux namespace, while its label child is in a separate label
''' namespace.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://flux.teleactes.copernic.finances.gouv.fr"), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://flux.teleactes.copernic.finances.gouv.fr", _
 IsNullable:=False)> _
Public Class flux

    ''' <summary>
    ''' A label element only binds here if it carries the label namespace. Otherwise it falls
    ''' through to Any.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Namespace:="http://label.flux.teleactes.copernic.finances.gouv.fr")> _
    Public label As LabelType

    ''' <summary>
    ''' Collects every child element not matched by label, so the rest of the flux content
    ''' round-trips untouched as raw XmlElement objects.
    ''' </summary>
    <System.Xml.Serialization.XmlAnyElementAttribute()> _
    Public Any() As System.Xml.XmlElement
End Class

''' <summary>
''' The XmlRoot lets a label be serialized on its own as "label". Element names are the underscore
''' field names, written in declaration order, which a schema that fixes element order depends on.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://label.flux.teleactes.copernic.finances.gouv.fr"), _
 System.Xml.Serialization.XmlRootAttribute("label", Namespace:="http://label.flux.teleactes.copernic.finances.gouv.fr", _
 IsNullable:=False)> _
Public Class LabelType

    Public reference_externe_usager As String

    Public reference_externe_dossier As String

    Public cd_type_dossier As cd_Type_DossierType

    Public cd_systeme_emetteur As cd_Systeme_Emetteur

    Public cd_type_usager As cd_Type_UsagerType

    Public cd_sages As String

    Public reference_dossier_systeme As String

    Public cd_type_action As cd_Type_ActionType

    ''' <summary>
    ''' Uses the XmlSerializer "Specified" pattern. When False, cd_type_action is left out on write.
    ''' On read it becomes True only if the element was present. XmlIgnore keeps the flag itself out
    ''' of the XML.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public cd_type_actionSpecified As Boolean

    ''' <summary>
    ''' Kept as a string so the value is not limited by an integer type's range, while the schema
    ''' type remains nonNegativeInteger.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public numero_action As String

    Public cd_type_flux As cd_Type_FluxType

    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public reference_dossier As String

    ''' <summary>
    ''' A value type with no Specified flag is always written. An unset field is written as
    ''' DateTime.MinValue.
    ''' </summary>
    Public horodatage As System.DateTime
End Class

#End Region

#Region "Teleactes Parapheur Copernic version ifdoc 2007"

''' <summary>
''' Uses hyphenated element names mapped onto plain field names. The element order differs from
''' LabelType: code-systeme-emetteur comes first. It adds intitule-dossier and reference-action.
''' Here code-type-flux and code-systeme-emetteur are plain strings rather than enums.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute( _
 Namespace:="http://label.flux.teleactes.copernic.finances.gouv.fr/v2007"), _
 System.Xml.Serialization.XmlRootAttribute("label", _
 Namespace:="http://label.flux.teleactes.copernic.finances.gouv.fr/v2007", _
 IsNullable:=False)> _
Public Class Label_Type

    <System.Xml.Serialization.XmlElementAttribute("code-systeme-emetteur")> _
    Public codesystemeemetteur As String

    <System.Xml.Serialization.XmlElementAttribute("code-type-usager")> _
    Public codetypeusager As Code_Type_Usager_Type

    <System.Xml.Serialization.XmlElementAttribute("reference-externe-usager")> _
    Public referenceexterneusager As String

    <System.Xml.Serialization.XmlElementAttribute("code-sages")> _
    Public codesages As String

    <System.Xml.Serialization.XmlElementAttribute("reference-externe-dossier")> _
    Public referenceexternedossier As String

    <System.Xml.Serialization.XmlElementAttribute("code-type-dossier")> _
    Public codetypedossier As Code_Type_Dossier_Type

    <System.Xml.Serialization.XmlElementAttribute("reference-dossier-systeme")> _
    Public referencedossiersysteme As String

    <System.Xml.Serialization.XmlElementAttribute("intitule-dossier")> _
    Public intituledossier As String

    <System.Xml.Serialization.XmlElementAttribute("code-type-flux")> _
    Public codetypeflux As String

    <System.Xml.Serialization.XmlElementAttribute("reference-dossier", DataType:="nonNegativeInteger")> _
    Public referencedossier As String

    <System.Xml.Serialization.XmlElementAttribute("code-type-action")> _
    Public codetypeaction As Code_Type_Action_Type

    ''' <summary>
    ''' Same Specified pattern: code-type-action is written only when this is True.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public codetypeactionSpecified As Boolean

    ''' <summary>
    ''' A string declared as nonNegativeInteger, as with reference-dossier above.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("numero-action", DataType:="nonNegativeInteger")> _
    Public numeroaction As String

    <System.Xml.Serialization.XmlElementAttribute("reference-action")> _
    Public referenceaction As String

    ''' <summary>
    ''' Date is the VB alias of DateTime, so this is always written, just as in LabelType.
    ''' </summary>
    Public horodatage As Date
End Class

''' <summary>
''' Same shape as flux, but both the root and the label child use the v2007 namespaces.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute( _
 Namespace:="http://flux.teleactes.copernic.finances.gouv.fr/v2007"), _
 System.Xml.Serialization.XmlRootAttribute("flux", _
 Namespace:="http://flux.teleactes.copernic.finances.gouv.fr/v2007", _
 IsNullable:=False)> _
Public Class flux2007

    ''' <summary>
    ''' Only a label in the v2007 label namespace fills this field. A label from another generation
    ''' ends up in Any.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute( _
     Namespace:="http://label.flux.teleactes.copernic.finances.gouv.fr/v2007")> _
    Public label As Label_Type

    <System.Xml.Serialization.XmlAnyElementAttribute()> _
    Public Any() As System.Xml.XmlElement
End Class

#End Region

#Region "Teleactes Parapheur Copernic version ifdoc 2008 Lamida"

''' <summary>
''' The elements and their order match Label_Type exactly. Only the namespace and the three enum
''' types differ. A separate class is needed because XmlType fixes a single namespace per type.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute( _
 Namespace:="http://label.flux.teleactes.copernic.finances.gouv.fr/v2008l"), _
 System.Xml.Serialization.XmlRootAttribute("label", _
 Namespace:="http://label.flux.teleactes.copernic.finances.gouv.fr/v2008l", _
 IsNullable:=False)> _
Public Class Label_2008Type

    <System.Xml.Serialization.XmlElementAttribute("code-systeme-emetteur")> _
    Public codesystemeemetteur As String

    <System.Xml.Serialization.XmlElementAttribute("code-type-usager")> _
    Public codetypeusager As Code_Type_Usager_2008Type

    <System.Xml.Serialization.XmlElementAttribute("reference-externe-usager")> _
    Public referenceexterneusager As String

    <System.Xml.Serialization.XmlElementAttribute("code-sages")> _
    Public codesages As String

    <System.Xml.Serialization.XmlElementAttribute("reference-externe-dossier")> _
    Public referenceexternedossier As String

    <System.Xml.Serialization.XmlElementAttribute("code-type-dossier")> _
    Public codetypedossier As Code_Type_Dossier_2008Type

    <System.Xml.Serialization.XmlElementAttribute("reference-dossier-systeme")> _
    Public referencedossiersysteme As String

    <System.Xml.Serialization.XmlElementAttribute("intitule-dossier")> _
    Public intituledossier As String

    <System.Xml.Serialization.XmlElementAttribute("code-type-flux")> _
    Public codetypeflux As String

    <System.Xml.Serialization.XmlElementAttribute("reference-dossier", DataType:="nonNegativeInteger")> _
    Public referencedossier As String

    <System.Xml.Serialization.XmlElementAttribute("code-type-action")> _
    Public codetypeaction As Code_Type_Action_2008Type

    ''' <summary>
    ''' Controls whether codetypeaction is written, as in the other label classes.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public codetypeactionSpecified As Boolean

    <System.Xml.Serialization.XmlElementAttribute("numero-action", DataType:="nonNegativeInteger")> _
    Public numeroaction As String

    <System.Xml.Serialization.XmlElementAttribute("reference-action")> _
    Public referenceaction As String

    Public horodatage As Date
End Class

''' <summary>
''' Pairs the v2008l flux namespace with Label_2008Type.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute( _
 Namespace:="http://flux.teleactes.copernic.finances.gouv.fr/v2008l"), _
 System.Xml.Serialization.XmlRootAttribute("flux", _
 Namespace:="http://flux.teleactes.copernic.finances.gouv.fr/v2008l", _
 IsNullable:=False)> _
Public Class flux2008

    ''' <summary>
    ''' Binds only labels in the v2008l label namespace.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute( _
     Namespace:="http://label.flux.teleactes.copernic.finances.gouv.fr/v2008l")> _
    Public label As Label_2008Type

    ''' <summary>
    ''' Holds all non-label children of a v2008l flux.
    ''' </summary>
    <System.Xml.Serialization.XmlAnyElementAttribute()> _
    Public Any() As System.Xml.XmlElement
End Class

#End Region

#Region "Teleactes Parapheur Copernic version ifdoc 2009"

''' <summary>
''' Element layout is identical to the 2007 and 2008 labels, but in the v2009 namespace with its own
''' enum types.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute( _
 Namespace:="http://label.flux.teleactes.copernic.finances.gouv.fr/v2009"), _
 System.Xml.Serialization.XmlRootAttribute("label", _
 Namespace:="http://label.flux.teleactes.copernic.finances.gouv.fr/v2009", _
 IsNullable:=False)> _
Public Class Label_2009Type

    <System.Xml.Serialization.XmlElementAttribute("code-systeme-emetteur")> _
    Public codesystemeemetteur As String

    <System.Xml.Serialization.XmlElementAttribute("code-type-usager")> _
    Public codetypeusager As Code_Type_Usager_2009Type

    <System.Xml.Serialization.XmlElementAttribute("reference-externe-usager")> _
    Public referenceexterneusager As String

    <System.Xml.Serialization.XmlElementAttribute("code-sages")> _
    Public codesages As String

    <System.Xml.Serialization.XmlElementAttribute("reference-externe-dossier")> _
    Public referenceexternedossier As String

    <System.Xml.Serialization.XmlElementAttribute("code-type-dossier")> _
    Public codetypedossier As Code_Type_Dossier_2009Type

    <System.Xml.Serialization.XmlElementAttribute("reference-dossier-systeme")> _
    Public referencedossiersysteme As String

    <System.Xml.Serialization.XmlElementAttribute("intitule-dossier")> _
    Public intituledossier As String

    <System.Xml.Serialization.XmlElementAttribute("code-type-flux")> _
    Public codetypeflux As String

    <System.Xml.Serialization.XmlElementAttribute("reference-dossier", DataType:="nonNegativeInteger")> _
    Public referencedossier As String

    <System.Xml.Serialization.XmlElementAttribute("code-type-action")> _
    Public codetypeaction As Code_Type_Action_2009Type

    ''' <summary>
    ''' When False, codetypeaction is omitted on write.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public codetypeactionSpecified As Boolean

    <System.Xml.Serialization.XmlElementAttribute("numero-action", DataType:="nonNegativeInteger")> _
    Public numeroaction As String

    <System.Xml.Serialization.XmlElementAttribute("reference-action")> _
    Public referenceaction As String

    Public horodatage As Date
End Class

''' <summary>
''' The v2009 flux root: same structure as the earlier flux classes.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute( _
 Namespace:="http://flux.teleactes.copernic.finances.gouv.fr/v2009"), _
 System.Xml.Serialization.XmlRootAttribute("flux", _
 Namespace:="http://flux.teleactes.copernic.finances.gouv.fr/v2009", _
 IsNullable:=False)> _
Public Class flux2009

    ''' <summary>
    ''' A label from the 2007 or 2008 namespaces will not bind here.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute( _
     Namespace:="http://label.flux.teleactes.copernic.finances.gouv.fr/v2009")> _
    Public label As Label_2009Type

    ''' <summary>
    ''' Preserves the rest of a v2009 flux as raw elements.
    ''' </summary>
    <System.Xml.Serialization.XmlAnyElementAttribute()> _
    Public Any() As System.Xml.XmlElement
End Class

#End Region
