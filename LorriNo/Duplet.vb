''' <summary>
''' A pair of texts: a code and its value (e.g. a form type and the table of its documents).
''' </summary>
Public Class Duplet
    Public Property Code As String
    Public Property Value As String

    Public Sub New(ByVal pCode As String, ByVal pValue As String)
        Code = pCode
        Value = pValue
    End Sub
End Class
