' Opens a shared Outlook calendar, inbox or task folder through COM automation, steered by the
' positional arguments in gCmdArgs. Argument 1 names the mailbox unless a fixed text file supplies
' it. Argument 2 picks the folder, argument 3 carries an item's entry ID, and arguments 4 and 5
' fill the CodeDossier and CodeClient properties on appointments. Argument 6 set to "1" asks for a
' new item. With no entry ID the folder itself is shown; otherwise the matching item is found and
' displayed.
#Region "Imports"
Imports Microsoft.Office.Interop
Imports System.IO
#End Region ' Imports

Friend Module ModOutlook
    Private log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(ModOutlook))

    ''' <summary>
    ''' Returns 0 when the automation steps finish and 1 when any exception reaches the outer
    ''' handler, so callers can use it as an exit code.
    ''' </summary>
    Public Function DoOutlook() As Integer

        Dim Recipien As Outlook.Recipient
        Dim oFolder As Outlook.MAPIFolder
        Dim oAppointment As Outlook.AppointmentItem
        Dim oTask As Outlook.TaskItem
        Dim oMail As Outlook.MailItem


        Try
            Dim oApp As Outlook.Application
            oApp = CType(CreateObject("Outlook.Application"), Outlook.Application)
            Dim oNameSpace As Outlook.NameSpace
            oNameSpace = oApp.GetNamespace("MAPI")

            ' When the text file exists its content takes precedence over argument 1 as the
            ' mailbox whose shared folders are opened.
            If File.Exists("C:\Pelvimex\Authentic\exe\OUTLOOKADDR.txt") Then
                Dim mailbox As String
                mailbox = ModFile.GetFic("C:\Pelvimex\Authentic\exe\OUTLOOKADDR.txt")
                Recipien = oNameSpace.CreateRecipient(mailbox)
            Else
                Recipien = oNameSpace.CreateRecipient(gCmdArgs(1))
            End If

            ' Argument 2 maps "1" to the calendar, "2" to the inbox and "3" to the task folder;
            ' the later branches on item type rely on the same mapping.
            If gCmdArgs(2) = "1" Then
                oFolder = CType(oNameSpace.GetSharedDefaultFolder(Recipien, Outlook.OlDefaultFolders.olFolderCalendar), Outlook.MAPIFolder)
            End If
            If gCmdArgs(2) = "2" Then
                oFolder = CType(oNameSpace.GetSharedDefaultFolder(Recipien, Outlook.OlDefaultFolders.olFolderInbox), Outlook.MAPIFolder)
            End If
            If gCmdArgs(2) = "3" Then
                oFolder = CType(oNameSpace.GetSharedDefaultFolder(Recipien, Outlook.OlDefaultFolders.olFolderTasks), Outlook.MAPIFolder)
            End If

            ' An empty argument 3 means no particular item is wanted, so only the folder window is
            ' shown.
            If gCmdArgs(3) = "" Then
                oFolder.Display()
            Else
                Dim Cpt As Integer
                ' New items come from Items.Add, which creates the folder's default item type. The
                ' CodeDossier and CodeClient properties are written only when the new item already
                ' defines them.
                If gCmdArgs(6) = "1" Then
                    If gCmdArgs(2) = "1" Then
                        oAppointment = CType(oFolder.Items.Add, Outlook.AppointmentItem)
                        If Not oAppointment.UserProperties("CodeDossier") Is Nothing Then
                            oAppointment.UserProperties("CodeDossier").Value = gCmdArgs(4)
                        End If
                        If Not oAppointment.UserProperties("CodeClient") Is Nothing Then
                            oAppointment.UserProperties("CodeClient").Value = gCmdArgs(5)
                        End If
                        oAppointment.Display()
                    End If
                    If gCmdArgs(2) = "2" Then
                        oMail = CType(oFolder.Items.Add, Outlook.MailItem)
                        oMail.Display()
                    End If
                    If gCmdArgs(2) = "3" Then
                        oTask = CType(oFolder.Items.Add, Outlook.TaskItem)
                        oTask.Display()
                    End If
                Else
                    ' Outlook collections are 1-based, so the loop runs from Count down to 1 and
                    ' leaves at the first match.
                    For Cpt = oFolder.Items.Count To 1 Step -1
                        If gCmdArgs(2) = "1" Then
                            oAppointment = CType(oFolder.Items.Item(Cpt), Outlook.AppointmentItem)
                            Try
                                ' Argument 3 is decoded from Base64 and rendered as uppercase hex
                                ' without dashes; bytes 0A FF become "0AFF". An item matches if
                                ' its EntryID equals argument 3, ends the hex string, or its last
                                ' seven characters plus "00" end it. Invalid Base64 or an EntryID
                                ' shorter than seven characters throws into the inner handler,
                                ' which skips that item.
                                Dim b() As Byte = Convert.FromBase64String(gCmdArgs(3))
                                Dim sb As String = BitConverter.ToString(b, 0, b.Length)
                                sb = sb.Replace("-", "")

                                If oAppointment.EntryID = gCmdArgs(3) Or sb.EndsWith(oAppointment.EntryID) OrElse sb.EndsWith(oAppointment.EntryID.Substring(oAppointment.EntryID.Length - 7) & "00") Then
                                    ' Properties are only touched when the appointment carries
                                    ' user properties.
                                    If oAppointment.UserProperties.Count > 0 Then
                                        If Not oAppointment.UserProperties("CodeDossier") Is Nothing Then
                                            oAppointment.UserProperties("CodeDossier").Value = gCmdArgs(4)
                                        End If
                                        If Not oAppointment.UserProperties("CodeClient") Is Nothing Then
                                            oAppointment.UserProperties("CodeClient").Value = gCmdArgs(5)
                                        End If
                                    End If
                                    oAppointment.Display()
                                    Exit For
                                End If
                            Catch ex As Exception

                            End Try

                        End If
                        If gCmdArgs(2) = "2" Then
                            ' Items in the inbox that are not MailItem objects are passed over
                            ' without being compared.
                            If TypeOf oFolder.Items.Item(Cpt) Is Outlook.MailItem Then
                                oMail = CType(oFolder.Items.Item(Cpt), Outlook.MailItem)
                                Try
                                    Dim b() As Byte = Convert.FromBase64String(gCmdArgs(3))
                                    Dim sb As String = BitConverter.ToString(b, 0, b.Length)
                                    sb = sb.Replace("-", "")

                                    ' Writes the decoded hex form to the trace for every mail item
                                    ' compared.
                                    WriteTrace(sb)
                                    If oMail.EntryID = gCmdArgs(3) OrElse sb.EndsWith(oMail.EntryID) OrElse sb.EndsWith(oMail.EntryID.Substring(oMail.EntryID.Length - 7) & "00") Then
                                        oMail.Display()
                                        Exit For
                                    End If
                                Catch ex As Exception

                                End Try

                            End If
                        End If
                        If gCmdArgs(2) = "3" Then
                            oTask = CType(oFolder.Items.Item(Cpt), Outlook.TaskItem)
                            Try
                                Dim b() As Byte = Convert.FromBase64String(gCmdArgs(3))
                                Dim sb As String = BitConverter.ToString(b, 0, b.Length)
                                sb = sb.Replace("-", "")

                                If oTask.EntryID = gCmdArgs(3) Or sb.EndsWith(oTask.EntryID) OrElse sb.EndsWith(oTask.EntryID.Substring(oTask.EntryID.Length - 7) & "00") Then
                                    oTask.Display()
                                    Exit For
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                End If
            End If

            ' 0 is also returned when no item matched, in which case nothing is displayed.
            Return 0

        Catch ex As Exception
            ' Shows the message and stack trace to the user before reporting failure.
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            Return 1
        End Try
Fin:
    End Function


End Module
