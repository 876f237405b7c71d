' Wraps report e-mailing for a data table in two modes: an interactive dialog and an unattended
' send. Both use the product, report, export-path and log settings given to a constructor, plus
' any report headers collected through AddReportHeader beforehand. ShowEmailDialog hands
' everything to EmailReportForm and copies the server and sender the user entered back into the
' fields, so a later unattended send reuses them. SendMailInScheduleMode exports the table into a
' time-stamped subfolder of ExportPath through the helper, locates the exported file and passes it
' to SendEmail for SMTP delivery, optionally zipped, then deletes the subfolder. Errors are
' written to ErrorLogFileName and reported as an EMailStaus value rather than thrown.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Drawing.Graphics
Imports System
Imports System.IO
Imports System.ComponentModel
Imports System.Text
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports System.Net.Mail

Imports Contacts

Namespace Pelvera.DirectoryServices
    Public Class Mailer

	''' <summary>
	''' Passed as the source tag in every WriteToLogFile call below, leading space included.
	''' </summary>
	Const ClassName As String = " Pelvera.DirectoryServices.Mailer"

        '   Variable declaration

        Dim IsevalPeriod As Boolean
        ''' <summary>
        ''' This count and the flag above are only passed through, to the dialog and to the export
        ''' helper; nothing in this class reads them.
        ''' </summary>
        Dim EvalRecordCount As Integer
        ''' <summary>
        ''' Log file passed to every WriteToLogFile call, so all failures of this class end up in
        ''' one file.
        ''' </summary>
        Dim ErrorLogFileName As String

        ''' <summary>
        ''' Root under which each unattended send creates a time-stamped subfolder and later deletes
        ''' it.
        ''' </summary>
        Dim ExportPath As String
        ''' <summary>
        ''' Base name of the exported file. SendMailInScheduleMode rewrites this field in place, so
        ''' later sends and dialogs see the cleaned name.
        ''' </summary>
        Dim ReportName As String
        Dim ProductLongName As String

        Dim ProductShortName As String

        Dim ProductShortVersion As String
        ''' <summary>
        ''' Server and sender come from the longer constructors, the properties, or a confirmed
        ''' dialog; an unattended send fails while either is empty.
        ''' </summary>
        Dim m_SMTPServerName As String
        Dim m_FromAddress As String
        ''' <summary>
        ''' Stays Nothing until the first AddReportHeader call; the same dictionary instance, or
        ''' Nothing, is handed to the dialog and to the export helper.
        ''' </summary>
        Dim m_ReportHeaders As Dictionary(Of String, String)


#Region " Constructor "
        '   CALLED AT INITIALIZATION TIME


        Public Sub New(ByVal ProductLongName As String, ByVal ProductShortName As String, ByVal ProductShortVersion As String, ByVal ReportName As String, ByVal ExportPath As String, ByVal ErrorLogFileName As String, ByVal ISeValVersion As Boolean, ByVal evalRecordCount As Integer)

            '   Constructor of the clas

            Me.ProductLongName = ProductLongName

            Me.ProductShortName = ProductShortName

            Me.ProductShortVersion = ProductShortVersion
            Me.ReportName = ReportName
            Me.ExportPath = ExportPath
            Me.ErrorLogFileName = ErrorLogFileName

            Me.IsevalPeriod = ISeValVersion
            Me.EvalRecordCount = evalRecordCount

        End Sub

        ''' <summary>
        ''' Adds the SMTP server name; the argument is ByRef but only read.
        ''' </summary>
        Public Sub New(ByVal ProductLongName As String, ByVal ProductShortName As String, ByVal ProductShortVersion As String, ByVal ReportName As String, ByVal ExportPath As String, ByVal ErrorLogFileName As String, ByVal ISeValVersion As Boolean, ByVal evalRecordCount As Integer, ByRef SMTPServerName As String)

            '   Constructor of the clas

            Me.ProductLongName = ProductLongName

            Me.ProductShortName = ProductShortName

            Me.ProductShortVersion = ProductShortVersion
            Me.ReportName = ReportName
            Me.ExportPath = ExportPath
            Me.ErrorLogFileName = ErrorLogFileName

            Me.IsevalPeriod = ISeValVersion
            Me.EvalRecordCount = evalRecordCount
            Me.m_SMTPServerName = SMTPServerName

        End Sub

        ''' <summary>
        ''' Adds the sender address as well, so SendMailInScheduleMode can run without setting the
        ''' properties first.
        ''' </summary>
        Public Sub New(ByVal ProductLongName As String, ByVal ProductShortName As String, ByVal ProductShortVersion As String, ByVal ReportName As String, ByVal ExportPath As String, ByVal ErrorLogFileName As String, ByVal ISeValVersion As Boolean, ByVal evalRecordCount As Integer, ByRef SMTPServerName As String, ByRef FromAddress As String)

            '   Constructor of the clas

            Me.ProductLongName = ProductLongName

            Me.ProductShortName = ProductShortName

            Me.ProductShortVersion = ProductShortVersion
            Me.ReportName = ReportName
            Me.ExportPath = ExportPath
            Me.ErrorLogFileName = ErrorLogFileName

            Me.IsevalPeriod = ISeValVersion
            Me.EvalRecordCount = evalRecordCount
            Me.m_SMTPServerName = SMTPServerName
            Me.m_FromAddress = FromAddress

        End Sub

