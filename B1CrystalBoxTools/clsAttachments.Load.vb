Partial Public Class clsAttachments

    ''' <summary>
    ''' Reads the stored paths of the export as they are, even a file that no longer exists, so a
    ''' later Save does not lose them.
    ''' </summary>
    Public Sub Load()
        Dim oRs As ADODB.Recordset = New ADODB.Recordset
        Try
            Clear()
            oRs.Open(NewCommand("SELECT ""FilePath"" FROM ""CRAttachments"" WHERE ""CRExportCode"" = ? ORDER BY ""Code""", ExportCode), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            While Not oRs.EOF
                lAttachments.Add(oRs.Fields("FilePath").Value.ToString)
                oRs.MoveNext()
            End While
            oRs.Close()
        Catch ex As Exception
            Throw New Exception("LoadAttachments : " & ex.Message)
        End Try
    End Sub

End Class
