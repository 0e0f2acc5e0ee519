' Decides whether an operation name is allowed for the current user. It first loads the user
' through Contexto with the class's usuarioVO and BDados. It then accepts only the five operation
' names listed in the Select Case, and throws ErroGenericoException for any other name.
Imports BriviLio.Valor.Comum

Partial Public Class LayoutChequeBP

    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim icAcessoPermitido As Boolean = False

        'Obter o Usuário para verificar se tem permissão na rotina
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' Matching is on the exact string, so callers must pass "Impremir" spelled as it is here.
        Select Case dsMetodo
            Case "Consultar"
                icAcessoPermitido = True
            Case "Incluir"
                icAcessoPermitido = True
            Case "Alterar"
                icAcessoPermitido = True
            Case "Excluir"
                icAcessoPermitido = True
            Case "Impremir"
                icAcessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}",
                                                              dsMetodo & " procure o suporte técnico"))
        End Select

        Return icAcessoPermitido

    End Function
End Class
