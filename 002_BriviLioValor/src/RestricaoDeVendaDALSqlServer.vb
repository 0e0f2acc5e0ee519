' Maps restriction-of-sale records to SQL Server, each keyed by three integer codes (client, user
' person and product). Every method builds a SqlCommand on the SqlConnection behind the
' BancoDeDados it receives, using SQL text from RestricaoDeVendaDALSQL, and fills the parameters
' from codes or a RestricaoDeVendaBO. A key code of zero means "not given": queries drop that
' filter parameter, while insert, update and checksum writes send it as NULL. Methods that build
' the same command share the private factories at the end. Every SqlException is rethrown as
' ExecuteSqlException, with a message built from the failing command and the original kept as the
' inner exception.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' All members that implement IRestricaoDeVendaDAL are Private, so callers reach them only through
''' a reference typed as that interface, never through this class directly.
''' </summary>
Public Class RestricaoDeVendaDALSqlServer
    Implements IRestricaoDeVendaDAL

#Region " Métodos "
    ''' <summary>
    ''' Returns an open reader that the caller owns; it must be closed before the connection runs
    ''' another reader. The SQL text and the parameter list both come from the same three codes, so
    ''' the parameters added here have to match the placeholders that RestricaoDeVendaDALSQL writes
    ''' for those codes.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCliente As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0) As DbDataReader Implements IRestricaoDeVendaDAL._consultar
        Dim Sql As String = RestricaoDeVendaDALSQL._consultarSQLSelect(CdCliente, CdPessoaUsuaria, CdProduto)
        Dim Cmd As New SqlCommand(Sql, CType(BDados.Conexao, SqlConnection))

        ' A code of 0 adds no parameter. For example, CdCliente=5 with the other codes at 0 gives
        ' a command that has only @CdCliente.
        If (CdCliente <> 0) Then
            With Cmd
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If
        If (CdPessoaUsuaria <> 0) Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdProduto <> 0) Then
            With Cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        ' Only errors raised while the command runs are wrapped; a failed cast of BDados.Conexao
        ' above is not handled here.
        Try
            Return Cmd.ExecuteReader
        Catch ex As SqlException
            ' The command is passed along with the error so the message can show the SQL and its
            ' parameter values, which helps diagnose a failed query.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same parameter pattern as _consultar, but the SQL comes from _obterSQLSelect. The caller
    ''' again owns the returned reader and must close it.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As DbDataReader Implements IRestricaoDeVendaDAL._obter
        Dim Sql As String = RestricaoDeVendaDALSQL._obterSQLSelect(CdCliente, CdPessoaUsuaria, CdProduto)
        Dim Cmd As New SqlCommand(Sql, CType(BDados.Conexao, SqlConnection))

        If (CdCliente <> 0) Then
            With Cmd
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If
        If (CdPessoaUsuaria <> 0) Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdProduto <> 0) Then
            With Cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            Return Cmd.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef RestricaoDeVendaBO As RestricaoDeVendaBO) Implements IRestricaoDeVendaDAL._incluir
        Dim Cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With RestricaoDeVendaBO
            ' A zero key is stored as NULL, not 0, so a record can leave the client, user person
            ' or product unspecified.
            If (.CdCliente <> 0) Then
                Cmd.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                Cmd.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If
            If (.CdPessoaUsuaria <> 0) Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If (.CdProduto <> 0) Then
                Cmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                Cmd.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
            ' The two non-key fields are tested with IsDBNull rather than against zero. A DBNull
            ' value on the business object passes through as NULL; any other value, including 0 or
            ' False, is written as given.
            If (Not IsDBNull(.IcSincronizado)) Then
                Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If (Not IsDBNull(.NoPermitirVenda)) Then
                Cmd.Parameters("@No_PermitirVenda").Value = .NoPermitirVenda
            Else
                Cmd.Parameters("@No_PermitirVenda").Value = Convert.DBNull
            End If

        End With
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Writes the same five values as _incluir, through the update command. Which row changes is
    ''' decided by how _consultarSQLUpdate uses the three key parameters.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef RestricaoDeVendaBO As RestricaoDeVendaBO) Implements IRestricaoDeVendaDAL._alterar
        Dim Cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With RestricaoDeVendaBO
            If (.CdCliente <> 0) Then
                Cmd.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                Cmd.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If
            If (.CdPessoaUsuaria <> 0) Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If (.CdProduto <> 0) Then
                Cmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                Cmd.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
            If (Not IsDBNull(.IcSincronizado)) Then
                Cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If (Not IsDBNull(.NoPermitirVenda)) Then
                Cmd.Parameters("@No_PermitirVenda").Value = .NoPermitirVenda
            Else
                Cmd.Parameters("@No_PermitirVenda").Value = Convert.DBNull
            End If

        End With
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The key codes are assigned directly, with no zero-to-NULL step, so a zero code is sent as
    ''' the integer 0. Unlike insert and update, this method never sends NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) Implements IRestricaoDeVendaDAL._excluir
        Dim Cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdCliente, CdPessoaUsuaria, CdProduto)
        Cmd.Parameters("@Cd_Cliente").Value = CdCliente
        Cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        Cmd.Parameters("@Cd_Produto").Value = CdProduto
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the existence query returns a non-empty first column. It uses the same
    ''' conditional parameters as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Boolean Implements IRestricaoDeVendaDAL._existe
        Dim Sql As String = RestricaoDeVendaDALSQL._existeSQLSelect(CdCliente, CdPessoaUsuaria, CdProduto)
        Dim Cmd As New SqlCommand(Sql, CType(BDados.Conexao, SqlConnection))

        If (CdCliente <> 0) Then
            With Cmd
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If
        If (CdPessoaUsuaria <> 0) Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdProduto <> 0) Then
            With Cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        ' No row at all makes ExecuteScalar return Nothing. VB string comparison treats Nothing as
        ' equal to String.Empty, so that case yields False, while a value such as "1" yields True.
        Dim ResultadoExisteSQL As String
        Try
            ResultadoExisteSQL = CType(Cmd.ExecuteScalar(), String)
            If (ResultadoExisteSQL <> String.Empty) Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the single scalar from _consultarSQLSelectIdentificador as an Integer. If no row
    ''' comes back, the VB conversion of Nothing gives 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IRestricaoDeVendaDAL._consultarIdentificador
        Dim Sql As String = RestricaoDeVendaDALSQL._consultarSQLSelectIdentificador()
        Dim Cmd As New SqlCommand(Sql, CType(BDados.Conexao, SqlConnection))

        Try
            Return CType(Cmd.ExecuteScalar, Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored checksum for the given codes and returns 0 when it is NULL. Filter
    ''' parameters are added only for nonzero codes, as in the other queries.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Integer Implements IRestricaoDeVendaDAL._obterNoCheckSum
        Dim Sql As String = RestricaoDeVendaDALSQL._obterNoCheckSumSQLSelect(CdCliente, CdPessoaUsuaria, CdProduto)
        Dim Cmd As New SqlCommand(Sql, CType(BDados.Conexao, SqlConnection))

        If (CdCliente <> 0) Then
            With Cmd
                .Parameters.Add("@CdCliente", SqlDbType.Int)
                .Parameters("@CdCliente").Value = CdCliente
            End With
        End If
        If (CdPessoaUsuaria <> 0) Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If (CdProduto <> 0) Then
            With Cmd
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        Try
            ' The query runs twice: once here to test for DBNull and again below to read the
            ' value. A NULL result stops after the first run and gives 0.
            If (IsDBNull(Cmd.ExecuteScalar())) Then
                Return 0
            End If
            ' If the second run finds no row, ExecuteScalar returns Nothing, which converts to 0,
            ' so a missing row and a NULL checksum both give 0.
            Return CType(Cmd.ExecuteScalar, Integer)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the stored checksum of one record, identified by the three codes from the
    ''' business object. Zero codes are sent as NULL, the same way _incluir and _alterar write them,
    ''' so the same key values select the record.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RestricaoDeVendaBO As RestricaoDeVendaBO) Implements IRestricaoDeVendaDAL._atualizarCheckSumDeRegistroPAF
        Dim Cmd As System.Data.Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With RestricaoDeVendaBO
            If (.CdCliente <> 0) Then
                Cmd.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                Cmd.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If
            If (.CdPessoaUsuaria <> 0) Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If (.CdProduto <> 0) Then
                Cmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                Cmd.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If

        End With

        Try
            Cmd.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table-level checksum update from _selectUpDateCheckSumDeTabelaPAFSQL. It takes no
    ''' parameters and returns nothing.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IRestricaoDeVendaDAL._atualizarCheckSumDeTabelaPAF
        Dim Cmd As System.Data.Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)
        Try
            Cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0; any other number returns
    ''' False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IRestricaoDeVendaDAL._validarCheckSumDeTabelaPAF
        Dim Sql As String = RestricaoDeVendaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim Cmd As New SqlCommand(Sql, CType(BDados.Conexao, SqlConnection))

        Dim Retorno As Boolean = False

        Try
            ' The Object result is compared with 0 through VB late binding, so the comparison
            ' converts types at run time rather than requiring an Integer.
            If (Cmd.ExecuteScalar = 0) Then
                Retorno = True
            End If
            Return Retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates the checksum of one record. The key parameters are declared inline instead of
    ''' through a factory, and zero codes become NULL, the same way the checksum update sends them,
    ''' so the update and the check select the same record.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RestricaoDeVendaBO As RestricaoDeVendaBO) As Boolean Implements IRestricaoDeVendaDAL._validarCheckSumDeRegistroPAF
        Dim Sql As String = RestricaoDeVendaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim Cmd As New SqlCommand(Sql, CType(BDados.Conexao, SqlConnection))
        ' The size 10 and source-column arguments match the factory commands. The source column
        ' only matters if the command is used with a data adapter.
        Cmd.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")

        With RestricaoDeVendaBO
            If (.CdCliente <> 0) Then
                Cmd.Parameters("@Cd_Cliente").Value = .CdCliente
            Else
                Cmd.Parameters("@Cd_Cliente").Value = Convert.DBNull
            End If
            If (.CdPessoaUsuaria <> 0) Then
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If (.CdProduto <> 0) Then
                Cmd.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                Cmd.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
        End With

        ' Retorno starts as False by default in VB, so any scalar other than 0 leaves the result
        ' False.
        Dim Retorno As Boolean
        Try
            If (Cmd.ExecuteScalar = 0) Then
                Retorno = True
            End If
            Return Retorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region " Comandos "
    ''' <summary>
    ''' Builds the insert command with all five parameters declared but no values set. _incluir
    ''' fills the values, so the command cannot run on its own.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim Sql As String = RestricaoDeVendaDALSQL._consultarSQLInsert()

        Dim Cmd As New SqlCommand(Sql, CType(conexao, SqlConnection))
        Cmd.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        ' Ic_Sincronizado is declared as Bit and No_PermitirVenda as Int; the values _incluir
        ' assigns must convert to these types or the command fails when it runs.
        Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Cmd.Parameters.Add("@No_PermitirVenda", SqlDbType.Int, 10, "No_PermitirVenda")

        Return Cmd
    End Function

    ''' <summary>
    ''' Builds the update command with the same five parameters and types as the insert, so _alterar
    ''' can reuse the same value-filling logic.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim Sql As String = RestricaoDeVendaDALSQL._consultarSQLUpdate()

        Dim Cmd As New SqlCommand(Sql, CType(conexao, SqlConnection))
        Cmd.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        Cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Cmd.Parameters.Add("@No_PermitirVenda", SqlDbType.Int, 10, "No_PermitirVenda")

        Return Cmd
    End Function

    ''' <summary>
    ''' Declares the three key parameters for the delete; their values are assigned afterward by
    ''' _excluir, not taken from the arguments passed in here.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As DbCommand
        Dim Sql As String = RestricaoDeVendaDALSQL._consultarSQLDelete()

        Dim Cmd As New SqlCommand(Sql, CType(conexao, SqlConnection))
        Cmd.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        Return Cmd
    End Function

    ''' <summary>
    ''' Declares the three key parameters used by _atualizarCheckSumDeRegistroPAF, which sets their
    ''' values before running the command.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        Dim Sql As String = RestricaoDeVendaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim Cmd As New SqlCommand(Sql, CType(conexao, SqlConnection))
        Cmd.Parameters.Add("@Cd_Cliente", SqlDbType.Int, 10, "Cd_Cliente")
        Cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")

        Return Cmd
    End Function

    ''' <summary>
    ''' Builds the table checksum update with no parameters; its SQL text is used exactly as
    ''' RestricaoDeVendaDALSQL returns it.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        Dim Sql As String = RestricaoDeVendaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim Cmd As New SqlCommand(Sql, CType(conexao, SqlConnection))

        Return Cmd
    End Function

#End Region

End Class
