Partial Public Class ConsultarDesvinculacao

End Class
