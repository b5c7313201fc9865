Imports System.Text
Imports UTS_Core.Security

''' <summary>
''' Aes128 and Md5 as the station packet (passwords, dates, packet file) and the login use them.
''' </summary>
Public Class SecurityTests

    <Fact>
    Public Sub PacketValuesComeBackWithTheirKeyOnly()
        ' Each sample, the non-ASCII one included, must encrypt to text that differs from it and
        ' must decrypt back to the same text under the same key.
        For Each plain In {"123456", "2026-06-30", "工艺站包"}
            Dim secret = Aes128.EncryptStr(plain, Aes128.ServerAesKey)
            Assert.NotEqual(plain, secret)
            Assert.Equal(plain, Aes128.DecryptStr(secret, Aes128.ServerAesKey))
        Next
        ' The string key and its UTF-8 bytes must give the same ciphertext, and an explicit UTF-8
        ' decode must read it back. A different key must throw rather than return some text.
        Dim code = Aes128.EncryptStr("00803", Aes128.ServerAesKey)
        Assert.Equal(code, Aes128.EncryptStr("00803", Encoding.UTF8.GetBytes(Aes128.ServerAesKey)))
        Assert.Equal("00803", Aes128.DecryptStr(code, Aes128.ServerAesKey, Encoding.UTF8))
        Assert.ThrowsAny(Of Exception)(Function() Aes128.DecryptStr(code, "another key"))
    End Sub

    <Fact>
    Public Sub Md5GivesUpperHexOfStringsAndFiles()
        Assert.Equal("E10ADC3949BA59ABBE56E057F20F883E", Md5.GetStringMd5("123456"))
        Assert.Equal("F59BD65F7EDAFB087A81D4DCA06C4910", Md5.GetStringMd5(Md5.GetStringMd5("123456")))
        ' The file holds the same text written as UTF-8 without a byte-order mark, so its digest
        ' must equal the upper-case hex digest of the string.
        Dim file = Path.GetTempFileName()
        IO.File.WriteAllText(file, "工艺站包", New UTF8Encoding(False))
        Assert.Equal(Md5.GetStringMd5("工艺站包"), Md5.GetFileMd5(file))
    End Sub
End Class
