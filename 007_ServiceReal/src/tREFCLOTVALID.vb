Option Strict Off
Option Explicit On

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tREFCLOTVALID
    
    '''<remarks/>
    Public IDVAL As String
    
    '''<remarks/>
    Public NOMVAL As String
    
    '''<remarks/>
    Public PREVAL As String
End Class
