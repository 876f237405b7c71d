' Wraps common Active Directory, logging, report-export and packaging chores behind Boolean- or
' string-returning helpers that catch their own exceptions and send the message to WriteToLogFile.
' Directory work runs in order: OpenDirectoryEntryObject binds a path, OpenDirectorySearcher
' builds a query on that entry, GetLDAPFilterString supplies filter text, and
' GetDefalutNamingContext turns a server name into the domain root path. ZipFilesAndFolders builds
' a System.IO.Packaging ZIP by walking folders through AddFilesAndFolder, which hands each file to
' AddFileToZip. Most helpers log to the shared gErrorLogFileName, so it should be set before they
' are called.
Imports System.IO
Imports System.IO.Packaging
Imports System.Text.RegularExpressions
Imports System.DirectoryServices

Namespace Contacts
    Module DirectoryServiceHelper

        '----------------------------------------------------------------------------
        ' Declaration of public constants used in this project
        '----------------------------------------------------------------------------
        Private Const ModName As String = "Pelvera.DirectoryServices.Common"

        Public Const NT_FORMAT As Short = 0
        Public Const AD_FORMAT As Short = 1

        '----------------------------------------------------------------------------
        ' Declaration of public variables used in this project
        '----------------------------------------------------------------------------
        Public gProductLongName As String
        ''' <summary>
        ''' Used as the caption of the warning box WriteToLogFile shows when the log file itself
        ''' cannot be written.
        ''' </summary>
        Public gProductShortName As String
        ''' <summary>
        ''' Log target for the directory helpers; the report and zip helpers take their own log path
        ''' as a parameter.
        ''' </summary>
        Public gErrorLogFileName As String

        ''' <summary>
        ''' Set to the folder of each item before it is packaged, but none of the methods here read
        ''' it.
        ''' </summary>
        Private strZipRootFolder As String

        ''' <summary>
        ''' Returns True with a configured searcher in the ByRef argument, or False after logging. A
        ''' Nothing PropertiesToLoad array makes AddRange throw, which is caught and reported as
        ''' False.
        ''' </summary>
        Public Function OpenDirectorySearcher(ByVal objDirectoryEntry As DirectoryEntry, ByVal SearchScopeMode As SearchScope, ByVal PropertiesToLoad() As String, ByVal FilterString As String, ByRef objDirectorySearcher As DirectorySearcher) As Boolean
            Dim objException As Exception

            Try


                objDirectorySearcher = New DirectorySearcher(objDirectoryEntry)

                With objDirectorySearcher
                    .SearchScope = SearchScopeMode
                    .PropertiesToLoad.AddRange(PropertiesToLoad)
                    ' A nonzero PageSize makes the searcher request paged results, so a search can
                    ' return more entries than the server's per-query limit.
                    .PageSize = 1000    ' Default page size is zero. This means the maximum number of objects to retrieve per search exceeds the default by default setting on a domain controller.By Default it is 1000
                    .Filter = FilterString
                End With

                Return True

            Catch objException
                Call WriteToLogFile(ModName, "OpenDirectorySearcher", objException.Message, DirectoryServiceHelper.gErrorLogFileName, 0)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' The constructor only records the path and credentials. A bad path or password surfaces
        ''' later, when a property is first read, not here. When ADsPath is null or empty, nothing
        ''' is assigned and the function ends with the Boolean default False.
        ''' </summary>
        Public Function OpenDirectoryEntryObject(ByVal ADsPath As String, ByVal strUserName As String, ByVal strPassword As String, ByVal AuthenticationMode As AuthenticationTypes, ByRef objDirectoryEntry As DirectoryEntry) As Boolean
            Try

                If Not String.IsNullOrEmpty(ADsPath) Then

                    ' An empty user name selects the calling process's credentials and ignores
                    ' strPassword and AuthenticationMode.
                    If strUserName = "" Then
                        objDirectoryEntry = New DirectoryEntry(ADsPath)                                                 'Binding to a DirectoryEntry with Current user's Credential
                    Else
                        objDirectoryEntry = New DirectoryEntry(ADsPath, strUserName, strPassword, AuthenticationMode)  'Binding to a DirectoryEntry with Impersonated user's Credential
                    End If

                    Return True

                End If

            Catch ex As Exception
                Call WriteToLogFile(ModName, "OpenDirectoryEntryObject  Binding to the object path '" & ADsPath & "' using credential '" & strUserName & "'", Err.Description, DirectoryServiceHelper.gErrorLogFileName, 0)
                Return False

            End Try
        End Function

        ''' <summary>
        ''' Each entry is one appended line: timestamp, three spaces, "module-function", a tab, then
        ''' the message, with the error number and a tab put before the message only when it is
        ''' nonzero. Callers shown pass 0 or omit it, so the number column is normally absent.
        ''' </summary>
        Public Sub WriteToLogFile(ByVal strModuleName As String, ByVal strFunctionName As String, ByVal strErrorMessage As String, ByVal ErrLogFileName As String, Optional ByVal ErrorNumber As Long = 0)
            Try

                Dim objStreamWriter As IO.StreamWriter
                Dim objException As Exception

                Try

                    ' AppendText creates the file if it does not exist. A missing folder or a
                    ' locked file throws and goes to the message box below instead of being
                    ' logged.
                    objStreamWriter = File.AppendText(ErrLogFileName)
                    If ErrorNumber = 0 Then
                        objStreamWriter.WriteLine(Now.ToString & Space(3) & strModuleName & "-" & strFunctionName & vbTab & strErrorMessage)
                    Else
                        objStreamWriter.WriteLine(Now.ToString & Space(3) & strModuleName & "-" & strFunctionName & vbTab & ErrorNumber & vbTab & strErrorMessage)
                    End If
                    objStreamWriter.Flush()
                    objStreamWriter.Close()

                Catch objException
                    ' Logging failures are reported to the user rather than rethrown, so every
                    ' caller's own error path stays free of further exceptions.
                    System.Windows.Forms.MessageBox.Show("Error occurred while writing to log file: " & vbNewLine & objException.Message, gProductShortName, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
                End Try

            Finally
            End Try
        End Sub
        Private Function GetDefalutNamingContextEX(ByVal ServerName As String, ByVal UserName As String, ByVal Password As String) As String

            Dim objRootDSE As DirectoryEntry = Nothing
            Dim DefaultNamingContext As String
            Dim Path As String = String.Empty

            DefaultNamingContext = String.Empty
            Path = String.Empty

            Try

                If String.IsNullOrEmpty(ServerName) Then
                    Path = "LDAP://rootDSE"
                Else
                    Path = "LDAP://" & ServerName & "/rootDSE"
                End If

                ' Secure authentication is requested here. With empty credentials the helper
                ' ignores it and binds as the current user.
                If OpenDirectoryEntryObject(Path, UserName, Password, AuthenticationTypes.Secure, objRootDSE) Then

                    'Get the root domain name using defaultNamingContext property of RootDSE object
                    DefaultNamingContext = objRootDSE.Properties("defaultNamingContext")(0).ToString()

                    If Not String.IsNullOrEmpty(DefaultNamingContext) Then

                        If String.IsNullOrEmpty(ServerName) Then
                            Path = "LDAP://" & DefaultNamingContext
                        Else
                            Path = "LDAP://" & ServerName & "/" & DefaultNamingContext
                        End If

                        ' The entry is closed and cleared here so that the Finally block does not
                        ' close it a second time.
                        objRootDSE.Close()
                        objRootDSE = Nothing

                    End If
                End If

            Catch ex As Exception
                Call WriteToLogFile(ModName, "GetDefalutNamingContextEX", ex.Message, DirectoryServiceHelper.gErrorLogFileName, 0)
            Finally
                ' Assigning the result in Finally means the caller always gets a path, even after
                ' an exception.
                GetDefalutNamingContextEX = Path
                If objRootDSE IsNot Nothing Then objRootDSE.Close()
            End Try
        End Function

        ''' <summary>
        ''' Both overloads simply forward to GetDefalutNamingContextEX, which already catches its
        ''' own errors. The empty strings select current-user binding.
        ''' </summary>
        Public Function GetDefalutNamingContext(ByVal ServerName As String) As String
            On Error Resume Next
            GetDefalutNamingContext = GetDefalutNamingContextEX(ServerName, String.Empty, String.Empty)
        End Function

        Public Function GetDefalutNamingContext(ByVal ServerName As String, ByVal UserName As String, ByVal Password As String) As String
            On Error Resume Next
            GetDefalutNamingContext = GetDefalutNamingContextEX(ServerName, UserName, Password)
        End Function

        ''' <summary>
        ''' Maps a recipient type name to an LDAP filter. Every name except "Public Folder" is
        ''' compared case-insensitively. Any unrecognised name, including Nothing, gets the combined
        ''' all-recipients filter.
        ''' </summary>
        Public Function GetLDAPFilterString(ByVal RecipientObjectClassName As String) As String
            Dim FilterString As String = String.Empty
            Try

                ' Mailbox users and mail-enabled users are told apart only by whether homeMDB or
                ' msExchHomeServerName is present. That makes the two user filters mutually
                ' exclusive.
                If String.Compare(RecipientObjectClassName, "Mailbox-Enabled User", True) = 0 Then

                    'Mailbox-Enabled User object should be of person object class and user Objectcategory. With homeMDB or msExchHomeServerName property (Either one (or) both field)
                    FilterString = "(&(objectCategory=person)(objectClass=user)(|(homeMDB=*)(msExchHomeServerName=*)))"

                ElseIf String.Compare(RecipientObjectClassName, "Mail-Enabled User", True) = 0 Then

                    'Mail-Enabled User object should be of person object class and user Objectcategory. Without homeMDB or msExchHomeServerName(both fields should be empty) property. 
                    FilterString = "(&(mailnickname=*)(|(&(objectCategory=person)(objectClass=user)(!(homeMDB=*))(!(msExchHomeServerName=*)))))"

                ElseIf String.Compare(RecipientObjectClassName, "Mail-Enabled Group", True) = 0 Then

                    'Mail-Enabled Group object should be of group object class. Mail-enabled Groups does not have homeMDB and msExchHomeServerName property 
                    FilterString = "(&(mailnickname=*)(|(&(objectCategory=group)(!(homeMDB=*))(!(msExchHomeServerName=*)))))"

                ElseIf String.Compare(RecipientObjectClassName, "Contact", True) = 0 Then

                    'Contact object should be of person object category and contact object class.
                    FilterString = "(&(objectCategory=person)(objectClass=contact))"

                ElseIf String.Compare(RecipientObjectClassName, "Public Folder") = 0 Then

                    'Public Folder object should be of PublicFolder and PublicFolder object class. With homeMDB or msExchHomeServerName property (Either one (or) both field)
                    FilterString = "(&(objectCategory=publicFolder)(objectClass=publicFolder)(|(homeMDB=*)(msExchHomeServerName=*)))"

                Else

                    'All Recipient Object filter string
                    FilterString = "(&(&(& (mailnickname=*) " & _
                                            "(|(&(objectCategory=person)" & _
                                                "(objectClass=user)" & _
                                                "(!(homeMDB=*))" & _
                                                "(!(msExchHomeServerName=*)))" & _
                                               "(&(objectCategory=person)" & _
                                                "(objectClass=user)" & _
                                                "(|(homeMDB=*)" & _
                                                "(msExchHomeServerName=*)))" & _
                                               "(&(objectCategory=person)" & _
                                               "(objectClass=contact))" & _
                                            "(objectCategory=group)" & _
                                            "(objectCategory=publicFolder)))))"

                End If

                Return FilterString

            Catch ex As Exception
                DirectoryServiceHelper.WriteToLogFile(ModName, "GetLDAPFilterString", ex.Message, DirectoryServiceHelper.gErrorLogFileName, 0)
                Return String.Empty
            Finally
            End Try
        End Function

        Friend Function IsValidMailAddress(ByVal strMailAddress As String) As Boolean

            Dim blnIsMailAddress As Boolean = False
            Dim strSKeyWord As String() = New String(-1) {}

            Try
                Dim mailPattern As String = "^(?("")("".+?""@)|(([0-9a-zA-Z]((\.(?!\.))|[-!#\$%&'\*\+/=\?\^`\{\}\|~\w])*)(?<=[0-9a-zA-Z])@))" & _
                                          "(?(\[)(\[(\d{1,3}\.){3}\d{1,3}\])|(([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,6}))$"

                blnIsMailAddress = Regex.IsMatch(strMailAddress, mailPattern)

                Return blnIsMailAddress

            Catch ex As Exception
                DirectoryServiceHelper.WriteToLogFile(ModName, "IsValidMailAddress", ex.Message, DirectoryServiceHelper.gErrorLogFileName, 0)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Export needs three steps to succeed in order: build the report from the table, load the
        ''' viewer, then export to strTimeStampFolderPath in strExportFormat. The first step that
        ''' fails stops the chain and gives False.
        ''' </summary>
        Public Function ShowReportViewerInNonInteractiveMode(ByVal mReportDTable As DataTable, ByVal strTimeStampFolderPath As String, ByVal strExportFormat As String, ByVal strProductLongName As String, ByVal strProductShortVersion As String, ByVal strProductShortName As String, ByVal strErrorLogFileName As String, ByVal strExportPath As String, ByVal strReportName As String, ByVal IsEval As Boolean, ByVal EvalCount As Integer, ByVal ReportHeaders As Generic.Dictionary(Of String, String)) As Boolean

            Try

                Dim objReportManager As Pelvera.ReportViewer.Manager.Main = Nothing
                Dim blnIsSuccess As Boolean = False

                If mReportDTable Is Nothing Then
                    Call WriteToLogFile(ModName, "ShowReportViewerInNonInteractiveMode", "DataTable object can not be nothing", (strErrorLogFileName), 0)
                    ' Exit Try skips to the end of the function without a Return, so the result is
                    ' the Boolean default False.
                    Exit Try
                End If

                Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

                objReportManager = New Pelvera.ReportViewer.Manager.Main(strProductLongName, strProductShortVersion, strProductShortName, strExportPath, strErrorLogFileName, IsEval, "", EvalCount, False, False, True, False)

                If ReportHeaders IsNot Nothing Then
                    For Each objReportHeader As KeyValuePair(Of String, String) In ReportHeaders
                        objReportManager.AddReportHeader(objReportHeader.Key, objReportHeader.Value)
                    Next
                End If
                ' Sets an 8.5 by 11 page with 0.25 on each of the four margin arguments for the
                ' exported output.
                objReportManager.SetExportPageSetupSettings(True, 8.5D, 11D, "", 0.25D, 0.25D, 0.25D, 0.25D)

                If (objReportManager.CreateReportUsingDataTable(mReportDTable)) Then
                    If (objReportManager.LoadReportViewer()) Then
                        blnIsSuccess = objReportManager.Export(strTimeStampFolderPath, strReportName, strExportFormat, True, "")
                    End If
                End If
                Return blnIsSuccess

            Catch ex As Exception
                DirectoryServiceHelper.WriteToLogFile(ModName, "ShowReportViewerInNonInteractiveMode", ex.Message, strErrorLogFileName)
                Return False

            Finally
            End Try
        End Function

        ''' <summary>
        ''' Flattens a tree into the package: each file is added under its bare file name, whatever
        ''' subfolder it came from. Two files with the same name in different folders therefore
        ''' share one part, and the one added later replaces the earlier.
        ''' </summary>
        Private Sub AddFilesAndFolder(ByVal itemToZip As String, ByVal zip As Package, ByVal strErrorLogFileName As String)

            Dim strFileName As String = ""
            Try

                If Directory.Exists(itemToZip) Then

                    If Directory.GetFiles(itemToZip).Length > 0 Then
                        For Each Ccurrent In Directory.GetFiles(itemToZip)
                            Dim strSourceFilePath As String = Ccurrent

                            strFileName = System.IO.Path.GetFileName(strSourceFilePath)
                            Call AddFileToZip(strFileName, strSourceFilePath, zip, strErrorLogFileName)
                        Next
                    End If

                    If Directory.GetDirectories(itemToZip).Length > 0 Then
                        For Each CSubFolder In Directory.GetDirectories(itemToZip)
                            AddFilesAndFolder(CSubFolder, zip, strErrorLogFileName)
                        Next
                        ' This is already the end of the folder branch, so leaving here has the
                        ' same effect as falling through.
                        Exit Sub
                    End If

                ElseIf File.Exists(itemToZip) Then

                    strFileName = System.IO.Path.GetFileName(itemToZip)
                    Call AddFileToZip(strFileName, itemToZip, zip, strErrorLogFileName)
                End If
            Catch ex As Exception
                WriteToLogFile(ModName, "AddFilesAndFolder", ex.Message, strErrorLogFileName)
            End Try
        End Sub

        ''' <summary>
        ''' Spaces in the name become underscores before the part URI is built, so "my report.pdf"
        ''' is stored as part "/my_report.pdf". Any existing part with that URI is deleted first, so
        ''' the last file added with a given name wins.
        ''' </summary>
        Private Sub AddFileToZip(ByVal fileName As String, ByVal filePath As String, ByVal zip As Package, ByVal strErrorLogFileName As String)

            Dim strFileName As String = ""
            Dim strFileType As String = ""

            Try

                If fileName.Contains(" ") Then
                    strFileName = fileName.Replace(" ", "_")
                Else
                    strFileName = fileName
                End If

                Dim fileUri As Uri = PackUriHelper.CreatePartUri(New Uri(strFileName, UriKind.Relative))

                If zip.PartExists(fileUri) Then
                    zip.DeletePart(fileUri)
                End If

                ' This starting value is kept only for ".doc", ".docx" and ".ppt", whose cases
                ' below are empty.
                strFileType = "application/zip"

                ' The extension is lower-cased, so ".PDF" also maps to application/pdf. Only the
                ' exact ".jpeg" and ".tiff" spellings match, so ".jpg" and ".tif" fall to
                ' octet-stream.
                Select Case Path.GetExtension(filePath).ToLower()

                    Case ".xml"
                        strFileType = "text/xml"

                    Case ".txt"
                        strFileType = "text/plain"

                    Case ".rtf"
                        strFileType = "application/rtf"

                    Case ".gif"
                        strFileType = "image/gif"

                    Case ".jpeg"
                        strFileType = "image/jpeg"

                    Case ".tiff"
                        strFileType = "image/tiff"

                    Case ".pdf"
                        strFileType = "application/pdf"

                    Case ".doc", ".docx"

                    Case ".ppt"

                    Case ".xls"
                        strFileType = "text/richtext"

                    Case Else
                        strFileType = "application/octet-stream"

                End Select

                Dim part As PackagePart = zip.CreatePart(fileUri, strFileType, CompressionOption.Normal)

                ' The whole file is read into memory before it is written to the part stream.
                Dim bites As Byte() = File.ReadAllBytes(filePath)
                part.GetStream().Write(bites, 0, bites.Length)

            Catch ex As Exception
                WriteToLogFile(ModName, "AddFileToZip", ex.Message, strErrorLogFileName)
            End Try

        End Sub

        ''' <summary>
        ''' itemToZip is a semicolon-separated list of files and folders, for example
        ''' "C:\logs;C:\out\a.txt". Entries that are neither an existing folder nor an existing file
        ''' are skipped without logging. The result is True once the package is closed, even if
        ''' single files failed and were only logged.
        ''' </summary>
        Public Function ZipFilesAndFolders(ByVal itemToZip As String, ByVal zipFilePath As String, ByVal strErrorLogFileName As String) As Boolean
            Dim DirectorySeparators As Char = ";"c
            Try
                Dim blnIsSuccess As Boolean = False
                Dim strPath As String = Nothing

                ' Deleting first makes OpenOrCreate start a fresh package. If the delete fails,
                ' the error is logged and the old package is opened instead, with matching parts
                ' replaced.
                If Not (String.IsNullOrEmpty(zipFilePath)) Then
                    Try
                        If File.Exists(zipFilePath) Then
                            File.Delete(zipFilePath)
                        End If
                    Catch ex As Exception
                        WriteToLogFile(ModName, "ZipFilesAndFolders", ex.Message, (strErrorLogFileName))
                    End Try
                End If

                ' An empty zipFilePath skips the delete above but makes Open throw, so the
                ' function logs the error and returns False.
                Dim zip As Package = System.IO.Packaging.Package.Open(zipFilePath, System.IO.FileMode.OpenOrCreate, FileAccess.ReadWrite)

                For Each strPath In itemToZip.Split(DirectorySeparators)

                    If Directory.Exists(strPath) = True Then
                        strZipRootFolder = strPath
                        AddFilesAndFolder(strPath, zip, (strErrorLogFileName))
                    ElseIf File.Exists(strPath) = True Then
                        Dim fInfo As New IO.FileInfo(strPath)
                        strZipRootFolder = fInfo.Directory.FullName
                        AddFilesAndFolder(strPath, zip, (strErrorLogFileName))
                    End If
                Next

                blnIsSuccess = True
                ' Until Close runs, the parts and the package's content-types entry are not fully
                ' written to the ZIP on disk.
                zip.Flush()
                zip.Close()

                Return blnIsSuccess

            Catch ex As Exception
                DirectoryServiceHelper.WriteToLogFile(ModName, "ZipFilesAndFolders", ex.Message, (strErrorLogFileName))
                Return False
            Finally
            End Try

        End Function

    End Module

End Namespace
