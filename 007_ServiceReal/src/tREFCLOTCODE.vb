Option Strict Off
Option Explicit On

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tREFCLOTCODE
    
    '''<remarks/>
    Public REFCLT As String
    
    '''<remarks/>
    Public REFEDI As String
    
    '''<remarks/>
    Public DTEDI As Date
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public DTEDISpecified As Boolean
    
    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("CLEEXT", IsNullable:=false)>  _
    Public REFEXT() As tREFCLOTCODECLEEXT
End Class
