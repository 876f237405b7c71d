' Pelvera.Windows.Application.Logging: the product's error log, a text file named
' <ProductName>ErrorLog.txt in ErrorLogPath (the data folder), one line per entry:
' date time, module-function, message. ErrorLog holds the writer the application created.

Namespace Pelvera.Windows.Application.Logging

    Public Enum LogFileType
        MakeDefaultErrorLogWriter = 0
    End Enum

    Public Interface IErrorLogWriter
        Property ProductName() As String
        Property ProductLongName() As String
        Property ProductVersion() As String
        Property ErrorLogPath() As String
        Sub WriteToLog(ByVal moduleName As String, ByVal functionName As String, ByVal message As String)
        Sub WriteToLog(ByVal moduleName As String, ByVal functionName As String, ByVal ex As Exception)
        Sub WriteToLog(ByVal moduleName As String, ByVal functionName As String, ByVal details() As Object)
    End Interface

    Public NotInheritable Class ErrorLog

        Private Shared _activeWriter As IErrorLogWriter

        Public Shared ReadOnly Property ActiveErrorLogWriter() As IErrorLogWriter
            Get
                Return _activeWriter
            End Get
        End Property

        Public Shared Function CreateErrorLogWriter(ByVal fileType As LogFileType) As IErrorLogWriter
            _activeWriter = New TextErrorLogWriter()
            Return _activeWriter
        End Function

        ' Each entry is written and closed at once, so closing only lets go of the writer.
        Public Shared Sub CloseErrorLogWriter(ByVal writer As IErrorLogWriter)
            If writer Is _activeWriter Then
                _activeWriter = Nothing
            End If
        End Sub

        Private Class TextErrorLogWriter
            Implements IErrorLogWriter

            Public Property ProductName As String = String.Empty Implements IErrorLogWriter.ProductName
            Public Property ProductLongName As String = String.Empty Implements IErrorLogWriter.ProductLongName
            Public Property ProductVersion As String = String.Empty Implements IErrorLogWriter.ProductVersion
            Public Property ErrorLogPath As String = String.Empty Implements IErrorLogWriter.ErrorLogPath

            Public Sub WriteToLog(ByVal moduleName As String, ByVal functionName As String, ByVal message As String) Implements IErrorLogWriter.WriteToLog
                ' A log that cannot be written is skipped, so logging never raises an error.
                Try
                    Directory.CreateDirectory(ErrorLogPath)
                    File.AppendAllText(Path.Combine(ErrorLogPath, ProductName & "ErrorLog.txt"), _
                                       Now.ToString("MM-dd-yyyy HH:mm:ss") & Space(3) & moduleName & "-" & functionName & vbTab & message & vbCrLf)
                Catch ex As Exception
                End Try
            End Sub

            Public Sub WriteToLog(ByVal moduleName As String, ByVal functionName As String, ByVal ex As Exception) Implements IErrorLogWriter.WriteToLog
                WriteToLog(moduleName, functionName, ex.ToString())
            End Sub

            Public Sub WriteToLog(ByVal moduleName As String, ByVal functionName As String, ByVal details() As Object) Implements IErrorLogWriter.WriteToLog
                WriteToLog(moduleName, functionName, String.Join(vbTab, details))
            End Sub
        End Class

    End Class

End Namespace
