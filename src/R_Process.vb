Partial Public Class R_Process

End Class
