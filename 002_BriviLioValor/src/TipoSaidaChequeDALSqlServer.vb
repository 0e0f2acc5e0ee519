' Gives SQL Server data access for cheque-exit type records: reading, inserting, updating,
' deleting, existence checks, and the upkeep and validation of PAF checksums. Each operation takes
' a BancoDeDados, builds an SqlCommand on its Conexao from SQL text supplied by
' TipoSaidaChequeDALSQL, binds parameters and runs it. Insert, update, delete and the checksum
' updates get their commands from private builders at the end of the class. The row-level builders
' declare typed parameters that the callers then fill by name, so the names in both places must
' match. Every SqlException is rewrapped as an ExecuteSqlException carrying text merged from the
' command and the error.
Imports System.Data.SqlClient
Imports System.Data.Common

Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Every member implementing ITipoSaidaChequeDAL is Private, so these operations can be reached
''' only through that interface.
''' </summary>
Public Class TipoSaidaChequeDALSqlServer
    Implements ITipoSaidaChequeDAL

    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdSaidaCheque As Int32 = 0) As DbDataReader Implements ITipoSaidaChequeDAL._consultar
        Dim Sql As String
        Dim cmm As SqlCommand
        Dim RSet As SqlDataReader
        '
        'Instrução SQL
        Sql = TipoSaidaChequeDALSQL._consultarSQLSelect(CdSaidaCheque)
        cmm = New SqlCommand(sql, BDados.Conexao)
        '
        'Parâmetros do Comando
        If CdSaidaCheque <> 0 Then
            With cmm
                .Parameters.Add("@CdSaidaCheque", SqlDbType.Int)
                .Parameters("@CdSaidaCheque").Value = CdSaidaCheque
            End With
        End If

        'Iniciar as operações de banco
        Try
            RSet = cmm.ExecuteReader
            Return RSet
        Catch Excpt As SqlException
            ' The original SqlException is kept as the inner exception, while the message also
            ' carries the command text and parameters merged by MergeSqlEParametro.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try
    End Function
    ''' <summary>
    ''' Follows the same flow as _consultar, with SQL from _obterSQLSelect and the same rule of
    ''' binding the parameter only for a nonzero code. CdSaidaCheque is passed ByRef but is only
    ''' read.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdSaidaCheque As Int32) As DbDataReader Implements ITipoSaidaChequeDAL._obter
        Dim Sql As String
        Dim cmm As SqlCommand
        Dim RSet As SqlDataReader
        '
        'Instrução SQL
        Sql = TipoSaidaChequeDALSQL._obterSQLSelect(CdSaidaCheque)
        cmm = New SqlCommand(sql, BDados.Conexao)
        '
        'Parâmetros do Comando
        If CdSaidaCheque <> 0 Then
            With cmm
                .Parameters.Add("@CdSaidaCheque", SqlDbType.Int)
                .Parameters("@CdSaidaCheque").Value = CdSaidaCheque
            End With
        End If

        'Iniciar as operações de banco
        Try
            RSet = cmm.ExecuteReader
            Return RSet
        Catch Excpt As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try
    End Function
    ''' <summary>
    ''' Inserts one record: it takes the prepared insert command, copies each BO property into its
    ''' parameter, then runs it. A property that is DBNull is sent as DBNull. A CdSaidaCheque of 0
    ''' and an NmSaidaCheque of Nothing are also sent as NULL.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoSaidaChequeBO As TipoSaidaChequeBO) Implements ITipoSaidaChequeDAL._incluir
        Dim cmm As DbCommand

        cmm = Me._consultarComandoIncluir(BDados.Conexao)

        With TipoSaidaChequeBO
            '
            'Parâmetros do Comando
            If Not IsDBNull(.CdBanco) Then
                cmm.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                cmm.Parameters("@Cd_Banco").Value = Convert.DBNull
            End If
            ' A code of 0 is treated as absent, so with CdSaidaCheque = 0 the @Cd_SaidaCheque
            ' parameter gets DBNull instead of 0.
            If .CdSaidaCheque <> 0 Then
                cmm.Parameters("@Cd_SaidaCheque").Value = .CdSaidaCheque
            Else
                cmm.Parameters("@Cd_SaidaCheque").Value = Convert.DBNull
            End If
            ' IsDBNull is true only for an actual DBNull value; a Nothing property does not take
            ' the NULL branch and is assigned as it stands.
            If Not IsDBNull(.FlAceitarChDataFutura) Then
                cmm.Parameters("@Fl_AceitarChDataFutura").Value = .FlAceitarChDataFutura
            Else
                cmm.Parameters("@Fl_AceitarChDataFutura").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigAgencia) Then
                cmm.Parameters("@Fl_DigAgencia").Value = .FlDigAgencia
            Else
                cmm.Parameters("@Fl_DigAgencia").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigConta) Then
                cmm.Parameters("@Fl_DigConta").Value = .FlDigConta
            Else
                cmm.Parameters("@Fl_DigConta").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigFornecedor) Then
                cmm.Parameters("@Fl_DigFornecedor").Value = .FlDigFornecedor
            Else
                cmm.Parameters("@Fl_DigFornecedor").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlPedirConfirmacaoChDataFutura) Then
                cmm.Parameters("@Fl_PedirConfirmacaoChDataFutura").Value = .FlPedirConfirmacaoChDataFutura
            Else
                cmm.Parameters("@Fl_PedirConfirmacaoChDataFutura").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlSaidaParaBanco) Then
                cmm.Parameters("@Fl_SaidaParaBanco").Value = .FlSaidaParaBanco
            Else
                cmm.Parameters("@Fl_SaidaParaBanco").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' The name is tested for Nothing rather than DBNull, so an empty string is sent as an
            ' empty value, not as NULL.
            If Not .NmSaidaCheque Is Nothing Then
                cmm.Parameters("@Nm_SaidaCheque").Value = .NmSaidaCheque
            Else
                cmm.Parameters("@Nm_SaidaCheque").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoLayOutExportacao) Then
                cmm.Parameters("@No_LayOutExportacao").Value = .NoLayOutExportacao
            Else
                cmm.Parameters("@No_LayOutExportacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoRelatorio) Then
                cmm.Parameters("@No_Relatorio").Value = .NoRelatorio
            Else
                cmm.Parameters("@No_Relatorio").Value = Convert.DBNull
            End If
        End With

        'Iniciar as operações de banco
        Try
            ' The affected-row count is discarded, so a statement that touches no row does not
            ' raise here.
            cmm.ExecuteNonQuery()
        Catch Excpt As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors _incluir using the update command. The same twelve parameters are filled under the
    ''' same null rules, so a code of 0 reaches the update SQL as NULL.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoSaidaChequeBO As TipoSaidaChequeBO) Implements ITipoSaidaChequeDAL._alterar
        Dim cmm As DbCommand

        cmm = Me._consultarComandoAtualizar(BDados.Conexao)

        With TipoSaidaChequeBO
            '
            'Parâmetros do Comando
            If Not IsDBNull(.CdBanco) Then
                cmm.Parameters("@Cd_Banco").Value = .CdBanco
            Else
                cmm.Parameters("@Cd_Banco").Value = Convert.DBNull
            End If
            If .CdSaidaCheque <> 0 Then
                cmm.Parameters("@Cd_SaidaCheque").Value = .CdSaidaCheque
            Else
                cmm.Parameters("@Cd_SaidaCheque").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlAceitarChDataFutura) Then
                cmm.Parameters("@Fl_AceitarChDataFutura").Value = .FlAceitarChDataFutura
            Else
                cmm.Parameters("@Fl_AceitarChDataFutura").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigAgencia) Then
                cmm.Parameters("@Fl_DigAgencia").Value = .FlDigAgencia
            Else
                cmm.Parameters("@Fl_DigAgencia").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigConta) Then
                cmm.Parameters("@Fl_DigConta").Value = .FlDigConta
            Else
                cmm.Parameters("@Fl_DigConta").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlDigFornecedor) Then
                cmm.Parameters("@Fl_DigFornecedor").Value = .FlDigFornecedor
            Else
                cmm.Parameters("@Fl_DigFornecedor").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlPedirConfirmacaoChDataFutura) Then
                cmm.Parameters("@Fl_PedirConfirmacaoChDataFutura").Value = .FlPedirConfirmacaoChDataFutura
            Else
                cmm.Parameters("@Fl_PedirConfirmacaoChDataFutura").Value = Convert.DBNull
            End If
            If Not IsDBNull(.FlSaidaParaBanco) Then
                cmm.Parameters("@Fl_SaidaParaBanco").Value = .FlSaidaParaBanco
            Else
                cmm.Parameters("@Fl_SaidaParaBanco").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not .NmSaidaCheque Is Nothing Then
                cmm.Parameters("@Nm_SaidaCheque").Value = .NmSaidaCheque
            Else
                cmm.Parameters("@Nm_SaidaCheque").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoLayOutExportacao) Then
                cmm.Parameters("@No_LayOutExportacao").Value = .NoLayOutExportacao
            Else
                cmm.Parameters("@No_LayOutExportacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoRelatorio) Then
                cmm.Parameters("@No_Relatorio").Value = .NoRelatorio
            Else
                cmm.Parameters("@No_Relatorio").Value = Convert.DBNull
            End If
        End With

        'Iniciar as operações de banco
        Try
            ' The affected-row count is ignored, so an update that matches no row completes
            ' without error.
            cmm.ExecuteNonQuery()
        Catch Excpt As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try
    End Sub
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdSaidaCheque As Int32) Implements ITipoSaidaChequeDAL._excluir
        Dim cmm As DbCommand

        cmm = Me._consultarComandoExcluir(BDados.Conexao, CdSaidaCheque)

        'Parâmetros do Comando
        cmm.Parameters("@Cd_SaidaCheque").Value = CdSaidaCheque

        'Iniciar as operações de banco
        Try
            '
            cmm.ExecuteNonQuery()
        Catch Excpt As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try
    End Sub
    ''' <summary>
    ''' Reports whether the existence query returns a non-empty value for the code. The scalar is
    ''' converted to String. When no row comes back, ExecuteScalar returns Nothing, and VB compares
    ''' Nothing as equal to String.Empty, so the result is False. A value such as "1" gives True.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdSaidaCheque As Int32) As Boolean Implements ITipoSaidaChequeDAL._existe
        Dim Sql As String
        Dim Cmm As SqlCommand
        Dim Retorno As String
        '
        'Instrução SQL
        Sql = TipoSaidaChequeDALSQL._existeSQLSelect(CdSaidaCheque)
        cmm = New SqlCommand(sql, BDados.Conexao)

        '
        'Parâmetros do Comando
        If CdSaidaCheque <> 0 Then
            ' As in _consultar, the parameter exists only for a nonzero code, so the SQL from
            ' _existeSQLSelect must make the same choice.
            With cmm
                .Parameters.Add("@CdSaidaCheque", SqlDbType.Int)
                .Parameters("@CdSaidaCheque").Value = CdSaidaCheque
            End With
        End If

        'Iniciar as operações de banco
        Try
            '
            Retorno = cmm.ExecuteScalar()
            If Retorno <> String.Empty Then
                Return True
            Else
                Return False
            End If
            '
        Catch Excpt As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try

    End Function
    ''' <summary>
    ''' Runs the parameterless identifier query and converts its single scalar to Int32 by implicit
    ''' conversion; a query yielding no row gives Nothing, which converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements ITipoSaidaChequeDAL._consultarIdentificador
        Dim Sql As String
        Dim cmm As SqlCommand
        Dim SqlScalar As Int32
        '
        'Instrução SQL
        Sql = TipoSaidaChequeDALSQL._consultarSQLSelectIdentificador()
        cmm = New SqlCommand(Sql, BDados.Conexao)
        'Iniciar as operações de banco
        Try
            SqlScalar = cmm.ExecuteScalar()
            '
            Return SqlScalar
        Catch Excpt As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try
    End Function
    ''' <summary>
    ''' Returns the stored checksum number for a code, or 0 when the query yields DBNull. The
    ''' parameter is bound only for a nonzero code, as in the other selects.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdSaidaCheque As Int32) As Int32 Implements ITipoSaidaChequeDAL._obterNoCheckSum
        Dim Sql As String
        Dim cmm As SqlCommand
        Dim SqlScalar As Int32
        '
        'Instrução SQL
        Sql = TipoSaidaChequeDALSQL._obterNoCheckSumSQLSelect(CdSaidaCheque)
        cmm = New SqlCommand(sql, BDados.Conexao)

        '
        'Parâmetros do Comando
        If CdSaidaCheque <> 0 Then
            With cmm
                .Parameters.Add("@CdSaidaCheque", SqlDbType.Int)
                .Parameters("@CdSaidaCheque").Value = CdSaidaCheque
            End With
        End If
        'Iniciar as operações de banco
        Try
            'Verifica se o retorno é nulo
            If IsDBNull(cmm.ExecuteScalar) Then
                Return 0
            Else
                ' The query runs a second time to read the value, so two round trips are made and
                ' both must see the same row. When no row exists, the first call returns Nothing
                ' rather than DBNull, and the Nothing from this second call converts to 0, so both
                ' empty cases end as 0.
                SqlScalar = cmm.ExecuteScalar()
                '
                Return SqlScalar
            End If
        Catch Excpt As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try
    End Function
    ''' <summary>
    ''' Recomputes the checksum of one record through the command from
    ''' _obterComandoCheckSumDeRegistroPAF. Only CdSaidaCheque is read from the BO, and 0 is sent as
    ''' NULL.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoSaidaChequeBO As TipoSaidaChequeBO) Implements ITipoSaidaChequeDAL._atualizarCheckSumDeRegistroPAF
        Dim cmm As DbCommand

        cmm = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With TipoSaidaChequeBO
            'Parâmetros do Comando
            If .CdSaidaCheque <> 0 Then
                cmm.Parameters("@Cd_SaidaCheque").Value = .CdSaidaCheque
            Else
                cmm.Parameters("@Cd_SaidaCheque").Value = Convert.DBNull
            End If
        End With
        'Iniciar as operações de banco
        Try
            cmm.ExecuteNonQuery()
        Catch Excpt As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try
    End Sub
    ''' <summary>
    ''' Runs the table-level checksum update, whose command has no parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ITipoSaidaChequeDAL._atualizarCheckSumDeTabelaPAF
        Dim cmm As DbCommand

        cmm = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        'Iniciar as operações de banco
        Try
            cmm.ExecuteNonQuery()
        Catch Excpt As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try
    End Sub
    ''' <summary>
    ''' Checks the table checksum. The scalar from _selectValidarCheckSumDeTabelaPAFSQL is compared
    ''' with 0, and any other count, such as 3, leaves the result False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ITipoSaidaChequeDAL._validarCheckSumDeTabelaPAF
        Dim Sql As String
        Dim Cmm As SqlCommand
        Dim ValorRetorno As Boolean = False
        '
        'Instrução SQL
        Sql = TipoSaidaChequeDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Cmm = New SqlCommand(sql, BDados.Conexao)

        'Iniciar as operações de banco
        Try
            'Quando retorna 0 os valores estão corretos
            If Cmm.ExecuteScalar() = 0 Then
                ValorRetorno = True
            End If
            Return ValorRetorno
        Catch Excpt As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmm, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try
    End Function
    ''' <summary>
    ''' Performs the same check for one record, keyed by the BO's CdSaidaCheque, with 0 sent as
    ''' NULL. ValorRetorno starts at the Boolean default False, so any nonzero scalar returns False.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoSaidaChequeBO As TipoSaidaChequeBO) As Boolean Implements ITipoSaidaChequeDAL._validarCheckSumDeRegistroPAF
        Dim Sql As String
        Dim Cmm As SqlCommand
        Dim ValorRetorno As Boolean
        '
        'Instrução SQL
        Sql = TipoSaidaChequeDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Cmm = New SqlCommand(sql, BDados.Conexao)
        ' The parameter is declared here instead of in a builder, with the same type, size and
        ' source column the builders use.
        Cmm.Parameters.Add("@Cd_SaidaCheque", SqlDbType.Int, 10, "Cd_SaidaCheque")
        '
        'Parâmetros do Comando
        With TipoSaidaChequeBO
            If .CdSaidaCheque <> 0 Then
                Cmm.Parameters("@Cd_SaidaCheque").Value = .CdSaidaCheque
            Else
                Cmm.Parameters("@Cd_SaidaCheque").Value = Convert.DBNull
            End If
        End With

        'Iniciar as operações de banco
        Try
            'Quando retorna 0 os valores estão corretos
            If Cmm.ExecuteScalar() = 0 Then
                ValorRetorno = True
            End If
            Return ValorRetorno
            '
        Catch Excpt As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmm, Excpt), Excpt)
        Catch Excpt As Exception
            Throw Excpt
        End Try
    End Function

    ''' <summary>
    ''' Builds the insert command with every parameter declared but no values set, for _incluir to
    ''' fill. Each entry gives the name, SQL type, size and source column. The names must match both
    ''' the SQL from _consultarSQLInsert and the lookups in _incluir, because looking up a name
    ''' missing from the collection throws.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sqlInsert As String
        Dim cmm As SqlCommand

        sqlInsert = TipoSaidaChequeDALSQL._consultarSQLInsert
        cmm = New SqlCommand(sqlInsert, conexao)

        'Parâmetros do Comando
        cmm.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        cmm.Parameters.Add("@Cd_SaidaCheque", SqlDbType.Int, 10, "Cd_SaidaCheque")
        cmm.Parameters.Add("@Fl_AceitarChDataFutura", SqlDbType.Bit, 6, "Fl_AceitarChDataFutura")
        cmm.Parameters.Add("@Fl_DigAgencia", SqlDbType.Bit, 6, "Fl_DigAgencia")
        cmm.Parameters.Add("@Fl_DigConta", SqlDbType.Bit, 6, "Fl_DigConta")
        cmm.Parameters.Add("@Fl_DigFornecedor", SqlDbType.Bit, 6, "Fl_DigFornecedor")
        cmm.Parameters.Add("@Fl_PedirConfirmacaoChDataFutura", SqlDbType.Bit, 6, "Fl_PedirConfirmacaoChDataFutura")
        cmm.Parameters.Add("@Fl_SaidaParaBanco", SqlDbType.Bit, 6, "Fl_SaidaParaBanco")
        cmm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        ' Size 35 bounds the name parameter; SqlClient truncates a longer string to this size when
        ' sending it.
        cmm.Parameters.Add("@Nm_SaidaCheque", SqlDbType.VarChar, 35, "Nm_SaidaCheque")
        cmm.Parameters.Add("@No_LayOutExportacao", SqlDbType.Int, 10, "No_LayOutExportacao")
        cmm.Parameters.Add("@No_Relatorio", SqlDbType.Int, 10, "No_Relatorio")

        Return cmm
    End Function
    ''' <summary>
    ''' Declares the same parameter set as the insert builder, bound to the update SQL. A new column
    ''' has to be added here as well as in _alterar, or the lookup there fails.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sqlUpdate As String
        Dim cmm As SqlCommand

        sqlUpdate = TipoSaidaChequeDALSQL._consultarSQLUpdate
        cmm = New SqlCommand(sqlUpdate, conexao)

        'Parâmetros do Comando
        cmm.Parameters.Add("@Cd_Banco", SqlDbType.Int, 10, "Cd_Banco")
        cmm.Parameters.Add("@Cd_SaidaCheque", SqlDbType.Int, 10, "Cd_SaidaCheque")
        cmm.Parameters.Add("@Fl_AceitarChDataFutura", SqlDbType.Bit, 6, "Fl_AceitarChDataFutura")
        cmm.Parameters.Add("@Fl_DigAgencia", SqlDbType.Bit, 6, "Fl_DigAgencia")
        cmm.Parameters.Add("@Fl_DigConta", SqlDbType.Bit, 6, "Fl_DigConta")
        cmm.Parameters.Add("@Fl_DigFornecedor", SqlDbType.Bit, 6, "Fl_DigFornecedor")
        cmm.Parameters.Add("@Fl_PedirConfirmacaoChDataFutura", SqlDbType.Bit, 6, "Fl_PedirConfirmacaoChDataFutura")
        cmm.Parameters.Add("@Fl_SaidaParaBanco", SqlDbType.Bit, 6, "Fl_SaidaParaBanco")
        cmm.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        cmm.Parameters.Add("@Nm_SaidaCheque", SqlDbType.VarChar, 35, "Nm_SaidaCheque")
        cmm.Parameters.Add("@No_LayOutExportacao", SqlDbType.Int, 10, "No_LayOutExportacao")
        cmm.Parameters.Add("@No_Relatorio", SqlDbType.Int, 10, "No_Relatorio")

        Return cmm
    End Function
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdSaidaCheque As Int32) As DbCommand
        Dim sqlDelete As String
        Dim cmm As SqlCommand

        sqlDelete = TipoSaidaChequeDALSQL._consultarSQLDelete
        cmm = New SqlCommand(sqlDelete, conexao)

        'Parâmetros do Comando
        cmm.Parameters.Add("@Cd_SaidaCheque", SqlDbType.Int, 10, "Cd_SaidaCheque")

        Return cmm
    End Function
    ''' <summary>
    ''' Builds the single-record checksum update with only the key parameter, which
    ''' _atualizarCheckSumDeRegistroPAF fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sqlUpDate As String
        Dim cmm As SqlCommand

        sqlUpDate = TipoSaidaChequeDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        cmm = New SqlCommand(sqlUpDate, conexao)

        'Parâmetros do Comando
        cmm.Parameters.Add("@Cd_SaidaCheque", SqlDbType.Int, 10, "Cd_SaidaCheque")

        Return cmm
    End Function
    ''' <summary>
    ''' The table-level checksum update takes no parameters, so the command is returned as created.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sqlUpDate As String
        Dim cmm As SqlCommand

        sqlUpDate = TipoSaidaChequeDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        cmm = New SqlCommand(sqlUpDate, conexao)

        Return cmm
    End Function
End Class
