''' <summary>
''' Base of the typed tables: the columns are given as name and type pairs, rows are created as
''' TRow, so Select returns an array of TRow, and the default indexer returns a typed row.
''' </summary>
Public MustInherit Class cTypedTable(Of TRow As DataRow)
    Inherits DataTable

    Protected Sub New(ByVal name As String, ByVal ParamArray columns() As Object)
        MyBase.New(name)
        For i As Integer = 0 To UBound(columns) Step 2
            Me.Columns.Add(CStr(columns(i)), CType(columns(i + 1), Type))
        Next
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As TRow
        Get
            Return CType(Rows(index), TRow)
        End Get
    End Property

    Protected Overrides Function GetRowType() As Type
        Return GetType(TRow)
    End Function

    Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
        Return CType(Activator.CreateInstance(GetType(TRow), builder), DataRow)
    End Function
End Class
