Option Strict Off
Option Explicit On

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr"),  _
 System.Xml.Serialization.XmlRootAttribute("DEM", [Namespace]:="elements.schema.notaire.edi.icdc.fr", IsNullable:=false)>  _
Public Class tDEM
    
    '''<remarks/>
    Public NUMCPT As String
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("CLEDEM")>  _
    Public CLEDEM() As tDEMCLEDEM
End Class
