Partial Public Class index1
End Class
