' Provides SQL Server data access for card-type records. Each method takes the caller's
' BancoDeDados, builds a SqlCommand on its Conexao from SQL text supplied by TipoCartaoDALSQL,
' binds parameters and runs the command. Reads return an open DbDataReader, a Boolean or a scalar,
' while insert, update, delete and the per-record checksum update run ExecuteNonQuery. Those write
' commands come from the private builders at the end of the class, which declare typed parameters
' that the interface methods then fill from a TipoCartaoBO or a code. A SqlException from running
' a command is rethrown as ExecuteSqlException, with the original exception kept inside.
Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Holds no fields, so every call works only on the connection passed in BDados. Opening and
''' closing that connection is left to the caller.
''' </summary>
Public Class TipoCartaoDALSqlServer
    Implements ITipoCartaoDAL

#Region "Métodos de acesso a dados - Implementação da interface"

#Region "Métodos assíncronos - CRUD"

#Region "Leitura"

    ''' <summary>
    ''' Chamado pela fachada.
    ''' Consulta objetos persistentes do tipo TipoCartao.
    ''' </summary>
    ''' <returns>DataReader com o resultado da consulta.</returns>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional CdTipoCartao As Int32 = 0, Optional NmTipoCartao As String = "") As Common.DbDataReader Implements ITipoCartaoDAL._consultar
        ' The SQL text is built from the same filter arguments. A filter is bound below only when
        ' it differs from its default (0 or empty string), so for a default filter the statement
        ' must not reference @CdTipoCartao or @NmTipoCartao, or SQL Server rejects the undeclared
        ' variable.
        Dim strSQL = TipoCartaoDALSQL._consultarSQLSelect(CdTipoCartao, NmTipoCartao)
        Dim comando As New SqlCommand(strSQL, BDados.Conexao)
        If CdTipoCartao <> 0 Then
            With comando
                .Parameters.Add("@CdTipoCartao", SqlDbType.Int)
                .Parameters("@CdTipoCartao").Value = CdTipoCartao
            End With
        End If
        If NmTipoCartao <> String.Empty Then
            With comando
                .Parameters.Add("@NmTipoCartao", SqlDbType.VarChar)
                .Parameters("@NmTipoCartao").Value = NmTipoCartao
            End With
        End If
        Try
            ' The reader is returned still open and tied to BDados.Conexao. The caller must read
            ' and close it, and on a connection without multiple active result sets no other
            ' command can run on that connection until then.
            Return comando.ExecuteReader
        Catch ex As SqlException
            ' The ExecuteSqlException message is built from the failing command and the SQL error,
            ' and the SqlException is kept as the inner exception. Any other exception is rethrown
            ' by the next catch.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Chamado pela fachada.
    ''' Obtém objetos do banco de dados através de filtros específicos.
    ''' </summary>
    ''' <returns>Devolve um datareader.</returns>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoCartao As Int32) As Common.DbDataReader Implements ITipoCartaoDAL._obter
        Dim strSQL = TipoCartaoDALSQL._obterSQLSelect(CdTipoCartao)
        Dim comando As New SqlCommand(strSQL, BDados.Conexao)
        ' Only the code filters here. Code 0 binds no parameter, under the same rule as in
        ' _consultar.
        If CdTipoCartao <> 0 Then
            With comando
                .Parameters.Add("@CdTipoCartao", SqlDbType.Int)
                .Parameters("@CdTipoCartao").Value = CdTipoCartao
            End With
        End If
        Try
            Return comando.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Persistência"

    ''' <summary>
    ''' Chamado pela fachada.
    ''' Persiste os dados de TipoCartaoBO no banco de dados.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoCartaoBO As TipoCartaoBO) Implements ITipoCartaoDAL._incluir
        Dim Comando As Data.Common.DbCommand
        With BDados
            ' The command arrives with all five parameters declared but without values. Each one
            ' must be given a value below, because SqlClient refuses to run a command whose
            ' parameter value is left unset.
            Comando = _consultarComandoIncluir(.Conexao)
        End With
        With TipoCartaoBO
            ' Code 0 means no code is given, so it is written as SQL NULL rather than 0. What the
            ' row then gets depends on the insert text and the table.
            If .CdTipoCartao <> 0 Then
                Comando.Parameters.Item("@Cd_TipoCartao").Value = .CdTipoCartao
            Else
                Comando.Parameters.Item("@Cd_TipoCartao").Value = Convert.DBNull
            End If
            ' A property holding DBNull is passed on as DBNull. Any other value, including 0 or
            ' False, is sent as it is.
            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' A Nothing name becomes NULL, while an empty string is sent as an empty string. The
            ' parameter is VarChar with size 20, so longer text is cut to 20 characters when sent.
            If .NmTipoCartao IsNot Nothing Then
                Comando.Parameters.Item("@Nm_TipoCartao").Value = .NmTipoCartao
            Else
                Comando.Parameters.Item("@Nm_TipoCartao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoPessoaImpressaNoCupom) Then
                Comando.Parameters.Item("@No_PessoaImpressaNoCupom").Value = .NoPessoaImpressaNoCupom
            Else
                Comando.Parameters.Item("@No_PessoaImpressaNoCupom").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtPendenciasPermitidas) Then
                Comando.Parameters.Item("@Qt_PendenciasPermitidas").Value = .QtPendenciasPermitidas
            Else
                Comando.Parameters.Item("@Qt_PendenciasPermitidas").Value = Convert.DBNull
            End If
        End With
        Try
            ' The affected-row count is ignored, so a statement that changes nothing raises no
            ' error here.
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Chamado pela fachada.
    ''' Persiste os dados de TipoCartaoBO no banco de dados,
    ''' sobrescrevendo valores antigos com os novos, caso os 
    ''' dados já existam no banco.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoCartaoBO As TipoCartaoBO) Implements ITipoCartaoDAL._alterar
        Dim Comando As Data.Common.DbCommand
        With BDados
            Comando = _consultarComandoAtualizar(.Conexao)
        End With
        ' The binding rules are the same as in _incluir, applied to the update command: code 0 and
        ' DBNull properties go out as NULL.
        With TipoCartaoBO
            If .CdTipoCartao <> 0 Then
                Comando.Parameters.Item("@Cd_TipoCartao").Value = .CdTipoCartao
            Else
                Comando.Parameters.Item("@Cd_TipoCartao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                Comando.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                Comando.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If .NmTipoCartao IsNot Nothing Then
                Comando.Parameters.Item("@Nm_TipoCartao").Value = .NmTipoCartao
            Else
                Comando.Parameters.Item("@Nm_TipoCartao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoPessoaImpressaNoCupom) Then
                Comando.Parameters.Item("@No_PessoaImpressaNoCupom").Value = .NoPessoaImpressaNoCupom
            Else
                Comando.Parameters.Item("@No_PessoaImpressaNoCupom").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtPendenciasPermitidas) Then
                Comando.Parameters.Item("@Qt_PendenciasPermitidas").Value = .QtPendenciasPermitidas
            Else
                Comando.Parameters.Item("@Qt_PendenciasPermitidas").Value = Convert.DBNull
            End If
        End With
        Try
            ' An update that matches no row also returns without error, because the count is not
            ' checked.
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Chamado pela fachada.
    ''' Exclui um objeto persistente do tipo TipoCartao.
    ''' </summary>
    ''' <param name="CdTipoCartao">Código do objeto persistente a ser excluído.</param>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoCartao As Int32) Implements ITipoCartaoDAL._excluir
        Dim Comando As Data.Common.DbCommand
        With BDados
            ' The builder only declares @Cd_TipoCartao, and its value is set on the next line.
            Comando = _consultarComandoExcluir(.Conexao, CdTipoCartao)
        End With
        ' Unlike the insert and update, code 0 is not turned into NULL here; it is sent as 0.
        Comando.Parameters.Item("@Cd_TipoCartao").Value = CdTipoCartao
        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Chamado pela fachada.
    ''' Garante que um determinado objeto do tipo TipoCartao exista no banco de dados.
    ''' </summary>
    ''' <returns>Boolean</returns>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoCartao As Int32) As Boolean Implements ITipoCartaoDAL._existe
        Dim strSQL = TipoCartaoDALSQL._existeSQLSelect(CdTipoCartao)
        Dim comando As New SqlCommand(strSQL, BDados.Conexao)
        Dim Resultado As String

        ' Code 0 binds no parameter, so the existence SQL must not reference @CdTipoCartao in that
        ' case.
        If CdTipoCartao <> 0 Then
            With comando
                .Parameters.Add("@CdTipoCartao", SqlDbType.Int)
                .Parameters("@CdTipoCartao").Value = CdTipoCartao
            End With
        End If
        Try
            Resultado = comando.ExecuteScalar
            ' A query that finds no row gives Nothing, and VB string comparison treats Nothing as
            ' equal to String.Empty, so a missing record yields False. Any non-empty first value
            ' yields True.
            If Resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Chamado pela fachada.
    ''' Consulta identificadores de objetos persistentes do tipo TipoCartao.
    ''' </summary>
    ''' <returns>Identificador obtido na consulta.</returns>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements ITipoCartaoDAL._consultarIdentificador
        Dim strSQL = TipoCartaoDALSQL._consultarSQLSelectIdentificador
        Dim comando As New SqlCommand(strSQL, BDados.Conexao)
        Try
            ' No parameters are bound. CInt turns a Nothing result (no row) into 0.
            Return CInt(comando.ExecuteScalar)
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads the checksum value for one card type by its code and returns 0 when the query gives
    ''' SQL NULL. As elsewhere, code 0 binds no parameter.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoCartao As Integer) As Integer Implements ITipoCartaoDAL._obterNoCheckSum
        Dim strSQL = TipoCartaoDALSQL._obterNoCheckSumSQLSelect(CdTipoCartao)
        Dim comando As New SqlCommand(strSQL, BDados.Conexao)
        If CdTipoCartao <> 0 Then
            With comando
                .Parameters.Add("@CdTipoCartao", SqlDbType.Int)
                .Parameters("@CdTipoCartao").Value = CdTipoCartao
            End With
        End If
        Try
            ' The scalar query runs once to test for DBNull. When the result is not DBNull, it
            ' runs a second time, and that second value is converted late-bound to Integer for the
            ' return.
            If IsDBNull(comando.ExecuteScalar) Then
                Return 0
            Else
                Return comando.ExecuteScalar
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#End Region

