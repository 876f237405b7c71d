' Emails a report exported from the caller's data table. The caller sets the write-only properties
' before showing the form. The Activated handler fills the fields once. The Send handler then
' resolves the addresses, exports the report into a new time-stamped folder under ExportPath,
' finds the exported file and passes it to SendEmail. SendEmail zips the file if asked, sends it
' through SmtpClient and reports any failure. Address text containing "@" is used as typed; any
' other text goes to the directory lookup. Errors are written to the error log through
' DirectoryServiceHelper and are not rethrown. After an OK result, the caller can read back
' SMTPServerName and FromAddress.
Imports System.Net.Mail
Namespace Contacts
Friend Class EmailReportForm
    ''' <summary>
    ''' Passed as the module argument to every log write made by this form, so log entries can be
    ''' traced to it.
    ''' </summary>
    Private Const ModuleName = "E_MailWindow"
    Private m_ReportDataTable As DataTable
    Shared s_Value As String
    ''' <summary>
    ''' Activated fires every time the form regains focus, so this flag keeps the field setup from
    ''' overwriting the user's edits after the first time.
    ''' </summary>
    Private m_IsActivated As Boolean
    Private m_IsEvalPeriod As Boolean
    Private m_EvalRecordCount As Integer
    Private m_ErrorLogFileName As String
    Private m_ExportPath As String
    Private m_ReportName As String
    Private m_ProductLongName As String
    Private m_ProductShortName As String
    Private m_ProductShortVersion As String
    ''' <summary>
    ''' Seeded by the caller and shown in the text box on first activation; it is overwritten only
    ''' after a send succeeds.
    ''' </summary>
    Private m_SMTPServerName As String
    ''' <summary>
    ''' Same pattern as the server name: shown on first activation if non-empty, and replaced by the
    ''' resolved sender address only after a successful send.
    ''' </summary>
    Private m_FromAddress As String
    Private m_ReportHeaders As Dictionary(Of String, String)
    Public WriteOnly Property ReportDataTable() As DataTable
        Set(ByVal value As DataTable)
            m_ReportDataTable = value
        End Set
    End Property
    Public WriteOnly Property ReportName() As String
        Set(ByVal value As String)
            m_ReportName = value
        End Set
    End Property
    Public WriteOnly Property ProductLongName() As String
        Set(ByVal value As String)
            m_ProductLongName = value
        End Set
    End Property
    Public WriteOnly Property ProductShortName() As String
        Set(ByVal value As String)
            m_ProductShortName = value
        End Set
    End Property
    Public WriteOnly Property ProductShortVersion() As String
        Set(ByVal value As String)
            m_ProductShortVersion = value
        End Set
    End Property
    ''' <summary>
    ''' The value arrives as a String and is converted with CBool, so "True", "False" or numeric
    ''' text work; any other text throws InvalidCastException in the setter.
    ''' </summary>
    Public WriteOnly Property IsevalPeriod() As String
        Set(ByVal value As String)
            m_IsEvalPeriod = CBool(value)
        End Set
    End Property
    Public WriteOnly Property EValRecordCount() As Integer
        Set(ByVal value As Integer)
            m_EvalRecordCount = value
        End Set
    End Property
    Public WriteOnly Property ExportPath() As String
        Set(ByVal value As String)
            m_ExportPath = value
        End Set
    End Property
    Public WriteOnly Property ErrorLogFileName() As String
        Set(ByVal value As String)
            m_ErrorLogFileName = value
        End Set
    End Property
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
    Public WriteOnly Property ReportHeaders() As Dictionary(Of String, String)
        Set(ByVal value As Dictionary(Of String, String))
            m_ReportHeaders = value
        End Set
    End Property
    ''' <summary>
    ''' Checks only that each field is non-empty after trimming, in the order server, From, To. The
    ''' first empty field gets a balloon tip and stops the check, so only one tip shows at a time.
    ''' Address format is checked later by GetFromAddress and GetToAddress.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        If Trim(SmtpServerTextBox.Text) = "" Then
            MyClass.ShowToolTip(("Enter SMTP server name."), SmtpServerTextBox, m_ProductShortName, ToolTipIcon.Info)
            MyClass.ShowToolTip(("Enter SMTP server name."), SmtpServerTextBox, m_ProductShortName, ToolTipIcon.Info)
            Return False
        End If
        If FromAddressTextBox.Text.Trim() = "" Then
            MyClass.ShowToolTip(("Enter a value for From address."), FromAddressTextBox, m_ProductShortName, ToolTipIcon.Info)
            MyClass.ShowToolTip(("Enter a value for From address."), FromAddressTextBox, m_ProductShortName, ToolTipIcon.Info)
            Return False
        End If
        If ToAddressTextBox.Text.Trim() = "" Then
            MyClass.ShowToolTip(("Enter a value for To address."), ToAddressTextBox, m_ProductShortName, ToolTipIcon.Info)
            MyClass.ShowToolTip(("Enter a value for To address."), ToAddressTextBox, m_ProductShortName, ToolTipIcon.Info)
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Runs these steps in order: validate, resolve the addresses, read the other fields, require
    ''' GetDisplayNames on the To box to return True, export, locate the file, send, then remove the
    ''' temporary folder. Any exception is logged and the form stays open.
    ''' </summary>
    Private Sub SendButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SendButton.Click
        Dim exportFormat, emailBody As String
        Dim adDirectory As Pelvera.DirectoryServices.ActiveDirectory
        Dim attachmentPath As String
        Dim compress As Boolean
        Dim errorMessage, senderAddress As String
        Dim smtpServer As String = String.Empty
        senderAddress = String.Empty
        Dim folderName, subject, fileName As String
        Dim toAddress As String = String.Empty
        subject = String.Empty
        errorMessage = String.Empty
        Try
            Dim zipPath As String
            If ValidateInput() = False Then
                Return
            End If
            smtpServer = SmtpServerTextBox.Text.Trim()
            ' Both Get functions show their own message on failure. Emptying the address here
            ' makes the guard below skip the export and send.
            If Not GetFromAddress(FromAddressTextBox, senderAddress) Then
                senderAddress = String.Empty
            End If
            If Not GetToAddress(ToAddressTextBox, toAddress) Then
                toAddress = String.Empty
            End If
            subject = SubjectTextBox.Text.Trim()
            emailBody = BodyTextBox.Text.Trim()
            ' This relies on Activated having selected index 0. If SelectedItem is Nothing,
            ' ToString throws and the catch below logs it. Lower case, as the export names its file.
            exportFormat = LCase(ExportFormatComboBox.SelectedItem.ToString())
            compress = CompressCheckBox.Checked
            adDirectory = New Pelvera.DirectoryServices.ActiveDirectory(m_ProductLongName, m_ProductShortName, m_ErrorLogFileName)
            If adDirectory.GetDisplayNames(ToAddressTextBox) Then
                If Not String.IsNullOrEmpty(smtpServer) AndAlso Not String.IsNullOrEmpty(senderAddress) And Not String.IsNullOrEmpty(toAddress) Then
                    ' Builds a folder name shaped like MM-dd-yyyy-HH-mm-ss, so each send gets its
                    ' own folder as long as sends are at least a second apart. Each part is read
                    ' from a separate Now call.
                    folderName = Now.ToString("MM") & "-" & Now.ToString("dd") & "-" &
                        Now.ToString("yyyy") & "-" & Now.ToString("HH") & "-" &
                        Now.ToString("mm") & "-" & Now.ToString("ss")
                    ' ":", "/" and "\" cannot appear in a Windows file name, and m_ReportName
                    ' becomes part of the attachment path.
                    m_ReportName = m_ReportName.Replace(":", "-")
                    m_ReportName = m_ReportName.Replace("/", "-")
                    m_ReportName = m_ReportName.Replace("=", "-")
                    m_ReportName = m_ReportName.Replace("\", "-")
                    ' Called with the time-stamped folder as its target. The path calculations
                    ' below assume the exported file lands directly in that folder.
                    DirectoryServiceHelper.ShowReportViewerInNonInteractiveMode(m_ReportDataTable, IO.Path.Combine(m_ExportPath, folderName), exportFormat, m_ProductLongName, m_ProductShortVersion, m_ProductShortName, m_ErrorLogFileName, m_ExportPath, m_ReportName, m_IsEvalPeriod, m_EvalRecordCount, m_ReportHeaders)
                    ' These are the expected paths. For example, ExportPath "C:\E", report "Sales"
                    ' and format "PDF" give "C:\E\<folder>\Sales.pdf" and
                    ' "C:\E\<folder>\Sales.zip".
                    attachmentPath = m_ExportPath & "\" & folderName & "\" & m_ReportName & "." & exportFormat
                    zipPath = m_ExportPath & "\" & folderName & "\" & m_ReportName & ".zip"

                    ' Creates ExportPath if it is missing. If the time-stamped folder itself is
                    ' missing, the GetFiles call below throws DirectoryNotFoundException, and the
                    ' outer Catch logs it.
                    If Not IO.Directory.Exists(m_ExportPath) Then
                        IO.Directory.CreateDirectory(m_ExportPath)

                    End If

                    ' Fallback for when the file is not at the expected name: search the folder
                    ' and its subfolders for files with the format's extension and take the first
                    ' one. If none is found, attachmentPath keeps the expected path; building the
                    ' Attachment then fails inside SendEmail, which reports the error itself.
                    If Not IO.File.Exists(attachmentPath) Then
                        Dim foundFiles As String() = IO.Directory.GetFiles(m_ExportPath & "\" & folderName, "*." & exportFormat, IO.SearchOption.AllDirectories)
                        For Each fileName In foundFiles
                            attachmentPath = fileName
                            ' The found file's extension is swapped for "zip". For example,
                            ' "C:\E\f\Sales.pdf" has 3 characters ("pdf") removed after the last
                            ' dot and becomes "C:\E\f\Sales.zip". This relies on the "*." &
                            ' exportFormat search pattern giving an extension of that same length.
                            zipPath = attachmentPath.Remove(attachmentPath.LastIndexOf(".") + 1, exportFormat.Length) & "zip"
                            Exit For
                        Next
                    End If

                    ' The raw From text is passed as the display name, so the sender appears as
                    ' the user typed it while the resolved address is used for delivery.
                    If MyClass.SendEmail(senderAddress, toAddress, subject, emailBody, exportFormat, smtpServer, attachmentPath, compress, zipPath, "", FromAddressTextBox.Text) Then
                        ' Only a successful send stores these values, so a caller reading the
                        ' properties after DialogResult OK gets settings known to work.
                        m_SMTPServerName = smtpServer
                        m_FromAddress = senderAddress
                        DialogResult = Windows.Forms.DialogResult.OK
                        Me.Close()
                    Else
                        If Not String.IsNullOrEmpty(errorMessage) Then
                            MessageBox.Show(errorMessage, "E-mail")
                        End If
                    End If
                    ' Me.Close does not leave this method, so the temporary folder is deleted
                    ' recursively after both success and failure. SendEmail's Finally has already
                    ' disposed the attachment, which releases its file handle.
                    If IO.Directory.Exists(m_ExportPath & "\" & folderName) Then
                        IO.Directory.Delete(m_ExportPath & "\" & folderName, True)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Exit Sub still runs the Finally block, which releases the directory helper
            ' reference.
            DirectoryServiceHelper.WriteToLogFile(ModuleName, "cmdSend_Click()", ex.Message, m_ErrorLogFileName, 0)
            Exit Sub
        Finally
            adDirectory = Nothing
        End Try
    End Sub
    Private Function GetFromAddress(ByVal addressTextBox As TextBox, ByRef address As String) As Boolean
        Dim result As Boolean
        Dim isValid As Boolean = False
        Try
            If Not String.IsNullOrEmpty(addressTextBox.Text.Trim()) Then
                If addressTextBox.Text.Contains((";")) Then
                    address = String.Empty
                ElseIf addressTextBox.Text.Contains(("@")) Then
                    address = addressTextBox.Text.Trim()
                Else
                    Dim adDirectory = New Pelvera.DirectoryServices.ActiveDirectory(m_ProductLongName, m_ProductLongName, m_ErrorLogFileName)
                    adDirectory.GetEMailAddressForADObjects((addressTextBox.Text.Trim()), address)
                End If
                If DirectoryServiceHelper.IsValidMailAddress(address) = False Then
                    address = String.Empty
                End If
                ' Set to True first and reset just below when the address ended up empty, so the
                ' message box and the False result always go together.
                isValid = True
                If Not String.IsNullOrEmpty(address) Then
                Else
                    MessageBox.Show(("Enter a valid From address in someone@example.com format."), ("E-mail"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                    isValid = False

                End If
            Else
                MessageBox.Show(("Enter a value for From address."), ("E-mail"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                isValid = False
            End If

        Catch ex As Exception
            DirectoryServiceHelper.WriteToLogFile(ModuleName, "GetFromAddress", ex.Message, m_ErrorLogFileName, 0)
            isValid = False
        Finally
            result = isValid
        End Try
        Return result
    End Function
    Private Function GetToAddress(ByVal addressTextBox As RichTextBox, ByRef address As String) As Boolean
        Dim result As Boolean
        Dim isValid As Boolean = False
        Dim i As Integer
        Dim adDirectory As Pelvera.DirectoryServices.ActiveDirectory
        Dim addresses As String() = New String() {}
        Try
            If Not String.IsNullOrEmpty(addressTextBox.Text.Trim()) Then
                addresses = addressTextBox.Text.Split(";"c)
                For i = 0 To addresses.GetUpperBound(0)
                    If Not String.IsNullOrEmpty(addresses(i)) Then
                        If addresses(i).Contains(("@")) Then
                            address = addresses(i).Trim()
                        Else
                            adDirectory = New Pelvera.DirectoryServices.ActiveDirectory(m_ProductLongName, m_ProductLongName, m_ErrorLogFileName)
                            adDirectory.GetEMailAddressForADObjects((addresses(i).Trim()), address)
                        End If
                        ' The resolved value replaces the typed entry in place. The rejoin loop
                        ' below therefore works on addresses, not on the original text.
                        addresses(i) = address

                    Else
                        addresses(i) = String.Empty
                    End If
                    If DirectoryServiceHelper.IsValidMailAddress(addresses(i)) = False Then
                        addresses(i) = String.Empty
                    End If
                Next
                isValid = True

            Else
                MessageBox.Show(("Enter a value for To address."), ("E-mail"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                isValid = False
            End If

            ' Also runs when the box was empty: addresses is then the zero-length array, the loop
            ' does not execute, and address stays "".
            address = ""
            For i = 0 To addresses.GetUpperBound(0)
                If String.IsNullOrEmpty(addresses(i)) Then
                    MyClass.ShowToolTip(("Enter a valid To address in someone@example.com format."), ToAddressTextBox, ("E-mail"), (ToolTipIcon.Info))
                    MyClass.ShowToolTip(("Enter a valid To address in someone@example.com format."), ToAddressTextBox, ("E-mail"), (ToolTipIcon.Info))
                    isValid = False
                Else
                    If i = 0 Then
                        address = address + addresses(i)
                    Else
                        address = address + ";" + addresses(i)
                    End If
                End If
            Next
        Catch ex As Exception
            DirectoryServiceHelper.WriteToLogFile(ModuleName, "GetFromAddress", ex.Message, m_ErrorLogFileName, 0)
            address = ""
        Finally
            result = isValid
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Builds a MailMessage with plain-text and HTML views, each ending in a product footer. It
    ''' attaches the zip or the original file and sends through SmtpClient. Failures are gathered
    ''' into resultMessage, logged, shown in a message box and copied to message. Returns True only
    ''' when Send completes without an exception.
    ''' </summary>
    Private Function SendEmail(ByVal senderAddress As String, ByVal toRecipients As String, ByVal subject As String, ByVal emailBody As String, ByVal exportFormat As String, ByVal smtpServer As String, ByVal attachmentPath As String, ByVal compress As Boolean, ByVal zipPath As String, Optional ByRef message As String = "", Optional ByVal senderDisplayName As String = "") As Boolean
        Dim mailAttachment As Attachment
        Dim client As SmtpClient
        Dim isZipped As Boolean
        Dim separator As Char
        Dim resultMessage, htmlFooter, textFooter As String
        Dim mail As MailMessage
        Dim isSent As Boolean
        Dim serverName As String = ""
        isSent = False
        separator = ";"c
        resultMessage = ""
        Dim logoBytes As Byte()
        Dim htmlBody As String
        Dim htmlView As AlternateView
        Dim logoStream As IO.Stream
        Dim imageStream As IO.MemoryStream
        Dim textView As AlternateView
        Dim recipient As String
        Dim i As Integer
        ' Chr(34) inserts the double quotes around the HTML attribute values.
        htmlFooter = "<br /><br /><br /><hr color=" & Chr(34) & "#0000ff" & Chr(34) & " style=" & Chr(34) & "font-size: 12pt; font-family: Times New Roman" & Chr(34) & " />" &
"<span style=" & Chr(34) & "font-size: 10pt; font-family: Tahoma" & Chr(34) & ">This is automatically generated mail from " & m_ProductLongName & " v" & m_ProductShortVersion & " (" & m_ProductShortName & "). Please visit </span><a href=" & Chr(34) & "http://www.vendor.example/" & Chr(34) & "><span style=" & Chr(34) & "font-size: 10pt; font-family: Tahoma" & Chr(34) & ">www.vendor.example</span></a><span style=" & Chr(34) & "font-size: 10pt; font-family: Tahoma" & Chr(34) & "> for updates and more products.</span>"
        textFooter = vbCrLf & vbCrLf & vbCrLf &
              "This is automatically generated mail from " & m_ProductLongName & " " & m_ProductShortVersion & " (" & m_ProductShortName & "). Please visit www.vendor.example for updates and more products."
        Try
            isZipped = False
            ' An empty server name is replaced by the literal "Default", which SmtpClient then
            ' uses as the host name.
            If String.IsNullOrEmpty(smtpServer) Then
                smtpServer = "Default"

            End If
            serverName = smtpServer
            If Not String.IsNullOrEmpty(serverName) Then
                mail = New MailMessage()
                If Not String.IsNullOrEmpty(senderDisplayName) Then
                    mail.From = New MailAddress(senderAddress, senderDisplayName)
                Else
                    ' Without a display name, the address itself is used as the display name.
                    mail.From = New MailAddress(senderAddress, senderAddress)
                End If


                ' Empty parts are skipped so a doubled or trailing ";" never reaches To.Add, which
                ' rejects empty strings.
                For Each recipient In toRecipients.Split(separator)
                    If Not String.IsNullOrEmpty(recipient) Then
                        mail.To.Add(recipient)
                    End If
                Next recipient

                mail.Subject = subject
                textView = AlternateView.CreateAlternateViewFromString((emailBody & textFooter), Nothing, "text/plain")
                ' Only Chr(10) becomes "<br />". In a CRLF pair the CR stays, and HTML rendering
                ' treats it as whitespace.
                htmlBody = emailBody.Replace(Chr(10), "<br />")
                htmlView = AlternateView.CreateAlternateViewFromString((htmlBody & htmlFooter), Nothing, "text/html")

                ' The logo picture box image is saved in its own raw format into a memory stream,
                ' and the bytes are copied into a second stream. Both streams are disposed after
                ' the send attempt.
                imageStream = New IO.MemoryStream()
                PicPelveraLogo.Image.Save(imageStream, PicPelveraLogo.Image.RawFormat)
                logoBytes = imageStream.ToArray
                logoStream = New IO.MemoryStream(logoBytes)

                mail.AlternateViews.Add(textView)
                mail.AlternateViews.Add(htmlView)
                mail.Body = emailBody

                ' If zipping is not requested or ZipFilesAndFolders returns False, the original
                ' export file is attached instead, so the mail still goes out.
                If compress Then
                    isZipped = DirectoryServiceHelper.ZipFilesAndFolders(attachmentPath, zipPath, m_ErrorLogFileName)
                End If

                If isZipped = True Then

                    mailAttachment = New Attachment(zipPath)

                Else
                    mailAttachment = New Attachment(attachmentPath)
                End If
                mail.Attachments.Add(mailAttachment)


                ' SmtpFailedRecipientsException derives from SmtpException, so it must be caught
                ' first; otherwise the per-recipient list below would never be built.
                Try
                    client = New SmtpClient(serverName)
                    client.Send(mail)
                    isSent = True
                    mail.Attachments.Clear()
                Catch sfrException As SmtpFailedRecipientsException

                    isSent = False
                    DirectoryServiceHelper.WriteToLogFile(ModuleName, "SendEmail - SMTPException", sfrException.Message, m_ErrorLogFileName, 0)
                    resultMessage = ("Failed to deliver message to following recipients.")

                    ' Each failed recipient is logged separately and added on its own line under
                    ' the heading, giving the user one address per line.
                    For i = 0 To sfrException.InnerExceptions.Length - 1
                        DirectoryServiceHelper.WriteToLogFile(ModuleName, ("SendEmail - Failed to deliver message to " & sfrException.InnerExceptions(i).FailedRecipient), sfrException.Message, m_ErrorLogFileName, 0)

                        resultMessage = resultMessage & vbCrLf & sfrException.InnerExceptions(i).FailedRecipient
                    Next i
                Catch smtpException As SmtpException

                    isSent = False
                    resultMessage = resultMessage & smtpException.Message
                    DirectoryServiceHelper.WriteToLogFile(ModuleName, "SendEmail - SMTPException", smtpException.Message, m_ErrorLogFileName, 0)

                Catch ex As Exception
                    isSent = False

                    resultMessage = resultMessage & ex.Message
                    DirectoryServiceHelper.WriteToLogFile(ModuleName, "SendEmail", ex.Message, m_ErrorLogFileName, 0)

                Finally
                    ' Runs whether or not the send succeeded, which releases the attachment's file
                    ' handle before the caller deletes the folder. client is still Nothing if the
                    ' SmtpClient constructor threw.
                    mailAttachment.Dispose()
                    If client IsNot Nothing Then
                        client.Dispose()
                    End If
                End Try

                logoStream.Dispose()
                imageStream.Dispose()


            Else

                resultMessage = resultMessage & "SMTP Server name is not set. Go to Tools menu and click E-mail Settings to Enter SMTP Server name."
                DirectoryServiceHelper.WriteToLogFile(ModuleName, "SendEmail", "SMTP Server name is not set. Go to Tools menu and click E-mail Settings to Enter SMTP Server name.", m_ErrorLogFileName, 0)

                isSent = False
            End If
        Catch ex As Exception
            isSent = False
            resultMessage = resultMessage & ex.Message
            DirectoryServiceHelper.WriteToLogFile(ModuleName, "SendEmail", ex.Message, m_ErrorLogFileName, 0)
        Finally
            ' Assigned in Finally so the caller's message argument gets the text even when the
            ' outer Catch ran.
            message = resultMessage
        End Try
        ' Any collected text is shown here, so callers get the failure details without displaying
        ' them again.
        If Not (String.IsNullOrEmpty(resultMessage)) Then
            MessageBox.Show(resultMessage, ("E-mail"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Return isSent
    End Function
    ''' <summary>
    ''' Runs the same GetDisplayNames call that the Send handler uses as its gate, but ignores its
    ''' result; failures are only logged.
    ''' </summary>
    Private Sub CheckNameButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CheckNameButton.Click
        Dim adDirectory As Pelvera.DirectoryServices.ActiveDirectory
        Try
            adDirectory = New Pelvera.DirectoryServices.ActiveDirectory(m_ProductLongName, m_ProductShortName, m_ErrorLogFileName)
            adDirectory.GetDisplayNames(ToAddressTextBox)
        Catch ex As Exception
            DirectoryServiceHelper.WriteToLogFile(ModuleName, "CheckNameButton_Click()", ex.Message, m_ErrorLogFileName, 0)
            Return
        Finally
            adDirectory = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Fills the fields once. From defaults to the current Windows user's directory display name
    ''' when no saved address exists, and Subject starts as the report name. The first export format
    ''' is preselected when the list has entries.
    ''' </summary>
    Private Sub EmailReportForm_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        If Not Me.m_IsActivated Then
            Me.m_IsActivated = True

            If Not String.IsNullOrEmpty(m_FromAddress) Then
                Me.FromAddressTextBox.Text = m_FromAddress
            Else
                Me.FromAddressTextBox.Text = MyClass.GetCurrentUserDisplayName(Environment.UserName)
            End If

            SmtpServerTextBox.Text = m_SMTPServerName
            SubjectTextBox.Text = m_ReportName

            If Not ExportFormatComboBox.Items.Count <= 0 Then
                ExportFormatComboBox.SelectedIndex = 0
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reads defaultNamingContext from RootDSE and binds to that domain root. It then searches the
    ''' subtree for a person user whose sAMAccountName matches and returns that entry's cn. Returns
    ''' an empty string when there is no match or a step throws.
    ''' </summary>
    Private Function GetCurrentUserDisplayName(ByVal userName As String) As String
        Dim result As String
        Dim displayName As String = String.Empty
        Dim ldapPath, namingContext As String
        ldapPath = String.Empty
        namingContext = String.Empty
        Dim entry As System.DirectoryServices.DirectoryEntry = Nothing
        Dim searcher As System.DirectoryServices.DirectorySearcher = Nothing
        Try
            If (DirectoryServiceHelper.OpenDirectoryEntryObject(("LDAP://RootDSE"), String.Empty, String.Empty, System.DirectoryServices.AuthenticationTypes.Secure, entry)) Then
                namingContext = entry.Properties(("defaultNamingContext"))(0).ToString()
                If Not String.IsNullOrEmpty(namingContext) Then
                    ldapPath = ("LDAP://") + namingContext
                    entry.Close()
                    entry = Nothing
                End If
                If (DirectoryServiceHelper.OpenDirectoryEntryObject(ldapPath, String.Empty, String.Empty, System.DirectoryServices.AuthenticationTypes.Secure, entry)) Then
                    ' Escapes the LDAP filter characters so the user name cannot change the
                    ' filter's structure. Backslash is replaced first; otherwise the backslashes
                    ' added by the later replacements would be escaped again. For example, "a*b"
                    ' becomes "a\2ab".
                    Dim safeUserName As String = If(userName, "").Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(Chr(0), "\00")
                    If (DirectoryServiceHelper.OpenDirectorySearcher(entry, System.DirectoryServices.SearchScope.Subtree, New String() {"cn", "sAMAccountName"}, ("(&(ObjectCategory=person)(objectclass=user)(sAMAccountName=") + safeUserName + ("))"), searcher)) Then
                        Using results As System.DirectoryServices.SearchResultCollection = searcher.FindAll()
                            If (results.Count > 0) Then
                                For Each item As System.DirectoryServices.SearchResult In results
                                    ' The loop overwrites displayName, so with several matches the
                                    ' last result's cn is returned.
                                    displayName = item.Properties(("cn"))(0).ToString()
                                Next
                            End If
                        End Using
                    End If
                End If
            End If
        Catch ex As Exception
            DirectoryServiceHelper.WriteToLogFile(ModuleName, "CurrentlyLoggedonUserName", ex.Message, m_ErrorLogFileName, 0)
            displayName = String.Empty
        Finally
            ' The result is assigned in Finally so the empty value set in Catch is what gets
            ' returned. The searcher and entry are then disposed on every path.
            result = displayName
            If searcher IsNot Nothing Then
                searcher.Dispose()
            End If
            If entry IsNot Nothing Then
                entry.Dispose()
            End If
        End Try
        Return result
    End Function
    Private Sub CheckNamesMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckNamesMenuItem.Click
        ' The menu item reuses the button handler, so both run the same lookup and logging.
        CheckNameButton_Click(CheckNameButton, New EventArgs)
    End Sub
    Private Sub ToAddressTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ToAddressTextBox.TextChanged
        If Me.ToAddressTextBox.Text.Length = 0 Then
            ' A RichTextBox keeps the formatting at the caret, so once the box is emptied this
            ' resets new typing to regular style and the default text colour.
            Me.ToAddressTextBox.SelectionFont = New Font(Control.DefaultFont, FontStyle.Regular)
            Me.ToAddressTextBox.SelectionColor = SystemColors.WindowText
        End If
    End Sub
    Private Sub AddressBookButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AddressBookButton.Click
        Dim adDirectory As New Pelvera.DirectoryServices.ActiveDirectory(m_ProductLongName, m_ProductShortName, m_ErrorLogFileName)
        ' Opens the address book dialog with this form as its owner, working on the To box.
        adDirectory.ShowAddressBookDialog(ToAddressTextBox, Me)
        adDirectory = Nothing
    End Sub
    ''' <summary>
    ''' HintToolTip is shared by every tip on the form, so the title and icon are set again on each
    ''' call before the balloon is shown over the target control.
    ''' </summary>
    Private Sub ShowToolTip(ByVal tipText As String, ByRef targetControl As System.Windows.Forms.IWin32Window, Optional ByVal title As String = "", Optional ByRef tipIcon As System.Windows.Forms.ToolTipIcon = ToolTipIcon.None)
        With HintToolTip
            .ToolTipTitle = title
            .ToolTipIcon = tipIcon
            .ShowAlways = False
            .IsBalloon = True
            .BackColor = Color.AliceBlue
            .Show(tipText, targetControl)
        End With
    End Sub
    Private Sub TextBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FromAddressTextBox.MouseDown, ToAddressTextBox.MouseDown, SmtpServerTextBox.MouseDown
        ' Clicking into any of the three input fields clears the balloon left by validation.
        HintToolTip.RemoveAll()
    End Sub
    ''' <summary>
    ''' For the To box the tips are cleared on Validated rather than TextChanged, so its tip stays
    ''' up while the user types until focus leaves the box.
    ''' </summary>
    Private Sub TextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles FromAddressTextBox.TextChanged, SmtpServerTextBox.TextChanged, ToAddressTextBox.Validated
        HintToolTip.RemoveAll()
    End Sub

    Private Sub EmailReportForm_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed


    End Sub
End Class
End Namespace
