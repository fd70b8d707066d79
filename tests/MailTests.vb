Imports System.IO
Imports System.Net.Mail
Imports System.Net.Sockets
Imports SytaTra.Helper
Imports Xunit

''' <summary>
''' Sends through Debian's aiosmtpd, started on the SmtpPort that App.config's MailSettings name.
''' </summary>
Public Class MailTests
    Implements IDisposable

    ''' <summary>
    ''' A new folder name per test class instance keeps each test's stored messages apart from other
    ''' runs.
    ''' </summary>
    Private ReadOnly g_strMailDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    Private ReadOnly g_objServer As Process

    Public Sub New()
        Dim intPort = Utils.Config.funGet_Integer(Utils.Config.enuSection.MailSettings, "SmtpPort")
        ' The Mailbox handler stores each message it receives in the folder given, which
        ' funGet_Stored reads.
        g_objServer = Process.Start(New ProcessStartInfo("/usr/bin/python3", $"-m aiosmtpd -n -l 127.0.0.1:{intPort} -c aiosmtpd.handlers.Mailbox {g_strMailDir}") With {.UseShellExecute = False})
        ' The constructor polls the port up to 100 times, 100 ms apart (about 10 seconds), and
        ' returns at the first accepted connection. If none is accepted, it ends without an error.
        For intTry = 1 To 100
            Try
                Using objClient As New TcpClient("127.0.0.1", intPort)
                    Return
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit calls Dispose after each test, so every test gets its own server process, which is
        ' stopped here.
        g_objServer.Kill()
        g_objServer.WaitForExit()
    End Sub

    Private Function funGet_Stored() As String()
        ' Delivered messages land in the "new" subfolder, which does not exist before the first
        ' delivery, so an empty array stands for nothing received.
        Dim strNew = Path.Combine(g_strMailDir, "new")
        Return If(Directory.Exists(strNew), Directory.GetFiles(strNew), New String() {})
    End Function

    <Fact>
    Public Sub SendsHtmlMailWithAttachmentToEveryRecipient()
        Dim objAttachment As New Attachment(New MemoryStream(Text.Encoding.ASCII.GetBytes("a,b")), "report.csv")
        ' The To addresses are split on ";". The From display name is passed in, while the sender
        ' address in the check comes from elsewhere.
        Mail.proSend_Mail("Monthly report", "<b>Ready</b>", True, "ana@helper.test;luis@helper.test", Nothing, "Helper Sender",
                          "cc@helper.test", "bcc@helper.test", New List(Of Attachment) From {objAttachment})

        Dim strMessage = File.ReadAllText(Assert.Single(funGet_Stored()))
        Assert.Contains("From: ""Helper Sender"" <sender@helper.test>", strMessage)
        Assert.Contains("ana@helper.test, luis@helper.test", strMessage)
        Assert.Contains("Cc: cc@helper.test", strMessage)
        ' X-RcptTo is written by the receiving server and lists every envelope recipient,
        ' including the Bcc that no header shows.
        Assert.Contains("X-RcptTo: ana@helper.test, luis@helper.test, cc@helper.test, bcc@helper.test", strMessage)
        Assert.Contains("Subject: Monthly report", strMessage)
        Assert.Contains("text/html", strMessage)
        Assert.Contains("report.csv", strMessage)
    End Sub

    <Fact>
    Public Sub ToListEndingInSemicolonThrowsAndSendsNothing()
        ' A trailing ";" leaves an empty address. The test expects an exception before anything
        ' reaches the server.
        Assert.ThrowsAny(Of Exception)(Sub() Mail.proSend_Mail("Subject", "Body", False, "ana@helper.test;"))
        Assert.Empty(funGet_Stored())
    End Sub
End Class
