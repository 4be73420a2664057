Option Strict Off
Option Explicit On

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tMSGCLEMSG
    
    '''<remarks/>
    Public NOMCLEMSG As String
    
    '''<remarks/>
    Public VCLEMSG As String
End Class
