Option Strict Off
Option Explicit On

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Enum tTYPE
    
    '''<remarks/>
    COMPTE
    
    '''<remarks/>
    AFFAIRE
End Enum
