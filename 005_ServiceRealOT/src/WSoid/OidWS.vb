Namespace WSoid

    ''' <summary>
    ''' Contrat du service WSOID (http://wsoid.real.fr/) : vérifie un certificat de carte et rend
    ''' son titulaire.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="http://wsoid.real.fr/", ConfigurationName:="WSoid.OidWS")>  _
    Public Interface OidWS

        <System.ServiceModel.OperationContractAttribute(Action:="", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute()>  _
        Function IsOk() As Boolean

        <System.ServiceModel.OperationContractAttribute(Action:="", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute()>  _
        Function CheckSignatureCertificate(ByVal request As CheckSignatureCertificateRequest) As CheckSignatureCertificateResponse
    End Interface
End Namespace
