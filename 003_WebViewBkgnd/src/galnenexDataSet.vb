Partial Class galnenexDataSet

    Partial Public Class IgnoreDataTable
    End Class
End Class
