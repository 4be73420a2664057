''' <summary>
''' Kind of record ModActe.WriteAcess writes in Access.xml: 1 stamps Entree, 2 stamps Sortie.
''' </summary>
Public Enum TypeAcces
    StartRao = 1
    Finish = 2
End Enum
