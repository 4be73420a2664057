Option Strict Off
Option Explicit On

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr"),  _
 System.Xml.Serialization.XmlRootAttribute("MSG", [Namespace]:="elements.schema.notaire.edi.icdc.fr", IsNullable:=false)>  _
Public Class tMSG
    
    '''<remarks/>
    Public CODMSG As String
    
    '''<remarks/>
    Public LIBMSG As String
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("CLEMSG")>  _
    Public CLEMSG() As tMSGCLEMSG
End Class