#End Region

#Region "Public Parameters"

        ''' <summary>
        ''' Read by SendMailInScheduleMode when it picks the server passed to SendEmail, so setting
        ''' it changes the next send.
        ''' </summary>
        Public Property SMTPServerName() As String
            Get
                Return m_SMTPServerName
            End Get
            Set(ByVal value As String)
                m_SMTPServerName = value
            End Set
        End Property

        Public Property FromAddress() As String
            Get
                Return m_FromAddress
            End Get
            Set(ByVal value As String)
                m_FromAddress = value
            End Set
        End Property


#End Region

#Region "Public Function"

        ''' <summary>
        ''' Adds the report header.
        ''' </summary>
        ''' <param name="HeaderName">Name of the header.</param>
        ''' <param name="HeaderValue">The header value.</param>
        ''' <remarks></remarks>
        Public Sub AddReportHeader(ByVal HeaderName As String, ByVal HeaderValue As String)
            ' Headers must be added before ShowEmailDialog or SendMailInScheduleMode, since both
            ' pass the dictionary on at call time.
            Try

                ' A null or empty name or value is skipped without logging.
                If Not String.IsNullOrEmpty(HeaderName) AndAlso Not String.IsNullOrEmpty(HeaderValue) Then
                    If m_ReportHeaders Is Nothing Then
                        m_ReportHeaders = New Dictionary(Of String, String)
                    End If
                    ' Dictionary.Add throws on a duplicate key; the catch logs it and the first
                    ' value stays. Adding "Domain" twice keeps the first value.
                    m_ReportHeaders.Add(HeaderName, HeaderValue)
                End If

            Catch ex As Exception
                Contacts.DirectoryServiceHelper.WriteToLogFile(ClassName, "AddReportHeader", ex.Message, ErrorLogFileName, 0)
            End Try

        End Sub

        ''' <summary>
        ''' Shows the email dialog.
        ''' </summary>
        ''' <param name="SourceDataTable">The source data table.</param>
        ''' <returns>Pelvera.DirectoryServices.EMailStaus.</returns>
        ''' <remarks></remarks>
        Public Function ShowEmailDialog(ByVal SourceDataTable As DataTable) As Pelvera.DirectoryServices.EMailStaus

            Try
                ' None is only the starting value; each path below overwrites it with Cancel,
                ' Success or Failure.
                ShowEmailDialog = EMailStaus.None
                '   Check the SourceDataTable Value and proceed the function 
                If SourceDataTable IsNot Nothing Then

                    ' A fresh form per call, so nothing entered in an earlier dialog carries over
                    ' except what was copied back into the fields.
                    Dim objSendMail As New Contacts.EmailReportForm

                    With objSendMail
                        .IsevalPeriod = IsevalPeriod
                        .EvalRecordCount = EvalRecordCount
                        .ErrorLogFileName = ErrorLogFileName
                        .ExportPath = ExportPath
                        .ReportName = ReportName
                        .ProductLongName = ProductLongName
                        .ProductShortName = ProductShortName
                        .ProductShortVersion = ProductShortVersion
                        .SMTPServerName = m_SMTPServerName
                        .FromAddress = m_FromAddress
                        ' Passed by reference; the form sees the same dictionary, or Nothing if no
                        ' header was added.
                        .ReportHeaders = m_ReportHeaders
                        .ReportDataTable = SourceDataTable

                        '   show the e-mail dialog

                        Dim Value As DialogResult = .ShowDialog()

                        '   Check whether the dialog box was cancelled

                        If Value = DialogResult.Cancel Then
                            ShowEmailDialog = DirectoryServices.EMailStaus.Cancel
                        Else
                            'SMTP Server name and From address in the dialog is updated in the variable.
                            m_SMTPServerName = .SMTPServerName
                            ' Any result other than Cancel counts as Success and copies the form's
                            ' server and sender into the fields for later sends.
                            m_FromAddress = .FromAddress
                            ShowEmailDialog = DirectoryServices.EMailStaus.Success

                        End If
                        .Dispose()
                    End With
                Else
                    ' A null table opens no dialog; it is logged and returns Failure.
                    DirectoryServiceHelper.WriteToLogFile(ClassName, "ShowCheckNameDialog", "Report Datatable cannot be nothing", ErrorLogFileName, 0)
                    ShowEmailDialog = DirectoryServices.EMailStaus.Failure
                End If

            Catch ex As Exception
                '   catch the exception when an error caused 
                DirectoryServiceHelper.WriteToLogFile(ClassName, "ShowCheckNameDialog", ex.Message, ErrorLogFileName, 0)
                ShowEmailDialog = DirectoryServices.EMailStaus.Failure
            End Try
        End Function

        ''' <summary>
        ''' Sends the mail in schedule mode.
        ''' </summary>
        ''' <param name="SourceDataTable">The source data table.</param>
        ''' <param name="ToAddress">The to address.</param>
        ''' <param name="MailSubject">The mail subject.</param>
        ''' <param name="MailBodyText">The mail body text.</param>
        ''' <param name="AttachmentFormat">The attachment format.</param>
        ''' <param name="IsZipNeed">if set to <c>true</c> [is zip need].</param>
        ''' <returns>Pelvera.DirectoryServices.EMailStaus.</returns>
        ''' <remarks></remarks>
        Public Function SendMailInScheduleMode(ByVal SourceDataTable As DataTable, ByVal ToAddress As String, ByVal MailSubject As String, ByVal MailBodyText As String, ByVal AttachmentFormat As String, ByVal IsZipNeed As Boolean) As Pelvera.DirectoryServices.EMailStaus
            Dim AttachmentFile As String
            Dim ErrorMessage As String = String.Empty
            Dim rootFolderName As String
            Dim CurrentTime As String
            ' Starts at Success and is lowered to Failure by each failing branch below.
            Dim SendStatus As EMailStaus = EMailStaus.Success
            Try

                '   Check the smtp server name 

                If Not String.IsNullOrEmpty(m_SMTPServerName) Then


                    '   function condition: smtp server name is avilable and please enter from and to adress then the condition will proceed.

                    If Not String.IsNullOrEmpty(m_FromAddress) = True And Not String.IsNullOrEmpty(ToAddress) = True Then

                        '   Create a temporary folder to save the attachment file. 

                        rootFolderName = Now.ToString("MM") + "-" + Now.ToString("dd") + "-" + Now.ToString("yyyy") + "-" + Now.ToString("HH") + "-" + Now.ToString("mm") + "-" + Now.ToString("ss")

                        ' The stamp has the form MM-dd-yyyy-HH-mm-ss with one-second resolution,
                        ' so two sends started in the same second use the same subfolder.
                        CurrentTime = rootFolderName

                        ' An empty report name returns Failure. Empty server or address settings
                        ' are logged and also return Failure.
                        If String.IsNullOrEmpty(ReportName) Then
                            DirectoryServiceHelper.WriteToLogFile(ClassName, "SendMailInScheduleMode", "Report Name cannot be empty.", ErrorLogFileName, 0)
                            Return DirectoryServices.EMailStaus.Failure
                        Else
                            ' Replaces characters that would split or break the file path. For
                            ' example "Users: A/B" becomes "Users- A-B".
                            ReportName = ReportName.Replace(":", "-")
                            ReportName = ReportName.Replace("/", "-")
                            ReportName = ReportName.Replace("=", "-")
                            ReportName = ReportName.Replace("\", "-")
                        End If


                        ' Exports the table into ExportPath\stamp in the requested format; the
                        ' file name is expected to come from ReportName.
                        Contacts.DirectoryServiceHelper.ShowReportViewerInNonInteractiveMode(SourceDataTable, System.IO.Path.Combine(ExportPath, CurrentTime), AttachmentFormat, ProductLongName, ProductShortVersion, ProductShortName, ErrorLogFileName, ExportPath, ReportName, IsevalPeriod, EvalRecordCount, m_ReportHeaders)

                        ' Expected paths: ExportPath "Exports", ReportName "Users" and format
                        ' "pdf" give Exports\stamp\Users.pdf and Exports\stamp\Users.zip.
                        AttachmentFile = ExportPath & "\" & CurrentTime & "\" & ReportName & "." & AttachmentFormat
                        Dim ZipFile As String = ExportPath & "\" & CurrentTime & "\" & ReportName & ".zip"

                        If Not IO.Directory.Exists(ExportPath) Then
                            IO.Directory.CreateDirectory(ExportPath)
                        End If

                        ' If the export used another name or a nested folder, the first file with
                        ' the format's extension anywhere under the subfolder is taken instead.
                        If Not System.IO.File.Exists(AttachmentFile) Then
                            ' If the export created no subfolder, GetFiles throws and the outer
                            ' catch returns Failure.
                            Dim AttachemntFiles() As String = IO.Directory.GetFiles(ExportPath & "\" & CurrentTime, "*." & AttachmentFormat, IO.SearchOption.AllDirectories)
                            For Each AttachemntFiles_Loopitem As String In AttachemntFiles

                                AttachmentFile = AttachemntFiles_Loopitem

                                ' Swaps the extension for zip: "...\sub\Users.pdf" has its three
                                ' characters after the last dot removed, giving
                                ' "...\sub\Users.zip".
                                ZipFile = AttachmentFile.Remove(AttachmentFile.LastIndexOf(".") + 1, AttachmentFormat.Length) & "zip"

                                Exit For
                            Next
                        End If


                        ' The sender is also passed as the display name, and ErrorMessage comes
                        ' back ByRef with the failure text.
                        If SendEmail(m_FromAddress, ToAddress, MailSubject, MailBodyText, AttachmentFormat, SMTPServerName, AttachmentFile, IsZipNeed, ZipFile, ErrorMessage, m_FromAddress) Then
                            m_SMTPServerName = SMTPServerName
                            m_FromAddress = m_FromAddress
                        Else
                            ' SendEmail has already logged the details; the message is logged
                            ' again here under this method's name.
                            SendStatus = EMailStaus.Failure
                            If Not String.IsNullOrEmpty(ErrorMessage) Then
                                DirectoryServiceHelper.WriteToLogFile(ClassName, "SendMailInScheduleMode", ErrorMessage, ErrorLogFileName, 0)
                            End If
                        End If

                        ' Reached after both success and failure of SendEmail, so the exported and
                        ' zipped files do not pile up under ExportPath.
                        If IO.Directory.Exists(ExportPath & "\" & CurrentTime) Then
                            IO.Directory.Delete(ExportPath & "\" & CurrentTime, True)
                        End If
                    Else
                        Contacts.DirectoryServiceHelper.WriteToLogFile(ClassName, "SendMailInScheduleMode", "From/To address cannot be empty.", ErrorLogFileName, 0)
                        SendStatus = EMailStaus.Failure
                    End If

                Else
                    Contacts.DirectoryServiceHelper.WriteToLogFile(ClassName, "SendMailInScheduleMode", "SMTP server name cannot be empty.", ErrorLogFileName, 0)
                    SendStatus = EMailStaus.Failure
                End If
                ' Reaching this line returns Success only when SendEmail returned True. An empty
                ' server name or address, or a False result from SendEmail, returns Failure and
                ' is also written to the error log.
                Return SendStatus
            Catch ex As Exception
                ' Any exception, including one from the export or file lookup, ends as Failure;
                ' the time-stamped subfolder is then left in place.
                Contacts.DirectoryServiceHelper.WriteToLogFile(ClassName, "SendMailInScheduleMode", ex.Message, ErrorLogFileName, 0)
                Return EMailStaus.Failure
            End Try
        End Function


#End Region

#Region "Private Function"

        ''' <summary>
        ''' Builds a MailMessage with plain and HTML views, each carrying a product footer, attaches
        ''' the file or its zip, and sends it through SmtpClient. Returns True only when Send
        ''' completes; on every path the collected failure text is returned through
        ''' SendReportFailedMessage.
        ''' </summary>
        Private Function SendEmail(ByVal From As String, ByVal [To] As String, ByVal Subject As String, ByVal Body As String, ByVal AttachmentFormat As String, ByVal SmtpServer As String, ByVal AttachmentFile As String, ByVal IsNeedToZipAttachment As Boolean, ByVal AttachmentZippedFileName As String, Optional ByRef SendReportFailedMessage As String = "", Optional ByVal DisplayName As String = "") As Boolean

            ' The function will send emails with AttachmentFile as attachment

            Dim objException As String = ""

            SendEmail = False

            Dim objMessage As String = ""
            ' Recipient separator for the To string.
            Dim objSplit As Char = ";"
            Dim errorText As String = ""
            Dim FailedMessage As Text.StringBuilder
            ' The HTML footer is appended only to the HTML view; the plain-text footer below,
            ' preceded by three line breaks, goes only to the plain view.
            Dim footerHTML As String = "<br /><br /><br /><hr color=""#0000ff"" style=""font-size: 12pt; font-family: Times New Roman"" /><span style=""font-size: 10pt; font-family: Tahoma"">This is automatically generated mail from " & ProductLongName & " v" & ProductShortVersion & " (" & ProductShortName & "). Please visit </span><a href=""http://www.product-updates.example/""><span style=""font-size: 10pt; font-family: Tahoma"">www.product-updates.example</span></a><span style=""font-size: 10pt; font-family: Tahoma"">" & " for updates and more products.</span>"

            Dim footerText As String = vbCrLf & vbCrLf & vbCrLf & "This is automatically generated mail from " & ProductLongName & " " & ProductShortVersion & " (" & ProductShortName & "). Please visit www.product-updates.example for updates and more products."

            Try

                Dim objZip As Boolean = False

                ' An empty server name is replaced by the literal host name "Default" and handed
                ' to SmtpClient.
                If String.IsNullOrEmpty(SmtpServer) Then SmtpServer = "Default"

                objException = SmtpServer

                If Not String.IsNullOrEmpty(objException) Then
                    Dim objMail As MailMessage = New MailMessage
                    If Not String.IsNullOrEmpty(DisplayName) Then
                        ' Without a display name, the address itself is used as the display name.
                        objMail.From() = New MailAddress(From, DisplayName)
                    Else
                        objMail.From() = New MailAddress(From, From)
                    End If
                    ' Two addresses joined by ";" and a trailing ";" give two recipients; the
                    ' empty piece after the last separator is skipped.
                    For Each TO_Loopitem As String In [To].Split(objSplit)
                        If Not String.IsNullOrEmpty(TO_Loopitem) Then
                            objMail.To.Add(TO_Loopitem)
                        End If
                    Next
                    objMail.Subject() = Subject
                    ' Null content type parameters leave encoding to the AlternateView defaults.
                    Dim plainView As AlternateView = AlternateView.CreateAlternateViewFromString(Body & footerText, Nothing, System.Net.Mime.MediaTypeNames.Text.Plain)
                    ' Only line feeds are replaced, so "Line1" CR LF "Line2" becomes "Line1" CR
                    ' "<br />Line2" in the HTML view.
                    Dim formattedBody As String = Body.Replace(vbLf, "<br />")
                    Dim htmlView As AlternateView = AlternateView.CreateAlternateViewFromString(formattedBody & footerHTML, Nothing, System.Net.Mime.MediaTypeNames.Text.Html)

                    Dim logoMemoryStream As MemoryStream = New MemoryStream()
                    Dim frm As New Contacts.EmailReportForm
                    frm.PicPelveraLogo.Image.Save(logoMemoryStream, frm.PicPelveraLogo.Image.RawFormat)
                    Dim logo() As Byte = logoMemoryStream.ToArray()
                    Dim logoStream As New MemoryStream(logo)

                    objMail.AlternateViews.Add(plainView)
                    objMail.AlternateViews.Add(htmlView)
                    objMail.Body = Body

                    If IsNeedToZipAttachment Then
                        ' The zip is attached only when requested and the helper reports success;
                        ' otherwise the original file is attached.
                        objZip = Contacts.DirectoryServiceHelper.ZipFilesAndFolders(AttachmentFile, AttachmentZippedFileName, ErrorLogFileName)
                    End If

                    Dim objAttachment As Attachment

                    If objZip = True Then
                        ' The Attachment constructor opens the file, so a missing file throws here
                        ' and the outer catch returns False.
                        objAttachment = New Attachment(AttachmentZippedFileName)
                    Else
                        objAttachment = New Attachment(AttachmentFile)
                    End If

                    objMail.Attachments.Add(objAttachment)
                    Dim objSMTP As SmtpClient = Nothing
                    Try
                        objSMTP = New SmtpClient(objException)
                        objSMTP.Send(objMail)
                        SendEmail = True
                        ' Cleared after a successful send, before the Finally block disposes the
                        ' message.
                        objMail.Attachments.Clear()
                    Catch ex As SmtpFailedRecipientsException
                        SendEmail = False
                        DirectoryServiceHelper.WriteToLogFile(ClassName, "SendEmail - SMTPException", ex.Message, ErrorLogFileName, 0)

                        objMessage = "Failed to deliver message to following recipients."

                        ' Each failed recipient is logged separately and appended on its own line
                        ' to the text returned to the caller.
                        For i As Integer = 0 To ex.InnerExceptions.Length - 1
                            DirectoryServiceHelper.WriteToLogFile(ClassName, "SendEmail - Failed to deliver message to " + ex.InnerExceptions(i).FailedRecipient, ex.Message, ErrorLogFileName, 0)
                            objMessage = objMessage + vbCrLf + ex.InnerExceptions(i).FailedRecipient
                        Next

                    Catch ex As SmtpException
                        SendEmail = False
                        objMessage += ex.Message
                        DirectoryServiceHelper.WriteToLogFile(ClassName, "SendEmail - SMTPException", ex.Message, ErrorLogFileName, 0)

                    Catch ex As Exception
                        SendEmail = False
                        objMessage += ex.Message
                        DirectoryServiceHelper.WriteToLogFile(ClassName, "SendEmail", ex.Message, ErrorLogFileName, 0)

                    Finally
                        ' Disposing the attachment releases its file handle, which lets the caller
                        ' delete the time-stamped subfolder afterwards.
                        objAttachment.Dispose()
                        objMail.Dispose()
                        If objSMTP IsNot Nothing Then objSMTP.Dispose()
                    End Try
                    'Free up all used resources
                    logoStream.Dispose()
                    ' Frees the stream and the form used to read the logo image.
                    logoMemoryStream.Dispose()
                    frm.Dispose()
                Else
                    objMessage += "SMTP Server name is not set. Go to Tools menu and click E-mail Settings to Enter SMTP Server name."
                    DirectoryServiceHelper.WriteToLogFile(ClassName, "SendEmail", "SMTP Server name is not set. Go to Tools menu and click E-mail Settings to Enter SMTP Server name.", ErrorLogFileName, 0)
                    SendEmail = False
                End If

            Catch ex As Exception
                SendEmail = False
                objMessage += ex.Message
                DirectoryServiceHelper.WriteToLogFile(ClassName, "SendEmail", ex.Message, ErrorLogFileName, 0)
            Finally
                ' Runs on every path, so the caller receives the text even when building the
                ' message failed, for example on a malformed From address.
                SendReportFailedMessage = objMessage
            End Try


            ' Any non-empty failure text is logged once more as a single entry.
            If Not String.IsNullOrEmpty(objMessage) Then
                DirectoryServiceHelper.WriteToLogFile(ClassName, "SendEmail", objMessage, ErrorLogFileName, 0)
            End If
        End Function

#End Region


    End Class

End Namespace
