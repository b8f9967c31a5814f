Imports System.IO
Imports CyvoTo
Imports Xunit

Public Class MyDesTests
    ''' <summary>
    ''' The text is repeated so it is well past the eight characters that Decr passes through
    ''' unchanged.
    ''' </summary>
    Private ReadOnly LongText As String = String.Concat(Enumerable.Repeat("汉字 stroke data, ", 8))

    <Fact>
    Sub EncryptRoundTrips()
        Dim des As New MyDes()
        ' encrypt and decrypt round-trip with a new instance's default key. After TheKay is set,
        ' the Shared decrypt needs that key passed in.
        Assert.Equal("汉字 abc", des.decrypt(des.encrypt("汉字 abc")))
        ' A second instance can decrypt what the first sealed with Encr, because the key travels
        ' inside the text.
        Assert.Equal(LongText, New MyDes().Decr(des.Encr(LongText)))
        des.TheKay = "k3y-8chr"
        Assert.Equal("汉字 abc", MyDes.decrypt(des.encrypt("汉字 abc"), "k3y-8chr"))
    End Sub

    <Fact>
    Sub DecrKeepsShortTextAndEncrHidesItsKeyInTheText()
        Assert.Equal("12345678", New MyDes().Decr("12345678"))
        Dim des As New MyDes()
        Dim sealed As String = des.Encr(LongText)
        ' The code of the first character of the sealed text is the offset where the 16-character
        ' key sits.
        Dim first As Integer = Asc(sealed)
        Assert.Equal(des.TheKay, sealed.Substring(first, 16))
    End Sub

    <Fact>
    Sub MD5YGivesTheMiddleSixteenOrAllThirtyTwo()
        ' Length 32 gives the whole MD5 hex digest. Length 16 gives its characters 9 to 24, as the
        ' two expected values show.
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", New MyDes().MD5Y("abc", 32))
        Assert.Equal("3cd24fb0d6963f7d", New MyDes().MD5Y("abc", 16))
    End Sub

    <Fact>
    Sub EncryptedFileReadsBack()
        Dim f As String = NewTempDir() & "\lib\爱.Han"
        ' WriteStr encrypts the text into the file and creates its lib folder. ReadStr and ReadSty
        ' each raise ReturnStr with the plain text. ReadCh raises ReCh with a Hanzi whose Han is
        ' the file name without its extension.
        Call New MyDes("M 1 2 Z", f).WriteStr()
        Assert.DoesNotContain("M 1 2 Z", File.ReadAllText(f))
        Dim reader As New MyDes("", f)
        Dim texts As New List(Of String)
        Dim zi As Hanzi = Nothing
        AddHandler reader.ReturnStr, Sub(s) texts.Add(s)
        AddHandler reader.ReCh, Sub(z) zi = z
        reader.ReadStr()
        reader.ReadSty()
        reader.ReadCh()
        Assert.Equal({"M 1 2 Z", "M 1 2 Z"}, texts)
        Assert.Equal("M 1 2 Z", reader.ReadStrFn())
        Assert.Equal("爱", zi.Han)
        Assert.Equal("M 1 2 Z", zi.Path)
    End Sub

    <Fact>
    Sub EncryptorReadsOnlyWithItsOwnKey()
        Dim f As String = Path.Combine(NewTempDir(), "x.bin")
        Call New Encryptor("abcdefgh").EncSaveFile("secret", f)
        Assert.Equal("secret", New Encryptor("abcdefgh").EncGetFile(f))
        ' A different key must make EncGetFile throw rather than return text.
        Assert.ThrowsAny(Of Exception)(Function() New Encryptor("hgfedcba").EncGetFile(f))
    End Sub
End Class
