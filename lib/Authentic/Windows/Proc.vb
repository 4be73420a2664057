Namespace Authentic.Windows

    ''' <summary>
    ''' Un accès à un acte : conteneur, dossier et sous-dossier, processus (Pid), fichier de l'acte,
    ''' heures d'entrée et de sortie (dd/MM/yyyy HH:mm:ss, vide tant qu'elles ne sont pas connues).
    ''' </summary>
    Public Class Proc

        Public Cont As String
        Public Dos As String
        Public SDos As String
        Public Pid As String
        Public File As String
        Public Entree As String
        Public Sortie As String

    End Class

End Namespace
