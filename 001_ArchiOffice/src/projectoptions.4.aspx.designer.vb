Partial Public Class ProjectOptions

End Class
