Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace IXVINOR_ClassLib

    ''' <summary>
    ''' General tools: text for SQL, encryption of stored passwords, per-application settings,
    ''' small dialogs and conversions.
    ''' </summary>
    Public NotInheritable Class Objets

        ''' <summary>
        ''' How a job runs. Names with the same meaning share a value: a run or an edit from the
        ''' window (Win, Manuel, Write), a scheduled run (Auto, Automatic, and ServiceActivate: the
        ''' service runs the schedules), and the "execute all" run of the scheduler window.
        ''' </summary>
        Public Enum enExecMode As Integer
            Win = 0
            Manuel = 0
            Write = 0
            Auto = 1
            Automatic = 1
            ServiceActivate = 1
            ExecAll = 2
        End Enum

#Region "Texte"
        ''' <summary>
        ''' Makes a value safe inside a quoted SQL literal '…': single quotes are doubled.
        ''' pTrim also removes the spaces around the value.
        ''' </summary>
        Public Shared Function StrClean(ByVal pText As String, Optional ByVal pTrim As Boolean = False) As String
            If pText Is Nothing Then Return ""
            If pTrim Then pText = pText.Trim
            Return pText.Replace("'", "''")
        End Function

        ''' <summary>
        ''' Text of a value read from the database: Nothing and DBNull give "".
        ''' </summary>
        Public Shared Function GetStr(ByVal pValue As Object, Optional ByVal pTrim As Boolean = False) As String
            If pValue Is Nothing OrElse IsDBNull(pValue) Then Return ""
            Return If(pTrim, pValue.ToString.Trim, pValue.ToString)
        End Function

        ''' <summary>
        ''' Composed Unicode form, without the control characters (other than tab and line breaks)
        ''' that a text column or an XML document can't hold.
        ''' </summary>
        Public Shared Function FixUnicodeString(ByVal pText As String) As String
            If pText Is Nothing Then Return ""
            Dim sb As New StringBuilder
            For Each c As Char In pText.Normalize(NormalizationForm.FormC)
                If Not Char.IsControl(c) OrElse c = vbTab OrElse c = vbCr OrElse c = vbLf Then sb.Append(c)
            Next
            Return sb.ToString
        End Function

        ''' <summary>
        ''' XML text without its declaration (&lt;?xml …?&gt;) and the characters that XML can't hold
        ''' (as FixUnicodeString). pTrim also removes the spaces around it.
        ''' </summary>
        Public Shared Function StrCleanInnerXML(ByVal pXML As String, Optional ByVal pTrim As Boolean = False) As String
            Dim s As String = FixUnicodeString(pXML)
            If s.TrimStart.StartsWith("<?xml") Then s = s.Substring(s.IndexOf("?>") + 2)
            Return If(pTrim, s.Trim, s)
        End Function

        ''' <summary>
        ''' Date as SQL text 'yyyy-MM-dd HH:mm:ss' (accepted by SQL Server, HANA and PostgreSQL).
        ''' pWithQuotes adds the quotes; without pWithTime only the date is given.
        ''' </summary>
        Public Shared Function Date2SQL(ByVal pDate As Date, Optional ByVal pWithQuotes As Boolean = True, Optional ByVal pWithTime As Boolean = True) As String
            Dim s As String = pDate.ToString(If(pWithTime, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd"), Globalization.CultureInfo.InvariantCulture)
            Return If(pWithQuotes, "'" & s & "'", s)
        End Function

        Public Shared Function IsStrEmailValid(ByVal pEmail As String) As Boolean
            If pEmail Is Nothing Then Return False
            Return RegularExpressions.Regex.IsMatch(pEmail.Trim, "^[^@\s<>""]+@[^@\s<>""]+\.[^@\s<>""]+$")
        End Function

        ''' <summary>
        ''' Number from a value of any kind: "", Nothing and DBNull give 0, a comma is taken as the
        ''' decimal separator like a point.
        ''' </summary>
        Public Shared Function xVal(ByVal pValue As Object) As Double
            If pValue Is Nothing OrElse IsDBNull(pValue) Then Return 0
            If IsNumeric(pValue) AndAlso Not TypeOf pValue Is String Then Return CDbl(pValue)
            Return Val(pValue.ToString.Trim.Replace(",", "."))
        End Function

        Public Shared Function Min(ByVal pValue1 As Integer, ByVal pValue2 As Integer) As Integer
            Return Math.Min(pValue1, pValue2)
        End Function
#End Region

#Region "Cryptage"
        ' AES with a 256-bit key taken from the key text; a random IV leads the cipher text, all in
        ' Base64.
        Private Shared Function NewAes(ByVal pKey As String) As Aes
            Dim oAes As Aes = Aes.Create()
            Using sha As SHA256 = SHA256.Create()
                oAes.Key = sha.ComputeHash(Encoding.UTF8.GetBytes(If(pKey Is Nothing, "", pKey)))
            End Using
            Return oAes
        End Function

        Public Shared Function StrCrypt(ByVal pText As String, ByVal pKey As String) As String
            Try
                Using oAes As Aes = NewAes(pKey)
                    oAes.GenerateIV()
                    Dim bText As Byte() = Encoding.UTF8.GetBytes(If(pText Is Nothing, "", pText))
                    Dim bCipher As Byte() = oAes.CreateEncryptor.TransformFinalBlock(bText, 0, bText.Length)
                    Return Convert.ToBase64String(oAes.IV.Concat(bCipher).ToArray)
                End Using
            Catch ex As Exception
                Throw New Exception("StrCrypt : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Text encrypted by StrCrypt with the same key; "" gives "". A text that can't be
        ''' decrypted with this key raises an error, or, when pRaiseError is False, is given back as
        ''' it is (a plain default value, for example).
        ''' </summary>
        Public Shared Function StrDecrypt(ByVal pText As String, ByVal pKey As String, Optional ByVal pRaiseError As Boolean = True) As String
            If pText Is Nothing OrElse pText = "" Then Return ""
            Try
                Dim bAll As Byte() = Convert.FromBase64String(pText)
                Using oAes As Aes = NewAes(pKey)
                    oAes.IV = bAll.Take(16).ToArray
                    Dim bText As Byte() = oAes.CreateDecryptor.TransformFinalBlock(bAll, 16, bAll.Length - 16)
                    Return Encoding.UTF8.GetString(bText)
                End Using
            Catch ex As Exception
                If pRaiseError Then Throw New Exception("StrDecrypt : le texte n'a pas pu être décrypté avec cette clé (" & ex.Message & ")")
                Return pText
            End Try
        End Function
#End Region

#Region "Paramètres de l'application"
        ''' <summary>
        ''' Setting of the application pAppName (registry: VB and VBA Program Settings), typed like
        ''' pDefault (Boolean, Integer, Double or String). pReserved is not used.
        ''' </summary>
        Public Shared Function GlobalGetSetting(ByVal pAppName As String, ByVal pSection As String, ByVal pKey As String, ByVal pDefault As Object, Optional ByVal pReserved As Object = Nothing) As Object
            Try
                Dim s As String = Interaction.GetSetting(pAppName, pSection, pKey, vbNullChar)
                If s = vbNullChar Then Return pDefault
                If TypeOf pDefault Is Boolean Then Return CBool(s)
                If TypeOf pDefault Is Integer Then Return CInt(s)
                If TypeOf pDefault Is Double Then Return CDbl(s)
                Return s
            Catch ex As Exception
                Throw New Exception("GlobalGetSetting : " & ex.Message)
            End Try
        End Function

        Public Shared Sub GlobalSaveSetting(ByVal pAppName As String, ByVal pSection As String, ByVal pKey As String, ByVal pValue As Object, Optional ByVal pReserved As Object = Nothing)
            Try
                Interaction.SaveSetting(pAppName, pSection, pKey, If(pValue Is Nothing, "", CStr(pValue)))
            Catch ex As Exception
                Throw New Exception("GlobalSaveSetting : " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Keeps a window's size and position (pSizeOnly: only its size) under the assembly name of
        ''' the window, section "WinForms", keys named after the window and pSuffix.
        ''' </summary>
        Public Shared Sub WinFormSaveSizePos(ByVal pForm As Form, Optional ByVal pSuffix As String = "", Optional ByVal pSizeOnly As Boolean = False)
            Try
                Dim r As Rectangle = If(pForm.WindowState = FormWindowState.Normal, pForm.Bounds, pForm.RestoreBounds)
                Dim sKey As String = pForm.Name & pSuffix
                Dim sApp As String = pForm.GetType.Assembly.GetName.Name
                GlobalSaveSetting(sApp, "WinForms", sKey & "_Width", r.Width)
                GlobalSaveSetting(sApp, "WinForms", sKey & "_Height", r.Height)
                If Not pSizeOnly Then
                    GlobalSaveSetting(sApp, "WinForms", sKey & "_Left", r.Left)
                    GlobalSaveSetting(sApp, "WinForms", sKey & "_Top", r.Top)
                End If
            Catch ex As Exception
                Throw New Exception("WinFormSaveSizePos : " & ex.Message)
            End Try
        End Sub

        Public Shared Sub WinFormLoadSizePos(ByVal pForm As Form, Optional ByVal pSuffix As String = "", Optional ByVal pSizeOnly As Boolean = False)
            Try
                Dim sKey As String = pForm.Name & pSuffix
                Dim sApp As String = pForm.GetType.Assembly.GetName.Name
                Dim iWidth As Integer = GlobalGetSetting(sApp, "WinForms", sKey & "_Width", -1)
                If iWidth <= 0 Then Return
                pForm.Size = New Size(iWidth, GlobalGetSetting(sApp, "WinForms", sKey & "_Height", pForm.Height))
                If Not pSizeOnly Then
                    pForm.StartPosition = FormStartPosition.Manual
                    pForm.Location = New Point(GlobalGetSetting(sApp, "WinForms", sKey & "_Left", pForm.Left), GlobalGetSetting(sApp, "WinForms", sKey & "_Top", pForm.Top))
                End If
            Catch ex As Exception
                Throw New Exception("WinFormLoadSizePos : " & ex.Message)
            End Try
        End Sub
#End Region

#Region "Fenêtres et fichiers"
        ''' <summary>
        ''' Asks for a text; "" when the user cancels. pPassword hides the typed text.
        ''' </summary>
        Public Shared Function InputBox(ByVal pPrompt As String, Optional ByVal pTitle As String = "", Optional ByVal pDefault As String = "", Optional ByVal pPassword As Boolean = False) As String
            Using frm As New Form, lbl As New Label, tb As New TextBox, bOK As New Button, bCancel As New Button
                frm.Text = pTitle
                frm.FormBorderStyle = FormBorderStyle.FixedDialog
                frm.StartPosition = FormStartPosition.CenterScreen
                frm.MinimizeBox = False
                frm.MaximizeBox = False
                frm.ClientSize = New Size(380, 110)
                lbl.SetBounds(10, 10, 360, 20)
                lbl.Text = pPrompt
                tb.SetBounds(10, 35, 360, 20)
                tb.Text = pDefault
                tb.UseSystemPasswordChar = pPassword
                bOK.SetBounds(214, 72, 75, 25)
                bOK.Text = "OK"
                bOK.DialogResult = DialogResult.OK
                bCancel.SetBounds(295, 72, 75, 25)
                bCancel.Text = "Annuler"
                bCancel.DialogResult = DialogResult.Cancel
                frm.Controls.AddRange(New Control() {lbl, tb, bOK, bCancel})
                frm.AcceptButton = bOK
                frm.CancelButton = bCancel
                If frm.ShowDialog = DialogResult.OK Then Return tb.Text
                Return ""
            End Using
        End Function

        ''' <summary>
        ''' Folder of the application; pWithSeparator ends it with the folder separator.
        ''' </summary>
        Public Shared Function AppPath(Optional ByVal pWithSeparator As Boolean = False) As String
            Dim s As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
            Return If(pWithSeparator, s & Path.DirectorySeparatorChar, s)
        End Function

        ''' <summary>
        ''' Whole text of a file. pLock opens it for this reader only; pEncoding (UTF-8 when
        ''' Nothing) is replaced by the byte order mark when pDetectEncoding; without pRaiseError a
        ''' failure gives "".
        ''' </summary>
        Public Shared Function FileRead(ByVal pPath As String, Optional ByVal pLock As Boolean = False, Optional ByVal pDetectEncoding As Boolean = True, Optional ByVal pEncoding As Encoding = Nothing, Optional ByVal pRaiseError As Boolean = True) As String
            Try
                Using fs As New FileStream(pPath, FileMode.Open, FileAccess.Read, If(pLock, FileShare.None, FileShare.ReadWrite)),
                      sr As New StreamReader(fs, If(pEncoding Is Nothing, Encoding.UTF8, pEncoding), pDetectEncoding)
                    Return sr.ReadToEnd
                End Using
            Catch ex As Exception
                If pRaiseError Then Throw New Exception("FileRead : " & ex.Message)
                Return ""
            End Try
        End Function
#End Region

    End Class

End Namespace
