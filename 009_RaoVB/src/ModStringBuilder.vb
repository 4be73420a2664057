Imports System.Text

Imports Common.Logging

Module ModStringBuilder

    ' **************************************************************************************************************************************************************************************
    ' **************************************************************************************************************************************************************************************

    Dim log As ILog = LogManager.GetLogger(GetType(ModStringBuilder))


    ' **************************************************************************************************************************************************************************************
    ' **************************************************************************************************************************************************************************************

    ''' <summary>
    ''' Recherche de l'index où se trouve une chaine dans un StringBuilder
    ''' </summary>
    ''' <param name="aStrBuid">StringBuilder à traiter</param>
    ''' <param name="aStrFind">Chaine à rechercher</param>
    ''' <returns>Index de début de la chaine dans le StringBuilder</returns>
    ''' <remarks></remarks>
    Public Function StrBuildIndexOf(ByVal aStrBuid As StringBuilder, ByVal aStrFind As String) As Integer

        ' Parcours de la chaine en une boucle

        Try
            ' A partial match that runs past the end throws, and the Catch turns that into -1.
            ' This only happens when no full match can fit after that point.
            For mIndex As Integer = 0 To aStrBuid.Length - 1
                Dim mInd2 As Integer = 0
                ' An empty or Nothing search string throws on the first read and returns -1.
                While aStrBuid(mIndex + mInd2) = aStrFind(mInd2)
                    mInd2 += 1
                    If mInd2 = aStrFind.Length Then
                        Return mIndex
                    End If
                End While
            Next
        Catch
        End Try

        Return -1


    End Function

    ' **************************************************************************************************************************************************************************************
    ' **************************************************************************************************************************************************************************************

    ''' <summary>
    ''' Recherche de l'index où se trouve une chaine dans un StringBuilder, en partant d'une position
    ''' </summary>
    ''' <param name="aStrBuid">StringBuilder à traiter</param>
    ''' <param name="aStrFind">Chaine à rechercher</param>
    ''' <param name="aDep">Position à partir de laquelle chercher</param>
    ''' <returns>Index de début de la chaine dans le StringBuilder</returns>
    Public Function StrBuildIndexOfDep(ByVal aStrBuid As StringBuilder, ByVal aStrFind As String, ByVal aDep As Integer) As Integer

        ' Parcours de la chaine en une boucle

        Try
            ' A negative aDep throws on the first read and returns -1.
            For mIndex As Integer = aDep To aStrBuid.Length - 1
                Dim mInd2 As Integer = 0
                While aStrBuid(mIndex + mInd2) = aStrFind(mInd2)
                    mInd2 += 1
                    If mInd2 = aStrFind.Length Then
                        Return mIndex
                    End If
                End While
            Next
        Catch
        End Try

        Return -1

    End Function

    ' **************************************************************************************************************************************************************************************
    ' **************************************************************************************************************************************************************************************

    ''' <summary>
    ''' Recherche de la dernière occurrence d'une chaine dans un StringBuilder
    ''' </summary>
    ''' <param name="aStrBuid">StringBuilder à traiter</param>
    ''' <param name="aStrFind">Chaine à rechercher</param>
    ''' <returns>Index de début de la chaine dans le StringBuilder</returns>
    Public Function StrBuildLastIndexOf(ByVal aStrBuid As StringBuilder, ByVal aStrFind As String) As Integer

        ' Parcours de la chaine en une boucle
        Try
            ' Scanning backwards returns the last occurrence. The bounds test stops a match at the
            ' tail instead of throwing.
            For mIndex As Integer = aStrBuid.Length - 1 To 0 Step -1
                Dim mInd2 As Integer = 0
                While mIndex + mInd2 < aStrBuid.Length AndAlso aStrBuid(mIndex + mInd2) = aStrFind(mInd2)
                    mInd2 += 1
                    If mInd2 = aStrFind.Length Then
                        Return mIndex
                    End If
                End While
            Next
        Catch
        End Try

        Return -1

    End Function

    ' **************************************************************************************************************************************************************************************
    ' **************************************************************************************************************************************************************************************

    ''' <summary>
    ''' Recherche de la dernière occurrence d'une chaine dans un StringBuilder, en partant d'une position
    ''' </summary>
    ''' <param name="aStrBuid">StringBuilder à traiter</param>
    ''' <param name="aStrFind">Chaine à rechercher</param>
    ''' <param name="aDep">Position à partir de laquelle chercher</param>
    ''' <returns>Index de début de la chaine dans le StringBuilder</returns>
    Public Function StrBuildLastIndexOfDep(ByVal aStrBuid As StringBuilder, ByVal aStrFind As String, ByVal aDep As Integer) As Integer

        ' Parcours de la chaine en une boucle
        Try
            ' aDep may lie past the end: those positions fail the bounds test and are skipped. A
            ' negative aDep runs no loop and returns -1.
            For mIndex As Integer = aDep To 0 Step -1
                Dim mInd2 As Integer = 0
                While mIndex + mInd2 < aStrBuid.Length AndAlso aStrBuid(mIndex + mInd2) = aStrFind(mInd2)
                    mInd2 += 1
                    If mInd2 = aStrFind.Length Then
                        Return mIndex
                    End If
                End While
            Next
        Catch
        End Try

        Return -1

    End Function

    ' **************************************************************************************************************************************************************************************
    ' **************************************************************************************************************************************************************************************

    Public Function StrBuildFinSequenceRtf(ByVal aStrBuid As StringBuilder, ByVal PosDep As Integer) As Integer


        ' PosDep must lie inside the buffer, because this read is outside the Try. It must point
        ' at an opening brace.
        If PosDep >= 0 AndAlso aStrBuid(PosDep) = "{" Then
            Dim mInd2 As Integer = PosDep + 1
            Dim mNiv As Integer = 1
            Try
                ' Nesting depth counts braces and skips any brace preceded by a backslash, so
                ' escaped braces in the text do not count.
                While mNiv > 0 And mInd2 < aStrBuid.Length
                    If aStrBuid(mInd2) = "{" Then
                        If aStrBuid(mInd2 - 1) <> "\" Then
                            mNiv += 1
                        End If
                    End If
                    If aStrBuid(mInd2) = "}" Then
                        If aStrBuid(mInd2 - 1) <> "\" Then
                            mNiv -= 1
                        End If
                    End If
                    mInd2 += 1
                End While
                ' Step back one because the loop advances after the closing brace. For "{a{b}c}"
                ' at 0 the result is 6.
                mInd2 -= 1
            Catch
                Return -1
            End Try

            ' If the buffer ends before the depth reaches 0, the group is unbalanced and the
            ' result is -1.
            If mNiv = 0 Then
                Return mInd2
            Else
                Return -1
            End If
        Else
            Return -1
        End If

    End Function

    ' **************************************************************************************************************************************************************************************
    ' **************************************************************************************************************************************************************************************

    Public Function StrBuildRemoveDataFieldRtf(ByVal aStrBuid As StringBuilder, ByVal PosDeb As Integer) As StringBuilder

        Dim PosInsRsid As Integer = StrBuildIndexOfDep(aStrBuid, "\insrsid", PosDeb)
        ' Move back to the brace that opens the group holding \insrsid, which is where removal
        ' starts.
        PosInsRsid = StrBuildLastIndexOfDep(aStrBuid, "{", PosInsRsid)

        Dim PosDebDFRtf As Integer = StrBuildIndexOfDep(aStrBuid, " {\*\datafield", PosDeb)

        ' The "}}" search starts at PosDeb, not after the datafield, so the order test below must
        ' reject an earlier "}}".
        Dim PosFinDFRtf As Integer = StrBuildIndexOfDep(aStrBuid, "}}", PosDeb)

        ' Removal happens only when the group start, the datafield and the closing pair appear in
        ' that order. Otherwise the buffer is returned unchanged.
        If PosInsRsid >= 0 And PosInsRsid < PosDebDFRtf And PosDebDFRtf < PosFinDFRtf Then
            ' The + 2 includes both closing braces. With PosInsRsid 10 and PosFinDFRtf 40, 32
            ' characters are removed, indices 10 to 41.
            aStrBuid = aStrBuid.Remove(PosInsRsid, PosFinDFRtf - PosInsRsid + 2)
        End If

        Return aStrBuid

    End Function

    ' **************************************************************************************************************************************************************************************
    ' **************************************************************************************************************************************************************************************

End Module
