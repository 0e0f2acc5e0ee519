Imports System.Data.SqlClient

Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' SQL Server implementation of IProdutoANPDAL. Every command runs on BDados.Conexao and takes its
''' SQL text from ProdutoANPDALSQL. A SqlException is wrapped in ExecuteSqlException with the
''' original exception as its inner exception, so the server error stays reachable.
''' </summary>
Public Class ProdutoANPDALSqlServer
    Implements IProdutoANPDAL

#Region " IProdutoANPDAL "

#Region " _consultar "

    ''' <summary>
    ''' Retorna um DataReader com os dados de Produto de ANP
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <param name="CdProdutoANP">Codigo do/do(a) Produto de ANP</param>
    ''' <param name="NmProdutoANP">Nome do/do(a) Produto de ANP</param>
    ''' <returns>Objeto do tipo DbDataReader com dados de consulta</returns>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdProdutoANP As Integer = 0, Optional ByVal NmProdutoANP As String = "") As Common.DbDataReader Implements IProdutoANPDAL._consultar

        ' obtém sql select
        Dim sql As String = ProdutoANPDALSQL._consultarSQLSelect(CdProdutoANP, NmProdutoANP)

        ' instancia comando
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        '''''''''''''''''''''''''''''''''''''
        ' atribui valores a parâmetros do comando
        If CdProdutoANP <> 0 Then
            ' The parameter is added only for a nonzero code, so 0 means "no filter". The SQL text
            ' built for a zero code must not reference @CdProdutoANP, or SQL Server rejects the
            ' command for the missing parameter.
            With cmd
                .Parameters.Add("@CdProdutoANP", SqlDbType.Int)
                .Parameters("@CdProdutoANP").Value = CdProdutoANP
            End With
        End If

        ' In VB, Nothing compares equal to String.Empty, so both a null and an empty name skip the
        ' filter. The VarChar size is taken from the value because none is given.
        If NmProdutoANP <> String.Empty Then
            With cmd
                .Parameters.Add("@NmProdutoANP", SqlDbType.VarChar)
                .Parameters("@NmProdutoANP").Value = NmProdutoANP
            End With
        End If

        Try
            ' retorna valores
            Return cmd.ExecuteReader

        Catch ex As SqlException
            Dim textoSql As String = ParaString.MergeSqlEParametro(cmd, ex)

            Throw New ExecuteSqlException(textoSql, ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

#End Region

#Region " _obter "

    ''' <summary>
    ''' Retorna um DataReader de Produto de ANP
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <param name="CdProdutoANP">Código do/da(a) Produto de ANP</param>
    ''' <returns>Objeto do tipo DbDataReader com dados do item</returns>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdProdutoANP As Integer) As Common.DbDataReader Implements IProdutoANPDAL._obter

        ' obtém sql select
        Dim sql As String = ProdutoANPDALSQL._obterSQLSelect(CdProdutoANP)

        ' instancia comando
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        '''''''''''''''''''''''''''''''''''''
        ' atribui valores a parâmetros do comando
        If CdProdutoANP <> 0 Then
            ' A zero code adds no parameter, so the SQL text built for 0 must not use
            ' @CdProdutoANP.
            With cmd
                .Parameters.Add("@CdProdutoANP", SqlDbType.Int)
                .Parameters("@CdProdutoANP").Value = CdProdutoANP
            End With
        End If

        Try
            ' retorna valores
            Return cmd.ExecuteReader

        Catch ex As SqlException
            Dim textoSql As String = ParaString.MergeSqlEParametro(cmd, ex)

            Throw New ExecuteSqlException(textoSql, ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

#End Region

#Region " _incluir "

    ''' <summary>
    ''' Inclui Produto de ANP no BD
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <param name="ProdutoANPBO">Objeto de Produto de ANP</param>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ProdutoANPBO As ProdutoANPBO) Implements IProdutoANPDAL._incluir

        ' The command arrives with its parameters already declared. Every name set below must
        ' match a name in _consultarComandoIncluir, or the collection indexer throws.
        Dim cmd As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With ProdutoANPBO
            ' verifica se o valor do parâmetro foi fornecido
            If .CdProdutoANP <> Nothing Then
                cmd.Parameters("@Cd_ProdutoANP").Value = .CdProdutoANP

            Else ' caso contrário, atribue valor DbNull para paramêtro
                cmd.Parameters("@Cd_ProdutoANP").Value = Convert.DBNull

            End If

            ' verifica se o valor do parâmetro foi fornecido
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado

            Else ' caso contrário, atribue valor DbNull para paramêtro
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull

            End If

            ' verifica se o valor do parâmetro foi fornecido
            If .NmProdutoANP IsNot Nothing Then
                cmd.Parameters("@Nm_ProdutoANP").Value = .NmProdutoANP

            Else ' caso contrário, atribue valor DbNull para paramêtro
                cmd.Parameters("@Nm_ProdutoANP").Value = Convert.DBNull

            End If

        End With

        ' executa o comando
        Try
            cmd.ExecuteNonQuery()

        Catch ex As SqlException
            Dim textoSql As String = ParaString.MergeSqlEParametro(cmd, ex)

            Throw New ExecuteSqlException(textoSql, ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Sub

#End Region

#Region " _alterar "

    ''' <summary>
    ''' Altera os dados de Produto de ANP no BD
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <param name="ProdutoANPBO">Objeto de Produto de ANP</param>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ProdutoANPBO As ProdutoANPBO) Implements IProdutoANPDAL._alterar

        ' Parameter names set below must match those declared in _consultarComandoAtualizar.
        Dim cmd As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With ProdutoANPBO
            ' verifica se o valor do parâmetro foi fornecido
            If .CdProdutoANP <> Nothing Then
                cmd.Parameters("@Cd_ProdutoANP").Value = .CdProdutoANP

            Else ' caso contrário, atribue valor DbNull para paramêtro
                cmd.Parameters("@Cd_ProdutoANP").Value = Convert.DBNull

            End If

            ' verifica se o valor do parâmetro foi fornecido
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado

            Else ' caso contrário, atribue valor DbNull para paramêtro
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull

            End If

            ' verifica se o valor do parâmetro foi fornecido
            If .NmProdutoANP IsNot Nothing Then
                cmd.Parameters("@Nm_ProdutoANP").Value = .NmProdutoANP

            Else ' caso contrário, atribue valor DbNull para paramêtro
                cmd.Parameters("@Nm_ProdutoANP").Value = Convert.DBNull

            End If

        End With

        ' executa o comando
        Try
            cmd.ExecuteNonQuery()

        Catch ex As SqlException
            Dim textoSql As String = ParaString.MergeSqlEParametro(cmd, ex)

            Throw New ExecuteSqlException(textoSql, ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Sub
#End Region

#Region " _excluir "

    ''' <summary>
    ''' Exclui Produto de ANP no BD
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <param name="CdProdutoANP">Codigo do/do(a) Produto de ANP</param>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdProdutoANP As Integer) Implements IProdutoANPDAL._excluir

        ' The helper only declares @Cd_ProdutoANP, and the value is assigned here. Unlike the
        ' other methods, a zero code is passed as 0, not as NULL.
        Dim cmd As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao, CdProdutoANP)

        With cmd
            .Parameters("@Cd_ProdutoANP").Value = CdProdutoANP
        End With

        ' executa o comando
        Try
            cmd.ExecuteNonQuery()

        Catch ex As SqlException
            Dim textoSql As String = ParaString.MergeSqlEParametro(cmd, ex)

            Throw New ExecuteSqlException(textoSql, ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Sub

#End Region

#Region " _existe "

    ''' <summary>
    ''' Indica a existência do(a) Produto de ANP
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <param name="CdProdutoANP">Codigo do/do(a) Produto de ANP</param>
    ''' <returns>Boolean</returns>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdProdutoANP As Integer) As Boolean Implements IProdutoANPDAL._existe

        ' obtém sql consult
        Dim sql As String = ProdutoANPDALSQL._existeSQLSelect(CdProdutoANP)

        ' instancia comando
        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        '''''''''''''''''''''''''''''''''''''
        ' atribui valores a parâmetros do comando
        If CdProdutoANP <> 0 Then
            ' As in _consultar, a zero code adds no parameter, and the SQL text must match that.
            With cmd
                .Parameters.Add("@CdProdutoANP", SqlDbType.Int)
                .Parameters("@CdProdutoANP").Value = CdProdutoANP
            End With
        End If


        Dim retorno As String

        Try
            ' executa o comando
            retorno = cmd.ExecuteScalar

            ' With no row, ExecuteScalar returns Nothing, and VB compares Nothing as equal to an
            ' empty string, so the result is False. Any first column whose string form is not
            ' empty gives True.
            If retorno <> String.Empty Then
                Return True

            Else
                Return False
            End If

        Catch ex As SqlException

            Dim textoSql As String = ParaString.MergeSqlEParametro(cmd, ex)

            Throw New ExecuteSqlException(textoSql, ex)

        Catch ex As Exception
            Throw ex

        End Try
    End Function
#End Region

#Region " _consultarIdentificador "

    ''' <summary>
    ''' Retorna um identificador
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <returns>Int32</returns>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IProdutoANPDAL._consultarIdentificador

        Dim sql As String = ProdutoANPDALSQL._consultarSQLSelectIdentificador()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        Try
            ' The scalar is converted to Integer implicitly. No row converts to 0, while a DBNull
            ' result raises InvalidCastException, which the second Catch rethrows.
            Return cmd.ExecuteScalar

        Catch ex As SqlException
            Dim textoSql As String = ParaString.MergeSqlEParametro(cmd, ex)

            Throw New ExecuteSqlException(textoSql, ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

#End Region

#Region " _obterNoCheckSum "

    ''' <summary>
    ''' Retorna o número do checkSum de Produto de ANP
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <param name="CdProdutoANP">Codigo do/do(a) Produto de ANP</param>
    ''' <returns>Int32</returns>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdProdutoANP As Integer) As Integer Implements IProdutoANPDAL._obterNoCheckSum

        Dim sql As String = ProdutoANPDALSQL._obterNoCheckSumSQLSelect(CdProdutoANP)

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        '''''''''''''''''''''''''''''''''''''
        ' atribui valores a parâmetros do comando
        If CdProdutoANP <> 0 Then
            With cmd
                .Parameters.Add("@CdProdutoANP", SqlDbType.Int)
                .Parameters("@CdProdutoANP").Value = CdProdutoANP
            End With
        End If

        Try
            ' The statement runs twice, once to test for DBNull and once to read the value. A NULL
            ' result gives 0. With no row, the second call returns Nothing, which also converts to
            ' 0.
            If IsDBNull(cmd.ExecuteScalar) Then
                Return 0
            Else
                Return cmd.ExecuteScalar
            End If

        Catch ex As SqlException
            Dim textoSql As String = ParaString.MergeSqlEParametro(cmd, ex)

            Throw New ExecuteSqlException(textoSql, ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

#End Region

#Region " _atualizarCheckSumDeRegistroPAF "

    ''' <summary>
    ''' Atualiza o CheckSum de Produto de ANP no BD
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <param name="ProdutoANPBO">Objeto de Produto de ANP</param>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProdutoANPBO As ProdutoANPBO) Implements IProdutoANPDAL._atualizarCheckSumDeRegistroPAF

        ' The command declares only @Cd_ProdutoANP, so this recomputes the checksum of a single
        ' record. A default code is sent as NULL.
        Dim cmd As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With ProdutoANPBO
            If .CdProdutoANP <> Nothing Then
                cmd.Parameters("@Cd_ProdutoANP").Value = .CdProdutoANP

            Else
                cmd.Parameters("@Cd_ProdutoANP").Value = Convert.DBNull

            End If

        End With

        ' executa o comando
        Try
            cmd.ExecuteNonQuery()

        Catch ex As SqlException
            Dim textoSql As String = ParaString.MergeSqlEParametro(cmd, ex)

            Throw New ExecuteSqlException(textoSql, ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Sub

#End Region

#Region " _atualizarCheckSumDeTabelaPAF "

    ''' <summary>
    ''' Atualiza o CheckSum de Produto de ANP no BD
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IProdutoANPDAL._atualizarCheckSumDeTabelaPAF

        ' The command has no parameters and acts on the whole table.
        Dim cmd As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        ' executa o comando
        Try
            cmd.ExecuteNonQuery()

        Catch ex As SqlException
            Dim textoSql As String = ParaString.MergeSqlEParametro(cmd, ex)

            Throw New ExecuteSqlException(textoSql, ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Sub
#End Region

#Region " _validarCheckSumDeTabelaPAF "

    ''' <summary>
    ''' Valida se tem produtos que não está atualizado na tabela
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <returns>Boolean</returns>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IProdutoANPDAL._validarCheckSumDeTabelaPAF

        Dim sql As String = ProdutoANPDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        Dim retorno As Boolean = False

        Try
            ' VB treats a Nothing result as equal to 0, so a query that returns no row also yields
            ' True. Any nonzero value leaves the result False.
            If cmd.ExecuteScalar = 0 Then
                retorno = True
            End If

            Return retorno

        Catch ex As SqlException
            Dim textoSql As String = ParaString.MergeSqlEParametro(cmd, ex)

            Throw New ExecuteSqlException(textoSql, ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

#End Region

#Region " _validarCheckSumDeRegistroPAF "

    ''' <summary>
    ''' Valida se um produto está atualizado
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <param name="ProdutoANPBO">Objeto de Produto de ANP</param>
    ''' <returns>Boolean</returns>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProdutoANPBO As ProdutoANPBO) As Boolean Implements IProdutoANPDAL._validarCheckSumDeRegistroPAF

        Dim sql As String = ProdutoANPDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim cmd As New SqlCommand(sql, BDados.Conexao)

        Dim retorno As Boolean

        ' The fourth argument is the SourceColumn, which is used only when the command runs
        ' through a DataAdapter. Here the value is assigned directly.
        cmd.Parameters.Add("@Cd_ProdutoANP", SqlDbType.Int, 10, "Cd_ProdutoANP")

        With ProdutoANPBO
            ' A code equal to the type's default value is sent as NULL.
            If .CdProdutoANP <> Nothing Then
                cmd.Parameters("@Cd_ProdutoANP").Value = .CdProdutoANP

            Else
                cmd.Parameters("@Cd_ProdutoANP").Value = Convert.DBNull

            End If

        End With

        Try
            ' The result is True only when the scalar equals 0, including when no row is returned.
            ' Otherwise retorno keeps its default of False.
            If cmd.ExecuteScalar = 0 Then
                retorno = True
            End If

            Return retorno

        Catch ex As SqlException
            Dim textoSql As String = ParaString.MergeSqlEParametro(cmd, ex)

            Throw New ExecuteSqlException(textoSql, ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

#End Region

#End Region

#Region " PRIVADOS "

#Region " _consultarComandoIncluir "

    ''' <summary>
    ''' Retorna um objeto Command que permitirá a inclusão de Produto de ANP no banco de dados
    ''' </summary>
    ''' <param name="conexao">Conexão com o banco de dados</param>
    ''' <returns>Objeto Command</returns>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand

        ' obtém comando sql insert
        Dim sql As String = ProdutoANPDALSQL._consultarSQLInsert()

        ' instancia um comando do sqlserver
        Dim cmd As New SqlCommand(sql, DirectCast(conexao, SqlConnection))

        With cmd
            ' The shared insert and update parameters are defined here, and the names must stay in
            ' step with the SQL text from ProdutoANPDALSQL._consultarSQLInsert.
            .Parameters.Add("@Cd_ProdutoANP", SqlDbType.Int, 10, "Cd_ProdutoANP")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            ' With an explicit size of 60, SqlClient truncates longer input strings to 60
            ' characters instead of failing.
            .Parameters.Add("@Nm_ProdutoANP", SqlDbType.VarChar, 60, "Nm_ProdutoANP")
        End With

        Return cmd
    End Function

#End Region

#Region " _consultarComandoAtualizar "

    ''' <summary>
    ''' Retorna um objeto Command que permitirá a alteração dos dados de Produto de ANP no banco de dados
    ''' </summary>
    ''' <param name="conexao">Conexão com o banco de dados</param>
    ''' <returns>Objeto Command</returns>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand

        ' obtém comando sql update
        Dim sql As String = ProdutoANPDALSQL._consultarSQLUpdate()

        ' instancia um comando do sqlserver
        Dim cmd As New SqlCommand(sql, DirectCast(conexao, SqlConnection))

        With cmd
            ' Same parameter set as the insert command, and _alterar fills all three.
            .Parameters.Add("@Cd_ProdutoANP", SqlDbType.Int, 10, "Cd_ProdutoANP")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_ProdutoANP", SqlDbType.VarChar, 60, "Nm_ProdutoANP")
        End With

        Return cmd
    End Function

#End Region

#Region " _consultarComandoExcluir "

    ''' <summary>
    ''' Retorna um objeto Command que permitirá a Exclusão de Produto de ANP no banco de dados
    ''' </summary>
    ''' <param name="conexao">Conexão com o banco de dados</param>
    ''' <param name="CdProdutoANP">Codigo do/do(a) Produto de ANP</param>
    ''' <returns>Objeto Command</returns>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdProdutoANP As Integer) As Common.DbCommand

        ' obtém comando sql delete
        Dim sql As String = ProdutoANPDALSQL._consultarSQLDelete()

        ' instancia um comando do sqlserver
        Dim cmd As New SqlCommand(sql, DirectCast(conexao, SqlConnection))

        With cmd
            ' Only the key is declared, so the delete statement must filter by @Cd_ProdutoANP
            ' alone.
            .Parameters.Add("@Cd_ProdutoANP", SqlDbType.Int, 10, "Cd_ProdutoANP")
        End With

        Return cmd
    End Function

#End Region

#Region " _obterComandoCheckSumDeRegistroPAF "

    ''' <summary>
    ''' Retorna um objeto Command que permitirá a alteração do Checksum a partir dos dados de produto de ANP
    ''' </summary>
    ''' <param name="conexao">Conexão com o banco de dados</param>
    ''' <returns>Objeto Command</returns>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        ' obtém comando sql update
        Dim sql As String = ProdutoANPDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        ' instancia um comando do sqlserver
        Dim cmd As New SqlCommand(sql, DirectCast(conexao, SqlConnection))

        With cmd
            ' Only the key is declared, so the checksum update statement must need no other
            ' parameter.
            .Parameters.Add("@Cd_ProdutoANP", SqlDbType.Int, 10, "Cd_ProdutoANP")
        End With

        Return cmd
    End Function

#End Region

#Region " _obterComandoAtualizarCheckSumDeTabelaPAF "

    ''' <summary>
    ''' Retorna um objeto Command que permitirá a alteração do Checksum a partir dos dados de produto de ANP na tabela
    ''' </summary>
    ''' <param name="conexao">Conexão com o banco de dados</param>
    ''' <returns>Objeto Command</returns>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        ' obtém comando sql update
        Dim sql As String = ProdutoANPDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        ' instancia um comando do sqlserver
        Dim cmd As New SqlCommand(sql, DirectCast(conexao, SqlConnection))

        ' No parameters are added, so the table checksum statement must be parameterless.
        Return cmd
    End Function

#End Region

#End Region

End Class
