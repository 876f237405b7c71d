' E-mail a report from the e-mail dialog with "Compress" ticked: the zip that goes out holds the report.

Public Class EmailReportTests

    ' A one-message SMTP server on 127.0.0.1 at SMTP's port, which the dialog sends to; gives back the message.
    Private Shared Function ReceiveOne(ByVal listener As TcpListener) As String
        Using client As TcpClient = listener.AcceptTcpClient(), r As New IO.StreamReader(client.GetStream()), w As New IO.StreamWriter(client.GetStream())
            w.AutoFlush = True
            w.Write("220 sink" & vbCrLf)
            Dim message As New Text.StringBuilder, line As String = r.ReadLine()
            Do Until line Is Nothing OrElse line = "QUIT"
                If line = "DATA" Then
                    w.Write("354 go" & vbCrLf)
                    line = r.ReadLine()
                    Do Until line = "."
                        message.Append(line & vbLf) : line = r.ReadLine()
                    Loop
                End If
                w.Write("250 ok" & vbCrLf)
                line = r.ReadLine()
            Loop
            w.Write("221 bye" & vbCrLf)
            Return message.ToString()
        End Using
    End Function

    <Fact>
    Public Sub CompressedReportMailCarriesTheReportInItsZip()
        Dim listener As New TcpListener(Net.IPAddress.Loopback, 25)
        listener.Start()
        Dim received As Threading.Tasks.Task(Of String) = Threading.Tasks.Task.Run(Function() ReceiveOne(listener))
        Dim table As New DataTable
        table.Columns.Add("Share Name")
        table.Rows.Add("Public")
        Dim f As Object = Activator.CreateInstance(GetType(Pelvera.DirectoryServices.Mailer).Assembly.GetType("Contacts.EmailReportForm"), True)
        Dim ctl = Function(name As String) f.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
        Dim folder As String = IO.Path.GetTempPath() & Guid.NewGuid().ToString("N")
        f.ReportDataTable = table : f.ReportName = "Shares" : f.ExportPath = folder
        f.ErrorLogFileName = folder & ".log" : f.ReportHeaders = New Dictionary(Of String, String)
        f.ProductLongName = "p" : f.ProductShortName = "p" : f.ProductShortVersion = "2.2"
        ctl("SmtpServerTextBox").Text = "127.0.0.1"
        ctl("FromAddressTextBox").Text = "me@example.com"
        ctl("ToAddressTextBox").Text = "alice@example.com"
        ctl("ExportFormatComboBox").SelectedItem = "CSV"
        ctl("CompressCheckBox").Checked = True
        f.GetType().GetMethod("SendButton_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {Nothing, EventArgs.Empty})
        listener.Stop()
        Assert.True(received.Wait(30000))
        Dim parts As String() = received.Result.Split({"application/zip"}, StringSplitOptions.None)
        Dim zip As Byte() = Convert.FromBase64String(parts(1).Split({vbLf & vbLf}, StringSplitOptions.None)(1).Split("-"c)(0))
        Assert.Contains("Shares.csv", Text.Encoding.ASCII.GetString(zip))
        IO.File.Delete(folder & ".log")
    End Sub

    ' A scheduled mail that cannot go out, for want of an SMTP server, says so.
    <Fact>
    Public Sub ScheduledMailWithoutServerReportsFailure()
        Dim table As New DataTable
        table.Columns.Add("Share Name")
        table.Rows.Add("Public")
        Dim folder As String = IO.Path.GetTempPath() & Guid.NewGuid().ToString("N")
        Dim mailer As New Pelvera.DirectoryServices.Mailer("p", "p", "2.2", "Shares", folder, folder & ".log", False, 10)
        Assert.Equal(Pelvera.DirectoryServices.EMailStaus.Failure, mailer.SendMailInScheduleMode(table, "alice@example.com", "Shares", "", "csv", False))
        IO.File.Delete(folder & ".log")
    End Sub

    ' A report exported without error is reported as exported.
    <Fact>
    Public Sub ExportedReportReportsSuccess()
        Dim table As New DataTable
        table.Columns.Add("Share Name")
        table.Rows.Add("Public")
        Dim folder As String = IO.Path.GetTempPath() & Guid.NewGuid().ToString("N")
        Dim helper As Type = GetType(Pelvera.DirectoryServices.Mailer).Assembly.GetType("Contacts.DirectoryServiceHelper")
        Assert.True(helper.GetMethod("ShowReportViewerInNonInteractiveMode").Invoke(Nothing, {table, folder, "csv", "p", "2.2", "p", folder & ".log", folder, "Shares", False, 10, New Dictionary(Of String, String)}))
        Assert.True(IO.File.Exists(IO.Path.Combine(folder, "Shares.csv")))
        IO.Directory.Delete(folder, True)
    End Sub

End Class
