''' <summary>
''' Mono n'a pas de COM : System.Runtime.InteropServices.Marshal.GetActiveObject y lève
''' NotImplementedException. Les remplaçants d'Office (stubs/Office) gardent leur état dans
''' l'arborescence d'exécution : l'instance « en cours » est alors n'importe quelle instance, que
''' GetActiveObject crée comme CreateObject. Les fichiers du projet trouvent cette classe avant
''' celle de System.Runtime.InteropServices qu'ils importent.
''' </summary>
Friend NotInheritable Class Marshal

    Public Shared Function GetActiveObject(ByVal progID As String) As Object
        Return CreateObject(progID)
    End Function

End Class
