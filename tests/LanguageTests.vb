''' <summary>
''' Checks that forms and messages take their texts from the language file LanguageFile writes, and
''' keep built-in texts when no file or entry matches.
''' </summary>
Public Class LanguageTests
    <Fact>
    Public Sub FormMainTakesItsTextsFromTheLanguageFile()
        ' An entry whose cmd equals the form name sets the caption; in captions each § becomes a
        ' line break except a trailing one.
        Using lang As New LanguageFile("T",
                "<T form=""FormMain"" cmd=""FormMain"">Caption</T>",
                "<T form=""FormMain"" cmd=""btnConnect"">Open</T>",
                "<T form=""FormMain"" cmd=""lblPort"">Serial§port</T>",
                "<T form=""FormMain"" cmd=""lblWindow"">One§Two</T>",
                "<T form=""FormMain"" cmd=""lblValue"">One§§Two§</T>"), frm As New FormMain
            frm.Show()
            Assert.Equal("Caption", frm.Text)
            Assert.Equal("Open", frm.btnConnect.Text)
            Assert.Equal("Serial" & vbCrLf & "port", frm.lblPort.Text)
            Assert.Equal("One" & vbCrLf & "Two", frm.lblWindow.Text)
            Assert.Equal("One" & vbCrLf & vbCrLf & "Two§", frm.lblValue.Text)
        End Using
    End Sub

    <Fact>
    Public Sub FormMainKeepsItsTextsWithNoLanguageFile()
        ' No Language_XX.xml exists, so designer texts stay; the code is reset by hand since no
        ' LanguageFile does it.
        strLanguage = "XX"
        Using frm As New FormMain
            frm.Show()
            Assert.Equal("FormMain", frm.Text)
            Assert.Equal("Connect", frm.btnConnect.Text)
        End Using
        strLanguage = "ENG"
    End Sub

    <Fact>
    Public Sub MessagesComeFromTheLanguageFile()
        Using lang As New LanguageFile("T", "<M ID=""1"">#1 on #2§§</M>", "<M ID=""2"">A§B</M>")
            ' #1 and #2 take the arguments in order; in messages trailing § also become line
            ' breaks, and a missing ID uses the default.
            Assert.Equal("x on y" & vbCrLf & vbCrLf, FormLanguage.fMsg("1", "default", "x", "y"))
            Assert.Equal("A" & vbCrLf & "B", FormLanguage.fMsg("2", "default"))
            Assert.Equal("default z", FormLanguage.fMsg("3", "default #1", "z"))
        End Using
    End Sub
End Class
