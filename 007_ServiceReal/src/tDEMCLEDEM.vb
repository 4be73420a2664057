Option Strict Off
Option Explicit On

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tDEMCLEDEM
    
    '''<remarks/>
    Public NOMCLEDEM As String
    
    '''<remarks/>
    Public VCLEDEM As String
End Class
