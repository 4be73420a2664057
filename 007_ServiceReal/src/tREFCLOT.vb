Option Strict Off
Option Explicit On

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tREFCLOT
    
    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("VALID", IsNullable:=false)>  _
    Public VALIDS() As tREFCLOTVALID
    
    '''<remarks/>
    Public IDCLT As String
    
    '''<remarks/>
    Public NOMCLT As String
    
    '''<remarks/>
    Public NUMCPT As String
    
    '''<remarks/>
    Public ETAT As tETAT
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ETATSpecified As Boolean
    
    '''<remarks/>
    Public CODE As tREFCLOTCODE
End Class
