Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Security
''' <summary>
''' Each method hashes the key with MD5 and uses the 16-byte digest as both the AES key and the IV,
''' with CBC mode and PKCS7 padding; ciphertext travels as Base64. Decryption only matches when the
''' same key text and text encoding are used on both sides.
''' </summary>
Public Class Aes128
	''' <summary>
	''' No method here reads this field; every method takes its key as a parameter.
	''' </summary>
	Public Shared ReadOnly ServerAesKey As String = "<SERVER_AES_KEY>"

	Public Shared Function EncryptStr(source As String, key As String) As String
		'参数2：待加密的字符串
		Dim sourceBytes As Byte()
		'参数3：返回经过AES加密后的字符串
		Dim inputEncrypt As String
		'参数4：使用AES进行加密
		Dim encrypto As ICryptoTransform
		Dim md5 = New MD5CryptoServiceProvider
		Using aesEncrypt As Aes = Aes.Create("AES")
			Dim md5Byte = md5.ComputeHash(Encoding.UTF8.GetBytes(key))
			' An MD5 digest is 16 bytes, so this sets a 128-bit block and, with the key below,
			' AES-128.
			aesEncrypt.BlockSize = md5Byte.Length * 8
			aesEncrypt.Key = md5Byte
			aesEncrypt.IV = md5Byte
			aesEncrypt.Mode = CipherMode.CBC
			aesEncrypt.Padding = PaddingMode.PKCS7
			encrypto = aesEncrypt.CreateEncryptor()
		End Using
		sourceBytes = Encoding.UTF8.GetBytes(source)
		md5.Dispose()
		' TransformFinalBlock pads and encrypts the whole input in one call.
		inputEncrypt = Convert.ToBase64String(encrypto.TransformFinalBlock(sourceBytes, 0, sourceBytes.Length))
		Return inputEncrypt
	End Function

	''' <summary>
	''' Hashes the raw key bytes directly, so no text encoding is involved in the key.
	''' </summary>
	Public Shared Function EncryptStr(source As String, key As Byte()) As String
		'参数2：待加密的字符串
		Dim sourceBytes As Byte()
		'参数3：返回经过AES加密后的字符串
		Dim inputEncrypt As String
		'参数4：使用AES进行加密
		Dim encrypto As ICryptoTransform
		Dim md5 = New MD5CryptoServiceProvider
		Using aesEncrypt As Aes = Aes.Create("AES")
			Dim md5Byte = md5.ComputeHash(key)
			aesEncrypt.BlockSize = md5Byte.Length * 8
			aesEncrypt.Key = md5Byte
			aesEncrypt.IV = md5Byte
			aesEncrypt.Mode = CipherMode.CBC
			aesEncrypt.Padding = PaddingMode.PKCS7
			encrypto = aesEncrypt.CreateEncryptor()
		End Using
		sourceBytes = Encoding.UTF8.GetBytes(source)
		md5.Dispose()
		inputEncrypt = Convert.ToBase64String(encrypto.TransformFinalBlock(sourceBytes, 0, sourceBytes.Length))
		Return inputEncrypt
	End Function

	''' <summary>
	''' The given encoding applies to both the key and the plaintext; decrypt with the matching
	''' DecryptStr overload and the same encoding.
	''' </summary>
	Public Shared Function EncryptStr(source As String, key As String, encode As Encoding) As String
		'参数2：待加密的字符串
		Dim sourceBytes As Byte()
		'参数3：返回经过AES加密后的字符串
		Dim inputEncrypt As String
		'参数4：使用AES进行加密
		Dim encrypto As ICryptoTransform
		Dim md5 = New MD5CryptoServiceProvider
		Using aesEncrypt As Aes = Aes.Create("AES")
			Dim md5Byte = md5.ComputeHash(encode.GetBytes(key))
			aesEncrypt.BlockSize = md5Byte.Length * 8
			aesEncrypt.Key = md5Byte
			aesEncrypt.IV = md5Byte
			aesEncrypt.Mode = CipherMode.CBC
			aesEncrypt.Padding = PaddingMode.PKCS7
			encrypto = aesEncrypt.CreateEncryptor()
		End Using
		sourceBytes = encode.GetBytes(source)
		md5.Dispose()
		inputEncrypt = Convert.ToBase64String(encrypto.TransformFinalBlock(sourceBytes, 0, sourceBytes.Length))
		Return inputEncrypt
	End Function

	Public Shared Function DecryptStr(encodedStr As String, key As String) As String
		'参数3：待解密的字符串
		Dim encodedBytes As Byte()
		'参数2：返回解密后的字符串
		Dim outputStr As String
		'参数4：使用AES进行解密
		Dim decrypto As ICryptoTransform
		Dim md5 = New MD5CryptoServiceProvider
		Using aesEncrypt As Aes = Aes.Create("AES")
			Dim md5Byte = md5.ComputeHash(Encoding.UTF8.GetBytes(key))
			aesEncrypt.BlockSize = md5Byte.Length * 8
			aesEncrypt.Key = md5Byte
			aesEncrypt.IV = md5Byte
			aesEncrypt.Mode = CipherMode.CBC
			aesEncrypt.Padding = PaddingMode.PKCS7
			decrypto = aesEncrypt.CreateDecryptor()
		End Using
		' Input that is not Base64 throws FormatException here.
		encodedBytes = Convert.FromBase64String(encodedStr)
		md5.Dispose()
		outputStr = Encoding.UTF8.GetString(decrypto.TransformFinalBlock(encodedBytes, 0, encodedBytes.Length))
		Return outputStr
	End Function

	Public Shared Function DecryptStr(encodedStr As String, key As Byte()) As String
		'参数3：待解密的字符串
		Dim encodedBytes As Byte()
		'参数2：返回解密后的字符串
		Dim outputStr As String
		'参数4：使用AES进行解密
		Dim decrypto As ICryptoTransform
		Dim md5 = New MD5CryptoServiceProvider
		Using aesEncrypt As Aes = Aes.Create("AES")
			Dim md5Byte = md5.ComputeHash(key)
			aesEncrypt.BlockSize = md5Byte.Length * 8
			aesEncrypt.Key = md5Byte
			aesEncrypt.IV = md5Byte
			aesEncrypt.Mode = CipherMode.CBC
			aesEncrypt.Padding = PaddingMode.PKCS7
			decrypto = aesEncrypt.CreateDecryptor()
		End Using
		encodedBytes = Convert.FromBase64String(encodedStr)
		md5.Dispose()
		outputStr = Encoding.UTF8.GetString(decrypto.TransformFinalBlock(encodedBytes, 0, encodedBytes.Length))
		Return outputStr
	End Function

	Public Shared Function DecryptStr(encodedStr As String, key As String, encode As Encoding) As String
		'参数3：待解密的字符串
		Dim encodedBytes As Byte()
		'参数2：返回解密后的字符串
		Dim outputStr As String
		'参数4：使用AES进行解密
		Dim decrypto As ICryptoTransform
		Dim md5 = New MD5CryptoServiceProvider
		Using aesEncrypt As Aes = Aes.Create("AES")
			Dim md5Byte = md5.ComputeHash(encode.GetBytes(key))
			aesEncrypt.BlockSize = md5Byte.Length * 8
			aesEncrypt.Key = md5Byte
			aesEncrypt.IV = md5Byte
			aesEncrypt.Mode = CipherMode.CBC
			aesEncrypt.Padding = PaddingMode.PKCS7
			decrypto = aesEncrypt.CreateDecryptor()
		End Using
		encodedBytes = Convert.FromBase64String(encodedStr)
		md5.Dispose()
		' The decrypted bytes are decoded with the same encoding that was used for the key.
		outputStr = encode.GetString(decrypto.TransformFinalBlock(encodedBytes, 0, encodedBytes.Length))
		Return outputStr
	End Function

End Class

''' <summary>
''' Both methods return the 16-byte digest as 32 uppercase hex characters, two per byte through
''' "X2".
''' </summary>
Public Class Md5
	Public Shared Function GetStringMd5(str As String) As String
		Dim provider = New MD5CryptoServiceProvider
		Dim bytes = provider.ComputeHash(Encoding.UTF8.GetBytes(str))
		Dim sb = New StringBuilder
		Dim i As Integer
		For i = 0 To bytes.Length - 1
			sb.Append(bytes(i).ToString("X2"))
		Next
		Return sb.ToString
	End Function

	Public Shared Function GetFileMd5(filepath As String) As String
		Dim provider = New MD5CryptoServiceProvider
		' ReadAllBytes loads the whole file into memory before hashing.
		Dim bytes = provider.ComputeHash(File.ReadAllBytes(filepath))
		Dim sb = New StringBuilder
		Dim i As Integer
		For i = 0 To bytes.Length - 1
			sb.Append(bytes(i).ToString("X2"))
		Next
		Return sb.ToString
	End Function

End Class
End Namespace
