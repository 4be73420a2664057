Imports System.Diagnostics
Imports Common.Logging

Namespace Authentic.Utile.Design

    ''' <summary>
    ''' Les repères datés que chaque développeur laisse dans le code (fait, à faire, désapprouvé).
    ''' Un développeur est « courant » quand la session Windows porte son nom ; chez un utilisateur
    ''' aucun ne l'est, et les repères ne font que journaliser.
    ''' </summary>
    Public Class Developpeur

        Private Shared ReadOnly log As ILog = LogManager.GetLogger(GetType(Developpeur))

        Public Shared ReadOnly swalle As New Developpeur("swalle")
        Public Shared ReadOnly ppancrace As New Developpeur("ppancrace")
        ''' <summary>Tous les développeurs : courant quand l'un d'eux l'est.</summary>
        Public Shared ReadOnly toutlemonde As New Developpeur(Nothing)

        Private ReadOnly mNom As String

        Private Sub New(ByVal pNom As String)
            mNom = pNom
        End Sub

        Public ReadOnly Property IsCurrent As Boolean
            Get
                If mNom Is Nothing Then Return swalle.IsCurrent OrElse ppancrace.IsCurrent
                Return String.Equals(Environment.UserName, mNom, StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        ''' <summary>Vrai quand ce développeur est courant et exécute le programme sous le débogueur.</summary>
        Public ReadOnly Property IsDebugging As Boolean
            Get
                Return Debugger.IsAttached AndAlso IsCurrent
            End Get
        End Property

        ''' <summary>Reste à faire ici ; le débogueur s'y arrête pour ce développeur si pArreter est vrai.</summary>
        Public Sub ToDo(Optional ByVal pMessage As String = Nothing, Optional ByVal pArreter As Boolean = True)
            log.Debug(Me.ToString() & " ToDo : " & pMessage)
            If pArreter AndAlso IsDebugging Then Debugger.Break()
        End Sub

        ''' <summary>Travail fait à la date pDate (pMessage : ce qui reste éventuellement à revoir).</summary>
        Public Sub Done(ByVal pDate As DateTime, ByVal pMessage As String, ByVal pContexte As Object)
            log.Debug(Me.ToString() & " Done " & pDate.ToString("dd/MM/yyyy") & " : " & pMessage & If(pContexte Is Nothing, "", " (" & pContexte.ToString() & ")"))
        End Sub

        ''' <summary>Un passage que l'on désapprouve a été atteint : il est signalé dans le journal.</summary>
        Public Sub Disapproved(ByVal pMessage As String, ByVal pContexte As Object)
            log.Warn(Me.ToString() & " Disapproved : " & pMessage & If(pContexte Is Nothing, "", " (" & pContexte.ToString() & ")"))
            If IsDebugging Then Debugger.Break()
        End Sub

        Public Overrides Function ToString() As String
            Return If(mNom, "toutlemonde")
        End Function

    End Class

End Namespace
