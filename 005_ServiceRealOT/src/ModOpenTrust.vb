' Wraps the native otspiapi.dll smart-card signature library for the service: it selects a card
' certificate, checks it against the WSoid web service, reads labelled data from the card, and
' builds enveloped XML signatures over documents passed as unmanaged buffers. Control runs in a
' fixed order: one of the certificate-selection functions (VBCheckCertificateOT, VBInitSignActeOT,
' OT_InitSigne, VBGetInfosCarteWsOid) stores the chosen certificate handle in the shared gCert,
' and OT_GetImage, OT_Signe and the wrappers around it then sign or read with that handle.
' VBDeInitSignActeOT closes every card session at the end. Output buffers are copied into
' CoTaskMem memory that the caller must free, and every native failure goes through ShowErr, which
' logs it and shows a modal dialog.
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices
Imports Common.Logging

Public Module ModOpenTrust

    ''' <summary>
    ''' Logger shared by the whole module. ShowErr writes every reported error code to it before
    ''' showing the dialog.
    ''' </summary>
    Private log As ILog = LogManager.GetLogger(GetType(ModOpenTrust))

    ''' <summary>
    ''' Success value returned by the native calls. The code also compares results with
    ''' OtError.OT_E_OK and with 0, which are the same value.
    ''' </summary>
    Public Const OT_EC_OK As Integer = 0
    ''' <summary>
    ''' The same -1 also starts gCert and is the value VBTestCarte looks for in the certificate
    ''' list.
    ''' </summary>
    Public Const OT_HANDLE_NULL As Integer = -1
    ''' <summary>
    ''' Multiplier that places each OtError family in its own range, for example 16 * &amp;H1000 =
    ''' &amp;H10000 for OT_E_FAILED and 16 * &amp;H5000 = &amp;H50000 for the crypto errors.
    ''' </summary>
    Public Const OT_EC_OFFSET As Integer = 16
    ''' <summary>
    ''' Base of the certificate error family in OtError. It equals 16 * &amp;H6000 and so continues
    ''' the OT_EC_OFFSET ranges.
    ''' </summary>
    Public Const OT_EC_CERT As Integer = &H60000
    ''' <summary>
    ''' Handle of the certificate last chosen on the card, shared module-wide. The selection
    ''' functions write it through the ByRef argument of otCertSelectCertificate. OT_GetImage,
    ''' OT_Signe and WS_CheckSignatureCertificate read it, so one of those selection functions must
    ''' succeed first. It starts at -1, the OT_HANDLE_NULL value.
    ''' </summary>
    Public gCert As Integer = -1
    ''' <summary>
    ''' Overall outcome categories, numbered 0 to 3 in declaration order.
    ''' </summary>
    Public Enum ResultMajor
        SUCCESS
        [ERROR]
        UNKNOWN
        UNDEFINED
    End Enum

    ''' <summary>
    ''' Detailed outcomes grouped by range: certificate checks use 10 to 19 and signature checks use
    ''' 100 to 123, with a jump from 106 to 110.
    ''' </summary>
    Public Enum ResultMinor
        UNKNOWN = 0

        ' Réservé pour la validation du certificat
        CERT_VALID = 10
        CERT_EXPIRED = 11
        CERT_NOT_YET_VALID = 12
        CERT_TRUSTPOINT_NOT_FOUND = 13
        CERT_REVOKED = 14
        CERT_UNKNOWN_REVOCATION_STATE = 15
        CERT_UNAVAILABLE_REVOCATION_STATE = 16
        CERT_NOT_TRUSTED = 17
        CERT_MAX_DEPTH_EXCEEDED = 18
        CERT_FORMAT_ERROR = 19

        ' Réservé pour la validation de la signature
        SIG_VALID = 100
        SIG_INVALID = 101
        SIG_INVALID_DIGEST = 102
        SIG_INVALID_DATA_DIGEST = 103
        SIG_BAD_FORMAT = 104
        SIG_DATA_NOT_FOUND = 105
        SIG_DATA_NOT_REFERENCED = 106
        SIG_MANDATED_PROPERTY_MISSING = 110
        SIG_CA_CHAIN_INCOMPLETE = 111
        SIG_TIMESTAMP_MISSING = 112
        SIG_INVALID_TIMESTAMP = 113
        SIG_POLICY_MISSING = 114
        SIG_INVALID_POLICY = 115
        SIG_ROLE_MISSING = 116
        SIG_INVALID_ROLE = 117
        SIG_COMMITMENT_MISSING = 118
        SIG_INVALID_COMMITMENT = 119
        SIG_LOCATION_MISSING = 120
        SIG_CRL_MISSING = 121
        SIG_CERT_INFO_INCOMPLETE = 122
        SIG_INVALID_ALGO_OR_KEY = 123
    End Enum

    '**************************************************************************************
    ' donne l'erreur d'après le code d'erreur
    '**************************************************************************************
    Public Sub ShowErr(ByVal Err As Integer, Optional ByVal Details As String = "")
        ' Every code falls through to Case Else and the generic message unless it matches one of
        ' the listed OtError values. That includes the 1, 2 and -1 that other functions here pass.
        ' Revoked and invalid certificates show the same text. When no details are given, the
        ' library's own last error message is shown instead, so ShowErr must be called before
        ' another native call replaces that message. The dialog is modal and blocks until the user
        ' closes it.
        log.Error("Erreur Opentrust (" & Err.ToString & "): " & Details)

        Dim strDetails As String, strErreur As String

        Select Case Err
            Case OtError.OT_E_OPERATION_CANCELED, OtError.OT_E_OPERATION_ABORTED
                strErreur = "Opération annulée par l'utilisateur."
            Case OtError.OT_E_CERT_EXPIRED
                strErreur = "Le certificat sélectionné sur la carte est expiré."
            Case OtError.OT_E_CERT_INVALID
                strErreur = "Le certificat sélectionné sur la carte est invalide."
            Case OtError.OT_E_CERT_REVOKED
                strErreur = "Le certificat sélectionné sur la carte est invalide."
            Case OtError.OT_E_CRYPTO_BAD_PASSWORD
                strErreur = "Le code pin n'est pas correct."
            Case OtError.OT_E_CRYPTO_CERTIFICATE_NOT_FOUND
                strErreur = "Le certificat n'a pas été trouvé."
            Case OtError.OT_E_CRYPTO_DATA_NOT_FOUND
                strErreur = "Les données (sceau, signature ou cachet) n'ont pas été trouvées."
            Case OtError.OT_E_CRYPTO_PIN_LOCKED
                strErreur = "La carte est vérouillée."
            Case Else
                strErreur = "Un problème technique est survenu."
        End Select


        If Details <> "" Then
            strDetails = Details
        Else
            strDetails = Marshal.PtrToStringAnsi(otGetLastErrorMessage())
        End If

        Dim myPopForm As New PopMsg(strErreur, strDetails)
        myPopForm.ShowDialog()
        myPopForm.Dispose()

    End Sub

    ''' <summary>
    ''' Integer values 0 to 5 in declaration order. They go straight to otXmlSetSignatureAttachType,
    ''' so ENVELOPED is sent as 3 and the order must match what the library expects.
    ''' </summary>
    Public Enum SigAttachType
        UNDEFINED
        DETACHED
        ENVELOPING
        ENVELOPED
        DETACHED_EXTERNAL
        DETACHED_INTERNAL
    End Enum




    ' Erreur
    Public Enum OtError
        ''' <summary>
        ''' Each family after OK starts at a multiple of OT_EC_OFFSET and its other members count up
        ''' by one. For example OT_E_UNKNOWN = &amp;H10001, OT_E_ABORTED = &amp;H20001 and
        ''' OT_E_CRYPTO_PIN_LOCKED = &amp;H50003. OT_E_SERVICE_UNAVAILABLE restarts at &amp;H40000 +
        ''' 10 = &amp;H4000A. ShowErr compares native return codes against these values, so they
        ''' must stay in step with the library.
        ''' </summary>
        OT_E_OK = 0
        OT_E_FAILED = OT_EC_OFFSET * &H1000
        OT_E_UNKNOWN
        OT_E_OPERATION_NOT_IMPLEMENTED

        OT_E_OPERATION_CANCELED = OT_EC_OFFSET * &H2000
        OT_E_OPERATION_ABORTED

        OT_E_ILLEGAL_ARGUMENT = OT_EC_OFFSET * &H3000
        OT_E_ILLEGAL_DATA
        OT_E_ILLEGAL_OPERATION
        OT_E_INVALID_HANDLE
        OT_E_INVALID_DATA_LEN
        OT_E_FILE_NOT_FOUND
        OT_E_CONCURRENT_ACCESS_ERROR
        OT_E_INVALID_PROFILE
        OT_E_INCOMPLETE_CONTEXT

        OT_E_INIT_FAILED = OT_EC_OFFSET * &H4000
        OT_E_NOT_INITIALIZED
        OT_E_UNEXPECTED_ERROR
        OT_E_INCONSISTENT_DATA
        OT_E_INSTALLATION_ERROR
        OT_E_SERVICE_UNAVAILABLE = OT_EC_OFFSET * &H4000 + 10
        OT_E_SERVER_NOT_FOUND
        OT_E_URL_NOT_FOUND
        OT_E_SERVICE_FAILED
        OT_E_OUT_OF_MEMORY

        OT_E_CRYPTO_BAD_PASSWORD = OT_EC_OFFSET * &H5000
        OT_E_CRYPTO_CERTIFICATE_NOT_FOUND
        OT_E_CRYPTO_KEY_NOT_FOUND
        OT_E_CRYPTO_PIN_LOCKED
        OT_E_CRYPTO_DATA_NOT_FOUND

        OT_E_CERT_EXPIRED = OT_EC_CERT
        OT_E_CERT_NOT_YET_VALID
        OT_E_CERT_TRUSTPOINT_NOT_FOUND
        OT_E_CERT_REVOKED
        OT_E_CERT_INVALID
        OT_E_CERT_UNAVAILABLE_REVOCATION_STATE
        OT_E_CERT_UNKNOWN_REVOCATION_STATE

    End Enum

    ''' <summary>
    ''' Canonicalization choices numbered 0 to 4 in declaration order.
    ''' </summary>
    Public Enum TransformC14nType
        UNDEFINED
        C14N_EXCL
        C14N_EXCL_WITH_COMMENT
        C14N_INCL
        C14N_INCL_WITH_COMMENT
    End Enum

    ''' <summary>
    ''' Commitment kinds numbered 0 to 6 in declaration order, with UNDEFINED as 0.
    ''' </summary>
    Public Enum CommitmentType
        UNDEFINED
        PROOF_OF_ORIGIN
        PROOF_OF_RECEIPT
        PROOF_OF_DELIVERY
        PROOF_OF_SENDER
        PROOF_OF_APPROVAL
        PROOF_OF_CREATION
    End Enum

    ''' <summary>
    ''' Codes 0 to 2, with 0 meaning success.
    ''' </summary>
    Public Enum DalvanexError
        DALVANEX_E_OK = 0

        DALVANEX_E_WS_OID_FAILED
        DALVANEX_E_WS_OID_KO
    End Enum


#Region "OpenTrust Dll"

    'DEFINITION DES APIs
    <DllImport("otspiapi.dll", EntryPoint:="otSetDefaultSignatureLocation", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otSetDefaultSignatureLocation(city As IntPtr, state As IntPtr, code As IntPtr, country As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' All of these imports use the C calling convention, so the caller cleans the stack. Text
    ''' arguments are declared as IntPtr, so each caller must pass unmanaged ANSI strings, usually
    ''' made with Marshal.StringToCoTaskMemAnsi. Certificate handles are Integer, and request and
    ''' response handles are IntPtr.
    ''' </summary>
    <DllImport("otspiapi.dll", EntryPoint:="otCertCreateCertificateRequest", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otCertCreateCertificateRequest() As IntPtr
    End Function

    <DllImport("otspiapi.dll", EntryPoint:="otCertSetSignatureProfile", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otCertSetSignatureProfile(req As IntPtr, profileId As IntPtr) As Integer
    End Function

    <DllImport("otspiapi.dll", EntryPoint:="otCertAskInsertToken", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otCertAskInsertToken(req As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' The chosen certificate handle comes back through the ByRef argument. Every caller in this
    ''' module passes gCert here.
    ''' </summary>
    <DllImport("otspiapi.dll", EntryPoint:="otCertSelectCertificate", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otCertSelectCertificate(req As IntPtr, ByRef Cert As Integer) As Integer
    End Function

    <DllImport("otspiapi.dll", EntryPoint:="otCertFreeRequest", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otCertFreeRequest(req As IntPtr) As Integer
    End Function

    <DllImport("otspiapi.dll", EntryPoint:="otCertGetSubjectDN", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otCertGetSubjectDN(Cert As Integer, ByRef subjectDn As IntPtr) As Integer
    End Function

    <DllImport("otspiapi.dll", EntryPoint:="otCertGetCertificatePolicies", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otCertGetCertificatePolicies(Cert As Integer, ByRef Policies As IntPtr) As Integer
    End Function

    <DllImport("otspiapi.dll", EntryPoint:="otCertGetToken", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otCertGetToken(Cert As Integer, ByRef hToken As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Returns a pointer to the DER bytes and their length. The callers copy them into a managed
    ''' array before using them.
    ''' </summary>
    <DllImport("otspiapi.dll", EntryPoint:="otCertGetDerCert", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otCertGetDerCert(Cert As Integer, ByRef buffer As IntPtr, ByRef bufSize As Integer) As Integer
    End Function

    <DllImport("otspiapi.dll", EntryPoint:="otCertListCertificates", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Friend Function otCertListCertificates(ByVal hRequest As Integer, ByRef phCertificates As IntPtr) As Integer
    End Function


    ' clé de chiffrement
    <DllImport("otspiapi.dll", EntryPoint:="otSecGetDataOnToken", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otSecGetDataOnToken(hToken As IntPtr, label As IntPtr, ByRef pData As IntPtr, ByRef pDataSize As Integer, authenticate As Integer) As Integer
    End Function

    ' cérémonie XADES Signature
    <DllImport("otspiapi.dll", EntryPoint:="otXmlCreateSignatureRequest", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otXmlCreateSignatureRequest() As IntPtr
    End Function
    ''' <summary>
    ''' XML signing and verification share one request handle. Its profile, attach type, input
    ''' document and signature ID are set one at a time before otXmlSignToBuffer or otXmlVerify is
    ''' called.
    ''' </summary>
    <DllImport("otspiapi.dll", EntryPoint:="otXmlSetSignatureProfile", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otXmlSetSignatureProfile(hRequest As IntPtr, profile As IntPtr) As Integer
    End Function
    <DllImport("otspiapi.dll", EntryPoint:="otXmlSetSignatureAttachType", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otXmlSetSignatureAttachType(hRequest As IntPtr, sigAttachType As Integer) As Integer
    End Function
    <DllImport("otspiapi.dll", EntryPoint:="otXmlSetSignerByCert", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otXmlSetSignerByCert(hRequest As IntPtr, hCertificate As Integer) As Integer
    End Function
    <DllImport("otspiapi.dll", EntryPoint:="otXmlAddInputDocByBuffer", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otXmlAddInputDocByBuffer(hRequest As IntPtr, docUri As IntPtr, targetNodeId As IntPtr, buffer As IntPtr, bufSize As Integer) As Integer
    End Function
    <DllImport("otspiapi.dll", EntryPoint:="otXmlSetSignatureId", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otXmlSetSignatureId(hRequest As IntPtr, id As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' On success this returns both a response handle and a NUL-terminated output buffer. OT_Signe
    ''' frees the handle with otXmlFreeResponse and the buffer with otFree.
    ''' </summary>
    <DllImport("otspiapi.dll", EntryPoint:="otXmlSignToBuffer", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otXmlSignToBuffer(hRequest As IntPtr, ByRef phResponse As IntPtr, ByRef pBuffer As IntPtr) As Integer
    End Function

    <DllImport("otspiapi.dll", EntryPoint:="otXmlFreeRequest", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otXmlFreeRequest(hRequest As IntPtr) As Integer
    End Function

    <DllImport("otspiapi.dll", EntryPoint:="otXmlFreeResponse", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otXmlFreeResponse(phResponse As IntPtr) As Integer
    End Function

    'Fermeture de la session sécurisée
    <DllImport("otspiapi.dll", EntryPoint:="otFree", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otFree(data As IntPtr) As Integer
    End Function

    ' déconnexion de toutes les sessions
    <DllImport("otspiapi.dll", EntryPoint:="otSecLogoutAll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otSecLogoutAll() As Integer
    End Function

    ''' <summary>
    ''' Returns a pointer to an ANSI message about the most recent library error. ShowErr reads it
    ''' only when it is given no details.
    ''' </summary>
    <DllImport("otspiapi.dll", EntryPoint:="otGetLastErrorMessage", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otGetLastErrorMessage() As IntPtr
    End Function

    <DllImport("otspiapi.dll", EntryPoint:="otXmlSetClaimedRole", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otXmlSetClaimedRole(hRequest As IntPtr, role As IntPtr) As Integer
    End Function

    'VERIFICATIONS DE SIGNATURE
    <DllImport("otspiapi.dll", EntryPoint:="otXmlVerify", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otXmlVerify(hRequest As IntPtr, ByRef phResponse As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Gives the signer's subject DN, issuer DN and hexadecimal serial number from a verification
    ''' response as ANSI string pointers.
    ''' </summary>
    <DllImport("otspiapi.dll", EntryPoint:="otXmlGetSignerIdentity", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Public Function otXmlGetSignerIdentity(hResponse As IntPtr, ByRef pSubjectDN As IntPtr, ByRef pIssuerDN As IntPtr, ByRef pHexSerial As IntPtr) As Integer
    End Function

#End Region


    ''' <summary>
    ''' Maps a caller flag and policy number to a signature profile name. The name is returned as a
    ''' new ANSI string in CoTaskMem, which the native calls take as the profile ID. A notary flag
    ''' of exactly 1 picks the notary variant for policies 0 and 1. Policy 2 always uses the notary
    ''' DAP profile, and policies 3 and 4 ignore the flag. Any other policy reaches End Select
    ''' without a Return, so the result is IntPtr.Zero.
    ''' </summary>
    Public Function GetProfileId(ByVal bynotaire As Integer, ByVal Policie As Integer) As IntPtr
        ' ProfileName d'après la policie
        ' Policie 0 : Signature REAL sur PC local côté Etude et Client ; 1 : Signature REAL sur Serveur Web côté client ; 3 : scellement
        Select Case Policie
            Case 0  ' cf. bug : 15767
                If bynotaire = 1 Then
                    Return Marshal.StringToCoTaskMemAnsi("SigREAL_TEACTE_NOTAIRE")
                Else
                    Return Marshal.StringToCoTaskMemAnsi("SigREAL_TEACTE")
                End If
            Case 1
                If bynotaire = 1 Then
                    Return Marshal.StringToCoTaskMemAnsi("SigREAL_MICEN_NOTAIRE")
                Else
                    Return Marshal.StringToCoTaskMemAnsi("SigREAL_MICEN")
                End If
            Case 2
                Return Marshal.StringToCoTaskMemAnsi("SigREAL_DAP_NOTAIRE")
            Case 3
                Return Marshal.StringToCoTaskMemAnsi("SigREAL_SCELLEMENT")
            Case 4
                Return Marshal.StringToCoTaskMemAnsi("SigREAL_SAFER")
        End Select
    End Function

    ''' <summary>
    ''' Finds who signed an XML flow without signing anything: it loads the text as an enveloped
    ''' document under the DN-extraction profile, verifies the signature with ID sigFlux, and reads
    ''' the signer's subject DN from the response. Because the function returns String, each early
    ''' exit returns the native error code turned into its decimal text. For example, &amp;H50003
    ''' comes back as "327683".
    ''' </summary>
    Public Function VBExtractDnSignature(ByVal flux As String) As String
        '--------------------------------------------------------------------------------------
        ' récupére le DN dans le SceauFlux et le met dans une chaine de caractère
        '--------------------------------------------------------------------------------------
        Dim ResOpenTrust As Integer
        'Création de la structure de données qui va recevoir la requete
        Dim hXmlSignReq As IntPtr = IntPtr.Zero
        Dim strDN As String
        Dim bytesDN As Byte()
        Dim strOriginalDN As String

        ' création de la sigature
        hXmlSignReq = otXmlCreateSignatureRequest()

        ' Définition du profile
        ResOpenTrust = otXmlSetSignatureProfile(hXmlSignReq, Marshal.StringToCoTaskMemAnsi("SigREAL_TEACTE_EXTRAITDN"))
        ' Any failure in the request setup stops the extraction here, after the error dialog.
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If

        'Définition du type de signature (enveloppée)
        ResOpenTrust = otXmlSetSignatureAttachType(hXmlSignReq, SigAttachType.ENVELOPED)
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If


        'Ajout des input documents
        Dim utf8 As New UTF8Encoding(False)
        ' The document goes to the library as UTF-8 without a byte order mark, so the buffer
        ' starts directly with the XML text.
        Dim byteFlux() As Byte = utf8.GetBytes(flux)

        ' The byte length is taken from the encoded array and not from the string, so multi-byte
        ' characters are counted correctly.
        Dim pDocumentData As IntPtr = Marshal.AllocCoTaskMem(byteFlux.Length)
        Dim pDocumentSize As IntPtr = byteFlux.Length
        Marshal.Copy(byteFlux, 0, pDocumentData, byteFlux.Length)

        ' Both the URI and the target node are null. The buffer is the whole document that holds
        ' the signature.
        ResOpenTrust = otXmlAddInputDocByBuffer(hXmlSignReq, IntPtr.Zero, IntPtr.Zero, pDocumentData, pDocumentSize)
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If


        'Définition de l'ID de la signature
        ResOpenTrust = otXmlSetSignatureId(hXmlSignReq, Marshal.StringToCoTaskMemAnsi("sigFlux"))

        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If

        Dim hXmlResp As IntPtr = IntPtr.Zero
        ' Verification fills hXmlResp. The signer identity below can only be read from this
        ' response.
        ResOpenTrust = otXmlVerify(hXmlSignReq, hXmlResp)
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If

        Dim ClientDn As IntPtr = IntPtr.Zero
        Dim pIssuerDn As IntPtr = IntPtr.Zero
        Dim pHexSerial As IntPtr = IntPtr.Zero
        Dim ptrClientDn As IntPtr = hXmlResp
        ' Only the subject DN is used. The issuer DN and serial number are requested because the
        ' call needs places to write them.
        ResOpenTrust = otXmlGetSignerIdentity(ptrClientDn, ClientDn, pIssuerDn, pHexSerial)
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If


        ' The DN is first read one byte per character, then Encoding.Default turns it back into
        ' the same bytes, which are decoded as UTF-8. Where the system ANSI page is Windows-1252,
        ' the UTF-8 bytes C3 A9 read as "Ã©" become C3 A9 again and then "é".
        strOriginalDN = Marshal.PtrToStringAnsi(ClientDn)
        bytesDN = Encoding.Default.GetBytes(strOriginalDN)
        strDN = Encoding.UTF8.GetString(bytesDN)

        VBExtractDnSignature = strDN
    End Function


    ''' <summary>
    ''' Selects a certificate on the inserted card under the profile from GetProfileId, stores it in
    ''' gCert, and asks the WSoid service which profile the certificate belongs to. It returns True
    ''' only when that profile matches the caller, ignoring case: "NOTAIRE" when bynotaire is 1 and
    ''' "COLLABORATEUR" for any other value. Native failures and service exceptions show an error
    ''' and return False. A profile mismatch returns False with no dialog.
    ''' </summary>
    Public Function VBCheckCertificateOT(ByVal bynotaire As Integer, Optional ByVal Policie As Integer = 0) As Boolean
        '**************************************************************************************
        ' Avant toute utilisation de la signature
        ' vérification du certificat de la carte
        ' 1- tout doit être testé et retourne une erreur. Sauf blocage des leviers (problème de policies toujours retournées par le ST)
        ' 2- si c'est coté client, le code pin peut être à False
        '**************************************************************************************
        Dim byteNotaire As Integer = 0

        Dim errCode As Integer

        'Création de la structure de données qui va recevoir la requete
        Dim hRequest As IntPtr = IntPtr.Zero

        'Définition du profile
        Dim lbufProfileId = GetProfileId(bynotaire, Policie)

        'création du certificat
        hRequest = otCertCreateCertificateRequest()

        'Définition du profile
        errCode = otCertSetSignatureProfile(hRequest, lbufProfileId)
        ' A non-zero result at any step returns False at once. gCert may already have changed if
        ' the failure comes after selection.
        If errCode <> 0 Then
            ShowErr(errCode, "")
            Return False
        End If

        'ajoute ()
        errCode = otCertAskInsertToken(hRequest)
        ' Asks for the card to be inserted. This must come before selection so that the library
        ' has a token to choose certificates from.
        If errCode <> 0 Then
            ShowErr(errCode, "")
            Return False
        End If

        'Sélection du certificat
        errCode = otCertSelectCertificate(hRequest, gCert)
        ' A successful selection overwrites the shared gCert, and every later card operation in
        ' the module then uses this certificate.
        If errCode <> 0 Then
            ShowErr(errCode, "")
            Return False
        End If

        'Récupération du certificat DER
        errCode = otCertFreeRequest(hRequest)
        ' The request is freed before the DER certificate is read, and gCert is still read
        ' afterwards. So after this point the code relies only on the certificate handle, not on
        ' the request.
        If errCode <> 0 Then
            ShowErr(errCode, "")
            Return False
        End If

        Dim lpBufCert As IntPtr = IntPtr.Zero
        Dim lSizeBufCert As Integer
        ' Reads the DER bytes of the certificate just selected. These exact bytes are what the web
        ' service checks.
        errCode = otCertGetDerCert(gCert, lpBufCert, lSizeBufCert)

        If errCode <> 0 Then
            ShowErr(errCode, "")
            Return False
        Else
            'Valid -> recupere le profil suivant resultat retourne par WS
            'Debut WS OID 
            Dim byteDerCertificate() As Byte
            Dim resCheckSignatureCertificate As WSoid.checkSignatureCertificateResult

            ' ReDim takes an upper bound, so a size of n gives indexes 0 to n-1, exactly n bytes.
            ReDim byteDerCertificate(lSizeBufCert - 1)
            Marshal.Copy(lpBufCert, byteDerCertificate, 0, lSizeBufCert)
            ' A new service client is made on each call. Any exception from the remote call
            ' becomes a dialog and a False result instead of reaching the caller.
            Dim ws_client As New WSoid.OidWSClient
            Try
                resCheckSignatureCertificate = ws_client.CheckSignatureCertificate(byteDerCertificate)
            Catch ex As Exception
                ShowErr(1, ex.Message & vbCrLf & ex.StackTrace)
                Return False
            End Try

            ' This check compares only the profile field. The service's codeRetour is not looked
            ' at here, unlike in WS_CheckSignatureCertificate.
            If bynotaire = 1 Then
                If resCheckSignatureCertificate.info.profile.ToUpper() <> "NOTAIRE" Then
                    Return False
                End If
            Else
                If resCheckSignatureCertificate.info.profile.ToUpper() <> "COLLABORATEUR" Then
                    Return False
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Runs the same certificate selection as VBCheckCertificateOT, which also sets gCert, but
    ''' returns the web service result unchanged so the caller can read its profile and other
    ''' information. Each failure shows its error and returns Nothing. Callers therefore need a
    ''' Nothing check before reading the result.
    ''' </summary>
    Public Function VBGetInfosCarteWsOid(ByVal bynotaire As Integer, Optional ByVal Policie As Integer = 0) As WSoid.checkSignatureCertificateResult
        '**************************************************************************************
        ' Avant toute utilisation de la signature
        ' vérification du certificat de la carte
        ' 1- tout doit être testé et retourne une erreur. Sauf blocage des leviers (problème de policies toujours retournées par le ST)
        ' 2- si c'est coté client, le code pin peut être à False
        '**************************************************************************************
        Dim byteNotaire As Integer = 0

        ' The steps up to the DER read match VBCheckCertificateOT exactly. A change to the
        ' selection order should be made in both functions.
        Dim errCode As Integer

        'Création de la structure de données qui va recevoir la requete
        Dim hRequest As IntPtr = IntPtr.Zero

        'Définition du profile
        Dim lbufProfileId = GetProfileId(bynotaire, Policie)

        'création du certificat
        hRequest = otCertCreateCertificateRequest()

        'Définition du profile
        errCode = otCertSetSignatureProfile(hRequest, lbufProfileId)
        If errCode <> 0 Then
            ShowErr(errCode, "")
            Return Nothing
        End If

        'ajoute ()
        errCode = otCertAskInsertToken(hRequest)
        If errCode <> 0 Then
            ShowErr(errCode, "")
            Return Nothing
        End If

        'Sélection du certificat
        errCode = otCertSelectCertificate(hRequest, gCert)
        If errCode <> 0 Then
            ShowErr(errCode, "")
            Return Nothing
        End If

        'Récupération du certificat DER
        errCode = otCertFreeRequest(hRequest)
        If errCode <> 0 Then
            ShowErr(errCode, "")
            Return Nothing
        End If

        Dim lpBufCert As IntPtr = IntPtr.Zero
        Dim lSizeBufCert As Integer
        ' As in VBCheckCertificateOT, the DER size from this call sets the length of the managed
        ' copy.
        errCode = otCertGetDerCert(gCert, lpBufCert, lSizeBufCert)
        If errCode <> 0 Then
            ShowErr(errCode, "")
            Return Nothing
        Else
            'Valid -> recupere le profil suivant resultat retourne par WS
            'Debut WS OID 
            Dim byteDerCertificate() As Byte
            Dim resCheckSignatureCertificate As WSoid.checkSignatureCertificateResult

            ReDim byteDerCertificate(lSizeBufCert - 1)
            Marshal.Copy(lpBufCert, byteDerCertificate, 0, lSizeBufCert)
            Dim ws_client As New WSoid.OidWSClient
            Try
                resCheckSignatureCertificate = ws_client.CheckSignatureCertificate(byteDerCertificate)
                ' The result is returned whatever profile or return code the service reports.
                ' Judging it is left to the caller.
                Return resCheckSignatureCertificate
            Catch ex As Exception
                ShowErr(1, ex.Message & vbCrLf & ex.StackTrace)
                Return Nothing
            End Try
        End If

    End Function

    ''' <summary>
    ''' Checks whether the card holds any certificate for the sealing profile without selecting one.
    ''' gCert is left unchanged, and no dialog is shown when listing fails. It returns True unless
    ''' the profile cannot be set, the listing fails, or the listing starts with -1.
    ''' </summary>
    Public Function VBTestCarte() As Boolean
        'Création de la structure de données qui va recevoir la requete
        Dim hRequest As IntPtr = IntPtr.Zero
        Dim profileName As IntPtr
        Dim errCode As Integer
        Dim pcertificates As IntPtr

        ' The return value starts as True. Each path below sets it again before leaving.
        VBTestCarte = True

        ' Test Carte avec nouveau profile
        profileName = GetProfileId(0, 3)

        ' GetProfileId(0, 3) gives the SigREAL_SCELLEMENT profile, so the check is the same for
        ' notaries and staff.
        hRequest = otCertCreateCertificateRequest()

        ' Définition du profile
        errCode = otCertSetSignatureProfile(hRequest, profileName)
        If errCode <> OtError.OT_E_OK Then
            ShowErr(errCode, "")
            Return False
        End If

        ' The request is freed on both the failure path and the success path, so it is never left
        ' allocated after the listing.
        errCode = otCertListCertificates(hRequest, pcertificates)
        If errCode <> OtError.OT_E_OK Then
            otCertFreeRequest(hRequest)
            VBTestCarte = False
            Exit Function
        End If
        errCode = otCertFreeRequest(hRequest)

        ' Only the first 32-bit entry of the returned list is read. An entry equal to
        ' OT_HANDLE_NULL (-1) means no certificate was found.
        If Marshal.ReadInt32(pcertificates) = -1 Then
            VBTestCarte = False
        Else
            VBTestCarte = True
        End If
    End Function


    ''' <summary>
    ''' Starts a signing session. It selects the card certificate into gCert, reads its subject DN
    ''' and policies, and checks it with WS_CheckSignatureCertificate, which also sets
    ''' IsCarteNotaire. On success it returns OT_E_OK and gives the DN in lpBufDn as a new ANSI
    ''' string in CoTaskMem, which the caller must free. Native failures return the library's code
    ''' after a dialog.
    ''' </summary>
    Public Function VBInitSignActeOT(ByVal bynotaire As Integer, ByRef lpBufDn As IntPtr, Optional ByVal Policie As Integer = 0, Optional ByRef IsCarteNotaire As Integer = 0) As Integer
        '--------------------------------------------------------------------------------------
        ' Code Erreur
        '--------------------------------------------------------------------------------------
        ' Renvoie les codes erreurs suivants:
        ' 0=Aucun
        ' 1=Autre type d'erreur
        '
        ' Traitement:
        ' Démarrage de la session et création du certificat
        '--------------------------------------------------------------------------------------
        Dim ResOpenTrust As Integer
        Dim lpBufSubjectDn As IntPtr = IntPtr.Zero
        Dim lpBufPolicies As IntPtr = IntPtr.Zero
        Dim hRequest As IntPtr = IntPtr.Zero
        Dim strDn As String

        'initiialize la signature
        VBInitSignActeOT = OtError.OT_E_OK
        ' The profile string from GetProfileId is passed to the library as it is. A policy number
        ' it does not know gives IntPtr.Zero here.
        Dim lbufProfileId = GetProfileId(bynotaire, Policie)

        'création du certificat
        hRequest = otCertCreateCertificateRequest()

        'Définition du profile
        ResOpenTrust = otCertSetSignatureProfile(hRequest, lbufProfileId)
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If

        'ajoute ()
        ResOpenTrust = otCertAskInsertToken(hRequest)
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If

        'Sélection du certificat
        ResOpenTrust = otCertSelectCertificate(hRequest, gCert)
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If

        'Récupération du certificat DER
        ResOpenTrust = otCertFreeRequest(hRequest)
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If

        'récupération du dn du client dans le certificat DER
        ResOpenTrust = otCertGetSubjectDN(gCert, lpBufSubjectDn)
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If

        ' The policies are only fetched. A failure here still stops the session start with an
        ' error.
        ResOpenTrust = otCertGetCertificatePolicies(gCert, lpBufPolicies)
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If

        'Debut WS OID 
        ResOpenTrust = CInt(WS_CheckSignatureCertificate(gCert, bynotaire, IsCarteNotaire))
        ' CInt of a Boolean gives 0 for False and -1 for True, so a rejected certificate returns
        ' -1 here. WS_CheckSignatureCertificate has already shown the error, so no second dialog
        ' is raised.
        If ResOpenTrust <> OtError.OT_E_OK Then
            Return ResOpenTrust
        End If

        '5 mars passage string to UTF8
        strDn = Marshal.PtrToStringUni(lpBufSubjectDn)
        ' The DN is read as UTF-16 from the library buffer and handed back as an ANSI copy, so
        ' characters outside the system code page are changed in the output.
        lpBufDn = Marshal.StringToCoTaskMemAnsi(strDn)
    End Function

    ''' <summary>
    ''' Reads a labelled data item from the card holding gCert, asking the library to authenticate
    ''' first, and returns a new CoTaskMem copy of it with its size. When avecVisuErrSignature is
    ''' True, a read failure or an empty result shows an error and returns the code. When it is
    ''' False, those failures are silent: the output becomes a zero-filled buffer of the reported
    ''' size, and the function still returns OT_E_OK.
    ''' </summary>
    Public Function OT_GetImage(ByVal aLabel As String, ByRef pBufFlux As IntPtr, ByRef SizeBufFlux As Integer, Optional ByVal avecVisuErrSignature As Boolean = True) As Integer
        '--------------------------------------------------------------------------------------
        ' retourne l'image transparente
        '--------------------------------------------------------------------------------------
        '    ByVal   avecVisuErrSignature boolean       INPUT   , pour visu ou non erreur signature
        '    ByRef   pBufFlux             Address; Pointer  OUTPUT  , pointeur de l'image
        '    ByRef   SizeBufFlux          longint           OUTPUT  , taille de l'image
        ' Renvoie les codes erreurs suivants:
        ' 0=Aucun
        ' 1=Autre type d'erreur
        '--------------------------------------------------------------------------------------
        Dim lBufToken As IntPtr = IntPtr.Zero
        Dim errCode As Integer
        Dim pLabel As IntPtr
        Dim lBufSceau As IntPtr = IntPtr.Zero
        Dim lBufSceauAccess As Boolean = False

        ' This OK value is what every path that gets past the checks below returns, including the
        ' silent-failure paths.
        OT_GetImage = OtError.OT_E_OK

        'recupere le token
        errCode = otCertGetToken(gCert, lBufToken)
        If errCode <> 0 Then
            ShowErr(errCode, "")
            Return errCode
        End If

        ' The label is put into an unmanaged ANSI string for the native call. It is freed on every
        ' path that leaves after this point.
        pLabel = Marshal.StringToCoTaskMemAnsi(aLabel)

        'recupere le sceau
        errCode = otSecGetDataOnToken(lBufToken, pLabel, lBufSceau, SizeBufFlux, 1)
        ' The final argument 1 asks the library to authenticate before reading, so this call may
        ' ask the user for a PIN.
        If errCode <> 0 Then
            'attention renvoi OKALL
            If avecVisuErrSignature = True Then
                Marshal.FreeCoTaskMem(pLabel)
                ShowErr(errCode, "")
                Return errCode
            Else
                lBufSceauAccess = True
            End If
        End If
        ' Frees the label both on success and when the silent mode carries on after a read error.
        Marshal.FreeCoTaskMem(pLabel)

        ' A null pointer or a zero size counts as missing data. The code -1 reaches ShowErr's
        ' generic message.
        If (lBufSceau.Equals(IntPtr.Zero) = True) Or SizeBufFlux = 0 Then
            errCode = -1
            'attention renvoi OKALL
            If avecVisuErrSignature = True Then
                ShowErr(errCode, "OT_GetImage.otSecGetDataOnToken : lBufSceau null")
                Return errCode
            Else
                lBufSceauAccess = True
            End If
        End If

        'passage buffer sceau (en c++) en byte
        Dim lBufSceauByte(SizeBufFlux - 1) As Byte
        ' When the read failed, the native pointer is not touched. The array keeps the zeros it
        ' was created with, so the caller gets a blank buffer. With SizeBufFlux = 0, the array and
        ' the allocation are both empty.
        If lBufSceauAccess = False Then
            Marshal.Copy(lBufSceau, lBufSceauByte, 0, SizeBufFlux)
        End If

        'passage buffer sceau byte en buffer (up.xml)
        pBufFlux = Marshal.AllocCoTaskMem(SizeBufFlux)
        ' The output comes from AllocCoTaskMem, so the caller must free it with
        ' Marshal.FreeCoTaskMem. OT_StrReplace2008 frees its input buffer in this same way.
        Marshal.Copy(lBufSceauByte, 0, pBufFlux, SizeBufFlux)

        Return OT_GetImage
    End Function
    ''' <summary>
    ''' Does the same job as VBInitSignActeOT, but the caller passes the profile name directly. The
    ''' notary check is chosen by a role of "notaire", in any case. The DN is returned as a UTF-16
    ''' CoTaskMem string instead of ANSI, so callers of the two functions must read the DN output
    ''' differently. It returns OT_E_OK on success, the native code after a dialog, or -1 when the
    ''' certificate check fails.
    ''' </summary>
    Public Function OT_InitSigne(ByRef ptrDn As IntPtr, ByVal role As String, ByVal profileId As String, Optional ByRef IsCarteNotaire As Integer = 0) As Integer
        '--------------------------------------------------------------------------------------
        ' initialisation la signature
        '--------------------------------------------------------------------------------------
        ' Renvoie les codes erreurs suivants:
        ' 0=Aucun
        ' 1=Autre type d'erreur
        '--------------------------------------------------------------------------------------
        Dim ResOpenTrust As Integer
        Dim lpbufDN As IntPtr = IntPtr.Zero
        Dim lpBufPolicies As IntPtr = IntPtr.Zero
        Dim hRequest As IntPtr = IntPtr.Zero
        Dim strDn As String
        Dim lbufProfileId As IntPtr

        ' The profile text becomes an unmanaged ANSI string because otCertSetSignatureProfile
        ' takes only a pointer.
        lbufProfileId = Marshal.StringToCoTaskMemAnsi(profileId)

        'initiialize la signature
        OT_InitSigne = OtError.OT_E_OK

        'création du certificat
        hRequest = otCertCreateCertificateRequest()

        'Définition du profile
        ResOpenTrust = otCertSetSignatureProfile(hRequest, lbufProfileId)
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If

        'ajoute ()
        ResOpenTrust = otCertAskInsertToken(hRequest)
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If

        'Sélection du certificat
        ResOpenTrust = otCertSelectCertificate(hRequest, gCert)
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If

        'Récupération du certificat DER
        ResOpenTrust = otCertFreeRequest(hRequest)
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If

        'récupération du dn du client dans le certificat DER
        ResOpenTrust = otCertGetSubjectDN(gCert, lpbufDN)
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If
        ResOpenTrust = otCertGetCertificatePolicies(gCert, lpBufPolicies)
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If

        'Debut WS OID 
        Dim bynot As Integer = 0
        ' Any other role, "Collaborateur" for example, leaves bynot at 0. The service check then
        ' accepts any profile and only sets IsCarteNotaire.
        If role.ToLower() = "notaire" Then
            bynot = 1
        End If
        ' As in VBInitSignActeOT, a True from the check becomes -1 through CInt, and the check has
        ' already shown its own error.
        ResOpenTrust = CInt(WS_CheckSignatureCertificate(gCert, bynot, IsCarteNotaire))
        If ResOpenTrust <> OtError.OT_E_OK Then
            Return ResOpenTrust
        End If

        '5 mars passage string to UTF8
        strDn = Marshal.PtrToStringUni(lpbufDN)
        ' Unlike VBInitSignActeOT, the DN stays UTF-16. The buffer is CoTaskMem owned by the
        ' caller.
        ptrDn = Marshal.StringToCoTaskMemUni(strDn)
    End Function

    ''' <summary>
    ''' Signs the document in lpBufDoc with the certificate in gCert. The signature is enveloped in
    ''' the document and uses the given profile, claimed role, signature ID and optional target
    ''' node. On success lpBufSign receives a new CoTaskMem copy of the signed output, and
    ''' nMaxCountSign its length without the trailing NUL. Each setup failure shows an error and
    ''' returns the library code. A null output buffer returns -1.
    ''' </summary>
    Public Function OT_Signe(ByVal lpBufIdSign As IntPtr, ByRef lpBufSign As IntPtr, ByRef nMaxCountSign As Integer, ByVal lpBufDoc As IntPtr, ByVal nMaxCountDoc As Integer, ByVal aIdNoeudASigner As String, ByVal profileId As String, ByVal role As String, Optional ByVal lieuPays As String = "", Optional ByVal lieuVille As String = "", Optional ByVal lieuCP As String = "") As Integer
        '--------------------------------------------------------------------------------------
        ' signature de lpBufDoc
        '--------------------------------------------------------------------------------------
        '
        ' Entrée:
        '    ByVal   lpBufIdSign          =NULL       INPUT   , identifient de signature
        '    ByVal   aBufDoc              Address; Pointer  INPUT   , le document à signer
        '    ByVal   nMaxCountDoc         Longint           INPUT   , la taille du document
        '    ByVal   aBufCert             Address; Pointer  OUTPUT  , la signature
        '    ByVal   aSizeBufCert         Longint           OUTPUT  , la taille de la signature
        ' Renvoie les codes erreurs suivants:
        ' 0=Aucun
        ' 1=Autre type d'erreur
        '--------------------------------------------------------------------------------------

        Dim ResOpenTrust As Integer = OtError.OT_E_OK

        Dim hXmlSignReq As IntPtr = IntPtr.Zero
        Dim pPropNodeId As IntPtr = IntPtr.Zero

        ' Profile and role are turned into unmanaged ANSI strings up front because the setter
        ' calls take only pointers.
        Dim lbufProfilePolicie = Marshal.StringToCoTaskMemAnsi(profileId)
        Dim lbufRolePolicie = Marshal.StringToCoTaskMemAnsi(role)

        ' création de la sigature
        hXmlSignReq = otXmlCreateSignatureRequest()

        ' The location is set only when country, city and postal code are all non-empty. Otherwise
        ' the library keeps whatever default it already had. The call sets a library-wide default,
        ' not a setting on this request.
        If lieuPays <> "" And lieuVille <> "" And lieuCP <> "" Then
            Dim pLieuPays As IntPtr = Marshal.StringToCoTaskMemAnsi(lieuPays)
            Dim pLieuVille As IntPtr = Marshal.StringToCoTaskMemAnsi(lieuVille)
            Dim pLieuCP As IntPtr = Marshal.StringToCoTaskMemAnsi(lieuCP)

            ' The arguments follow the native order city, state, code, country. No state is
            ' passed.
            otSetDefaultSignatureLocation(pLieuVille, IntPtr.Zero, pLieuCP, pLieuPays)
            Marshal.FreeCoTaskMem(pLieuPays)
            Marshal.FreeCoTaskMem(pLieuVille)
            Marshal.FreeCoTaskMem(pLieuCP)
        End If

        ' Définition du profile
        ResOpenTrust = otXmlSetSignatureProfile(hXmlSignReq, lbufProfilePolicie)
        ' Profile, role, attach type and signer are all set on the request before the document is
        ' added.
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If

        ' Définition de la policie
        ResOpenTrust = otXmlSetClaimedRole(hXmlSignReq, lbufRolePolicie)
        ' The role string becomes the signature's claimed role. OT_SignActe passes "Notaire" or
        ' "Collaborateur".
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If

        'Définition de l'ID du noeud à signer
        ResOpenTrust = otXmlSetSignatureAttachType(hXmlSignReq, SigAttachType.ENVELOPED)
        ' Enveloped mode puts the signature inside the input document instead of in a separate
        ' file.
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If

        'Définition du certificat avec lequel se fera la signature
        ResOpenTrust = otXmlSetSignerByCert(hXmlSignReq, gCert)
        ' The signing certificate is whichever one was last selected into gCert. A session
        ' function must have succeeded before this is called.
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If
        'Ajout des input documents
        pPropNodeId = IntPtr.Zero
        ' A null or empty node ID leaves the target pointer as zero, so no target node is named.
        If Not aIdNoeudASigner Is Nothing Then
            If aIdNoeudASigner <> "" Then
                pPropNodeId = Marshal.StringToCoTaskMemAnsi(aIdNoeudASigner)
            End If
        End If
        ' The document buffer belongs to the caller and is used as it is. Only the node-ID string
        ' made here is freed afterwards.
        ResOpenTrust = otXmlAddInputDocByBuffer(hXmlSignReq, IntPtr.Zero, pPropNodeId, lpBufDoc, nMaxCountDoc)
        ' The node ID is freed whatever the result of adding the document, so it is released on
        ' the error path too.
        If Not (pPropNodeId.Equals(IntPtr.Zero)) Then
            Marshal.FreeCoTaskMem(pPropNodeId)
        End If
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If

        'Définition de l'ID de la signature
        ResOpenTrust = otXmlSetSignatureId(hXmlSignReq, lpBufIdSign)

        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If

        'Signature de la requete
        Dim lhXmlResp As IntPtr = IntPtr.Zero
        Dim lpBuf As IntPtr = IntPtr.Zero
        ' Signing here uses the card and can fail with the PIN or cancellation codes that ShowErr
        ' names.
        ResOpenTrust = otXmlSignToBuffer(hXmlSignReq, lhXmlResp, lpBuf)

        'passage de la signature buffer en c++ en buffer en vb et free buffer en c++ 
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If

        'passge le buffer nulle (erreur)
        If (lpBuf.Equals(IntPtr.Zero) = True) Then
            ResOpenTrust = -1
            ShowErr(ResOpenTrust, "OT_SignActe.otXmlSignToBuffer : outputBuffer null")
            Return ResOpenTrust
        End If

        'libére les dll
        ResOpenTrust = otXmlFreeRequest(hXmlSignReq)
        ' After these two calls, ResOpenTrust holds the result of otXmlFreeResponse, and that is
        ' what the function returns on this path.
        ResOpenTrust = otXmlFreeResponse(lhXmlResp)

        'passage buffer signature en c++ en vb
        nMaxCountSign = IntptrLen(lpBuf)
        ' The length comes from IntptrLen, which counts up to the first NUL. The copy therefore
        ' holds the signed text without its terminator. For a 1200-byte output followed by a NUL,
        ' nMaxCountSign is 1200.
        Dim lBufSignByte(nMaxCountSign - 1) As Byte
        Marshal.Copy(lpBuf, lBufSignByte, 0, nMaxCountSign)

        'Free buffer en c++
        lpBufSign = Marshal.AllocCoTaskMem(nMaxCountSign)
        Marshal.Copy(lBufSignByte, 0, lpBufSign, nMaxCountSign)

        ' The native output buffer is released only after it has been copied into CoTaskMem, which
        ' the caller owns.
        otFree(lpBuf)
        'libére les dll
        Return ResOpenTrust
    End Function
    ''' <summary>
    ''' Picks the profile and claimed role for a policy number, then passes everything else to
    ''' OT_Signe. For policy 0, a ByNotaire of exactly 1 gives the notary profile and role
    ''' "Notaire". Policies 1, 3 and 4 always sign as "Collaborateur" under a fixed profile. Unlike
    ''' GetProfileId, policy 1 here never uses a notary variant.
    ''' </summary>
    Public Function OT_SignActe(ByVal ByNotaire As Integer, ByVal lpBufIdSign As IntPtr, ByRef lpBufSign As IntPtr, ByRef nMaxCountSign As Integer, ByVal lpBufDoc As IntPtr, ByVal nMaxCountDoc As Integer, ByVal aIdNoeudASigner As String, Optional ByVal Policie As Integer = 0, Optional ByVal lieuPays As String = "", Optional ByVal lieuVille As String = "", Optional ByVal lieuCP As String = "") As Integer
        Dim profileId As String
        Dim role As String

        ' Policy 2, and any other value not listed, leaves profileId and role as Nothing when
        ' OT_Signe is called.
        Select Case Policie
            Case 0
                If ByNotaire = 1 Then
                    profileId = "SigREAL_TEACTE_NOTAIRE"
                    role = "Notaire"
                Else
                    profileId = "SigREAL_TEACTE"
                    role = "Collaborateur"
                End If
            Case 1
                profileId = "SigREAL_MICEN"
                role = "Collaborateur"
            Case 3
                profileId = "SigREAL_SCELLEMENT"
                role = "Collaborateur"
            Case 4
                profileId = "SigREAL_SAFER"
                role = "Collaborateur"
        End Select

        ' The result, output buffer and length are exactly those produced by OT_Signe.
        OT_SignActe = OT_Signe(lpBufIdSign, lpBufSign, nMaxCountSign, lpBufDoc, nMaxCountDoc, aIdNoeudASigner, profileId, role, lieuPays, lieuVille, lieuCP)
    End Function

    ''' <summary>
    ''' Ends the card work by logging out of every library session. It returns OT_E_OK, or the
    ''' library's error code after a dialog.
    ''' </summary>
    Public Function VBDeInitSignActeOT() As Integer
        '--------------------------------------------------------------------------------------
        ' Code Erreur
        '--------------------------------------------------------------------------------------
        ' Renvoie les codes erreurs suivants:
        ' 0=Aucun
        ' 1=Autre type d'erreur
        '
        ' Traitement:
        ' Ferme la session et libére les dll opentrust
        '--------------------------------------------------------------------------------------
        Dim ResOpenTrust As Integer

        'deconnection toute session
        VBDeInitSignActeOT = OtError.OT_E_OK
        ' Logs out every session at once, so it also ends sessions opened by other parts of the
        ' process.
        ResOpenTrust = otSecLogoutAll()
        If ResOpenTrust <> OtError.OT_E_OK Then
            ShowErr(ResOpenTrust, "")
            Return ResOpenTrust
        End If
    End Function
    ''' <summary>
    ''' Seals a flow. When an act buffer is given, the act's text is first put in place of the
    ''' placeholder element in the flow. The result is then signed through OT_SignActe with policy 3
    ''' (sealing profile, role Collaborateur) and the target node "sigFlux-Ori". With no act buffer,
    ''' the flow is signed unchanged.
    ''' </summary>
    Public Function OT_SignDepotRequis(ByVal IsDepot As Integer, ByVal lpBufIdSign As IntPtr, ByRef lpBufSign As IntPtr, ByRef nMaxCountSign As Integer, ByVal lpBufActe As IntPtr, ByVal nMaxCountActe As Integer, ByVal lpBufFlux As IntPtr, ByVal nMaxCountFlux As Integer, Optional ByVal lieuPays As String = "", Optional ByVal lieuVille As String = "", Optional ByVal lieuCP As String = "") As Integer
        '--------------------------------------------------------------------------------------
        ' signe avec la carte
        '--------------------------------------------------------------------------------------
        '
        'Entrée:
        '    ByVal   lpBufIdSign          =NULL       INPUT   , identifient de signature
        '    ByVal   aBufDoc              Address; Pointer  INPUT   , le document à signer
        '    ByVal   nMaxCountDoc         Longint           INPUT   , la taille du document
        '    ByVal   aBufCert             Address; Pointer  OUTPUT  , la signature
        '    ByVal   aSizeBufCert         Longint           OUTPUT  , la taille de la signature
        '
        ' Renvoie les codes erreurs suivants:
        ' 0=Aucun
        ' 1=Autre type d'erreur
        '--------------------------------------------------------------------------------------

        Dim flux As String
        Dim acte As String
        Dim posfic As Integer
        Dim ApBufFlux As IntPtr = IntPtr.Zero
        Dim nMaxCountApBufFlux As Integer

        ' A zero act pointer takes the Else path, which signs the flow as it is.
        If lpBufActe.Equals(IntPtr.Zero) = False Then

            ' The quadrupled quotes in the literal give the 30-character text <Acte-vente-simple
            ' xmlns="" />. This exact text must appear in the flow, or the splice below has no
            ' valid position.
            Dim bufferpelvimex As String = "<Acte-vente-simple xmlns="""" />"

            'passage buffer en string
            'attention on ne traite que les ANSI (sinon <Acte-vente-simple xmlns="""" /> si bon,non utilisable dans le up.xml,remplit avec des nulles)
            Dim bufFlux(nMaxCountFlux - 1) As Byte
            Dim bufActe(nMaxCountActe - 1) As Byte
            flux = Marshal.PtrToStringAnsi(lpBufFlux)
            acte = Marshal.PtrToStringAnsi(lpBufActe)

            'pos ptr au premier caractere
            Dim posFirstSlashN As Integer = acte.IndexOf(vbLf) + 1
            ' Character positions are used as byte offsets. They match only when each character of
            ' the flow is one byte, as it is for ANSI text.
            posfic = flux.IndexOf(bufferpelvimex)

            'remplace la chaine <ACTE /> par bufferActe
            ApBufFlux = Marshal.AllocCoTaskMem(nMaxCountFlux - bufferpelvimex.Length + nMaxCountActe)
            ' Size of the spliced buffer: flux minus placeholder plus the act without its first
            ' line. Example: flux of 100 bytes and act of 50 bytes with its first LF at index 9,
            ' so posFirstSlashN = 10. The result is 100 - 30 + 40 = 110 bytes. If the act has no
            ' LF, IndexOf gives -1 and posFirstSlashN is 0, so the whole act is inserted.
            Dim bufApFlux(nMaxCountFlux - bufferpelvimex.Length + (nMaxCountActe - posFirstSlashN) - 1) As Byte

            Marshal.Copy(lpBufFlux, bufFlux, 0, nMaxCountFlux)
            Marshal.Copy(lpBufActe, bufActe, 0, nMaxCountActe)

            ' With the placeholder at 40 in the example, flux bytes 0 to 39 are copied unchanged.
            Array.Copy(bufFlux, 0, bufApFlux, 0, posfic)
            ' Act bytes from index 10 to the end, 40 bytes, go to 40 to 79. This drops the act's
            ' first line.
            Array.Copy(bufActe, posFirstSlashN, bufApFlux, posfic, nMaxCountActe - posFirstSlashN)
            ' The 30 flux bytes after the placeholder (70 to 99) go to 80 to 109. The placeholder
            ' is skipped.
            Array.Copy(bufFlux, posfic + bufferpelvimex.Length, bufApFlux, posfic + (nMaxCountActe - posFirstSlashN), nMaxCountFlux - posfic - bufferpelvimex.Length)

            ' The spliced bytes are copied into unmanaged memory because OT_Signe takes the
            ' document as a pointer and a length.
            ApBufFlux = Marshal.AllocCoTaskMem(bufApFlux.Length)
            Marshal.Copy(bufApFlux, 0, ApBufFlux, bufApFlux.Length)

            ' The length passed for signing is one less than the buffer, 109 in the example, so
            ' the last byte of the splice is left out of the document.
            nMaxCountApBufFlux = bufApFlux.Length - 1
            flux = Marshal.PtrToStringAnsi(ApBufFlux)

            ' ByNotaire is 0 and policy 3, so this always signs with the sealing profile as
            ' Collaborateur.
            OT_SignDepotRequis = OT_SignActe(0, lpBufIdSign, lpBufSign, nMaxCountSign, ApBufFlux, nMaxCountApBufFlux, "sigFlux-Ori", 3, lieuPays, lieuVille, lieuCP)
        Else
            ' The caller's flow buffer and length go straight to signing.
            ApBufFlux = lpBufFlux
            nMaxCountApBufFlux = nMaxCountFlux
            OT_SignDepotRequis = OT_SignActe(0, lpBufIdSign, lpBufSign, nMaxCountSign, ApBufFlux, nMaxCountApBufFlux, "sigFlux-Ori", 3, lieuPays, lieuVille, lieuCP)
        End If
    End Function

    ''' <summary>
    ''' Returns the value of the first appSettings entry whose key equals aKeyName. The comparison
    ''' is exact and case-sensitive. With no match, the loop ends without setting a result, and the
    ''' function returns Nothing.
    ''' </summary>
    Public Function GetFileConfig(ByVal aKeyName As String) As String
        '--------------------------------------------------------------------------------------
        ' récupère dans le service ServiceReal2009.exe.config
        '--------------------------------------------------------------------------------------
        Dim objConfigFile As configuration

        ' The configuration is read from a fixed absolute path on every call. If the read fails,
        ' DeSerializeObjectUtf8 gives Nothing, and reading appSettings below then throws a
        ' NullReferenceException.
        objConfigFile = DeSerializeObjectUtf8("C:\Pelvimex\Authentic\exe\ServiceReal2009.exe.config", GetType(configuration))

        ' A plain linear search, so with duplicate keys the earliest entry wins.
        For i As Integer = 0 To objConfigFile.appSettings.Length - 1
            If objConfigFile.appSettings(i).key = aKeyName Then
                GetFileConfig = objConfigFile.appSettings(i).value
                Exit Function
            End If
        Next
    End Function

    ''' <summary>
    ''' Reads a file as UTF-8 and deserializes it into an instance of aType with XmlSerializer. The
    ''' caller casts the result.
    ''' </summary>
    Public Function DeSerializeObjectUtf8(ByVal filename As String, ByVal aType As Type) As Object
        Dim reader As StreamReader
        Dim objTextjo As Object
        Dim serial = New XmlSerializer(aType)

        'Déclaration de variables
        objTextjo = Nothing

        ' Any exception, whether the file is missing or the XML is bad, is swallowed. The function
        ' then returns Nothing, so callers see no difference between a failed read and an empty
        ' result.
        Try
            reader = New StreamReader(filename, System.Text.Encoding.UTF8)
            objTextjo = serial.Deserialize(reader)
            reader.Close()
        Catch ex As Exception
        End Try

        DeSerializeObjectUtf8 = objTextjo
    End Function

    ''' <summary>
    ''' Turns a native list of ANSI string pointers, ended by a null pointer, into a String array.
    ''' </summary>
    Public Function IntptrToStringArray(ByVal Policies As IntPtr) As String()
        Dim i As Integer = 0
        Dim bufPolicie As IntPtr

        While True
            ' Entries are read 4 bytes apart, which is the size of a pointer in a 32-bit process.
            bufPolicie = Marshal.ReadIntPtr(Policies, i * 4)
            ' The null entry ends the list. If the very first entry is null, the array is never
            ' created and the function returns Nothing, not an empty array.
            If bufPolicie.Equals(IntPtr.Zero) Then Exit While
            ' The array grows by one slot per string while keeping the earlier entries, so its
            ' length ends equal to the count of non-null pointers.
            ReDim Preserve IntptrToStringArray(i)
            IntptrToStringArray.SetValue(Marshal.PtrToStringAnsi(bufPolicie), i)
            i += 1
        End While

    End Function

    ''' <summary>
    ''' Counts the bytes before the first NUL, like C strlen. For bytes 41 42 00 the result is 2.
    ''' The pointer must be valid and the text must contain a terminator.
    ''' </summary>
    Public Function IntptrLen(ByVal Buf As IntPtr) As Integer
        Dim i As Integer = 0
        Dim lbuf As Byte

        IntptrLen = 0

        While True
            ' Reads one byte at a time from the start of the buffer. Reading stops at the first
            ' zero byte.
            lbuf = Marshal.ReadByte(Buf, i)

            If lbuf = 0 Then Exit While
            i += 1
        End While

        IntptrLen = i
    End Function

    ''' <summary>
    ''' Sends the DER form of the given certificate to the WSoid service. The return value is
    ''' inverted: False means the certificate was accepted and True means it was rejected, and an
    ''' error has already been shown. On acceptance, IsCarteNotaire is 1 when the service profile is
    ''' NOTAIRE, ignoring case, and 0 otherwise. When byNotaire is 1, any other profile is rejected.
    ''' For other values, every profile is accepted.
    ''' </summary>
    Public Function WS_CheckSignatureCertificate(ByVal pCertificateHandle As Integer, ByVal byNotaire As Integer, Optional ByRef IsCarteNotaire As Integer = 0) As Boolean
        Dim byteDerCertificate() As Byte

        ' Debut WS OID
        Dim wsclient As New ServiceRealOT.WSoid.OidWSClient
        Dim WSresp As ServiceRealOT.WSoid.checkSignatureCertificateResult
        Dim derCertificate As IntPtr = IntPtr.Zero
        Dim lSizederCertificate As Integer
        Dim errCode As Integer

        ' When the DER read fails, errCode is non-zero, so the comparison below evaluates to True,
        ' the rejection value.
        errCode = otCertGetDerCert(pCertificateHandle, derCertificate, lSizederCertificate)
        If errCode <> 0 Then
            ShowErr(errCode, "")
            Return errCode <> 0
        End If

        ReDim byteDerCertificate(lSizederCertificate - 1)
        Marshal.Copy(derCertificate, byteDerCertificate, 0, lSizederCertificate)

        'Execute WS checkSignatureCertificat
        Try
            ' A failure of the service call counts as a rejection after a dialog with the
            ' exception text.
            WSresp = wsclient.CheckSignatureCertificate(byteDerCertificate)
        Catch ex As Exception
            ShowErr(1, ex.Message & vbCrLf & ex.StackTrace)
            Return True
        End Try


        ' The service's own return code must be exactly "OK". Any other value is shown with the
        ' service message under the generic ShowErr text.
        If WSresp.codeRetour <> "OK" Then
            ShowErr(2, "WSOID -" + WSresp.codeRetour + "- : " + WSresp.message)
            Return True
        Else
            ' Only a notary request checks the profile. With a wrong profile, ShowErr shows the
            ' invalid-certificate message.
            If byNotaire = 1 Then
                If WSresp.info.profile.ToUpper() <> "NOTAIRE" Then
                    ShowErr(OtError.OT_E_CERT_INVALID, "")
                    Return True
                End If
            End If
            ' IsCarteNotaire is written only on the accepted path. On rejection, it keeps the
            ' value the caller passed in.
            IsCarteNotaire = 0
            If WSresp.info.profile.ToUpper() = "NOTAIRE" Then IsCarteNotaire = 1

            Return False
        End If

    End Function

    ''' <summary>
    ''' Puts the replacement bytes just before the first closing &lt;/D-2048-IMM&gt; tag in the
    ''' flow. The tag stays in place. The flow buffer is then swapped for a new CoTaskMem buffer,
    ''' and the size is updated. The incoming flow buffer is freed with FreeCoTaskMem, so it must
    ''' come from CoTaskMem, for example the output of OT_GetImage.
    ''' </summary>
    Public Sub OT_StrReplace2008(ByRef apBufFlux As IntPtr, ByRef aSizeBufFlux As Integer, ByVal apBufRepl As IntPtr, ByVal aSizeBufRepl As Integer)
        '--------------------------------------------------------------------------------------
        ' remplace chaine
        '--------------------------------------------------------------------------------------
        Dim bufferPelvimex As String = "</D-2048-IMM>"
        Dim lBufFlux(aSizeBufFlux - 1) As Byte
        Dim lBufRepl(aSizeBufRepl - 1) As Byte
        Dim sizeapbuf As Integer
        Dim lFlux As String

        ' The new size is the sum of both lengths, because nothing is removed from the flow.
        sizeapbuf = aSizeBufFlux + aSizeBufRepl
        lFlux = Marshal.PtrToStringAnsi(apBufFlux)
        ' This character index is used as a byte offset below, which holds only for single-byte
        ' text. If the tag is missing, IndexOf returns -1 and the first Array.Copy throws
        ' ArgumentOutOfRangeException.
        Dim posFirstSlashD As Integer = lFlux.IndexOf(bufferPelvimex)

        'passage en buffers byte
        Marshal.Copy(apBufFlux, lBufFlux, 0, aSizeBufFlux)
        Marshal.Copy(apBufRepl, lBufRepl, 0, aSizeBufRepl)


        'remplace
        Dim lbufByte(sizeapbuf - 1) As Byte
        ' Example: a 50-byte flow with the tag at 35 and 10 replacement bytes. Flow bytes 0 to 34
        ' are copied first.
        Array.Copy(lBufFlux, 0, lbufByte, 0, posFirstSlashD)
        Array.Copy(lBufRepl, 0, lbufByte, posFirstSlashD, aSizeBufRepl)
        ' The replacement fills 35 to 44, then flow bytes 35 to 49, starting with the tag, fill 45
        ' to 59. That makes 60 bytes in all.
        Array.Copy(lBufFlux, posFirstSlashD, lbufByte, posFirstSlashD + aSizeBufRepl, aSizeBufFlux - posFirstSlashD)

        'free buffer c++
        Marshal.FreeCoTaskMem(apBufFlux)

        'passage buffer byte en buffer c++
        apBufFlux = Marshal.AllocCoTaskMem(sizeapbuf)
        ' The caller's pointer and size now refer to the new buffer. Any other copy of the old
        ' pointer is invalid after the free above.
        Marshal.Copy(lbufByte, 0, apBufFlux, sizeapbuf)
        aSizeBufFlux = sizeapbuf
    End Sub


End Module
