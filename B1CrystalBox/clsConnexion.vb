''' <summary>
''' Keeps a keyed registry of ODBC connections: Add wraps each connection string in a clsConnexion,
''' whose constructor tries to open it and keeps the object even when that open fails. Delete
''' removes a key only after its connection closes without error, and every failure comes back as
''' False rather than an exception.
''' </summary>
Public Class clsConnexions
	Private hCnxs As Hashtable
	Public Sub New()
		hCnxs = New Hashtable
	End Sub
	Public Function Add(ByVal pKey As String, ByVal pCnxString As String) As Boolean
		Try
			' Duplicate keys are refused, so the existing connection is left as it is.
			If hCnxs.Contains(pKey) Then Return False
			hCnxs.Add(pKey, New clsConnexion(pCnxString))
			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function
	Public Function Delete(ByVal pKey As String) As Boolean
		Try
			' An unknown key gives Nothing, so calling Disconnect on it throws and the Catch
			' returns False.
			If CType(hCnxs.Item(pKey), clsConnexion).Disconnect Then
				hCnxs.Remove(pKey)
			Else
				Return False
			End If
			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function
End Class

Public Class clsConnexion
	Private cnx As System.Data.Odbc.OdbcConnection
	Public Sub New(ByVal pCnxString As String)
		cnx = New System.Data.Odbc.OdbcConnection(pCnxString)
		Me.Connect()
	End Sub
	Public Function getStateCnx() As ConnectionState
		Return cnx.State
	End Function
	Public Function Connect() As Boolean
		Try
			cnx.Open()
			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function
	Public Function Connect(ByVal pCnxString As String) As Boolean
		Try
			cnx.Close()
			cnx = New System.Data.Odbc.OdbcConnection(pCnxString)
			Return Me.Connect
		Catch ex As Exception
			Return False
		End Try
	End Function
	Public Function Disconnect() As Boolean
		Try
			cnx.Close()
			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function
End Class
