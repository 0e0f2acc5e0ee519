Partial Public Class GeradorBP

End Class
