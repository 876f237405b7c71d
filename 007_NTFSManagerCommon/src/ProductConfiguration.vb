' The product's configuration file (mGlob.ConfigurationFilePath, NTFSAuditorConfiguration.xml):
' where the common application data folder lies. Read by mGlob.RetrieveDataFromConfiguration and
' written when the data folder changes.

Namespace Global.ProductConfiguration

    Public Class ProductConfig
        Public Property CommonAppPath As String = String.Empty
    End Class

    Public Class ConfigurationManager
        Public Shared Property ProductConfig As New ProductConfig

        Public Shared Sub Deserialize()
            Using reader As New StreamReader(NTFSManagerCommon.mGlob.ConfigurationFilePath)
                ProductConfig = CType(New XmlSerializer(GetType(ProductConfig)).Deserialize(reader), ProductConfig)
            End Using
        End Sub

        Public Shared Sub Serialize()
            Dim filePath As String = NTFSManagerCommon.mGlob.ConfigurationFilePath
            Directory.CreateDirectory(Path.GetDirectoryName(filePath))
            Using writer As New StreamWriter(filePath)
                Call New XmlSerializer(GetType(ProductConfig)).Serialize(writer, ProductConfig)
            End Using
        End Sub
    End Class

End Namespace
