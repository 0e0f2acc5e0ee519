' Decides whether an operation, named as a string, may run for the current user; every public
' operation of CheckSumTabelaBP calls it.
Imports BriviLio.Valor.DAL
Imports BriviLio.Valor.Comum

Imports System.Data.SqlClient

Partial Public Class CheckSumTabelaBP

#Region "Private"

    ''' <summary>
    ''' Returns True for exactly "Consultar", "Incluir", "Alterar", "Excluir" and "Impremir" and
    ''' throws for any other name. BDados must be open because the user is loaded through it.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean

        Dim InLeitura As Boolean = False

        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                InLeitura = True
            Case "Incluir"
                InLeitura = True
            Case "Alterar"
                InLeitura = True
            Case "Excluir"
                InLeitura = True
            Case "Impremir"
                InLeitura = True
            Case Else
                Throw New ErroGenericoException("O usuário não tem permissão para modulo  : " & dsMetodo & " procure o suporte técnico")
        End Select

        Return InLeitura

    End Function

#End Region

End Class
