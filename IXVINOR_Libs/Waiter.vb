Namespace IXVINOR_Waiter

    ''' <summary>
    ''' A small "please wait" window with a message, shown without blocking the caller. It can be
    ''' shown again after Close.
    ''' </summary>
    Public Class clsWaiter
        Private _Form As Form
        Private _Label As Label

        ''' <summary>
        ''' Shows the window with pMessage. pPosition "CC": in the centre of the screen (the only
        ''' position callers ask for).
        ''' </summary>
        Public Sub Show(ByVal pMessage As String, Optional ByVal pPosition As String = "CC")
            Try
                If _Form Is Nothing Then
                    _Form = New Form With {.FormBorderStyle = FormBorderStyle.FixedToolWindow, .ControlBox = False,
                                           .ShowInTaskbar = False, .TopMost = True, .Text = "Veuillez patienter...",
                                           .StartPosition = FormStartPosition.CenterScreen, .ClientSize = New Size(360, 70)}
                    _Label = New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}
                    _Form.Controls.Add(_Label)
                End If
                _Label.Text = pMessage
                _Form.Show()
                _Form.Refresh()
                Application.DoEvents()
            Catch ex As Exception
                Throw New Exception("clsWaiter.Show : " & ex.Message)
            End Try
        End Sub

        Public Sub SetMessage(ByVal pMessage As String)
            If _Form Is Nothing Then Return
            _Label.Text = pMessage
            _Form.Refresh()
            Application.DoEvents()
        End Sub

        Public Sub Close()
            If _Form Is Nothing Then Return
            _Form.Close()
            _Form.Dispose()
            _Form = Nothing
        End Sub
    End Class

End Namespace
