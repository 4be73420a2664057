Option Strict Off
Option Explicit On

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tEXTRAITLIGNE
    
    '''<remarks/>
    Public DTOPE As Date
    
    '''<remarks/>
    Public REFCLT As String
    
    '''<remarks/>
    Public REFEDI As String
    
    '''<remarks/>
    Public LIBOPE As String
    
    '''<remarks/>
    Public SENS As String
    
    '''<remarks/>
    Public MNT As Decimal
End Class
