Namespace Authentic.Utile

    ''' <summary>
    ''' Les nombres entiers écrits en toutes lettres, en français et en minuscules :
    ''' 21 « vingt et un », 80 « quatre-vingts », 1999 « mille neuf cent quatre-vingt-dix-neuf ».
    ''' </summary>
    Public NotInheritable Class IntegerEx

        <Flags()>
        Public Enum FormatOptions
            ''' <summary>L'orthographe traditionnelle : traits d'union sous cent, « et » pour 21, 31... 71.</summary>
            None = 0
        End Enum

        Private Shared ReadOnly Unites As String() = {"zéro", "un", "deux", "trois", "quatre", "cinq", "six", "sept", "huit", "neuf",
            "dix", "onze", "douze", "treize", "quatorze", "quinze", "seize", "dix-sept", "dix-huit", "dix-neuf"}
        Private Shared ReadOnly Dizaines As String() = {"", "", "vingt", "trente", "quarante", "cinquante", "soixante", "soixante", "quatre-vingt", "quatre-vingt"}

        Private Sub New()
        End Sub

        Public Shared Function EnLettres(ByVal pNombre As Long, Optional ByVal pOptions As FormatOptions = FormatOptions.None) As String
            If pNombre = 0 Then Return Unites(0)
            If pNombre < 0 Then Return "moins " & EnLettres(-pNombre, pOptions)
            Dim lMots As New List(Of String)
            Dim lMilliards As Long = pNombre \ 1000000000L
            Dim lMillions As Integer = CInt((pNombre \ 1000000L) Mod 1000L)
            Dim lMilliers As Integer = CInt((pNombre \ 1000L) Mod 1000L)
            Dim lReste As Integer = CInt(pNombre Mod 1000L)
            If lMilliards > 0 Then lMots.Add(EnLettres(lMilliards, pOptions) & If(lMilliards > 1, " milliards", " milliard"))
            If lMillions > 0 Then lMots.Add(Centaines(lMillions, True) & If(lMillions > 1, " millions", " million"))
            ' « mille » est invariable et ne prend pas « un » ; « cent » et « vingt » restent au singulier devant lui.
            If lMilliers = 1 Then
                lMots.Add("mille")
            ElseIf lMilliers > 1 Then
                lMots.Add(Centaines(lMilliers, False) & " mille")
            End If
            If lReste > 0 Then lMots.Add(Centaines(lReste, True))
            Return String.Join(" ", lMots)
        End Function

        ''' <summary>1 à 999 ; pFinal dit si le nombre termine le groupe (« deux cents », « quatre-vingts »).</summary>
        Private Shared Function Centaines(ByVal pNombre As Integer, ByVal pFinal As Boolean) As String
            Dim lCentaines As Integer = pNombre \ 100
            Dim lReste As Integer = pNombre Mod 100
            Dim lTexte As String = ""
            If lCentaines = 1 Then
                lTexte = "cent"
            ElseIf lCentaines > 1 Then
                lTexte = Unites(lCentaines) & " cent" & If(lReste = 0 AndAlso pFinal, "s", "")
            End If
            If lReste > 0 Then lTexte = If(lTexte = "", "", lTexte & " ") & MoinsDeCent(lReste, pFinal)
            Return lTexte
        End Function

        Private Shared Function MoinsDeCent(ByVal pNombre As Integer, ByVal pFinal As Boolean) As String
            If pNombre < 20 Then Return Unites(pNombre)
            Dim lDizaine As Integer = pNombre \ 10
            Dim lUnite As Integer = pNombre Mod 10
            ' 70 à 79 et 90 à 99 s'écrivent sur soixante et quatre-vingt suivis de dix à dix-neuf.
            If lDizaine = 7 OrElse lDizaine = 9 Then lUnite += 10
            If lUnite = 0 Then Return Dizaines(lDizaine) & If(lDizaine = 8 AndAlso pFinal, "s", "")
            If (lUnite = 1 OrElse lUnite = 11) AndAlso lDizaine < 8 Then Return Dizaines(lDizaine) & " et " & Unites(lUnite)
            Return Dizaines(lDizaine) & "-" & Unites(lUnite)
        End Function

    End Class

End Namespace
