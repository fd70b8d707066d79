' Sends e-mail over SMTP. proSend_Mail takes the sender address from its argument or from the
' MailSettings configuration and hands everything to proSend_SMTP. proSend_SMTP builds a
' MailMessage and delivers it synchronously. Server, port, credentials and SSL are read from
' configuration on every send, each with a fallback value. Any failure, from address parsing to
' delivery, reaches the caller as an exception.
Imports System.Net.Mail

Public Class Mail
    Public Shared Sub proSend_Mail(ByVal p_strSubject As String, _
                                   ByVal p_strBody As String, _
                                   ByVal p_bolIsHTML As Boolean, _
                                   ByVal p_strTo As String, _
                                   Optional ByVal p_strFrom As String = Nothing, _
                                   Optional ByVal p_strFromDisplayName As String = Nothing, _
                                   Optional ByVal p_strCC As String = Nothing, _
                                   Optional ByVal p_strBCC As String = Nothing, _
                                   Optional ByVal p_objAttachments As List(Of Attachment) = Nothing)

        Dim v_strFrom As String
        Try
            ' Only Nothing selects the configured sender; any other value is used as given.
            If p_strFrom Is Nothing Then
                v_strFrom = Utils.Config.funGet_String(Utils.Config.enuSection.MailSettings, "MailSender", "noreply@mailhost.example")
            Else
                v_strFrom = p_strFrom
            End If

            proSend_SMTP(v_strFrom, p_strSubject, p_strBody, p_bolIsHTML, p_strTo, p_strFromDisplayName, p_strCC, p_strBCC, p_objAttachments)

        Catch e As Exception
            Throw e
        End Try
    End Sub

    Private Shared Sub proSend_Lotus(ByVal p_strMailBox As String, _
                                     ByVal p_strSubject As String, _
                                     ByVal p_strBody As String, _
                                     ByVal p_bolIsHTML As Boolean, _
                                     ByVal p_strTo As String, _
                                     Optional ByVal p_strCC As String = Nothing, _
                                     Optional ByVal p_strBCC As String = Nothing)
        Try
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    Private Shared Sub proSend_SMTP(ByVal p_strFrom As String, _
                                    ByVal p_strSubject As String, _
                                    ByVal p_strBody As String, _
                                    ByVal p_bolIsHTML As Boolean, _
                                    ByVal p_strTo As String, _
                                    Optional ByVal p_strFromDisplayName As String = Nothing, _
                                    Optional ByVal p_strCC As String = Nothing, _
                                    Optional ByVal p_strBCC As String = Nothing, _
                                    Optional ByVal p_objAttachments As List(Of Attachment) = Nothing)

        Dim v_objMailMessage As New MailMessage
        Dim v_objMailSender As SmtpClient
        Dim v_strSmtpDefaultDomain As String
        Dim v_strSmtpServer As String
        Dim v_intSmtpPort As Integer
        Dim v_strSmtpAuthUser As String
        Dim v_strSmtpAuthPassword As String
        Dim v_isSmtpSsl As Boolean

        Dim v_arrTo As String()
        Dim v_strTo As String

        Dim v_arrCC As String()
        Dim v_strCC As String

        Dim v_arrBCC As String()
        Dim v_strBCC As String

        Dim v_objAttachment As Attachment

        With v_objMailMessage
            ' The display name is applied only when given, and the address itself must parse, or
            ' MailAddress throws before anything is sent.
            If p_strFromDisplayName IsNot Nothing Then
                .From = New MailAddress(p_strFrom, p_strFromDisplayName)
            Else
                .From = New MailAddress(p_strFrom)
            End If

            ' p_strTo must not be Nothing. Recipients are split on semicolons with no trimming or
            ' removal of empty entries, so two addresses joined by a semicolon give two
            ' recipients, while a trailing semicolon adds an empty entry that MailAddress rejects.
            v_arrTo = p_strTo.Split(";"c)
            For Each v_strTo In v_arrTo
                .To.Add(New MailAddress(v_strTo))
            Next

            .Subject = p_strSubject
            .Body = p_strBody

            ' CC and BCC use the same splitting but are skipped when Nothing.
            If p_strCC IsNot Nothing Then
                v_arrCC = p_strCC.Split(";"c)
                For Each v_strCC In v_arrCC
                    .CC.Add(New MailAddress(v_strCC))
                Next
            End If

            If p_strBCC IsNot Nothing Then
                v_arrBCC = p_strBCC.Split(";"c)
                For Each v_strBCC In v_arrBCC
                    .Bcc.Add(New MailAddress(v_strBCC))
                Next
            End If

            .IsBodyHtml = p_bolIsHTML

            ' The caller's own Attachment objects are attached, so their streams must stay
            ' readable until Send below completes.
            If p_objAttachments IsNot Nothing Then
                For Each v_objAttachment In p_objAttachments
                    .Attachments.Add(v_objAttachment)
                Next
            End If
        End With

        ' Settings are read only after the message is built, so an invalid address fails before
        ' any configuration lookup.
        v_strSmtpDefaultDomain = Utils.Config.funGet_String(Utils.Config.enuSection.MailSettings, "SmtpDefaultDomain", "mailhost.example")
        v_strSmtpServer = Utils.Config.funGet_String(Utils.Config.enuSection.MailSettings, "SmtpServer", "smtp.mailhost.example")
        v_intSmtpPort = Utils.Config.funGet_Integer(Utils.Config.enuSection.MailSettings, "SmtpPort", 25)
        v_strSmtpAuthUser = Utils.Config.funGet_String(Utils.Config.enuSection.MailSettings, "SmtpAuthUser", "noreply@mailhost.example")
        v_strSmtpAuthPassword = Utils.Config.funGet_String(Utils.Config.enuSection.MailSettings, "SmtpAuthPassword", "<SMTP_PASSWORD>")
        v_isSmtpSsl = Utils.Config.funGet_Boolean(Utils.Config.enuSection.MailSettings, "SmtpSsl", False)

        v_objMailSender = New SmtpClient(v_strSmtpServer, v_intSmtpPort)
        ' Using disposes the client after Send, including when Send throws, which closes its
        ' connection.
        Using v_objMailSender
            With v_objMailSender
                .DeliveryMethod = SmtpDeliveryMethod.Network
                ' Default credentials are turned off, so the configured user and password are
                ' presented on every send.
                .UseDefaultCredentials = False
                .Credentials = New System.Net.NetworkCredential(v_strSmtpAuthUser, v_strSmtpAuthPassword)
                .EnableSsl = v_isSmtpSsl
                ' Send blocks until the server accepts or refuses the message, and SmtpException
                ' and other errors propagate up through proSend_Mail.
                .Send(v_objMailMessage)
            End With
        End Using
    End Sub
End Class
