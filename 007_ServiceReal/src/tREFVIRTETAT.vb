Option Strict Off
Option Explicit On

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Enum tREFVIRTETAT
    
    '''<remarks/>
    ATTENTE
    
    '''<remarks/>
    VALIDE
    
    '''<remarks/>
    REJETE
End Enum
