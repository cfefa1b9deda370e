Namespace Risorse
''' <summary>
''' Small typed table of ID/name pairs (table ID_Nome). frmVariabili keeps the memory areas and the
''' Modbus data types it offers in two of these, looked up by ID.
''' </summary>
Friend Class TabDS

    ''' <summary>
    ''' Two columns: ID as an integer primary key and Nome as a string.
    ''' </summary>
    Friend Class ID_NomeDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("ID_Nome")
            Dim colID As DataColumn = Columns.Add("ID", GetType(Integer))
            Columns.Add("Nome", GetType(String))
            ' The primary key lets Rows.Find look rows up by ID, and adding a second row with the
            ' same ID throws a ConstraintException.
            PrimaryKey = New DataColumn() {colID}
        End Sub

        Public Function FindByID(ByVal id As Integer) As ID_NomeRow
            ' Returns Nothing when no row has this ID.
            Return CType(Rows.Find(id), ID_NomeRow)
        End Function

        Public Function AddID_NomeRow(ByVal id As Integer, ByVal nome As String) As ID_NomeRow
            Dim row As ID_NomeRow = CType(NewRow(), ID_NomeRow)
            row.ID = id
            row.Nome = nome
            Rows.Add(row)
            Return row
        End Function

        ''' <summary>
        ''' These overrides make NewRow build ID_NomeRow instances, so the cast in AddID_NomeRow
        ''' succeeds.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(ID_NomeRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New ID_NomeRow(builder)
        End Function
    End Class

    Friend Class ID_NomeRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property ID() As Integer
            Get
                Return CInt(Me("ID"))
            End Get
            Set(ByVal value As Integer)
                Me("ID") = value
            End Set
        End Property

        Public Property Nome() As String
            Get
                ' A row whose Nome was never set holds DBNull, and CStr on it throws.
                Return CStr(Me("Nome"))
            End Get
            Set(ByVal value As String)
                Me("Nome") = value
            End Set
        End Property
    End Class

End Class
End Namespace
