Imports System.IO
Imports CyvoTo
Imports Newtonsoft.Json.Linq
Imports Xunit

Public Class EvalJsonTests
    <Fact>
    Sub MyEvalCompilesAndRunsVisualBasic()
        ' MyEval reports its result in a message box, so BoxTexts closes the box and returns its
        ' text. Exactly one box is expected.
        Assert.Equal({"method 2: 7"}, BoxTexts(Sub() Call New MyEval().Run()))
    End Sub

    <Fact>
    Sub JsonFileReadsBackUnescaped()
        Dim json As New MyJson With {.Obj = New With {.Name = "汉字", .Count = 2}, .Path = Path.Combine(NewTempDir(), "a.json")}
        Dim got As JObject = Nothing
        AddHandler json.ReObj, Sub(o) got = o
        json.SaveJson()
        json.ReadJson()
        Assert.Equal("汉字", got("Name").ToString())
        Assert.Equal(2, CInt(got("Count")))
        ' The saved file is overwritten with hand-written escapes. ReadJson must decode %u6C49 and
        ' %41 but keep a lone %, the non-hex %zz and the truncated %u12 as they stand.
        File.WriteAllText(json.Path, "{""Name"":""%u6C49%41 100% %zz %u12""}")
        json.ReadJson()
        Assert.Equal("汉A 100% %zz %u12", got("Name").ToString())
    End Sub

    <Fact>
    Sub EncryptedJsonFileReadsBackOnlyWithItsKey()
        For Each key In {"", "0123456789abcdef"}
            Dim json As New MyJson With {.Obj = New With {.Name = "汉字"}, .Path = Path.Combine(NewTempDir(), "a.des"), .Key = key}
            Dim got As JObject = Nothing
            AddHandler json.ReObj, Sub(o) got = o
            json.SaveJsonDes()
            Assert.DoesNotContain("Name", File.ReadAllText(json.Path))
            ' ReadJsonDes shows the decrypted text in one box and also raises ReObj. ReadJsonD
            ' returns the same text with no box.
            Assert.Equal({"{""Name"":""汉字""}"}, BoxTexts(AddressOf json.ReadJsonDes))
            Assert.Equal("汉字", got("Name").ToString())
            Assert.Equal("{""Name"":""汉字""}", json.ReadJsonD())

            got = Nothing
            ' With a different key one box still appears, but ReObj must not fire, so got stays
            ' Nothing.
            json.Key = "fedcba9876543210"
            Assert.Single(BoxTexts(AddressOf json.ReadJsonDes))
            Assert.Null(got)
        Next
    End Sub
End Class
