Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Module TestHelpers

    ''' <summary>
    ''' Runs pAction on this thread while a timer answers the windows it opens (modal loops keep
    ''' the timer going): each message box is closed and its text returned; any other new window is
    ''' handed once to pAnswer. With pReply, message boxes are answered with it instead of closed.
    ''' </summary>
    Public Function AnswerDialogs(ByVal pAction As Action, Optional ByVal pAnswer As Action(Of Form) = Nothing, Optional ByVal pReply As DialogResult = DialogResult.None) As List(Of String)
        Dim said As New List(Of String), seen As New HashSet(Of Form)
        Dim t As New System.Windows.Forms.Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                   If f.IsDisposed OrElse Not f.Visible OrElse Not seen.Add(f) Then Continue For
                                   If f.GetType.Name = "MessageBoxForm" Then
                                       said.Add(f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                                       If pReply = DialogResult.None Then f.Close() Else f.DialogResult = pReply
                                   ElseIf pAnswer IsNot Nothing Then
                                       pAnswer(f)
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            pAction()
        Finally
            t.Dispose()
        End Try
        Return said
    End Function

    ''' <summary>Waits up to 10 s for the preview window ("Aperçu"), given back in pForm, and counts the rows of its grid.</summary>
    Public Function PreviewRows(ByRef pForm As Form) As Integer
        For i As Integer = 1 To 100
            pForm = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.Text = "Aperçu")
            If pForm IsNot Nothing Then Exit For
            Thread.Sleep(100)
        Next
        Dim f As Form = pForm
        Return CInt(f.Invoke(Function() CType(f.Controls(0), DataGridView).Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow)))
    End Function

    ''' <summary>A tiny local SMTP receiver (stands in for the mail server): keeps each message as text, after its RCPT lines.</summary>
    Public Class SmtpReceiver
        Implements IDisposable
        Public ReadOnly Messages As New List(Of String)
        Public ReadOnly Port As Integer
        Private ReadOnly _Listener As New TcpListener(IPAddress.Loopback, 0)

        Public Sub New()
            _Listener.Start()
            Port = CType(_Listener.LocalEndpoint, IPEndPoint).Port
            Call New Thread(AddressOf Serve) With {.IsBackground = True}.Start()
        End Sub

        Private Sub Serve()
            Try
                Do
                    Using c As TcpClient = _Listener.AcceptTcpClient(), r As New StreamReader(c.GetStream), w As New StreamWriter(c.GetStream) With {.AutoFlush = True, .NewLine = vbCrLf}
                        Dim data As Text.StringBuilder = Nothing, rcpt As New Text.StringBuilder
                        w.WriteLine("220 test")
                        Do
                            Dim l As String = r.ReadLine()
                            If l Is Nothing Then Exit Do
                            If data IsNot Nothing Then
                                If l <> "." Then data.AppendLine(l) : Continue Do
                                SyncLock Messages : Messages.Add(data.ToString) : End SyncLock
                                data = Nothing
                                w.WriteLine("250 OK")
                            ElseIf l.ToUpper.StartsWith("DATA") Then
                                data = New Text.StringBuilder(rcpt.ToString) : rcpt.Clear() : w.WriteLine("354 OK")
                            ElseIf l.ToUpper.StartsWith("RCPT") Then
                                rcpt.AppendLine(l) : w.WriteLine("250 OK")
                            ElseIf l.ToUpper.StartsWith("QUIT") Then
                                w.WriteLine("221 OK") : Exit Do
                            Else
                                w.WriteLine("250 OK")
                            End If
                        Loop
                    End Using
                Loop
            Catch ex As Exception
                ' listener stopped
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _Listener.Stop()
        End Sub
    End Class

End Module
