Imports System.IO
Imports folder_encrypt
Imports Xunit

Public Class UntilTests
    ' lock_code stores, and unlock_code compares, the MD5 of the password's MD5.
    <Fact>
    Public Sub DoubleMd5MatchesWhatLockStoresAndVerifyIgnoresCase()
        Dim util As New Until()
        ' getMd5Hash gives 32 lowercase hex characters, and feeding that text back in gives the
        ' double hash.
        Dim once As String = util.getMd5Hash("abc")
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", once)
        Assert.Equal("ec0405c5aef93e771cd80e0db180b88b", util.getMd5Hash(once))
        ' verifyMd5Hash hashes its first argument before comparing, and ignores case, so the
        ' single hash matches the uppercase double hash.
        Assert.True(util.verifyMd5Hash(once, "EC0405C5AEF93E771CD80E0DB180B88B"))
        ' A hash checked against itself fails, because the first argument is hashed once more.
        Assert.False(util.verifyMd5Hash(once, once))
    End Sub

    ' Pack mode appends the hash to the archive; unlock reads it back and writes the archive
    ' without it.
    <Fact>
    Public Sub PasswordTrailerIsAppendedReadBackAndRemoved()
        Dim util As New Until()
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        Try
            Dim archive As String = Path.Combine(dir, "a.7z")
            Dim restored As String = Path.Combine(dir, "b.7z")
            Dim content() As Byte = {55, 122, 188, 175, 39, 28, 0, 4, 1, 2, 3}
            File.WriteAllBytes(archive, content)
            Dim hash As String = util.getMd5Hash(util.getMd5Hash("secret"))

            Assert.True(util.WriteBinaryFile(archive, hash, False))
            ' The trailer adds exactly 32 bytes, so the 11-byte archive grows to 43.
            Assert.Equal(CLng(content.Length + 32), New FileInfo(archive).Length)
            Assert.Equal(hash, util.getFilePwd(archive))
            util.RemoveFilePwd(archive, restored)
            Assert.Equal(content, File.ReadAllBytes(restored))

            Dim missing As String = Path.Combine(dir, "missing.7z")
            ' For an archive that does not exist, reading gives an empty string, and writing
            ' returns False without creating the file.
            Assert.Equal("", util.getFilePwd(missing))
            Assert.False(util.WriteBinaryFile(missing, hash, False))
            Assert.False(File.Exists(missing))
        Finally
            ' The recursive delete in Finally clears the temp folder even when an assertion fails.
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub DesRoundTrips()
        ' The backslashes and non-ASCII characters check that any text survives the round trip.
        Dim secret As String = "D:\data\私人"
        Dim sealed As String = Until.EncryptDes(secret)
        Assert.NotEqual(secret, sealed)
        Assert.Equal(secret, Until.DecryptDes(sealed))
        ' An empty input decrypts to an empty string.
        Assert.Equal("", Until.DecryptDes(""))
    End Sub
End Class
