Imports cwLanguage

Public Class LanguageTests

    <Fact>
    Public Sub LangStrPutsTheArgumentsIntoTheTextOfItsNumber()
        clsLanguage.CurrentLanguage = "english"
        ' frmCWMain.EDMDUpdate.vb: langStr(57, Appname, CADSystemName, CADSystemName); frmCWChild.vb: langStr(22, BoardName, path)
        Assert.Equal("The board was saved in IDF 3.0 format to C:\b.emn.", clsLanguage.langStr(22, "IDF 3.0", "C:\b.emn"))
        ' a trailing False is the feedback flag of ShowFeedback, not a value
        Assert.Equal("Modelling 12 pads...", clsLanguage.langStr(4, CStr(12), False))
    End Sub

    <Fact>
    Public Sub LangStrFallsBackToEnglishThenToTheNumber()
        clsLanguage.CurrentLanguage = "japanese"
        Try
            Assert.Equal("The assembly could not be created.", clsLanguage.langStr(3, False))
            Assert.Equal("#99999", clsLanguage.langStr(99999))
        Finally
            clsLanguage.CurrentLanguage = "english"
        End Try
    End Sub

End Class
