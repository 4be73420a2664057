Namespace Authentic.Rao.Word.ModDalvanex

    ''' <summary>Le module Aglaé du complément Word pour un document.</summary>
    Public Class ModAglae

        ''' <summary>Vrai quand le document est rédigé avec les styles Aglaé.</summary>
        Public Property AglaeIsActive As Boolean

    End Class

End Namespace
