Namespace WSoid

    ''' <summary>
    ''' Réponse enveloppée de CheckSignatureCertificate : le résultat dans un élément
    ''' CheckSignatureCertificateResponse de l'espace de noms du service.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="CheckSignatureCertificateResponse", WrapperNamespace:="http://wsoid.real.fr/", IsWrapped:=true)>  _
    Public Class CheckSignatureCertificateResponse

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://wsoid.real.fr/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public CheckSignatureCertificateResult As checkSignatureCertificateResult

        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal CheckSignatureCertificateResult As checkSignatureCertificateResult)
            MyBase.New
            Me.CheckSignatureCertificateResult = CheckSignatureCertificateResult
        End Sub
    End Class
End Namespace
