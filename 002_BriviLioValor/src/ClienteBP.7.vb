' Exposes customer operations of ClienteBP: sale restrictions, customer identifications and portal
' user accounts. Each public method opens the shared BDados connection, delegates to the private
' underscore-prefixed method of the same purpose, and closes the connection in a Finally block.
' The private helpers therefore always run with the connection already open. An exception from a
' helper is rethrown to the caller, and Finally still releases the connection. Only the full
' SalvaUsuarioCliente overload does work before opening the connection.
Imports System.Data.Common
Imports System.Net.Mail
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.ClienteDAL
Imports BriviLio.Valor.Comum.CndClientID

Partial Public Class ClienteBP

#Region "METODO - RESTRICOES DE VENDA (Nao colocar outros metodos nessa regiao)"

#Region "API"

    ''' <summary>
    ''' The list is computed inside Try, before Finally runs, so the helper's query finishes while
    ''' the connection is still open.
    ''' </summary>
    Public Function ConsultarRestricaoDeVenda(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer) As List(Of RestricaoDeVendaBO)
        Try
            BDados.AbrirConexao()
            Return _consultarRestricaoDeVenda(CdPessoaUsuaria, CdCliente)

        Catch ex As Exception
            Throw ex

        Finally
            BDados.FecharConexao()

        End Try

    End Function

#End Region

#End Region
    ''' <summary>
    ''' This overload has no field id or name and returns nothing. It passes only the user and
    ''' client codes to the private helper.
    ''' </summary>
    Public Sub SalvarIdentificacaoDoCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer)
        Try

            BDados.AbrirConexao()


            _salvarIdentificacaoDoCliente(CdPessoaUsuaria, CdCliente)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the IdentificacaoDoClienteBO built by the four-argument helper from the given
    ''' extra-field id and name.
    ''' </summary>
    Public Function SalvarIdentificacaoDoCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal IdCampoExtraCF As String, ByVal NmIdentificacaoDoCliente As String) As IdentificacaoDoClienteBO
        Try

            BDados.AbrirConexao()


            Return _salvarIdentificacaoDoCliente(CdPessoaUsuaria, CdCliente, IdCampoExtraCF, NmIdentificacaoDoCliente)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Deletes by user, client and extra-field id, and passes all three to the three-argument
    ''' helper.
    ''' </summary>
    Public Sub ExcluirIdentificacaoDoCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal IdCampoExtraCF As String)
        Try

            BDados.AbrirConexao()


            _excluirIdentificacaoDoCliente(CdPessoaUsuaria, CdCliente, IdCampoExtraCF)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Differs from the overload above only in omitting IdCampoExtraCF, so it calls the
    ''' two-argument helper instead.
    ''' </summary>
    Public Sub ExcluirIdentificacaoDoCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer)
        Try

            BDados.AbrirConexao()


            _excluirIdentificacaoDoCliente(CdPessoaUsuaria, CdCliente)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns whatever the helper yields for the user, client and extra-field id.
    ''' </summary>
    Public Function ObterIdentificacaoDoCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal IdCampoExtraCF As String) As IdentificacaoDoClienteBO
        Try

            BDados.AbrirConexao()


            Return _obterIdentificacaoDoCliente(CdPessoaUsuaria, CdCliente, IdCampoExtraCF)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns the full list from the helper for the user and client pair.
    ''' </summary>
    Public Function ConsultarIdentificacaoDoCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer) As List(Of IdentificacaoDoClienteBO)
        Try

            BDados.AbrirConexao()


            Return _consultarIdentificacaoDoCliente(CdPessoaUsuaria, CdCliente)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Returns nothing. The helper is called with the user and client codes only.
    ''' </summary>
    Public Sub SalvaUsuarioCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal DsEmail As String)
        Try

            BDados.AbrirConexao()


            _salvarUsuarioCliente(CdPessoaUsuaria, CdCliente)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    Public Function SalvaUsuarioCliente(
        ByVal CdPessoaUsuaria As Integer,
        ByVal CdCliente As Integer,
        ByVal DsEmail As String,
        ByVal NoNivelAcesso As Integer,
        ByVal DsCriptoSenha As String,
        ByVal IcAlterarSenhaProximoAcesso As Boolean,
        ByVal IdConexaoControlador As Integer,
        ByVal NmApelidoPortalCliente As String) As UsuarioClienteBO
        Try

            ' Runs before AbrirConexao, so this controller step happens outside the connection
            ' bracket below. If it throws, Finally still calls FecharConexao, although this method
            ' never reached the open.
            _salvarContaPortaClienteNoControlador(CdPessoaUsuaria, CdCliente, IdConexaoControlador, NmApelidoPortalCliente)

            BDados.AbrirConexao()

            ' The user record is saved only after the controller step has returned without
            ' throwing. The helper receives the access level, the encrypted password and the
            ' change-on-next-access flag.
            Return _salvarUsuarioCliente(CdPessoaUsuaria, CdCliente, DsEmail, NoNivelAcesso, DsCriptoSenha, IcAlterarSenhaProximoAcesso)


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

#Region "ExcluirUsuarioCliente"
    Public Sub ExcluirUsuarioCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal DsEmail As String)
        Try

            BDados.AbrirConexao()


            _excluirUsuarioCliente(CdPessoaUsuaria, CdCliente, DsEmail)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Named ExcluiUsuarioCliente rather than overloading ExcluirUsuarioCliente. It omits DsEmail
    ''' and calls the two-argument helper.
    ''' </summary>
    Public Sub ExcluiUsuarioCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer)
        Try

            BDados.AbrirConexao()


            _excluirUsuarioCliente(CdPessoaUsuaria, CdCliente)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Looks up a single user by user code, client code and email through _obterUsuarioCliente.
    ''' </summary>
    Public Function ObteUsuarioCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal DsEmail As String) As UsuarioClienteBO
        Try

            BDados.AbrirConexao()

            Return _obterUsuarioCliente(CdPessoaUsuaria, CdCliente, DsEmail)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns the helper's list of users for the client, materialized before the connection
    ''' closes.
    ''' </summary>
    Public Function ConsultaUsuarioCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer) As List(Of UsuarioClienteBO)
        Try

            BDados.AbrirConexao()


            Return _consultarUsuarioCliente(CdPessoaUsuaria, CdCliente)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

End Class
