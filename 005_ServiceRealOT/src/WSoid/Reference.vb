' Client side of a SOAP web service with two operations, IsOk and CheckSignatureCertificate. A
' caller hands certificate bytes to OidWSClient.CheckSignatureCertificate, which wraps them in a
' CheckSignatureCertificateRequest, sends that through the OidWS channel, and returns the
' checkSignatureCertificateResult carried by the response. That result and its nested
' checkSignatureCertificateResultInfo are XML-serialized data classes whose property setters raise
' PropertyChanged. The Order values on their elements fix the sequence in which XmlSerializer
' writes and expects the child elements, so reordering them changes the wire format.
Namespace WSoid

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wsoid.real.fr/")>  _
    Public Class checkSignatureCertificateResult
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Plain backing fields with no validation; any of them stays Nothing when the matching
        ''' element is absent from the response.
        ''' </summary>
        Private codeRetourField As String

        Private infoField As checkSignatureCertificateResultInfo

        Private messageField As String

        ''' <summary>
        ''' Unqualified means the element is written without the service namespace, and Order 0 puts
        ''' it before info and message.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property codeRetour() As String
            Get
                Return Me.codeRetourField
            End Get
            Set
                Me.codeRetourField = value
                ' The event fires on every assignment, even when the value is unchanged, including
                ' while XmlSerializer fills the object through this setter.
                Me.RaisePropertyChanged("codeRetour")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property info() As checkSignatureCertificateResultInfo
            Get
                Return Me.infoField
            End Get
            Set
                Me.infoField = value
                Me.RaisePropertyChanged("info")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2)>  _
        Public Property message() As String
            Get
                Return Me.messageField
            End Get
            Set
                Me.messageField = value
                Me.RaisePropertyChanged("message")
            End Set
        End Property

        ''' <summary>
        ''' Raised by RaisePropertyChanged with the property name, so bound UI can refresh one field
        ''' at a time.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' RaiseEvent with no subscribers does nothing in VB, so no null check is needed.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' Nested detail block of the result, holding five string fields that are read in the element
    ''' order crpcen, name, profile, result, signatureCertType.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wsoid.real.fr/")>  _
    Public Class checkSignatureCertificateResultInfo
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        Private crpcenField As String

        Private nameField As String

        Private profileField As String

        Private resultField As String

        Private signatureCertTypeField As String

        ''' <summary>
        ''' Orders 0 to 4 across the five properties must match the element sequence sent by the
        ''' service, or deserialization can skip fields.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property crpcen() As String
            Get
                Return Me.crpcenField
            End Get
            Set
                Me.crpcenField = value
                Me.RaisePropertyChanged("crpcen")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
                Me.RaisePropertyChanged("name")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2)>  _
        Public Property profile() As String
            Get
                Return Me.profileField
            End Get
            Set
                Me.profileField = value
                Me.RaisePropertyChanged("profile")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=3)>  _
        Public Property result() As String
            Get
                Return Me.resultField
            End Get
            Set
                Me.resultField = value
                Me.RaisePropertyChanged("result")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=4)>  _
        Public Property signatureCertType() As String
            Get
                Return Me.signatureCertTypeField
            End Get
            Set
                Me.signatureCertTypeField = value
                Me.RaisePropertyChanged("signatureCertType")
            End Set
        End Property

        ''' <summary>
        ''' Same notification pattern as the outer result class, kept separately because each class
        ''' declares its own event.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' IsWrapped puts the request body inside a CheckSignatureCertificate element in the service
    ''' namespace rather than sending the byte field bare.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="CheckSignatureCertificate", WrapperNamespace:="http://wsoid.real.fr/", IsWrapped:=true)>  _
    Public Class CheckSignatureCertificateRequest

        ''' <summary>
        ''' The bytes travel as base64 text, and IsNullable makes a Nothing array go out as a nil
        ''' element instead of being left out.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://wsoid.real.fr/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)>  _
        Public DerCertificate() As Byte

        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Keeps the caller's array reference, so changing its contents before the call changes
        ''' what is sent.
        ''' </summary>
        Public Sub New(ByVal DerCertificate() As Byte)
            MyBase.New
            Me.DerCertificate = DerCertificate
        End Sub
    End Class

    ''' <summary>
    ''' Typed proxy; each constructor only forwards to ClientBase, which picks the endpoint from
    ''' configuration by name, optionally overriding the address, or uses an explicit binding and
    ''' address.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class OidWSClient
        Inherits System.ServiceModel.ClientBase(Of OidWS)
        Implements OidWS

        ''' <summary>
        ''' With no arguments ClientBase looks up the endpoint configured for the OidWS contract.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        Public Function IsOk() As Boolean Implements OidWS.IsOk
            ' Channel is created by ClientBase on first use, so the first call also opens the
            ' connection.
            Return MyBase.Channel.IsOk
        End Function

        ''' <summary>
        ''' Message-contract form of the operation, hidden from IntelliSense by EditorBrowsable
        ''' Advanced; callers normally use the byte-array overload below.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function WSoid_OidWS_CheckSignatureCertificate(ByVal request As CheckSignatureCertificateRequest) As CheckSignatureCertificateResponse Implements OidWS.CheckSignatureCertificate
            Return MyBase.Channel.CheckSignatureCertificate(request)
        End Function

        ''' <summary>
        ''' Convenience overload: builds the request, sends it, and unwraps the result, with
        ''' communication and fault exceptions from the channel passing straight to the caller.
        ''' </summary>
        Public Function CheckSignatureCertificate(ByVal DerCertificate() As Byte) As checkSignatureCertificateResult
            Dim inValue As CheckSignatureCertificateRequest = New CheckSignatureCertificateRequest()
            inValue.DerCertificate = DerCertificate
            ' Casting Me to OidWS routes the call through the interface implementation above,
            ' since that method is exposed under a different name.
            Dim retVal As CheckSignatureCertificateResponse = CType(Me, OidWS).CheckSignatureCertificate(inValue)
            ' Returns the result object as received, so the caller inspects codeRetour, message
            ' and info to judge the check.
            Return retVal.CheckSignatureCertificateResult
        End Function
    End Class
End Namespace
