Partial Class DataTypeDS
    Partial Public Class DataTypeDataTable

    End Class

End Class
