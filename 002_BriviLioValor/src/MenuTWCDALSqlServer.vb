' Implements IMenuTWCDAL against SQL Server for MenuTWC records keyed by a menu code and a
' user-person code. Read methods get their SQL text from MenuTWCDALSQL, which receives the same
' filter values, and then bind a typed parameter only for each filter that was supplied. Insert,
' update and delete take a command from the private factories in the Comandos region and fill its
' parameters from a MenuTWCBO or from the key values. Every command runs on the connection held by
' the BancoDeDados passed in, which the caller must already have opened. SqlException failures are
' rethrown as ExecuteSqlException, with a message built from the command and the original error.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Has no fields, and each call builds a new SqlCommand, so calls do not depend on one another's
''' order.
''' </summary>
Public Class MenuTWCDALSqlServer
    Implements IMenuTWCDAL

#Region "SELECT"
    ''' <summary>
    ''' Consultar MenuTWCs na base de dados.
    ''' </summary>
    ''' <param name="BDados">Objeto BancoDeDados que possui a String de Conexão com o Banco de Dados a ter o objeto carregado.</param>
    ''' <param name="CdMenuTWC">Código do Menu TWC que deve ser usado como critério de pesquisa</param>
    ''' <param name="CdPessoaUsuaria">Código da Pessoa Usuária que deve ser usado como critério de pesquisa</param>
    ''' <param name="IcAtivo">Codigo de status ativo ou desativado</param>
    Private Function _consultar(ByRef BDados As BancoDeDados,
                                Optional ByVal CdMenuTWC As Integer = Nothing,
                                Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                                Optional ByVal IcAtivo As Integer = -1) As DbDataReader Implements IMenuTWCDAL._consultar
        ' The SQL builder gets the same three filter values, so the placeholders in its text must
        ' line up with the parameters bound below. The @CdMenuTWC style names used here differ
        ' from the @Cd_MenuTWC names used by the write commands.
        Dim strSql = MenuTWCDALSQL._consultarSQLSelect(CdMenuTWC, CdPessoaUsuaria, IcAtivo)
        Dim cmd As New SqlCommand(strSql, BDados.Conexao)

        ' An Integer Nothing is 0, so a code of 0 counts as no filter and no parameter is added.
        ' For example, CdMenuTWC = 0 with CdPessoaUsuaria = 7 binds only @CdPessoaUsuaria.
        If CdMenuTWC <> Nothing Then
            With cmd
                .Parameters.Add("@CdMenuTWC", SqlDbType.Int)
                .Parameters("@CdMenuTWC").Value = CdMenuTWC
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' -1 is the sentinel for no status filter, so 0 stays a valid status to search for, unlike
        ' the two codes above.
        If IcAtivo <> -1 Then
            With cmd
                .Parameters.Add("@IcAtivo", SqlDbType.Int)
                .Parameters("@IcAtivo").Value = IcAtivo
            End With
        End If
        Try
            ' The caller owns the returned reader and must close it. While it is open, the
            ' connection cannot run another command unless it allows multiple active result sets.
            Return cmd.ExecuteReader()


        Catch ex As SqlException
            ' Only SQL Server errors are wrapped. The original exception is kept as the inner
            ' exception.
            Throw New ExecuteSqlException((ParaString.MergeSqlEParametro(cmd, ex)), ex)

        Catch ex As Exception
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Obtém um MenuTWC na base de dados.
    ''' </summary>
    ''' <param name="BDados">Objeto BancoDeDados que possui a String de Conexão com o Banco de Dados a ter o objeto carregado.</param>
    ''' <param name="CdMenuTWC">Indica o código do Menu TWC que deve ser carregado no objeto.</param>
    ''' <param name="CdPessoaUsuaria">Codigo da Pessoa Usuaria</param>
    Private Function _obter(ByRef BDados As BancoDeDados,
                            ByRef CdMenuTWC As Integer,
                            ByRef CdPessoaUsuaria As Integer) As DbDataReader Implements IMenuTWCDAL._obter
        ' Uses the same rule as _consultar, where 0 means the code is not bound, but has no status
        ' filter. With both codes at 0, the command runs with no parameters.
        Dim strSql = MenuTWCDALSQL._obterSQLSelect(CdMenuTWC, CdPessoaUsuaria)
        Dim cmd As New SqlCommand(strSql, BDados.Conexao)

        If CdMenuTWC <> Nothing Then
            With cmd
                .Parameters.Add("@CdMenuTWC", SqlDbType.Int)
                .Parameters("@CdMenuTWC").Value = CdMenuTWC
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' As in _consultar, the caller must close the returned reader.
            Return cmd.ExecuteReader()

        Catch ex As SqlException
            Throw New ExecuteSqlException((ParaString.MergeSqlEParametro(cmd, ex)), ex)

        Catch ex As Exception
            Throw ex

        End Try
    End Function
#End Region

#Region "INSERT"
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef MenuTWCBO As MenuTWCBO) Implements IMenuTWCDAL._incluir
        ' The command arrives with all five parameters declared, so only values are set here. The
        ' names must match those declared in _consultarComandoIncluir.
        Dim Cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With MenuTWCBO
            ' A code of 0 equals Nothing, so it is sent as SQL NULL rather than 0.
            If .CdMenuTWC <> Nothing Then
                Cmd.Parameters("@Cd_MenuTWC").Value = .CdMenuTWC
            Else
                Cmd.Parameters("@Cd_MenuTWC").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            ' A missing description is stored as an empty string, not NULL.
            If .DsCamposMenuTWC IsNot Nothing Then
                Cmd.Parameters("@Ds_CamposMenuTWC").Value = .DsCamposMenuTWC
            Else
                Cmd.Parameters("@Ds_CamposMenuTWC").Value = String.Empty
            End If
            ' A flag becomes NULL only when the business object holds DBNull. Any other value is
            ' bound to the Bit parameter.
            If Not IsDBNull(.IcAtivo) Then
                Cmd.Parameters("@Ic_Ativo").Value = .IcAtivo
            Else
                Cmd.Parameters("@Ic_Ativo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With
        Try
            ' The affected row count is discarded, so an insert that changes no rows raises no
            ' error here.
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException((ParaString.MergeSqlEParametro(Cmd, ex)), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "UPDATE"
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef MenuTWCBO As MenuTWCBO) Implements IMenuTWCDAL._alterar
        ' Binds values exactly as _incluir does: a code of 0 becomes NULL and a missing
        ' description becomes an empty string. Which row is matched and which columns change
        ' depend on the SQL from _consultarSQLUpdate.
        Dim Cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With MenuTWCBO
            If .CdMenuTWC <> Nothing Then
                Cmd.Parameters("@Cd_MenuTWC").Value = .CdMenuTWC
            Else
                Cmd.Parameters("@Cd_MenuTWC").Value = Convert.DBNull
            End If
            If .CdPessoaUsuaria <> Nothing Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .DsCamposMenuTWC IsNot Nothing Then
                Cmd.Parameters("@Ds_CamposMenuTWC").Value = .DsCamposMenuTWC
            Else
                Cmd.Parameters("@Ds_CamposMenuTWC").Value = System.String.Empty
            End If
            If Not IsDBNull(.IcAtivo) Then
                Cmd.Parameters("@Ic_Ativo").Value = .IcAtivo
            Else
                Cmd.Parameters("@Ic_Ativo").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With
        Try
            ' The affected row count is discarded, so updating a key that matches no row completes
            ' without error.
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException((ParaString.MergeSqlEParametro(Cmd, ex)), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "DELETE"
    ''' <summary>
    ''' Exclui o MenuTWC.
    ''' </summary>
    ''' <param name="BDados">Objeto BancoDeDados que possui a String de Conexão com o Banco de Dados a ter o objeto carregado.</param>
    ''' <param name="CdMenuTWC">Código do Menu TWC que será excluído.</param>
    ''' <param name="CdPessoaUsuaria">Código da Pessoa Usuária que será excluído.</param>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdMenuTWC As Integer, ByRef CdPessoaUsuaria As Integer) Implements IMenuTWCDAL._excluir
        ' Unlike the read methods, both key values are always bound, so a code of 0 is sent as 0
        ' rather than left out or sent as NULL.
        Dim Cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdMenuTWC, CdPessoaUsuaria)
        With Cmd
            .Parameters("@Cd_MenuTWC").Value = CdMenuTWC
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        End With
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException((ParaString.MergeSqlEParametro(Cmd, ex)), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Consultas Únicas"

    ''' <summary>
    ''' Verifica se a chave informada já existe.
    ''' </summary>
    ''' <param name="BDados">Objeto BancoDeDados que possui a String de Conexão com o Banco de Dados a ter o objeto carregado.</param>
    ''' <param name="CdMenuTWC">Indica o código do Menu TWC que deve ser verificado se existe.</param>
    ''' <param name="CdPessoaUsuaria">Código da Pessoa Usuária que deve ser verificado se existe.</param>
    ''' <returns>True caso a chave exista, False caso não exista.</returns>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdMenuTWC As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IMenuTWCDAL._existe
        ' Binds the optional filters the same way as _consultar, where a code of 0 adds no
        ' parameter.
        Dim strSql = MenuTWCDALSQL._existeSQLSelect(CdMenuTWC, CdPessoaUsuaria)
        Dim cmd As New SqlCommand(strSql, BDados.Conexao)
        Dim NC As String

        If CdMenuTWC <> Nothing Then
            With cmd
                .Parameters.Add("@CdMenuTWC", SqlDbType.Int)
                .Parameters("@CdMenuTWC").Value = CdMenuTWC
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        Try
            ' ExecuteScalar returns the first column of the first row, or Nothing when no row
            ' matches. The result is assigned to a String.
            NC = cmd.ExecuteScalar()
            ' In VB string comparison, Nothing equals String.Empty, so no match returns False. A
            ' non-empty first column returns True; for example, a first column of 5 becomes "5"
            ' and gives True.
            If NC <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException((ParaString.MergeSqlEParametro(cmd, ex)), ex)

        Catch ex As Exception
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Obtém o identificador do último MenuTWC.
    ''' </summary>
    ''' <param name="BDados">Objeto BancoDeDados que possui a String de Conexão com o Banco de Dados a ter o objeto carregado.</param>
    ''' <returns>Código.</returns>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IMenuTWCDAL._consultarIdentificador
        Dim strSql = MenuTWCDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlCommand(strSql, BDados.Conexao)
        Try
            ' No parameters are bound. The first column of the first row is converted to Integer
            ' for the caller.
            Return cmd.ExecuteScalar()

        Catch ex As SqlException
            Throw New ExecuteSqlException((ParaString.MergeSqlEParametro(cmd, ex)), ex)

        Catch ex As Exception
            Throw ex

        End Try
    End Function

    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdMenuTWC As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IMenuTWCDAL._obterNoCheckSum
        Dim strSql = MenuTWCDALSQL._obterNoCheckSumSQLSelect(CdMenuTWC, CdPessoaUsuaria)
        Dim cmd As New SqlCommand(strSql, BDados.Conexao)

        If CdMenuTWC <> Nothing Then
            With cmd
                .Parameters.Add("@CdMenuTWC", SqlDbType.Int)
                .Parameters("@CdMenuTWC").Value = CdMenuTWC
            End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The query runs twice. The first run tests for SQL NULL, which yields 0; otherwise
            ' the value returned comes from the second run.
            If IsDBNull(cmd.ExecuteScalar()) Then
                Return 0
            Else
                Return cmd.ExecuteScalar()
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException((ParaString.MergeSqlEParametro(cmd, ex)), ex)

        Catch ex As Exception
            Throw ex

        End Try
    End Function

#End Region

#Region "Comandos"
    ''' <summary>
    ''' Declares all five insert parameters with their types, sizes and source column names, and
    ''' leaves the values for _incluir to fill. The names must match the placeholders in the SQL
    ''' from _consultarSQLInsert.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = MenuTWCDALSQL._consultarSQLInsert()
        Dim cmd As New SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_MenuTWC", SqlDbType.Int, 10, "Cd_MenuTWC")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' The description is declared as VarChar with size 200.
        cmd.Parameters.Add("@Ds_CamposMenuTWC", SqlDbType.VarChar, 200, "Ds_CamposMenuTWC")
        cmd.Parameters.Add("@Ic_Ativo", SqlDbType.Bit, 6, "Ic_Ativo")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return cmd
    End Function

    ''' <summary>
    ''' Uses the same parameter set as the insert command, so _alterar can bind a MenuTWCBO the same
    ''' way. The names must match the SQL from _consultarSQLUpdate.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String = MenuTWCDALSQL._consultarSQLUpdate()
        Dim cmd As New SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_MenuTWC", SqlDbType.Int, 10, "Cd_MenuTWC")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        cmd.Parameters.Add("@Ds_CamposMenuTWC", SqlDbType.VarChar, 200, "Ds_CamposMenuTWC")
        cmd.Parameters.Add("@Ic_Ativo", SqlDbType.Bit, 6, "Ic_Ativo")
        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares only the two key parameters. Their values are assigned by _excluir after the
    ''' command is returned.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdMenuTWC As Integer, ByRef CdPessoaUsuaria As Integer) As DbCommand
        Dim sql As String = MenuTWCDALSQL._consultarSQLDelete()
        Dim cmd As New SqlCommand(sql, conexao)

        cmd.Parameters.Add("@Cd_MenuTWC", SqlDbType.Int, 10, "Cd_MenuTWC")
        cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return cmd
    End Function

#End Region
End Class