#Region "Métodos utilitários de acesso a dados"

#Region "IRepositorio"


    ''' <summary>
    ''' Runs the per-record checksum update for the given record, identified only by its code.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoCartaoBO As TipoCartaoBO) Implements ITipoCartaoDAL._atualizarCheckSumDeRegistroPAF
        Dim Comando As Data.Common.DbCommand
        With BDados
            Comando = _obterComandoCheckSumDeRegistroPAF(.Conexao)
        End With

        With TipoCartaoBO

            ' Code 0 is bound as NULL, as in the insert.
            If .CdTipoCartao <> 0 Then
                Comando.Parameters.Item("@Cd_TipoCartao").Value = .CdTipoCartao
            Else
                Comando.Parameters.Item("@Cd_TipoCartao").Value = Convert.DBNull
            End If

        End With

        Try
            Comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITipoCartaoDAL._atualizarCheckSumDeTabelaPAF
        Dim Comando As Data.Common.DbCommand
        With BDados
            Comando = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)
        End With

        Try
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True exactly when the table validation query's first value equals 0, and False
    ''' otherwise.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITipoCartaoDAL._validarCheckSumDeTabelaPAF
        Dim strSQL = TipoCartaoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlCommand(strSQL, BDados.Conexao)
        Dim CheckSumDiferente As Boolean = False

        Try
            ' The comparison is late-bound on the Object result. A Nothing result (no row) also
            ' compares equal to 0, which gives True.
            If comando.ExecuteScalar = 0 Then
                CheckSumDiferente = True
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

        Return CheckSumDiferente

    End Function

    ''' <summary>
    ''' Applies the same rule to a single record: True only when the query returns 0 or no row for
    ''' the given code.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoCartaoBO As TipoCartaoBO) As Boolean Implements ITipoCartaoDAL._validarCheckSumDeRegistroPAF
        Dim strSQL = TipoCartaoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlCommand(strSQL, BDados.Conexao)
        Dim CheckSumDiferente As Boolean

        ' The parameter is declared here rather than by a builder. Its source-column name matters
        ' only if the command is used through a data adapter.
        comando.Parameters.Add("@Cd_TipoCartao", SqlDbType.Int, 10, "Cd_TipoCartao")

        With TipoCartaoBO
            If .CdTipoCartao <> 0 Then
                comando.Parameters.Item("@Cd_TipoCartao").Value = .CdTipoCartao
            Else
                ' Code 0 reaches the query as NULL, and the result then depends on how the
                ' validation SQL treats a NULL code.
                comando.Parameters.Item("@Cd_TipoCartao").Value = Convert.DBNull
            End If
        End With

        Try
            If comando.ExecuteScalar = 0 Then
                CheckSumDiferente = True
            End If
            Return CheckSumDiferente
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Comandos SQL"

    ''' <summary>
    ''' Builds the insert command with five typed parameters and no values. _incluir indexes these
    ''' parameters by name, so the names here must match exactly, or Parameters.Item throws.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim strSQL = TipoCartaoDALSQL._consultarSQLInsert
        Dim comando As SqlCommand = New SqlCommand(strSQL,
            conexao)
        With comando
            .Parameters.Add("@Cd_TipoCartao", SqlDbType.Int, 10, "Cd_TipoCartao")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_TipoCartao", SqlDbType.VarChar, 20, "Nm_TipoCartao")
            .Parameters.Add("@No_PessoaImpressaNoCupom", SqlDbType.Int, 10, "No_PessoaImpressaNoCupom")
            .Parameters.Add("@Qt_PendenciasPermitidas", SqlDbType.Int, 10, "Qt_PendenciasPermitidas")
        End With
        Return comando
    End Function

    ''' <summary>
    ''' Declares the same parameter set as the insert builder, for the update text. Both lists must
    ''' stay in step with the names that _alterar indexes.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim strSQL = TipoCartaoDALSQL._consultarSQLUpdate
        Dim comando As SqlCommand = New SqlCommand(strSQL, conexao)
        With comando
            .Parameters.Add("@Cd_TipoCartao", SqlDbType.Int, 10, "Cd_TipoCartao")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@Nm_TipoCartao", SqlDbType.VarChar, 20, "Nm_TipoCartao")
            .Parameters.Add("@No_PessoaImpressaNoCupom", SqlDbType.Int, 10, "No_PessoaImpressaNoCupom")
            .Parameters.Add("@Qt_PendenciasPermitidas", SqlDbType.Int, 10, "Qt_PendenciasPermitidas")
        End With
        Return comando
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef CdTipoCartao As Int32) As Data.Common.DbCommand
        Dim strSQL = TipoCartaoDALSQL._consultarSQLDelete
        Dim comando As SqlCommand = New SqlCommand(strSQL, conexao)
        With comando
            .Parameters.Add("@Cd_TipoCartao", SqlDbType.Int, 10, "Cd_TipoCartao")
        End With
        Return comando
    End Function

    ''' <summary>
    ''' Declares the single code parameter for the per-record checksum update, which
    ''' _atualizarCheckSumDeRegistroPAF fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim strSQL = TipoCartaoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
        Dim comando As SqlCommand = New SqlCommand(strSQL, conexao)
        With comando

            .Parameters.Add("@Cd_TipoCartao", SqlDbType.Int, 10, "Cd_TipoCartao")

        End With
        Return comando
    End Function

    ''' <summary>
    ''' Returns a command with no parameters over the table-level checksum text.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand
        Dim strSQL = TipoCartaoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Return New SqlCommand(strSQL, conexao)
    End Function
#End Region

#End Region

#End Region

End Class
