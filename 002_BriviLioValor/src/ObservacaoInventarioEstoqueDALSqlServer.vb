' Reads and writes inventory-stock observation rows in SQL Server, keyed by a user person code, a
' product code and a reference date. Each method takes its SQL text from
' ObservacaoInventarioEstoqueDALSQL and runs it on the connection held by the BancoDeDados
' argument, as a reader, a scalar or a non-query. Insert, update, delete and the per-record
' checksum update get a command from a private builder function that declares the typed
' parameters, and then fill in the values. Each executing method rethrows a SqlException as an
' ExecuteSqlException built from the command and the original error, which it keeps as the inner
' exception.
Imports System.Data.Common

Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' The members are Private, but callers still reach them through IObservacaoInventarioEstoqueDAL,
''' because each one is bound to an interface member by Implements.
''' </summary>
Public Class ObservacaoInventarioEstoqueDALSqlServer
    Implements IObservacaoInventarioEstoqueDAL


    ''' <summary>
    ''' Returns an open reader over the rows that match the filters given. A filter left at its
    ''' default (0, or a Date equal to Nothing, the minimum date) adds no parameter. The caller owns
    ''' the reader and must close it; while it is open, the connection cannot run another command
    ''' unless multiple active result sets are enabled.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal DtReferencia As Date = Nothing) As DbDataReader Implements IObservacaoInventarioEstoqueDAL._consultar
        Dim sSQL As String
        Dim dqAS As DbDataReader
        Dim dqCM As SqlCommand

        ' The SQL builder gets the same three values that decide which parameters are added below,
        ' so the placeholders in the text and the parameters added here have to stay in step.
        sSQL = ObservacaoInventarioEstoqueDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdProduto, DtReferencia)
        dqCM = New SqlCommand(sSQL, BDados.Conexao)
        ' Zero is treated as "no filter". A real code of 0 can't be searched for, because no
        ' parameter is added for it.
        If CdPessoaUsuaria <> 0 Then
            With dqCM
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With dqCM
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        ' For a Date, Nothing is 1 Jan 0001, so only that exact value counts as missing. Any other
        ' date is sent as a SqlDbType.Date, which drops the time part.
        If DtReferencia <> Nothing Then
            With dqCM
                .Parameters.Add("@DtReferencia", SqlDbType.Date)
                .Parameters("@DtReferencia").Value = DtReferencia
            End With
        End If

        Try
            ' The reader is returned without being read, so the command stays bound to it. Errors
            ' raised while the rows are read later surface in the caller, not in the Catch below.
            dqAS = dqCM.ExecuteReader
            Return dqAS
        Catch ex As SqlException
            ' MergeSqlEParametro combines the command and the SqlException to build the new
            ' exception's message. The original exception is kept as the inner exception, so the
            ' SQL Server error details are not lost.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dqCM, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as _consultar, but the SQL comes from _obterSQLSelect. The keys are passed
    ''' ByRef yet are only read, so the caller's variables are left unchanged.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtReferencia As Date) As DbDataReader Implements IObservacaoInventarioEstoqueDAL._obter
        Dim sSQL As String
        Dim dqAS As DbDataReader
        Dim dqCM As SqlCommand

        sSQL = ObservacaoInventarioEstoqueDALSQL._obterSQLSelect(CdPessoaUsuaria, CdProduto, DtReferencia)
        dqCM = New SqlCommand(sSQL, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With dqCM
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With dqCM
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If DtReferencia <> Nothing Then
            With dqCM
                .Parameters.Add("@DtReferencia", SqlDbType.Date)
                .Parameters("@DtReferencia").Value = DtReferencia
            End With
        End If

        Try
            dqAS = dqCM.ExecuteReader
            Return dqAS
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dqCM, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts one observation from the business object. The command comes pre-declared from
    ''' _consultarComandoIncluir, so only the values are set here, by the exact parameter names that
    ''' builder uses.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ObservacaoInventarioEstoqueBO As ObservacaoInventarioEstoqueBO) Implements IObservacaoInventarioEstoqueDAL._incluir
        Dim dqCM As DbCommand

        ' The parameter names used below must match those declared in _consultarComandoIncluir. A
        ' name that is missing there makes the lookup by name fail at run time.
        dqCM = Me._consultarComandoIncluir(BDados.Conexao)

        With ObservacaoInventarioEstoqueBO
            ' A property equal to Nothing, the default of its type, is stored as SQL NULL. For a
            ' numeric code, that means 0 becomes NULL.
            If .CdPessoaUsuaria <> Nothing Then
                dqCM.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                dqCM.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProduto <> Nothing Then
                dqCM.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                dqCM.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
            ' The description is tested with IsNot, so only a null reference becomes NULL. An
            ' empty string is sent as an empty string.
            If .DsObservacao IsNot Nothing Then
                dqCM.Parameters("@Ds_Observacao").Value = .DsObservacao
            Else
                dqCM.Parameters("@Ds_Observacao").Value = Convert.DBNull
            End If
            If .DtReferencia <> Nothing Then
                dqCM.Parameters("@Dt_Referencia").Value = .DtReferencia
            Else
                dqCM.Parameters("@Dt_Referencia").Value = Convert.DBNull
            End If
            ' These two properties become NULL only when they hold DBNull itself. Values such as
            ' False or 0 are sent as they are.
            If Not IsDBNull(.IcSincronizado) Then
                dqCM.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                dqCM.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlIcmsARecuperar) Then
                dqCM.Parameters("@Vl_IcmsARecuperar").Value = .VlIcmsARecuperar
            Else
                dqCM.Parameters("@Vl_IcmsARecuperar").Value = Convert.DBNull
            End If
        End With
        ' No transaction is started here, so the insert runs in whatever transaction state the
        ' BancoDeDados connection already has.
        Try
            dqCM.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dqCM, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Updates an observation, using the same value-to-NULL mapping as _incluir. The key columns
    ''' are sent as parameters alongside the data, so the update text is what decides which row they
    ''' select.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ObservacaoInventarioEstoqueBO As ObservacaoInventarioEstoqueBO) Implements IObservacaoInventarioEstoqueDAL._alterar
        Dim dqCM As DbCommand

        dqCM = Me._consultarComandoAtualizar(BDados.Conexao)

        With ObservacaoInventarioEstoqueBO
            If .CdPessoaUsuaria <> Nothing Then
                dqCM.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                dqCM.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProduto <> Nothing Then
                dqCM.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                dqCM.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If
            If .DsObservacao IsNot Nothing Then
                dqCM.Parameters("@Ds_Observacao").Value = .DsObservacao
            Else
                dqCM.Parameters("@Ds_Observacao").Value = Convert.DBNull
            End If
            If .DtReferencia <> Nothing Then
                dqCM.Parameters("@Dt_Referencia").Value = .DtReferencia
            Else
                dqCM.Parameters("@Dt_Referencia").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                dqCM.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                dqCM.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlIcmsARecuperar) Then
                dqCM.Parameters("@Vl_IcmsARecuperar").Value = .VlIcmsARecuperar
            Else
                dqCM.Parameters("@Vl_IcmsARecuperar").Value = Convert.DBNull
            End If
        End With
        Try
            dqCM.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dqCM, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the row that matches the three keys. Unlike insert and update, the values are bound
    ''' as given, so a 0 code or a minimum date is sent literally rather than as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtReferencia As Date) Implements IObservacaoInventarioEstoqueDAL._excluir
        Dim dqCM As DbCommand

        dqCM = Me._consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdProduto, DtReferencia)

        ' The parameters were declared by _consultarComandoExcluir, so only their values are set
        ' here.
        dqCM.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
        dqCM.Parameters("@Cd_Produto").Value = CdProduto
        dqCM.Parameters("@Dt_Referencia").Value = DtReferencia

        Try
            dqCM.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dqCM, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a matching row exists, using the same optional-filter parameter rules as
    ''' _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtReferencia As Date) As Boolean Implements IObservacaoInventarioEstoqueDAL._existe
        Dim oRetorno As String
        Dim sSQL As String
        Dim dqCM As SqlCommand

        sSQL = ObservacaoInventarioEstoqueDALSQL._existeSQLSelect(CdPessoaUsuaria, CdProduto, DtReferencia)
        dqCM = New SqlCommand(sSQL, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With dqCM
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With dqCM
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If DtReferencia <> Nothing Then
            With dqCM
                .Parameters.Add("@DtReferencia", SqlDbType.Date)
                .Parameters("@DtReferencia").Value = DtReferencia
            End With
        End If

        Try
            ' With no row, ExecuteScalar returns Nothing, which CType keeps as Nothing. In Visual
            ' Basic, Nothing = String.Empty is True, so the method returns False in both the "no
            ' row" and "empty text" cases.
            oRetorno = CType(dqCM.ExecuteScalar(), String)
            If oRetorno = String.Empty Then
                Return False
            Else
                Return True
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dqCM, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the identifier query with no parameters and returns its scalar converted to Integer.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IObservacaoInventarioEstoqueDAL._consultarIdentificador
        Dim sSQL As String
        Dim dqCM As SqlCommand


        sSQL = ObservacaoInventarioEstoqueDALSQL._consultarSQLSelectIdentificador()
        dqCM = New SqlCommand(sSQL, BDados.Conexao)

        Try
            ' The conversion to Integer happens on return, so a result that can't be converted
            ' raises an error here instead of inside the SqlException handler.
            Return dqCM.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dqCM, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Returns the stored checksum number for the matching row, applying the same optional filters
    ''' as _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtReferencia As Date) As Integer Implements IObservacaoInventarioEstoqueDAL._obterNoCheckSum
        Dim sSQL As String
        Dim dqCM As SqlCommand

        sSQL = ObservacaoInventarioEstoqueDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdProduto, DtReferencia)
        dqCM = New SqlCommand(sSQL, BDados.Conexao)
        If CdPessoaUsuaria <> 0 Then
            With dqCM
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If CdProduto <> 0 Then
            With dqCM
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If

        If DtReferencia <> Nothing Then
            With dqCM
                .Parameters.Add("@DtReferencia", SqlDbType.Date)
                .Parameters("@DtReferencia").Value = DtReferencia
            End With
        End If

        Try
            ' A DB null gives 0. When no row is found, ExecuteScalar returns Nothing, which is not
            ' DBNull, so the Else branch runs; CType(Nothing, Integer) also gives 0. The query is
            ' executed a second time to get the value that is converted.
            If IsDBNull(dqCM.ExecuteScalar()) Then
                Return 0
            Else
                Return CType(dqCM.ExecuteScalar(), Integer)
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dqCM, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Runs the per-record checksum update for the row that matches the business object's three
    ''' keys. Keys equal to Nothing are sent as NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ObservacaoInventarioEstoqueBO As ObservacaoInventarioEstoqueBO) Implements IObservacaoInventarioEstoqueDAL._atualizarCheckSumDeRegistroPAF

        Dim dqCM As DbCommand

        dqCM = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        ' Only the key properties are bound. The description and the other data columns play no
        ' part in this command.
        With ObservacaoInventarioEstoqueBO
            If .CdPessoaUsuaria <> Nothing Then
                dqCM.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                dqCM.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProduto <> Nothing Then
                dqCM.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                dqCM.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If

            If .DtReferencia <> Nothing Then
                dqCM.Parameters("@Dt_Referencia").Value = .DtReferencia
            Else
                dqCM.Parameters("@Dt_Referencia").Value = Convert.DBNull
            End If
        End With
        Try
            dqCM.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dqCM, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Runs the table-level checksum update, which takes no parameters, on the given connection.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IObservacaoInventarioEstoqueDAL._atualizarCheckSumDeTabelaPAF

        Dim dqCM As DbCommand

        dqCM = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            dqCM.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dqCM, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0. Any other value leaves
    ''' bRetorno at False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IObservacaoInventarioEstoqueDAL._validarCheckSumDeTabelaPAF
        Dim sSQL As String
        Dim dqCM As SqlCommand
        Dim bRetorno As Boolean = False

        sSQL = ObservacaoInventarioEstoqueDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        dqCM = New SqlCommand(sSQL, BDados.Conexao)

        Try
            ' The scalar is an Object, and it is compared with 0 through late binding, so a
            ' numeric result of any type compares by value.
            If dqCM.ExecuteScalar() = 0 Then
                bRetorno = True
            End If
            Return bRetorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dqCM, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Per-record version of the table check. It returns True when the scalar for the business
    ''' object's keys equals 0, and otherwise leaves the Boolean at its default, False.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ObservacaoInventarioEstoqueBO As ObservacaoInventarioEstoqueBO) As Boolean Implements IObservacaoInventarioEstoqueDAL._validarCheckSumDeRegistroPAF
        Dim bRetorno As Boolean
        Dim sSql As String
        Dim dqCM As SqlCommand

        sSql = ObservacaoInventarioEstoqueDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        dqCM = New SqlCommand(sSql, BDados.Conexao)
        ' The parameters are declared here, not in a builder function, with the same names, types
        ' and source columns the other key-only commands use.
        dqCM.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        dqCM.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        dqCM.Parameters.Add("@Dt_Referencia", SqlDbType.Date, 10, "Dt_Referencia")
        With ObservacaoInventarioEstoqueBO
            If .CdPessoaUsuaria <> Nothing Then
                dqCM.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                dqCM.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If .CdProduto <> Nothing Then
                dqCM.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                dqCM.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If

            If .DtReferencia <> Nothing Then
                dqCM.Parameters("@Dt_Referencia").Value = .DtReferencia
            Else
                dqCM.Parameters("@Dt_Referencia").Value = Convert.DBNull
            End If
        End With
        Try
            ' When the scalar is not 0, bRetorno is never assigned, and it returns as False, the
            ' default for Boolean.
            If dqCM.ExecuteScalar() = 0 Then
                bRetorno = True
            End If
            Return bRetorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dqCM, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Builds the insert command with all six typed parameters but no values, which _incluir fills
    ''' in. The connection is passed to SqlCommand's constructor, so at run time it has to be a
    ''' SqlConnection.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sSQL As String
        Dim dqCM As SqlCommand

        sSQL = ObservacaoInventarioEstoqueDALSQL._consultarSQLInsert()
        dqCM = New SqlCommand(sSQL, conexao)
        ' The fourth argument is the source column name. It matters only when the command is used
        ' with a data adapter; here the values are always set directly.
        dqCM.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        dqCM.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        dqCM.Parameters.Add("@Ds_Observacao", SqlDbType.VarChar, 100, "Ds_Observacao")
        dqCM.Parameters.Add("@Dt_Referencia", SqlDbType.Date, 10, "Dt_Referencia")
        ' The declared sizes and types limit what is sent. For example, a VarChar of 100 truncates
        ' a longer description.
        dqCM.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        dqCM.Parameters.Add("@Vl_IcmsARecuperar", SqlDbType.Decimal, 15, "Vl_IcmsARecuperar")
        Return dqCM
    End Function

    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sSQL As String
        Dim dqCM As SqlCommand

        sSQL = ObservacaoInventarioEstoqueDALSQL._consultarSQLUpdate()
        dqCM = New SqlCommand(sSQL, conexao)
        dqCM.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        dqCM.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        dqCM.Parameters.Add("@Ds_Observacao", SqlDbType.VarChar, 100, "Ds_Observacao")
        dqCM.Parameters.Add("@Dt_Referencia", SqlDbType.Date, 10, "Dt_Referencia")
        dqCM.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        dqCM.Parameters.Add("@Vl_IcmsARecuperar", SqlDbType.Decimal, 15, "Vl_IcmsARecuperar")
        Return dqCM
    End Function


    ''' <summary>
    ''' Builds the delete command with the three key parameters. The key arguments are not read
    ''' here; _excluir sets the values after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer, ByRef DtReferencia As Date) As DbCommand
        Dim sSQL As String
        Dim dqCM As SqlCommand

        sSQL = ObservacaoInventarioEstoqueDALSQL._consultarSQLDelete()
        dqCM = New SqlCommand(sSQL, conexao)
        dqCM.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        dqCM.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        dqCM.Parameters.Add("@Dt_Referencia", SqlDbType.Date, 10, "Dt_Referencia")
        Return dqCM
    End Function


    ''' <summary>
    ''' Builds the per-record checksum update command with the three key parameters, whose values
    ''' _atualizarCheckSumDeRegistroPAF sets.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sSQL As String
        Dim dqCM As SqlCommand

        sSQL = ObservacaoInventarioEstoqueDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        dqCM = New SqlCommand(sSQL, conexao)
        dqCM.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        dqCM.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        dqCM.Parameters.Add("@Dt_Referencia", SqlDbType.Date, 10, "Dt_Referencia")
        Return dqCM
    End Function


    ''' <summary>
    ''' Returns the table-level checksum update command with no parameters, ready to execute.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sSQL As String
        Dim dqCM As SqlCommand

        sSQL = ObservacaoInventarioEstoqueDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        dqCM = New SqlCommand(sSQL, conexao)
        Return dqCM
    End Function

End Class
