Option Strict Off
Option Explicit On

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr"),  _
 System.Xml.Serialization.XmlRootAttribute("CLOTURE", [Namespace]:="elements.schema.notaire.edi.icdc.fr", IsNullable:=false)>  _
Public Class tCLOTURE
    
    '''<remarks/>
    Public DTCREAT As Date
    
    '''<remarks/>
    Public DTEFFET As Date
    
    '''<remarks/>
    Public REFCLOT As tREFCLOT
End Class
