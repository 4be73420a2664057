' Eight SOAP client proxy classes, each bound to one remote operation, plus the XML-serializable
' types that those operations send and receive. Each proxy's constructor reads its endpoint URL
' and its HTTP proxy address from ModUtile.GetConfig, using keys built from the class name.
' Callers then fill the public ENTETE header field and call either the synchronous o-prefixed
' method or its Begin/End pair. The base Invoke writes the argument as the bare body element and
' ENTETE as a header, posts the request, and maps the reply element back into the declared result
' type. Boolean fields ending in Specified decide whether their matching optional value is written
' at all.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


'''<remarks/>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="bAvisReceptionBind", [Namespace]:="webservices.notaire.edi.icdc.fr"),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFVIRTVALID())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFVIRTCODECLEEXT())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFCLOTVALID())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFCLOTCODECLEEXT())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tMSGCLEMSG())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tDEMCLEDEM())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tLIB())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tEXTRAITLIGNE())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tVIREMENTDEST()))>  _
Public Class bAvisReceptionBind
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    '''<remarks/>
    Public ENTETE As tENTETE
    
    '''<remarks/>
    Public Sub New()
        ' VB requires the base constructor call to come first; the Proxy, Timeout and Url settings
        ' below then replace the defaults it leaves.
        MyBase.New
        ' The proxy address is read under the key bAvisReceptionBindProxy. The second argument,
        ' True, makes requests to local addresses bypass the proxy. A malformed address makes
        ' construction fail before any call is sent.
        Dim myProxy As System.Net.WebProxy = New System.Net.WebProxy(ModUtile.GetConfig(CType("bAvisReceptionBindProxy", String)), True)
        ' Each instance gets its own WebProxy, so this setting affects only requests sent through
        ' this client object.
        Me.Proxy = myProxy
        ' Timeout is in milliseconds, so 200000 gives a synchronous call 200 seconds before it
        ' fails with a timeout.
        Me.Timeout = 200000
        ' The endpoint key is exactly the class name. Invoke posts to whatever Url holds at call
        ' time, so a caller can still reassign it after construction.
        Me.Url = ModUtile.GetConfig(CType("bAvisReceptionBind", String))
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapHeaderAttribute("ENTETE"),  _
     System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:#AvisReception", OneWay:=true, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
    Public Sub oAvisReception(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="elements.schema.notaire.edi.icdc.fr")> ByVal MSG As tMSG)
        ' The attribute marks this operation OneWay, so Invoke does not read a reply body and
        ' nothing is returned. The string must equal this method's own name, because the base
        ' class finds the SOAP metadata by that name. ENTETE is declared without a direction here,
        ' so it is sent as an input header and is not refreshed from the reply.
        Me.Invoke("oAvisReception", New Object() {MSG})
    End Sub
    
    '''<remarks/>
    Public Function BeginoAvisReception(ByVal MSG As tMSG, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Non-blocking form of the same one-way send. The callback runs when the request
        ' completes, and asyncState travels inside the returned IAsyncResult for the callback to
        ' read.
        Return Me.BeginInvoke("oAvisReception", New Object() {MSG}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Sub EndoAvisReception(ByVal asyncResult As System.IAsyncResult)
        ' Must receive the IAsyncResult returned by BeginoAvisReception. It waits for completion
        ' and rethrows any failure of the send; as a one-way call it produces no value.
        Me.EndInvoke(asyncResult)
    End Sub
End Class

'''<remarks/>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="bExtraitCompteBind", [Namespace]:="webservices.notaire.edi.icdc.fr"),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFVIRTVALID())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFVIRTCODECLEEXT())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFCLOTVALID())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFCLOTCODECLEEXT())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tMSGCLEMSG())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tDEMCLEDEM())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tLIB())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tEXTRAITLIGNE())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tVIREMENTDEST()))>  _
Public Class bExtraitCompteBind
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    '''<remarks/>
    Public ENTETE As tENTETE
    
    '''<remarks/>
    Public Sub New()
        ' Base constructor first, so the transport defaults exist before they are overridden
        ' below.
        MyBase.New
        ' The proxy address comes from the key bExtraitCompteBindProxy; True lets local addresses
        ' skip the proxy.
        Dim myProxy As System.Net.WebProxy = New System.Net.WebProxy(ModUtile.GetConfig(CType("bExtraitCompteBindProxy", String)), True)
        ' The proxy is replaced per instance; other client objects of this class build their own.
        Me.Proxy = myProxy
        ' The limit is 200000 milliseconds, so a synchronous extract request may wait up to 200
        ' seconds.
        Me.Timeout = 200000
        ' The endpoint key is bExtraitCompteBind. Configuration must supply a usable value under
        ' it for the request to reach the service.
        Me.Url = ModUtile.GetConfig(CType("bExtraitCompteBind", String))
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapHeaderAttribute("ENTETE", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
     System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:#ExtraitCompte", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
    Public Function oExtraitCompte(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="elements.schema.notaire.edi.icdc.fr")> ByVal DEM As tDEM) As <System.Xml.Serialization.XmlElementAttribute("EXTRAIT", [Namespace]:="elements.schema.notaire.edi.icdc.fr")> tEXTRAIT
        ' DEM is sent as the bare body and ENTETE as a header. Because the header direction is
        ' InOut, the reply's header is read back into the ENTETE field. Read it after the call,
        ' and set it again before the next call if the returned values must not be resent.
        Dim results() As Object = Me.Invoke("oExtraitCompte", New Object() {DEM})
        ' Invoke returns one slot per output, and slot 0 holds the EXTRAIT element. The CType is a
        ' runtime conversion: a reply of another type throws InvalidCastException, and an absent
        ' value gives Nothing.
        Return CType(results(0),tEXTRAIT)
    End Function
    
    '''<remarks/>
    Public Function BeginoExtraitCompte(ByVal DEM As tDEM, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Uses the same operation name string as the synchronous call. Pair it with
        ' EndoExtraitCompte to obtain the tEXTRAIT.
        Return Me.BeginInvoke("oExtraitCompte", New Object() {DEM}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndoExtraitCompte(ByVal asyncResult As System.IAsyncResult) As tEXTRAIT
        ' Blocks until the call started by BeginoExtraitCompte finishes, and rethrows any SOAP
        ' fault or transport error that happened meanwhile.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Unwraps the result the same way as the synchronous call: slot 0 cast to tEXTRAIT.
        Return CType(results(0),tEXTRAIT)
    End Function
End Class

'''<remarks/>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="bClotureAffaireBind", [Namespace]:="webservices.notaire.edi.icdc.fr"),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFVIRTVALID())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFVIRTCODECLEEXT())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFCLOTVALID())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFCLOTCODECLEEXT())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tMSGCLEMSG())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tDEMCLEDEM())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tLIB())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tEXTRAITLIGNE())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tVIREMENTDEST()))>  _
Public Class bClotureAffaireBind
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    '''<remarks/>
    Public ENTETE As tENTETE
    
    '''<remarks/>
    Public Sub New()
        ' Runs the base constructor before the transport settings that follow.
        MyBase.New
        ' The proxy address comes from the key bClotureAffaireBindProxy, and local addresses
        ' bypass it.
        Dim myProxy As System.Net.WebProxy = New System.Net.WebProxy(ModUtile.GetConfig(CType("bClotureAffaireBindProxy", String)), True)
        ' The WebProxy belongs to this instance only.
        Me.Proxy = myProxy
        ' Allows 200000 ms, which is 200 seconds, for the synchronous reply.
        Me.Timeout = 200000
        ' The endpoint key is bClotureAffaireBind, the class's own name.
        Me.Url = ModUtile.GetConfig(CType("bClotureAffaireBind", String))
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapHeaderAttribute("ENTETE", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
     System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:#ClotureAffaire", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
    Public Function oClotureAffaire(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="elements.schema.notaire.edi.icdc.fr")> ByVal CLOTURE As tCLOTURE) As <System.Xml.Serialization.XmlElementAttribute("AVOPERE", [Namespace]:="elements.schema.notaire.edi.icdc.fr")> tAVOPERE
        ' Sends a tCLOTURE as the bare body. With the InOut header, the ENTETE field may hold the
        ' service's header values once the call returns.
        Dim results() As Object = Me.Invoke("oClotureAffaire", New Object() {CLOTURE})
        ' The AVOPERE reply is deserialized as tAVOPERE. Its VIREMENT, CLOTURE, OUVERTURE and MSG
        ' members are filled only as far as the reply contains them, so callers should test them
        ' for Nothing.
        Return CType(results(0),tAVOPERE)
    End Function
    
    '''<remarks/>
    Public Function BeginoClotureAffaire(ByVal CLOTURE As tCLOTURE, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Asynchronous start of the same operation; the callback fires on completion with
        ' asyncState available through the IAsyncResult.
        Return Me.BeginInvoke("oClotureAffaire", New Object() {CLOTURE}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndoClotureAffaire(ByVal asyncResult As System.IAsyncResult) As tAVOPERE
        ' Needs the IAsyncResult from BeginoClotureAffaire. It waits, then either returns the
        ' outputs or rethrows the failure.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Slot 0 cast to tAVOPERE, as in the synchronous path.
        Return CType(results(0),tAVOPERE)
    End Function
End Class

'''<remarks/>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="bHabilitationBind", [Namespace]:="webservices.notaire.edi.icdc.fr"),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFVIRTVALID())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFVIRTCODECLEEXT())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFCLOTVALID())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFCLOTCODECLEEXT())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tMSGCLEMSG())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tDEMCLEDEM())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tLIB())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tEXTRAITLIGNE())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tVIREMENTDEST()))>  _
Public Class bHabilitationBind
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    '''<remarks/>
    Public ENTETE As tENTETE
    
    '''<remarks/>
    Public Sub New()
        ' Base constructor first, as in every proxy here.
        MyBase.New
        ' The proxy address comes from the key bHabilitationBindProxy, with local addresses
        ' bypassing it.
        Dim myProxy As System.Net.WebProxy = New System.Net.WebProxy(ModUtile.GetConfig(CType("bHabilitationBindProxy", String)), True)
        ' Instance-level proxy assignment.
        Me.Proxy = myProxy
        ' This client waits only 30000 ms, which is 30 seconds. Every other client here allows
        ' 200000 ms, so a slow reply fails sooner on this operation.
        Me.Timeout = 30000
        ' The endpoint key is bHabilitationBind.
        Me.Url = ModUtile.GetConfig(CType("bHabilitationBind", String))
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapHeaderAttribute("ENTETE", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
     System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:#Habilitation", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
    Public Function oHabilitation(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="elements.schema.notaire.edi.icdc.fr")> ByVal DEM As tDEM) As <System.Xml.Serialization.XmlElementAttribute("MSG", [Namespace]:="elements.schema.notaire.edi.icdc.fr")> tMSG
        ' Takes the same tDEM request type as oExtraitCompte, oAvisOpere and oEtatClotAffaire, but
        ' the reply element is MSG. The InOut header lets the service update ENTETE.
        Dim results() As Object = Me.Invoke("oHabilitation", New Object() {DEM})
        ' Slot 0 is cast to tMSG; a missing reply element gives Nothing.
        Return CType(results(0),tMSG)
    End Function
    
    '''<remarks/>
    Public Function BeginoHabilitation(ByVal DEM As tDEM, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Non-blocking start. The 30-second Timeout above governs the synchronous form.
        Return Me.BeginInvoke("oHabilitation", New Object() {DEM}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndoHabilitation(ByVal asyncResult As System.IAsyncResult) As tMSG
        ' Completes the call begun by BeginoHabilitation; errors surface here rather than at
        ' Begin.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Returns the MSG reply as tMSG.
        Return CType(results(0),tMSG)
    End Function
End Class

'''<remarks/>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="bValidationVirementMultiBind", [Namespace]:="webservices.notaire.edi.icdc.fr"),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFVIRTVALID())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFVIRTCODECLEEXT())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFCLOTVALID())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFCLOTCODECLEEXT())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tMSGCLEMSG())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tDEMCLEDEM())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tLIB())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tEXTRAITLIGNE())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tVIREMENTDEST()))>  _
Public Class bValidationVirementMultiBind
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    '''<remarks/>
    Public ENTETE As tENTETE
    
    '''<remarks/>
    Public Sub New()
        ' Base constructor must run before the settings below.
        MyBase.New
        ' The proxy address comes from the key bValidationVirementMultiBindProxy, with local
        ' addresses bypassing it.
        Dim myProxy As System.Net.WebProxy = New System.Net.WebProxy(ModUtile.GetConfig(CType("bValidationVirementMultiBindProxy", String)), True)
        ' The proxy applies to this client object alone.
        Me.Proxy = myProxy
        ' Allows up to 200 seconds (200000 ms) for a synchronous reply.
        Me.Timeout = 200000
        ' The endpoint key is bValidationVirementMultiBind, which is distinct from the
        ' bValidationVirementBind key. The two validation clients can therefore point at different
        ' endpoints even though they share request and reply types.
        Me.Url = ModUtile.GetConfig(CType("bValidationVirementMultiBind", String))
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapHeaderAttribute("ENTETE", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
     System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:#ValidationVirementMulti", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
    Public Function oValidationVirementMulti(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="elements.schema.notaire.edi.icdc.fr")> ByVal VIREMENT As tVIREMENT) As <System.Xml.Serialization.XmlElementAttribute("AVOPERE", [Namespace]:="elements.schema.notaire.edi.icdc.fr")> tAVOPERE
        ' Sends a tVIREMENT. Its LIDEST array is written as DEST items and LIBS as LIB items,
        ' while ORIGINE and REFVIRT become nested elements. ENTETE travels in both directions.
        Dim results() As Object = Me.Invoke("oValidationVirementMulti", New Object() {VIREMENT})
        ' The AVOPERE reply is returned as tAVOPERE; its MSG array can hold several messages, each
        ' written as its own MSG element.
        Return CType(results(0),tAVOPERE)
    End Function
    
    '''<remarks/>
    Public Function BeginoValidationVirementMulti(ByVal VIREMENT As tVIREMENT, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Asynchronous counterpart; the operation name string must stay identical to the
        ' synchronous method's name.
        Return Me.BeginInvoke("oValidationVirementMulti", New Object() {VIREMENT}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndoValidationVirementMulti(ByVal asyncResult As System.IAsyncResult) As tAVOPERE
        ' Waits for the call started by BeginoValidationVirementMulti and rethrows its failure, if
        ' any.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Returns slot 0 as tAVOPERE.
        Return CType(results(0),tAVOPERE)
    End Function
End Class

'''<remarks/>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="bAvisOpereBind", [Namespace]:="webservices.notaire.edi.icdc.fr"),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFVIRTVALID())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFVIRTCODECLEEXT())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFCLOTVALID())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFCLOTCODECLEEXT())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tMSGCLEMSG())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tDEMCLEDEM())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tLIB())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tEXTRAITLIGNE())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tVIREMENTDEST()))>  _
Public Class bAvisOpereBind
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    '''<remarks/>
    Public ENTETE As tENTETE
    
    '''<remarks/>
    Public Sub New()
        ' Base constructor first.
        MyBase.New
        ' The proxy address comes from the key bAvisOpereBindProxy; True skips the proxy for local
        ' addresses.
        Dim myProxy As System.Net.WebProxy = New System.Net.WebProxy(ModUtile.GetConfig(CType("bAvisOpereBindProxy", String)), True)
        ' Proxy set on this instance only.
        Me.Proxy = myProxy
        ' 200000 milliseconds equals 200 seconds for the synchronous wait.
        Me.Timeout = 200000
        ' The endpoint key is bAvisOpereBind.
        Me.Url = ModUtile.GetConfig(CType("bAvisOpereBind", String))
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapHeaderAttribute("ENTETE", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
     System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:#AvisOpere", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
    Public Function oAvisOpere(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="elements.schema.notaire.edi.icdc.fr")> ByVal DEM As tDEM) As <System.Xml.Serialization.XmlElementAttribute("AVOPERE", [Namespace]:="elements.schema.notaire.edi.icdc.fr")> tAVOPERE
        ' Sends a tDEM and expects an AVOPERE element back. ENTETE may be rewritten from the reply
        ' header because the direction is InOut.
        Dim results() As Object = Me.Invoke("oAvisOpere", New Object() {DEM})
        ' Slot 0 cast to tAVOPERE; a reply carrying another type throws InvalidCastException.
        Return CType(results(0),tAVOPERE)
    End Function
    
    '''<remarks/>
    Public Function BeginoAvisOpere(ByVal DEM As tDEM, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Starts the same request without blocking the caller.
        Return Me.BeginInvoke("oAvisOpere", New Object() {DEM}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndoAvisOpere(ByVal asyncResult As System.IAsyncResult) As tAVOPERE
        ' Requires the matching IAsyncResult; it blocks until the reply arrives or the call fails.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Same unwrapping as oAvisOpere.
        Return CType(results(0),tAVOPERE)
    End Function
End Class

'''<remarks/>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="bEtatClotAffaireBind", [Namespace]:="webservices.notaire.edi.icdc.fr"),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFVIRTVALID())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFVIRTCODECLEEXT())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFCLOTVALID())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFCLOTCODECLEEXT())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tMSGCLEMSG())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tDEMCLEDEM())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tLIB())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tEXTRAITLIGNE())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tVIREMENTDEST()))>  _
Public Class bEtatClotAffaireBind
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    '''<remarks/>
    Public ENTETE As tENTETE
    
    '''<remarks/>
    Public Sub New()
        ' Base constructor before the overrides.
        MyBase.New
        ' The proxy address comes from the key bEtatClotAffaireBindProxy, with local addresses
        ' bypassing it.
        Dim myProxy As System.Net.WebProxy = New System.Net.WebProxy(ModUtile.GetConfig(CType("bEtatClotAffaireBindProxy", String)), True)
        ' Per-instance proxy.
        Me.Proxy = myProxy
        ' Synchronous calls may wait 200 seconds (200000 ms).
        Me.Timeout = 200000
        ' The endpoint key is bEtatClotAffaireBind.
        Me.Url = ModUtile.GetConfig(CType("bEtatClotAffaireBind", String))
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapHeaderAttribute("ENTETE", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
     System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:#EtatClotAffaire", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
    Public Function oEtatClotAffaire(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="elements.schema.notaire.edi.icdc.fr")> ByVal DEM As tDEM) As <System.Xml.Serialization.XmlElementAttribute("AVOPERE", [Namespace]:="elements.schema.notaire.edi.icdc.fr")> tAVOPERE
        ' Sends a tDEM. The reply is another AVOPERE element, the same result type as
        ' oClotureAffaire, so callers read the answer from the tAVOPERE members.
        Dim results() As Object = Me.Invoke("oEtatClotAffaire", New Object() {DEM})
        ' Returns slot 0 as tAVOPERE.
        Return CType(results(0),tAVOPERE)
    End Function
    
    '''<remarks/>
    Public Function BeginoEtatClotAffaire(ByVal DEM As tDEM, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Non-blocking start; the callback receives the IAsyncResult that carries asyncState.
        Return Me.BeginInvoke("oEtatClotAffaire", New Object() {DEM}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndoEtatClotAffaire(ByVal asyncResult As System.IAsyncResult) As tAVOPERE
        ' Completes the call begun by BeginoEtatClotAffaire and rethrows any error it hit.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Returns slot 0 as tAVOPERE.
        Return CType(results(0),tAVOPERE)
    End Function
End Class

'''<remarks/>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="bValidationVirementBind", [Namespace]:="webservices.notaire.edi.icdc.fr"),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFVIRTVALID())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFVIRTCODECLEEXT())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFCLOTVALID())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tREFCLOTCODECLEEXT())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tMSGCLEMSG())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tDEMCLEDEM())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tLIB())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tEXTRAITLIGNE())),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(tVIREMENTDEST()))>  _
Public Class bValidationVirementBind
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    '''<remarks/>
    Public ENTETE As tENTETE
    
    '''<remarks/>
    Public Sub New()
        ' Base constructor first.
        MyBase.New
        ' The proxy address comes from the key bValidationVirementBindProxy; local addresses go
        ' direct.
        Dim myProxy As System.Net.WebProxy = New System.Net.WebProxy(ModUtile.GetConfig(CType("bValidationVirementBindProxy", String)), True)
        ' This proxy belongs to this client object only.
        Me.Proxy = myProxy
        ' Allows 200000 ms, which is 200 seconds, for the synchronous reply.
        Me.Timeout = 200000
        ' The endpoint key is bValidationVirementBind.
        Me.Url = ModUtile.GetConfig(CType("bValidationVirementBind", String))
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapHeaderAttribute("ENTETE", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
     System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:#ValidationVirement", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
    Public Function oValidationVirement(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="elements.schema.notaire.edi.icdc.fr")> ByVal VIREMENT As tVIREMENT) As <System.Xml.Serialization.XmlElementAttribute("AVOPERE", [Namespace]:="elements.schema.notaire.edi.icdc.fr")> tAVOPERE
        ' Same body shape as oValidationVirementMulti, a tVIREMENT sent bare. Only the operation
        ' name and the configured endpoint differ, and ENTETE is again exchanged in both
        ' directions.
        Dim results() As Object = Me.Invoke("oValidationVirement", New Object() {VIREMENT})
        ' Slot 0 cast to tAVOPERE.
        Return CType(results(0),tAVOPERE)
    End Function
    
    '''<remarks/>
    Public Function BeginoValidationVirement(ByVal VIREMENT As tVIREMENT, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Asynchronous start of the same operation; collect the result with
        ' EndoValidationVirement.
        Return Me.BeginInvoke("oValidationVirement", New Object() {VIREMENT}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndoValidationVirement(ByVal asyncResult As System.IAsyncResult) As tAVOPERE
        ' Waits for the call started by BeginoValidationVirement to finish and rethrows its
        ' failure, if any.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Returns slot 0 as tAVOPERE, matching the synchronous method.
        Return CType(results(0),tAVOPERE)
    End Function
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr"),  _
 System.Xml.Serialization.XmlRootAttribute("ENTETE", [Namespace]:="elements.schema.notaire.edi.icdc.fr", IsNullable:=false)>  _
Public Class tENTETE
    Inherits System.Web.Services.Protocols.SoapHeader
    
    '''<remarks/>
    Public DN As String
    
    '''<remarks/>
    Public IdVersionClient As String
    
    '''<remarks/>
    Public IdOpReal As String
    
    '''<remarks/>
    Public IdOpGeode As String
    
    '''<remarks/>
    Public TimeStampCDC As Date
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public TimeStampCDCSpecified As Boolean
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tVIREMENTDEST
    
    '''<remarks/>
    Public CPTDEST As tCPT
    
    '''<remarks/>
    Public MNTDEST As Decimal
    
    '''<remarks/>
    Public NOMBENEFULT As String
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tCPT
    
    '''<remarks/>
    Public CPY As String
    
    '''<remarks/>
    Public CTR As String
    
    '''<remarks/>
    Public BBAN As String
    
    '''<remarks/>
    Public CBQ As String
    
    '''<remarks/>
    Public CGU As String
    
    '''<remarks/>
    Public CPT As String
    
    '''<remarks/>
    Public CLERIB As String
    
    '''<remarks/>
    Public Nom As String
    
    '''<remarks/>
    Public Adresse As String
    
    '''<remarks/>
    Public CodePays As String
    
    '''<remarks/>
    Public NomBq As String
    
    '''<remarks/>
    Public AdresseBq As String
    
    '''<remarks/>
    Public CodePaysBq As String
    
    '''<remarks/>
    Public CodeBic As String
    
    '''<remarks/>
    Public Titulaire As String
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tVIREMENTORIGINE
    
    '''<remarks/>
    Public CPTO As tCPT
    
    '''<remarks/>
    Public MNTO As Decimal
    
    '''<remarks/>
    Public NOMDOINIT As String
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tVIREMENT
    
    '''<remarks/>
    Public DTCREAT As Date
    
    '''<remarks/>
    Public DTEFFET As Date
    
    '''<remarks/>
    Public DEVISE As String
    
    '''<remarks/>
    Public ORIGINE As tVIREMENTORIGINE
    
    '''<remarks/>
    Public REFVIRT As tREFVIRT
    
    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("DEST", IsNullable:=false)>  _
    Public LIDEST() As tVIREMENTDEST
    
    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("LIB", IsNullable:=false)>  _
    Public LIBS() As tLIB
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tREFVIRT
    
    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("VALID", IsNullable:=false)>  _
    Public VALIDS() As tREFVIRTVALID
    
    '''<remarks/>
    Public IDCLT As String
    
    '''<remarks/>
    Public NOMCLT As String
    
    '''<remarks/>
    Public [TYPE] As String
    
    '''<remarks/>
    Public ETAT As tREFVIRTETAT
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ETATSpecified As Boolean
    
    '''<remarks/>
    Public CODE As tREFVIRTCODE
    
    '''<remarks/>
    Public AFF As tREFVIRTAFF
    
    '''<remarks/>
    Public CRE As tREFVIRTCRE
    
    '''<remarks/>
    Public NATVIR As tNATVIR
    
    '''<remarks/>
    Public CATVIR As tCATVIR
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tREFVIRTVALID
    
    '''<remarks/>
    Public IDVAL As String
    
    '''<remarks/>
    Public NOMVAL As String
    
    '''<remarks/>
    Public PREVAL As String
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tREFVIRTCODE
    
    '''<remarks/>
    Public REFCLT As String
    
    '''<remarks/>
    Public REFEDI As String
    
    '''<remarks/>
    Public DTEDI As Date
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public DTEDISpecified As Boolean
    
    '''<remarks/>
    Public REFTC As String
    
    '''<remarks/>
    Public DTTC As Date
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public DTTCSpecified As Boolean
    
    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("CLEEXT", IsNullable:=false)>  _
    Public REFEXT() As tREFVIRTCODECLEEXT
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tREFVIRTCODECLEEXT
    
    '''<remarks/>
    Public NOMCLEEXT As String
    
    '''<remarks/>
    Public VCLEEXT As String
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tREFVIRTAFF
    
    '''<remarks/>
    Public IDAFF As String
    
    '''<remarks/>
    Public NOMAFF As String
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tREFVIRTCRE
    
    '''<remarks/>
    Public IDCRE As String
    
    '''<remarks/>
    Public NOMCRE As String
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tNATVIR
    
    '''<remarks/>
    Public IDNATVIR As String
    
    '''<remarks/>
    Public LIBNATVIR As String
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tCATVIR
    
    '''<remarks/>
    Public IDCATVIR As String
    
    '''<remarks/>
    Public LIBCATVIR As String
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tLIB
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")>  _
    Public IDLIB As String
    
    '''<remarks/>
    Public TXTLIB As String
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tVALIDSVALID
    
    '''<remarks/>
    Public IDVAL As String
    
    '''<remarks/>
    Public NOMVAL As String
    
    '''<remarks/>
    Public PREVAL As String
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tCODECLEEXT
    
    '''<remarks/>
    Public NOMCLEEXT As String
    
    '''<remarks/>
    Public VCLEEXT As String
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tCODE
    
    '''<remarks/>
    Public REFCLT As String
    
    '''<remarks/>
    Public REFEDI As String
    
    '''<remarks/>
    Public DTEDI As Date
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public DTEDISpecified As Boolean
    
    '''<remarks/>
    Public REFTC As String
    
    '''<remarks/>
    Public DTTC As Date
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public DTTCSpecified As Boolean
    
    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("CLEEXT", IsNullable:=false)>  _
    Public REFEXT() As tCODECLEEXT
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tREFOUV
    
    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("VALID", IsNullable:=false)>  _
    Public VALIDS() As tVALIDSVALID
    
    '''<remarks/>
    Public IDCLT As String
    
    '''<remarks/>
    Public NOMCLT As String
    
    '''<remarks/>
    Public [TYPE] As tTYPE
    
    '''<remarks/>
    Public CPTRATACH As String
    
    '''<remarks/>
    Public NUMCPT As String
    
    '''<remarks/>
    Public LIBCPT As String
    
    '''<remarks/>
    Public ETAT As tETAT
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ETATSpecified As Boolean
    
    '''<remarks/>
    Public CODE As tCODE
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr")>  _
Public Class tOUVERTURELIBS
    
    '''<remarks/>
    Public [LIB] As tLIB
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr"),  _
 System.Xml.Serialization.XmlRootAttribute("OUVERTURE", [Namespace]:="elements.schema.notaire.edi.icdc.fr", IsNullable:=false)>  _
Public Class tOUVERTURE
    
    '''<remarks/>
    Public DTCREAT As Date
    
    '''<remarks/>
    Public DTEFFET As Date
    
    '''<remarks/>
    Public DEVISE As String
    
    '''<remarks/>
    Public REFOUV As tREFOUV
    
    '''<remarks/>
    Public LIBS As tOUVERTURELIBS
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="types.schema.notaire.edi.icdc.fr"),  _
 System.Xml.Serialization.XmlRootAttribute("AVOPERE", [Namespace]:="elements.schema.notaire.edi.icdc.fr", IsNullable:=false)>  _
Public Class tAVOPERE
    
    '''<remarks/>
    Public VIREMENT As tVIREMENT
    
    '''<remarks/>
    Public CLOTURE As tCLOTURE
    
    '''<remarks/>
    Public OUVERTURE As tOUVERTURE
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("MSG")>  _
    Public MSG() As tMSG
End Class
