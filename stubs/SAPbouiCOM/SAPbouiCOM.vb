' Stand-in for the SAP Business One UI API (the COM library SAPbouiCOM): plain in-memory objects with the
' members the program calls (application message box, combo boxes, grids, data tables, edit texts).
' A grid is a flat list of its data table's rows unless a tree is laid out with Rows.AddTreeRow
' (stand-in only: in B1 the client builds the tree from the grid's CollapseLevel).

Namespace SAPbouiCOM

    ''' <summary>
    ''' In B1 Application.Forms.Count gives the number of forms open in the client. In this stub
    ''' Forms.Count always returns 0.
    ''' </summary>
    Public Enum BoExpandType
        et_DescriptionOnly = 0
        et_ValueOnly = 1
        et_ValueDescription = 2
    End Enum

    Public Enum BoOrderType
        ot_SelectionOrder = 0
        ot_RowOrder = 1
    End Enum

    Public Enum BoSearchKey
        psk_Index = 0
        psk_ByValue = 1
        psk_ByDescription = 2
    End Enum

    Public Enum BoFieldsType
        ft_NotDefined = 0
        ft_AlphaNumeric = 1
        ft_Integer = 2
        ft_Text = 3
        ft_Date = 4
        ft_Float = 5
        ft_ShortNumber = 6
        ft_Quantity = 7
        ft_Price = 8
        ft_Rate = 9
        ft_Measure = 10
        ft_Sum = 11
        ft_Percent = 12
    End Enum

    Public Class Application
        ' No B1 client here: the text is traced and the default button is the answer.
        Public Function MessageBox(ByVal Text As String, Optional ByVal DefaultBtn As Integer = 1, Optional ByVal Btn1Caption As String = "Ok", Optional ByVal Btn2Caption As String = "", Optional ByVal Btn3Caption As String = "") As Integer
            Trace.WriteLine("SAPbouiCOM.Application.MessageBox : " & Text)
            Return DefaultBtn
        End Function

        Public ReadOnly Property Forms As New Forms
    End Class

    Public Class Forms
        Public ReadOnly Property Count As Integer
            Get
                Return 0
            End Get
        End Property
    End Class

    Public Class ValidValue
        Public Property Value As String = ""
        Public Property Description As String = ""
    End Class

    Public Class ValidValues
        Friend _Items As New List(Of ValidValue)

        Public Sub Add(ByVal Value As String, ByVal Description As String)
            If _Items.Exists(Function(v) v.Value = Value) Then Throw New Exception("La valeur valide existe déjà : " & Value)
            _Items.Add(New ValidValue With {.Value = Value, .Description = Description})
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _Items.Count
            End Get
        End Property

        Friend Function IndexOf(ByVal Index As Object, ByVal SearchType As BoSearchKey) As Integer
            Dim i As Integer
            Select Case SearchType
                Case BoSearchKey.psk_ByValue : i = _Items.FindIndex(Function(v) v.Value = CStr(Index))
                Case BoSearchKey.psk_ByDescription : i = _Items.FindIndex(Function(v) v.Description = CStr(Index))
                Case Else : i = CInt(Index)
            End Select
            If i < 0 OrElse i >= _Items.Count Then Throw New Exception("Valeur valide introuvable : " & CStr(Index))
            Return i
        End Function

        Public Sub Remove(ByVal Index As Object, Optional ByVal SearchType As BoSearchKey = BoSearchKey.psk_Index)
            _Items.RemoveAt(IndexOf(Index, SearchType))
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Object) As ValidValue
            Get
                Return _Items(IndexOf(Index, If(TypeOf Index Is String, BoSearchKey.psk_ByValue, BoSearchKey.psk_Index)))
            End Get
        End Property
    End Class

    Public Class ComboBox
        Public ReadOnly Property ValidValues As New ValidValues
        Public Property ExpandType As BoExpandType = BoExpandType.et_DescriptionOnly
        Private _Selected As ValidValue

        ' Nothing when no value is selected (or the selected one was removed).
        Public ReadOnly Property Selected As ValidValue
            Get
                If _Selected IsNot Nothing AndAlso Not ValidValues._Items.Contains(_Selected) Then _Selected = Nothing
                Return _Selected
            End Get
        End Property

        Public Sub [Select](ByVal Index As Object, Optional ByVal SearchType As BoSearchKey = BoSearchKey.psk_Index)
            _Selected = ValidValues._Items(ValidValues.IndexOf(Index, SearchType))
        End Sub
    End Class

    Public Class EditText
        Public Property Value As String = ""
    End Class

    Public Class DataColumns
        Friend _Table As System.Data.DataTable

        ''' <summary>
        ''' Size is ignored here. In B1 it sets the maximum length of an alphanumeric column.
        ''' </summary>
        Public Sub Add(ByVal UID As String, ByVal ColFieldType As BoFieldsType, Optional ByVal Size As Integer = 0)
            Dim c As System.Data.DataColumn
            Select Case ColFieldType
                Case BoFieldsType.ft_Integer, BoFieldsType.ft_ShortNumber
                    c = _Table.Columns.Add(UID, GetType(Integer))
                    c.DefaultValue = 0
                Case BoFieldsType.ft_Float, BoFieldsType.ft_Quantity, BoFieldsType.ft_Price, BoFieldsType.ft_Rate, BoFieldsType.ft_Measure, BoFieldsType.ft_Sum, BoFieldsType.ft_Percent
                    c = _Table.Columns.Add(UID, GetType(Double))
                    c.DefaultValue = 0.0
                Case BoFieldsType.ft_Date
                    c = _Table.Columns.Add(UID, GetType(Date))
                    c.DefaultValue = New Date(1899, 12, 30)
                Case Else
                    c = _Table.Columns.Add(UID, GetType(String))
                    c.DefaultValue = ""
            End Select
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _Table.Columns.Count
            End Get
        End Property
    End Class

    Public Class DataRows
        Friend _Table As System.Data.DataTable

        Public ReadOnly Property Count As Integer
            Get
                Return _Table.Rows.Count
            End Get
        End Property

        Public Sub Add(Optional ByVal Count As Integer = 1)
            For i As Integer = 1 To Count
                _Table.Rows.Add(_Table.NewRow)
            Next
        End Sub

        Public Sub Remove(ByVal RowIndex As Integer)
            _Table.Rows.RemoveAt(RowIndex)
        End Sub

        Public Sub Clear()
            _Table.Rows.Clear()
        End Sub
    End Class

    Public Class DataTable
        Private _Table As New System.Data.DataTable

        Public Property UniqueID As String = ""
        Public ReadOnly Property Columns As New DataColumns With {._Table = _Table}
        Public ReadOnly Property Rows As New DataRows With {._Table = _Table}

        Private Function Column(ByVal pColumn As Object) As Integer
            Dim i As Integer = If(TypeOf pColumn Is String, _Table.Columns.IndexOf(CStr(pColumn)), CInt(pColumn))
            If i < 0 OrElse i >= _Table.Columns.Count Then Throw New Exception("Colonne introuvable : " & CStr(pColumn))
            Return i
        End Function

        Public Function GetValue(ByVal Column As Object, ByVal rowIndex As Integer) As Object
            Return _Table.Rows(rowIndex)(Me.Column(Column))
        End Function

        Public Sub SetValue(ByVal Column As Object, ByVal rowIndex As Integer, ByVal Value As Object)
            _Table.Rows(rowIndex)(Me.Column(Column)) = Value
        End Sub
    End Class

    Public Class SelectedRows
        Private _Items As New List(Of Integer)

        Public ReadOnly Property Count As Integer
            Get
                Return _Items.Count
            End Get
        End Property

        ' The grid row index of the Index-th selected row, in selection order or in row order.
        Public Function Item(ByVal Index As Object, ByVal OrderType As BoOrderType) As Integer
            If OrderType = BoOrderType.ot_RowOrder Then Return _Items.OrderBy(Function(i) i).ElementAt(CInt(Index))
            Return _Items(CInt(Index))
        End Function

        Public Sub Add(ByVal RowIndex As Integer)
            If Not _Items.Contains(RowIndex) Then _Items.Add(RowIndex)
        End Sub

        Public Sub Remove(ByVal RowIndex As Integer)
            _Items.Remove(RowIndex)
        End Sub

        Public Sub Clear()
            _Items.Clear()
        End Sub
    End Class

    Public Class GridRows
        Friend _Grid As Grid
        ' Laid-out tree rows: level (0 = top), leaf flag, data table row (-1 for a node row).
        Friend _Tree As New List(Of Tuple(Of Integer, Boolean, Integer))

        Public ReadOnly Property SelectedRows As New SelectedRows

        Public ReadOnly Property Count As Integer
            Get
                If _Tree.Count > 0 Then Return _Tree.Count
                If _Grid.DataTable Is Nothing Then Return 0
                Return _Grid.DataTable.Rows.Count
            End Get
        End Property

        Private Sub CheckRow(ByVal RowIndex As Integer)
            If RowIndex < 0 OrElse RowIndex >= Count Then Throw New Exception("Index de ligne hors limites : " & RowIndex)
        End Sub

        Public Function IsLeaf(ByVal RowIndex As Integer) As Boolean
            CheckRow(RowIndex)
            Return _Tree.Count = 0 OrElse _Tree(RowIndex).Item2
        End Function

        ' The row of the node above RowIndex, or -1 at the top level.
        Public Function GetParent(ByVal RowIndex As Integer) As Integer
            CheckRow(RowIndex)
            If _Tree.Count = 0 Then Return -1
            For i As Integer = RowIndex - 1 To 0 Step -1
                If _Tree(i).Item1 < _Tree(RowIndex).Item1 Then Return i
            Next
            Return -1
        End Function

        ' Stand-in only: appends a row to the grid's tree layout, at pLevel (0 = top), a leaf or a node,
        ' showing the data table row pDataTableRowIndex (-1 for a node row).
        Public Sub AddTreeRow(ByVal pLevel As Integer, ByVal pIsLeaf As Boolean, Optional ByVal pDataTableRowIndex As Integer = -1)
            _Tree.Add(Tuple.Create(pLevel, pIsLeaf, pDataTableRowIndex))
        End Sub
    End Class

    Public Class Grid
        Public Property DataTable As DataTable
        Public Property CollapseLevel As Integer
        Public ReadOnly Property Rows As GridRows

        Public Sub New()
            Rows = New GridRows With {._Grid = Me}
        End Sub

        ' The data table row shown on grid row RowIndex (-1 for a node row of a tree).
        Public Function GetDataTableRowIndex(ByVal RowIndex As Integer) As Integer
            If Rows._Tree.Count = 0 Then Return RowIndex
            Return Rows._Tree(RowIndex).Item3
        End Function
    End Class

End Namespace
