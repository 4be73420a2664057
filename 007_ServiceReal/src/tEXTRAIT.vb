Option Strict Off
Option Explicit On

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr"),  _
 System.Xml.Serialization.XmlRootAttribute("EXTRAIT", [Namespace]:="elements.schema.notaire.edi.icdc.fr", IsNullable:=false)>  _
Public Class tEXTRAIT
    
    '''<remarks/>
    Public NUMCPT As String
    
    '''<remarks/>
    Public DEVISE As String
    
    '''<remarks/>
    Public SOLDE As Decimal
    
    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("LIGNE", IsNullable:=false)>  _
    Public LIGNES() As tEXTRAITLIGNE
End Class
