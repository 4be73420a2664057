''' <summary>
''' Expands the "#&lt;name;param=value&gt;#" includes of an outline with the bloc files of the nature
''' whose reference is given, as ModBible.TraiteFactorisation does for the deed being drafted.
''' </summary>
Public Class Factorisation

    Private Shared log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(Factorisation))

    ''' <summary>
    ''' pTransfert allows fetching a missing bloc file from the server. The expansion reads the nature
    ''' of gActe and fetches through the same three steps as ModBible.MakeTransfert, so pReference and
    ''' pMakeTransfert are the values that InsertSousArbor passes.
    ''' </summary>
    Public Function TraiteFactorisation(ByVal pReference As String, ByVal pLocalRepBloc As String, ByVal pTexte As String,
                                        ByVal pTransfert As Boolean, ByVal pMakeTransfert As Action(Of String, String)) As String
        Return ModBible.TraiteFactorisation(pLocalRepBloc, pTexte, If(pTransfert, 1, 0))
    End Function

End Class
