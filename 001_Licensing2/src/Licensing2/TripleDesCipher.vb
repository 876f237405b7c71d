Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Licensing2
	''' <summary>
	''' Encrypts and decrypts with TripleDES using the key and IV given to the constructor. The text
	''' methods encode text as UTF-8 and carry ciphertext as Base64, so DecryptText accepts only
	''' input in that form.
	''' </summary>
	Friend Class TripleDesCipher
		
		Private moProvider As TripleDESCryptoServiceProvider
		Private moEncoding As UTF8Encoding
		Private mKey() As Byte
		Private mIV() As Byte
		
		Public Sub New(ByVal key() As Byte, ByVal iv() As Byte)
			moProvider = New TripleDESCryptoServiceProvider()
			moEncoding = New UTF8Encoding()
			' The arrays are kept as passed, and each call builds a new transform from them.
			mKey = key
			mIV = iv
		End Sub
		
		Public Function Encrypt(ByVal input() As Byte) As Byte()
			Dim result() As Byte = RunTransform(input, moProvider.CreateEncryptor(mKey, mIV))
			Return result
		End Function
		
		Public Function Decrypt(ByVal input() As Byte) As Byte()
			Dim result() As Byte = RunTransform(input, moProvider.CreateDecryptor(mKey, mIV))
			Return result
		End Function
		
		Public Function EncryptText(ByVal text As String) As String
			Dim sResult As String
			Dim data() As Byte = moEncoding.GetBytes(text)
			Dim encrypted() As Byte = RunTransform(data, moProvider.CreateEncryptor(mKey, mIV))
			sResult = Convert.ToBase64String(encrypted)
			Return sResult
		End Function
		
		Public Function DecryptText(ByVal text As String) As String
			Dim sResult As String
			Dim data() As Byte = Convert.FromBase64String(text)
			Dim decrypted() As Byte = RunTransform(data, moProvider.CreateDecryptor(mKey, mIV))
			sResult = moEncoding.GetString(decrypted)
			Return sResult
		End Function
		
		''' <summary>
		''' Writes all input through a CryptoStream into a MemoryStream. FlushFinalBlock emits the
		''' last padded block when encrypting, and when decrypting strips the padding, raising if it
		''' is malformed. The stream contents are then copied into a new array.
		''' </summary>
		Private Function RunTransform(ByVal input() As Byte, ByVal oTransform As ICryptoTransform) As Byte()
			Dim cs As CryptoStream
			Dim ms As MemoryStream = New MemoryStream()
			cs = New CryptoStream(ms, oTransform, CryptoStreamMode.Write)
			cs.Write(input, 0, input.Length)
			cs.FlushFinalBlock()
			ms.Position = 0
			Dim result(CInt(ms.Length - 1)) As Byte
			ms.Read(result, 0, result.Length)
			ms.Close()
			cs.Close()
			Dim output() As Byte = result
			Return output
		End Function
	End Class
End Namespace
