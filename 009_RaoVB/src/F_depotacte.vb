' Maps one F_depotacte record to XML for XmlSerializer. Its seven text fields become elements
' named after the fields, and each following array becomes its own wrapped list of sub-records.
' Tab_F_depotacte repeats the record, and F_teleenvoi carries that list under an element of the
' same name.
Imports System.Xml.Serialization

''' <summary>
''' Namespace "" keeps the element in no namespace when this class is the root. When nested under
''' Tab_F_depotacte, the element name comes from that class's XmlElement instead.
''' </summary>
<XmlRoot(Namespace:="", IsNullable:=False)> _
Public Class F_depotacte

    Public f_depotacte_dossier As String
    Public f_depotacte_acte As String
    Public f_depotacte_copie As String
    Public f_depotacte_depot As String
    Public f_depotacte_inscri As String
    Public f_depotacte_radia As String
    Public f_depotacte_reference As String
    ''' <summary>
    ''' Each list is written as a wrapper element holding one item element per entry. For example,
    ''' two entries give &lt;F_depotacte_pvi&gt; with two &lt;F_depotacte_pvi2007Type&gt; children.
    ''' A Nothing array writes no wrapper, and reading leaves the field Nothing when the wrapper is
    ''' absent.
    ''' </summary>
    <XmlArray("F_depotacte_pvi"), XmlArrayItem("F_depotacte_pvi2007Type")> Public F_depotacte_pvi() As F_depotacte_pvi2007Type
    <XmlArray("F_depotacte_inscription"), XmlArrayItem("F_depotacte_inscription2007Type")> Public F_depotacte_inscription() As F_depotacte_inscription2007Type
    <XmlArray("F_depotacte_radiation"), XmlArrayItem("F_depotacte_radiation2007Type")> Public F_depotacte_radiation() As F_depotacte_radiation2007Type
    <XmlArray("F_depotacte_radiasimple"), XmlArrayItem("F_depotacte_radiasimpleType")> Public F_depotacte_radiasimple() As F_depotacte_radiasimpleType
    <XmlArray("F_depotacte_attestation"), XmlArrayItem("F_depotacte_attestationType")> Public F_depotacte_attestation() As F_depotacte_attestationType
    <XmlArray("F_depotacte_avenant"), XmlArrayItem("F_depotacte_avenantType")> Public F_depotacte_avenant() As F_depotacte_avenantType
    <XmlArray("F_depotacte_convention"), XmlArrayItem("F_depotacte_conventionType")> Public F_depotacte_convention() As F_depotacte_conventionType
    <XmlArray("F_depotacte_regularisation"), XmlArrayItem("F_depotacte_regularisationType")> Public F_depotacte_regularisation() As F_depotacte_regularisationType
    <XmlArray("F_depotacte_renouvellement"), XmlArrayItem("F_depotacte_renouvellementType")> Public F_depotacte_renouvellement() As F_depotacte_renouvellementType
    <XmlArray("F_depotacte_servitude"), XmlArrayItem("F_depotacte_servitudeType")> Public F_depotacte_servitude() As F_depotacte_servitudeType

End Class
