Imports System.Diagnostics
Imports Common.Logging

Namespace Authentic.Utile

    ''' <summary>
    ''' Repères pour le développement : ils ne changent rien à l'exécution chez un utilisateur.
    ''' </summary>
    Public NotInheritable Class DebugEx

        Private Shared ReadOnly log As ILog = LogManager.GetLogger(GetType(DebugEx))

        Private Sub New()
        End Sub

        ''' <summary>Ne fait rien : un endroit où poser un point d'arrêt.</summary>
        Public Shared Sub Nop()
        End Sub

        ''' <summary>
        ''' Signale un passage dont on doute (« on ne devrait jamais passer ici ») : il est journalisé,
        ''' et le débogueur s'y arrête s'il est attaché et que pArreter est vrai.
        ''' </summary>
        Public Shared Sub Quid(ByVal pMessage As String, ByVal pArreter As Boolean)
            log.Warn("Quid : " & pMessage)
            If pArreter AndAlso Debugger.IsAttached Then Debugger.Break()
        End Sub

    End Class

End Namespace
