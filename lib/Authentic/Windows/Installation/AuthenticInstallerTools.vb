Imports System.IO

Namespace Authentic.Windows.Installation

    Public NotInheritable Class AuthenticInstallerTools

        ''' <summary>
        ''' Le fichier que l'installation pose dans le dossier des programmes le temps de son travail,
        ''' et qu'elle supprime à la fin.
        ''' </summary>
        Public Const FichierInstallationEnCours As String = "C:\Pelvimex\Authentic\exe\InstallationEnCours.txt"

        Private Sub New()
        End Sub

        ''' <summary>Vrai pendant une installation : les programmes ne démarrent pas.</summary>
        Public Shared ReadOnly Property ControleInstallationEnCours As Boolean
            Get
                Return File.Exists(FichierInstallationEnCours)
            End Get
        End Property

    End Class

End Namespace
