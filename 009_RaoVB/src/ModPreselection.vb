' Loads the preselection file for the current act's nature when a preselection number is set,
' keeping its lines in a global array and building a parallel array of menu keys wrapped in dollar
' signs.
Imports Authentic.Utile
Imports System.Text
Imports Authentic.Utile.IO

Module ModPreselection

    Private log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(ModPreselection))

    Public Sub ChargeModelePreselection()

        If Not gStrNumPre = "" Then


            ' An empty type defaults to "Dt", which selects the etude provider; any other value
            ' selects the fichorga one.
            If gStrDtPre = "" Then
                gStrDtPre = "Dt"
            End If


            Dim fileInfo As AutoRefreshFileInfo
            If gStrDtPre = "Dt" Then
                fileInfo = gRaoFileProvider.EtudeProvider.GetPreselectionEtude(gActe.Nature.Code.NatureSousNature, gStrNumPre, True)
            Else
                fileInfo = gRaoFileProvider.EtudeProvider.GetPreselectionFichorga(gActe.Nature.Code.NatureSousNature, gStrNumPre, True)
            End If


            ' Code page 28591 is ISO-8859-1 (Latin-1).
            Dim strTmp = FileHelper.GetFic(fileInfo.FullName, System.Text.Encoding.GetEncoding(28591))

            ' CRLF is reduced to CR so splitting on CR gives one entry per line.
            strTmp = strTmp.Replace(vbCrLf, vbCr)
            gTabPreSelect = StringEx.Split(strTmp, vbCr, StringSplitOptions.None)
            ReDim gTabMenuPreSelect(gTabPreSelect.Length - 1)


            'CHARGE LES MENUS

            Dim i As Integer
            For i = 0 To gTabPreSelect.Length - 1
                Dim tabTmp() As String
                tabTmp = StringEx.Split(gTabPreSelect(i), ";", StringSplitOptions.None)
                ' The first field gives the key, for example "MN=Vente;x" becomes "$Vente$".
                gTabMenuPreSelect(i) = "$" & tabTmp(0).Replace("MN=", "") & "$"
            Next

        End If

    End Sub



End Module
