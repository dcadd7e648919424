Imports System.Net
Imports System.Net.Mail

Namespace MG2S_Mail

    ''' <summary>
    ''' One e-mail sent through an SMTP server (System.Net.Mail). pTo (and pCC, pBCC) may hold several
    ''' addresses separated by ";" or ","; pServer is "host" (port 25) or "host:port"; the login is given to the
    ''' server only when not empty; pIsHtml marks the body as HTML; pAttachments are file paths.
    ''' </summary>
    Public Class MailTools
        Private _Message As MailMessage
        Private _Client As SmtpClient
        Private _LastErrorString As String = ""

        Public Sub New(ByVal pFrom As String, ByVal pTo As String, ByVal pSubject As String, ByVal pBody As String,
                       ByVal pServer As String, ByVal pLogin As String, ByVal pPassword As String,
                       Optional ByVal pIsHtml As Boolean = False, Optional ByVal pAttachments As IEnumerable(Of String) = Nothing,
                       Optional ByVal pSSL As Boolean = False, Optional ByVal pCC As String = "", Optional ByVal pBCC As String = "")
            Try
                _Message = New MailMessage
                _Message.From = New MailAddress(pFrom)
                For Each sTo As String In pTo.Split(New Char() {";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                    If sTo.Trim <> "" Then _Message.To.Add(sTo.Trim)
                Next
                For Each sCC As String In pCC.Split(New Char() {";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                    If sCC.Trim <> "" Then _Message.CC.Add(sCC.Trim)
                Next
                For Each sBCC As String In pBCC.Split(New Char() {";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                    If sBCC.Trim <> "" Then _Message.Bcc.Add(sBCC.Trim)
                Next
                _Message.Subject = pSubject
                _Message.Body = pBody
                _Message.IsBodyHtml = pIsHtml
                If pAttachments IsNot Nothing Then
                    For Each sFile As String In pAttachments
                        _Message.Attachments.Add(New Attachment(sFile))
                    Next
                End If

                Dim sServer() As String = pServer.Split(":"c)
                _Client = New SmtpClient(sServer(0).Trim, If(sServer.Length > 1, CInt(sServer(sServer.Length - 1)), 25))
                _Client.EnableSsl = pSSL
                If pLogin <> "" Then _Client.Credentials = New NetworkCredential(pLogin, pPassword)
            Catch ex As Exception
                Release()
                Throw New Exception("MailTools : " & ex.Message)
            End Try
        End Sub

        Public ReadOnly Property LastErrorString As String
            Get
                Return _LastErrorString
            End Get
        End Property

        ''' <summary>
        ''' Sends the e-mail: False, with LastErrorString, when it fails. pRelease frees the message
        ''' and its attachments afterwards.
        ''' </summary>
        Public Function Send(Optional ByVal pRelease As Boolean = True) As Boolean
            Try
                _LastErrorString = ""
                _Client.Send(_Message)
                Return True
            Catch ex As Exception
                _LastErrorString = ex.Message & If(ex.InnerException Is Nothing, "", " (" & ex.InnerException?.Message & ")")
                Return False
            Finally
                If pRelease Then Release()
            End Try
        End Function

        Public Sub Release()
            If _Message IsNot Nothing Then
                ' Closes the attachments' files (Mono's MailMessage.Dispose leaves them open).
                _Message.Attachments.Dispose()
                _Message.Dispose()
            End If
            _Message = Nothing
            If _Client IsNot Nothing Then _Client.Dispose()
            _Client = Nothing
        End Sub
    End Class

End Namespace
