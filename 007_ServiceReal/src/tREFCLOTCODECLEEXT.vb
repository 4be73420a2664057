Option Strict Off
Option Explicit On

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tREFCLOTCODECLEEXT
    
    '''<remarks/>
    Public NOMCLEEXT As String
    
    '''<remarks/>
    Public VCLEEXT As String
End Class
