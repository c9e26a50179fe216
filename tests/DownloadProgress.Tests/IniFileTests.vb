''' <summary>
''' Checks how Module1.INIFileClass reads a temporary file with LoadFromFile and what SaveToFile
''' writes from Addvalue.
''' </summary>
Public Class IniFileTests
    Private Shared ReadOnly IniPath As String = Path.Combine(Path.GetTempPath(), "IniFileTests.ini")

    <Fact>
    Public Sub LoadFromFile_SkipsCommentsSplitsAtTheFirstEqualsAndIgnoresCase()
        File.WriteAllText(IniPath, "[ Server ]" & vbLf & "URL = http://h/?a=b" & vbLf &
            "note=one # two" & vbLf & "[Other]" & vbLf & "url=x" & vbLf)
        Dim ini As New Module1.INIFileClass
        ini.LoadFromFile(IniPath)

        ' Headers and keys are trimmed and matched without case, and only the first '=' splits, so
        ' the value keeps "?a=b".
        Assert.Equal("http://h/?a=b", ini.Find("SERVER", "url"))
        Assert.Equal("", ini.Find("Server", "note"))
        Assert.Equal("x", ini.Find("other", "URL"))
    End Sub

    <Fact>
    Public Sub SaveToFile_KeepsOneValueAKeyAndOnlyPairsUnderAHeader()
        Dim ini As New Module1.INIFileClass
        ini.Addvalue("", "loose", "1")
        ini.Addvalue("Versionlist", "Version", "1.0.0")
        ini.Addvalue("versionlist", "VERSION", "1.0.1")
        ini.Addvalue("Versionlist", "Lastupdate", "today")
        ini.SaveToFile(IniPath)

        ' The repeated key keeps the later value and spelling, the sectionless pair is dropped,
        ' and a blank line ends the file.
        Assert.Equal({"[Versionlist]", "VERSION=1.0.1", "Lastupdate=today", ""}, File.ReadAllLines(IniPath))
        Dim back As New Module1.INIFileClass
        back.LoadFromFile(IniPath)
        ' Loading a missing file afterwards keeps the values already read.
        back.LoadFromFile(IniPath & ".missing")
        Assert.Equal("1.0.1", back.Find("Versionlist", "Version"))
        Assert.Equal("today", back.Find("Versionlist", "Lastupdate"))
    End Sub
End Class
