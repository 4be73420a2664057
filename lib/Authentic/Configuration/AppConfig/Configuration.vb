Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports Authentic.Outils

Namespace Authentic.Configuration.AppConfig

    ''' <summary>
    ''' La configuration du poste que les bibliothèques lisent (Authentic.Outils.ConfigurationManager.Configuration),
    ''' chargée de C:\Fichorga\Authentic.Config par <see cref="Load"/>.
    ''' </summary>
    Public Class Configuration

        Public Const FichierConfiguration As String = "C:\Fichorga\Authentic.Config"

        ''' <summary>Clé "Environment" : le nom ou la valeur d'un EnvironmentKind ; en production par défaut.</summary>
        Public Property Environment As EnvironmentKind = EnvironmentKind.MiseEnProduction

        ''' <summary>Clé "RepertoireTravail" : le dossier local des documents, terminé par un séparateur.</summary>
        Public Property RepertoireTravail As String = "C:\Pelvimex\Authentic\Fichiers\"

        ''' <summary>Tous les réglages du fichier, la première clé lue l'emportant.</summary>
        Public ReadOnly Property Parametres As New Dictionary(Of String, String)(StringComparer.Ordinal)

        ''' <summary>
        ''' Relit le fichier de configuration et en fait la configuration courante. Un fichier absent
        ''' laisse les valeurs par défaut.
        ''' </summary>
        Public Shared Sub Load()
            Dim lConfiguration As New Configuration()
            If File.Exists(FichierConfiguration) Then
                Dim lFichier As Global.Authentic.Configuration.configuration
                Using lLecteur As New StreamReader(FichierConfiguration, Encoding.UTF8)
                    lFichier = CType(New XmlSerializer(GetType(Global.Authentic.Configuration.configuration)).Deserialize(lLecteur), Global.Authentic.Configuration.configuration)
                End Using
                If lFichier.appSettings IsNot Nothing Then
                    For Each lReglage In lFichier.appSettings
                        If lReglage.key IsNot Nothing AndAlso Not lConfiguration.Parametres.ContainsKey(lReglage.key) Then
                            lConfiguration.Parametres(lReglage.key) = If(lReglage.value, "")
                        End If
                    Next
                End If
            End If
            Dim lValeur As String = Nothing
            If lConfiguration.Parametres.TryGetValue("Environment", lValeur) Then
                lConfiguration.Environment = CType([Enum].Parse(GetType(EnvironmentKind), lValeur, True), EnvironmentKind)
            End If
            If lConfiguration.Parametres.TryGetValue("RepertoireTravail", lValeur) AndAlso lValeur <> "" Then
                lConfiguration.RepertoireTravail = lValeur
            End If
            ConfigurationManager.Configuration = lConfiguration
        End Sub

    End Class

End Namespace
