Namespace Authentic.Windows

    ''' <summary>Le sens d'un accès à un acte dans le journal des accès : 1 entrée, 2 sortie.</summary>
    Public Enum TypeAcces
        StartRao = 1
        Finish = 2
    End Enum

End Namespace
