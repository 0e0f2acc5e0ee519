' Groups five public String fields that callers fill in, with no properties or checks.
Namespace VO
Public Class ConexaoBancoDeDadosVO

    Public Nm_Servidor As String

    Public Nm_BancoDeDados As String

    Public Nm_Usuario As String

    Public Ds_Senha As String

    Public No_TipoBD As String

End Class
End Namespace
