Namespace Dati
Partial Class OPCClientSettings
    Partial Public Class ServerOPCDataTable

    End Class
    Partial Public Class ItemOPCDataTable

    End Class
    Partial Public Class GroupsOPCDataTable

    End Class

End Class
End Namespace
