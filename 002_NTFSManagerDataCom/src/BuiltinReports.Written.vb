' Members of BuiltinReports that its callers use but no file declared: the file-permission
' validation walk and the Access size check with its switch to the next database file.
' Written from the callers and the members beside them (ValidateSubFolders, CurrentPath).

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Access database files stop at 2 GB; the margin leaves room for the rows about to be written.
    ''' </summary>
    Private Const MAX_ACCESS_DATABASE_SIZE As Long = 2000000000L

    ''' <summary>
    ''' The file counterpart of ValidateSubFolders: the ACL of every file in the folders that walk
    ''' covers (the folder itself and, with bEnumSubFolder, all below it at level 0; the collected
    ''' levels otherwise) is read, and failures are written to the validator stream.
    ''' </summary>
    Public Function ValidateSubFilePermissions(ByVal strServerName As String, ByVal strFolderPath As String, ByVal bEnumSubFolder As Boolean, ByVal lSubFolderLevel As Long, ByVal bhidesameperm As Boolean, ByVal DomainName As String, ByRef ValidationStatus As Boolean) As Boolean
        Dim foldersList As New List(Of String)
        If lSubFolderLevel = 0 Then
            foldersList.Add(strFolderPath)
            Dim index As Integer = 0
            Do While bEnumSubFolder AndAlso index < foldersList.Count
                AddChildDirectories(foldersList(index), foldersList, ValidationStatus)
                index += 1
            Loop
        Else
            Call CollectSubFolders(strFolderPath, lSubFolderLevel, foldersList, ValidationStatus)
        End If
        For Each Folder As String In foldersList
            If _cancelRequested = True Then Exit For
            Try
                For Each FilePath As String In Directory.GetFiles(Folder)
                    SetStausText(_statusText, Path.GetFileName(FilePath), "")
                    Call ValidateFolderPathPermissions(FilePath, ValidationStatus, False)
                Next
            Catch ex As Exception
                ValidationStatus = True
                ValidatorInfo.OpenValidatorStream.WriteLine("Accessing path " & Folder & " resulted in error :" & Err.Description)
            End Try
        Next
    End Function

    ''' <summary>
    ''' False once the Access database file has reached the size limit. A file not there yet is
    ''' valid (opening it reports its own error).
    ''' </summary>
    Private Function IsValidFileSize(ByVal strFilePath As String) As Boolean
        Dim info As New FileInfo(strFilePath)
        Return Not info.Exists OrElse info.Length < MAX_ACCESS_DATABASE_SIZE
    End Function

    ''' <summary>
    ''' Returns the next file of the series NTFSManagerBR.ark, NTFSManagerBR1.ark, NTFSManagerBR2.ark...
    ''' When that file is not there yet it is created with the tables of the full one, empty.
    ''' </summary>
    Private Function SwapDatabase(ByVal strDatabaseName As String) As String
        Dim strBaseName As String = Path.GetFileNameWithoutExtension(strDatabaseName).TrimEnd("0123456789".ToCharArray())
        Dim intNumber As Integer = CInt(Val(Mid(Path.GetFileNameWithoutExtension(strDatabaseName), strBaseName.Length + 1))) + 1
        Dim strNewName As String = strBaseName & intNumber & Path.GetExtension(strDatabaseName)
        Dim objConnection As Object = Nothing
        Dim objTables As Object = Nothing
        Try
            If Not File.Exists(CurrentPath(strNewName)) Then
                CreateObject("ADOX.Catalog").Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & CurrentPath(strNewName))
                If DataAccessHelpers.OpenConnection(objConnection, CurrentPath(strDatabaseName)) Then
                    objTables = objConnection.OpenSchema(20) ' adSchemaTables
                    Do While Not objTables.EOF
                        If objTables("TABLE_TYPE").Value = "TABLE" Then
                            objConnection.Execute("SELECT * INTO [" & objTables("TABLE_NAME").Value & "] IN '" & CurrentPath(strNewName) & "' FROM [" & objTables("TABLE_NAME").Value & "] WHERE 1=2")
                        End If
                        objTables.MoveNext()
                    Loop
                End If
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, BuiltInReportTitle, "SwapDatabase")
        Finally
            DataAccessHelpers.CloseRecordset(objTables)
            DataAccessHelpers.CloseConnection(objConnection)
        End Try
        Return strNewName
    End Function

End Class
