Imports System
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Web.Mail
Imports System.Web
Imports System.Web.HttpServerUtility


Partial Public Class LanraLorError
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' On first load, builds an HTML-encoded dump of the exception stored in Session("LastError")
    ''' and of its chain of inner exceptions, then caches the rendered text in
    ''' Session("LastErrorAsString") so a later postback can attach it to the ticket.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not (IsPostBack) Then

            If Session("LastError") IsNot Nothing Then
                Dim LastException As Exception = CType(Session("LastError"), Exception)

                ' The runtime type name must match exactly, so a subclass of LanraLorException
                ' would not get its error code shown in the subtitle.
                If (LastException.GetType.Name.CompareTo("LanraLorException") = 0) Then
                    pageSubTitle.InnerText = "Error: " & CType(LastException, LanraLorException).ErrorCode
                End If

                Dim ErrString As String = ""
                ' Walks from the outer exception inward; an outer exception wrapping one inner
                ' exception yields two encoded ToString blocks, each ending in a newline.
                While LastException IsNot Nothing
                    ErrString += Server.HtmlEncode(LastException.ToString()) + ControlChars.NewLine
                    LastException = LastException.InnerException
                End While

                ' Encoding happens before newlines become <BR />, so the inserted tags are the
                ' only live markup in the text.
                ErrorText.Text = ErrString.Replace(ControlChars.NewLine, "<BR />")


                Session("LastErrorAsString") = ErrorText.Text
            Else
                ' When no exception is stored, a fixed message is shown and cached, so the ticket
                ' still carries an exception row.
                ErrorText.Text = "LanraLor Error: Session Timed Out"
                Session("LastErrorAsString") = ErrorText.Text
            End If
        End If
    End Sub

    Protected Sub SubmitCMD_Click(sender As Object, e As System.EventArgs) Handles SubmitCMD.Click
        If (IsPostBack) Then
            CreateTicket()
        End If
    End Sub

    ''' <summary>
    ''' Assembles an HTML table from the form fields and the cached error text, then passes it to
    ''' SubmitTroubleTicket; an empty field becomes an empty cell.
    ''' </summary>
    Public Sub CreateTicket()
        Dim fromName As String = ""
        Dim toName As String = ""
        Dim steps As String = ""
        Dim Message As String = ""

        If Not (String.IsNullOrEmpty(NameTB.Text)) Then
            fromName = Server.HtmlEncode(NameTB.Text)
        End If
        If Not (String.IsNullOrEmpty(EmailTB.Text)) Then
            ' Left unencoded because it is also the recipient address for the user's copy; it is
            ' encoded only where it is written into the table below.
            toName = EmailTB.Text
        End If
        If Not (String.IsNullOrEmpty(StepsTB.Text)) Then
            steps = Server.HtmlEncode(StepsTB.Text).Replace(ControlChars.NewLine, "<BR />")
        End If

        Message = "New Trouble Ticket reported on: " + Today.ToShortDateString + " at " + Now.ToShortTimeString + "<br/><br/>"

        Message += "<table><tr>"
        Message = Message + "<td style=""background-color:Black; color:White; vertical-align:top"">Opened By:</td><td>" + fromName + "</td>"
        Message += "</tr><tr>"
        Message = Message + "<td style=""background-color:Black; color:White; vertical-align:top"">Email:</td><td>" + Server.HtmlEncode(toName) + "</td>"
        Message += "</tr><tr>"
        Message = Message + "<td style=""background-color:Black; color:White; vertical-align:top"">Steps to Reproduce:</td><td>" + steps + "</td>"
        Message += "</tr>"

        If Session("LastErrorAsString") IsNot Nothing Then
            ' The cached text is already encoded and holds <BR /> tags, so it is appended without
            ' further encoding.
            Message &= "<tr><td style=""background-color:Black; color:White; vertical-align:top"">Exception:</td><td>" & Session("LastErrorAsString") & "</td></tr>"
        End If

        Message += "</table>"

        SubmitTroubleTicket(toName, "LanraLor Trouble Ticket", Message)

    End Sub

    ''' <summary>
    ''' Sends the ticket to the support mailbox and, when a user address was entered, a second copy
    ''' with a thank-you preamble to that address, both over one SMTP client. Host and port come
    ''' from appSettings when present, otherwise from the defaults below.
    ''' </summary>
    Public Sub SubmitTroubleTicket(ByVal EmailAddr As String, ByVal subject As String, ByVal message As String)
        Dim smtpServerIP As String = "smtp.support-desk.example"
        Dim smtpPort As Integer = 25

        Try
            If (ConfigurationManager.AppSettings("smtpHost") IsNot Nothing) Then
                smtpServerIP = ConfigurationManager.AppSettings("smtpHost")
            End If
            If (ConfigurationManager.AppSettings("smtpPort") IsNot Nothing) Then
                ' A non-numeric smtpPort setting makes CType throw, which lands in the Catch and
                ' is reported as an unsent ticket.
                smtpPort = CType(ConfigurationManager.AppSettings("smtpPort"), Integer)
            End If

            Using smtp As New System.Net.Mail.SmtpClient(smtpServerIP, smtpPort)
                smtp.Credentials = New System.Net.NetworkCredential("TroubleTicket@support-desk.example", "SMTP_PASSWORD_PLACEHOLDER")


                Dim cynenixMsg As New System.Net.Mail.MailMessage("TroubleTicket@support-desk.example", "TroubleTicket@support-desk.example", subject, message)
                cynenixMsg.IsBodyHtml = True

                smtp.Send(cynenixMsg)
                cynenixMsg.Dispose()

                ' EmailAddr is never Nothing when called from CreateTicket, since toName starts as
                ' an empty string.
                If EmailAddr.Length > 0 Then
                    message = "The following trouble ticket was sent to the DordaLix Support Team.  Thank you for reporting the problem, and we apologize for any inconvenience.<br/><br/>The DordaLix Tech Support Team<br/><br/>" + message
                    cynenixMsg = New System.Net.Mail.MailMessage("TroubleTicket@support-desk.example", EmailAddr, subject, message)
                    cynenixMsg.IsBodyHtml = True

                    smtp.Send(cynenixMsg)
                    cynenixMsg.Dispose()
                End If
            End Using

        Catch ex As Exception
            ' Any failure, including one in the second send after the first succeeded, only
            ' appends this notice to the error text.
            ErrorText.Text &= "<BR /><BR />The trouble ticket could not be sent. Please try again later."
        End Try

    End Sub

End Class
