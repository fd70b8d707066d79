Imports SytaTra.Helper.Utils
Imports Xunit

Public Class ConfigTests
    <Fact>
    Public Sub ReadsTypedValuesFromEachSection()
        ' Each read returns the configured value as the asked type. The expected path is the
        ' configured folder joined to the application base directory.
        Assert.Equal(25, Config.funGet_Integer(Config.enuSection.AppSettins, "PageSize"))
        Assert.True(Config.funGet_Boolean(Config.enuSection.AppSettins, "Enabled"))
        Assert.Equal("Helper tests", Config.funGet_String(Config.enuSection.AppSettins, "Title"))
        Assert.Equal(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Exports"), Config.funGet_Path(Config.enuSection.AppSettins, "ExportFolder"))
        Assert.Equal("errors.log", Config.funGet_String(Config.enuSection.UnhandledException, "LogFile"))
        Assert.Equal("localhost", Config.funGet_String(Config.enuSection.MailSettings, "SmtpServer"))

        ' Another thread reading another section at the same time must not change these values.
        Dim objMail = Threading.Tasks.Task.Run(Sub()
                                                    For intCount = 1 To 100000
                                                        Assert.Equal("localhost", Config.funGet_String(Config.enuSection.MailSettings, "SmtpServer"))
                                                    Next
                                                End Sub)
        For intCount = 1 To 100000
            Assert.Equal("errors.log", Config.funGet_String(Config.enuSection.UnhandledException, "LogFile"))
        Next
        ' Wait rethrows an assertion failed inside the task, which would otherwise go unnoticed.
        objMail.Wait()
    End Sub

    <Fact>
    Public Sub BadOrMissingValuesGiveTheDefault()
        ' "Retries" gives no integer to read, so the third argument comes back instead of an
        ' exception or 0.
        Assert.Equal(3, Config.funGet_Integer(Config.enuSection.AppSettins, "Retries", 3))
        Assert.Equal("none", Config.funGet_String(Config.enuSection.AppSettins, "Missing", "none"))
    End Sub
End Class
