' Reads and writes per-tank LMC stock records in SQL Server, keyed by CdPessoaUsuaria, CdProduto,
' DtLmc and NoTanque. Each public method gets its SQL text from EstoqueLMCDALSQL, builds a
' SqlCommand on BDados.Conexao, binds parameters and runs it once. Zero numbers and a Nothing date
' act as "no value": query filters then skip the parameter, and writes send DBNull. Read methods
' return an open reader or a scalar, while the checksum methods refresh or check a per-record or
' whole-table value. Every SqlException is rethrown wrapped in ExecuteSqlException, with the
' original kept as the inner exception.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.OleDb

''' <summary>
''' Holds no fields, so each call depends only on its arguments and on the state of the connection
''' it is given.
''' </summary>
Public Class EstoqueLMCDALSqlServer
    Implements IEstoqueLMCDAL

    'Métodos auxiliares.
    ' *****************************************************************************************************
#Region "_consultar"

    ''' <summary>
    ''' Optional filters default to 0 or Nothing and are then left out. For Int32 and Byte, Nothing
    ''' equals 0, and for Date it equals DateTime.MinValue. So CdProduto = 0 or NoTanque = 0 can
    ''' never be used as a real filter value.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdProduto As Int32 = 0, Optional ByVal DtLmc As Date = Nothing, Optional ByVal NoTanque As Byte = 0) As System.Data.Common.DbDataReader Implements IEstoqueLMCDAL._consultar
        'Declaração de Variáveis.
        Dim SQLSelect As String

        'Atribuições

        'Instruções

        SQLSelect = EstoqueLMCDALSQL._consultarSQLSelect(CdPessoaUsuaria, CdProduto, DtLmc, NoTanque)

        ' The same four values that shaped SQLSelect decide below which parameters get added, so
        ' the SQL text and the parameter list come from one set of inputs.
        Dim Adapter As New SqlCommand(SQLSelect, BDados.Conexao)

        ' An Int32 compared with Nothing is compared with 0. For example, CdPessoaUsuaria = 5 adds
        ' @CdPessoaUsuaria = 5, while 0 adds no parameter at all.
        If CdPessoaUsuaria <> Nothing Then
            With Adapter
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProduto <> Nothing Then
            With Adapter
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If
        ' A date equal to DateTime.MinValue, the default when the argument is omitted, adds no
        ' @DtLmc parameter.
        If DtLmc <> Nothing Then
            With Adapter
                .Parameters.Add("@DtLmc", SqlDbType.DateTime)
                .Parameters("@DtLmc").Value = DtLmc
            End With
        End If
        ' NoTanque is a Byte (0 to 255) but is sent as a SQL int. Tank 0 is treated as absent.
        If NoTanque <> Nothing Then
            With Adapter
                .Parameters.Add("@NoTanque", SqlDbType.Int)
                .Parameters("@NoTanque").Value = NoTanque
            End With
        End If
        ' The reader is handed to the caller, who must close it. While it is open, SqlClient does
        ' not allow another command on the same connection unless multiple active result sets are
        ' enabled.
        Try
            Dim rdr As SqlDataReader
            rdr = Adapter.ExecuteReader()
            Return rdr
        Catch ex As SqlException
            ' The message is built by MergeSqlEParametro from the command and the exception, and
            ' the SqlException stays available as InnerException. Any other exception is rethrown
            ' unchanged.
            Throw New ExecuteSqlException(MergeSqlEParametro(Adapter, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Follows the same path as _consultar but takes all four keys as required ByRef arguments and
    ''' uses the _obterSQLSelect text. A key passed as 0 or DateTime.MinValue still gets no
    ''' parameter.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32, ByRef DtLmc As Date, ByRef NoTanque As Byte) As System.Data.Common.DbDataReader Implements IEstoqueLMCDAL._obter
        'Declaração de Variáveis.
        Dim SQLSelect As String

        'Atribuições

        'Instruções

        SQLSelect = EstoqueLMCDALSQL._obterSQLSelect(CdPessoaUsuaria, CdProduto, DtLmc, NoTanque)

        Dim Adapter As New SqlCommand(SQLSelect, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Adapter
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProduto <> Nothing Then
            With Adapter
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If
        If DtLmc <> Nothing Then
            With Adapter
                .Parameters.Add("@DtLmc", SqlDbType.DateTime)
                .Parameters("@DtLmc").Value = DtLmc
            End With
        End If
        If NoTanque <> Nothing Then
            With Adapter
                .Parameters.Add("@NoTanque", SqlDbType.Int)
                .Parameters("@NoTanque").Value = NoTanque
            End With
        End If
        Try
            Dim rdr As SqlDataReader
            rdr = Adapter.ExecuteReader()
            Return rdr
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Adapter, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds, but does not run, the insert command, with one parameter per column of the record.
    ''' The caller must fill every value before executing it.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As System.Data.Common.DbCommand
        'Declaração de Variáveis.
        Dim SQLInsert As String

        'Atribuições

        'Instruções
        SQLInsert = EstoqueLMCDALSQL._consultarSQLInsert()

        Dim sqlComand As New SqlCommand(SQLInsert, conexao)


        ' Each parameter is also mapped to a source column name. Values here are always set
        ' directly, so that mapping only matters if the command is reused with a data adapter. The
        ' size argument has no effect on fixed-size types such as int.
        sqlComand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        sqlComand.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")

        sqlComand.Parameters.Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")

        ' For VarChar the size of 10 limits what is sent, so a longer DsTanque is cut to its first
        ' 10 characters.
        sqlComand.Parameters.Add("@Ds_Tanque", SqlDbType.VarChar, 10, "Ds_Tanque")

        sqlComand.Parameters.Add("@Dt_Lmc", SqlDbType.DateTime, 10, "Dt_Lmc")

        ' Ic_Sincronizado is sent as a SQL bit and Qt_Estoque as a SQL float (double precision).
        sqlComand.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        sqlComand.Parameters.Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")

        sqlComand.Parameters.Add("@Qt_Estoque", SqlDbType.Float, 15, "Qt_Estoque")


        Return sqlComand
    End Function

    ''' <summary>
    ''' Carries the same eight parameters as the insert command, so _alterar binds values exactly as
    ''' _incluir does; only the SQL text from _consultarSQLUpdate differs.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As System.Data.Common.DbCommand
        'Declaração de Variáveis.
        Dim SQLUpdate As String

        'Atribuições

        'Instruções
        SQLUpdate = EstoqueLMCDALSQL._consultarSQLUpdate()

        Dim sqlComand As New SqlCommand(SQLUpdate, conexao)


        sqlComand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        sqlComand.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")

        sqlComand.Parameters.Add("@Cd_SisTubulacao", SqlDbType.Int, 10, "Cd_SisTubulacao")

        sqlComand.Parameters.Add("@Ds_Tanque", SqlDbType.VarChar, 10, "Ds_Tanque")

        sqlComand.Parameters.Add("@Dt_Lmc", SqlDbType.DateTime, 10, "Dt_Lmc")

        sqlComand.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        sqlComand.Parameters.Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")

        sqlComand.Parameters.Add("@Qt_Estoque", SqlDbType.Float, 15, "Qt_Estoque")


        Return sqlComand
    End Function

    ''' <summary>
    ''' The key arguments are received, but values are bound later by _excluir; this method only
    ''' declares the four key parameters.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, _
            ByRef CdPessoaUsuaria As Int32, _
            ByRef CdProduto As Int32, _
            ByRef DtLmc As Date, _
            ByRef NoTanque As Byte) As System.Data.Common.DbCommand

        'Declaração de Variáveis.
        Dim SQLDelete As String
        Dim sqlCommand As SqlCommand

        'Atribuições
        'Instruções
        SQLDelete = EstoqueLMCDALSQL._consultarSQLDelete()


        sqlCommand = New SqlCommand(SQLDelete, conexao)


        ' The delete uses only the four key columns, which identify one stock row per user,
        ' product, date and tank.
        sqlCommand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        sqlCommand.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")

        sqlCommand.Parameters.Add("@Dt_Lmc", SqlDbType.DateTime, 10, "Dt_Lmc")

        sqlCommand.Parameters.Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")


        Return sqlCommand

    End Function

    'Métodos Publicos.
    ' *****************************************************************************************************

#Region "_incluir"
    ''' <summary>
    ''' Fills the insert command from the business object, then runs it once with ExecuteNonQuery.
    ''' No row count is checked, so a command that affects nothing does not raise an error.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef EstoqueLMCBO As EstoqueLMCBO) Implements IEstoqueLMCDAL._incluir
        'Declaração de Variáveis.
        Dim objComando As DbCommand

        'Atribuições
        With EstoqueLMCBO
            objComando = Me._consultarComandoIncluir(BDados.Conexao)
            ' An Int32 used as a condition is True when it is non-zero. A code of 0 is therefore
            ' stored as NULL, not as 0, and the same applies to CdProduto, CdSisTubulacao and
            ' NoTanque.
            If .CdPessoaUsuaria Then
                objComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                objComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdProduto Then
                objComando.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                objComando.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If

            If .CdSisTubulacao Then
                objComando.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
            Else
                objComando.Parameters("@Cd_SisTubulacao").Value = Convert.DBNull
            End If

            ' Only Nothing becomes NULL. An empty DsTanque string is sent as an empty string.
            If Not .DsTanque Is Nothing Then
                objComando.Parameters("@Ds_Tanque").Value = .DsTanque
            Else
                objComando.Parameters("@Ds_Tanque").Value = Convert.DBNull
            End If

            ' A DtLmc left at DateTime.MinValue becomes NULL. This avoids sending a date earlier
            ' than SQL datetime's lower limit of 1753.
            If .DtLmc <> Nothing Then
                objComando.Parameters("@Dt_Lmc").Value = .DtLmc
            Else
                objComando.Parameters("@Dt_Lmc").Value = Convert.DBNull
            End If

            ' These two values are bound as they are unless they hold DBNull itself. A False flag
            ' or a quantity of 0 is still sent as a value, not as NULL.
            If Not IsDBNull(.IcSincronizado) Then
                objComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                objComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If .NoTanque Then
                objComando.Parameters("@No_Tanque").Value = .NoTanque
            Else
                objComando.Parameters("@No_Tanque").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtEstoque) Then
                objComando.Parameters("@Qt_Estoque").Value = .QtEstoque
            Else
                objComando.Parameters("@Qt_Estoque").Value = Convert.DBNull
            End If

            ' The command runs on whatever transaction state the connection already has. No
            ' transaction is assigned to it here.
            Try

                objComando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(MergeSqlEParametro(objComando, ex), ex)
            Catch ex As System.Exception
                Throw ex
            End Try

        End With

    End Sub
#End Region

    ''' <summary>
    ''' Mirrors _incluir field by field, using the update command. Which row changes is decided by
    ''' the SQL text from _consultarSQLUpdate.
    ''' </summary>
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef EstoqueLMCBO As EstoqueLMCBO) Implements IEstoqueLMCDAL._alterar
        'Declaração de Variáveis.
        Dim objComando As DbCommand

        'Atribuições
        With EstoqueLMCBO
            objComando = Me._consultarComandoAtualizar(BDados.Conexao)
            ' As in _incluir, zero codes become NULL, so an update can clear a key column when its
            ' property is 0.
            If .CdPessoaUsuaria Then
                objComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                objComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdProduto Then
                objComando.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                objComando.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If

            If .CdSisTubulacao Then
                objComando.Parameters("@Cd_SisTubulacao").Value = .CdSisTubulacao
            Else
                objComando.Parameters("@Cd_SisTubulacao").Value = Convert.DBNull
            End If

            If Not .DsTanque Is Nothing Then
                objComando.Parameters("@Ds_Tanque").Value = .DsTanque
            Else
                objComando.Parameters("@Ds_Tanque").Value = Convert.DBNull
            End If

            If .DtLmc <> Nothing Then
                objComando.Parameters("@Dt_Lmc").Value = .DtLmc
            Else
                objComando.Parameters("@Dt_Lmc").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                objComando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                objComando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If .NoTanque Then
                objComando.Parameters("@No_Tanque").Value = .NoTanque
            Else
                objComando.Parameters("@No_Tanque").Value = Convert.DBNull
            End If

            If Not IsDBNull(.QtEstoque) Then
                objComando.Parameters("@Qt_Estoque").Value = .QtEstoque
            Else
                objComando.Parameters("@Qt_Estoque").Value = Convert.DBNull
            End If

            Try

                objComando.ExecuteNonQuery()
            Catch ex As SqlException
                Throw New ExecuteSqlException(MergeSqlEParametro(objComando, ex), ex)
            Catch ex As System.Exception
                Throw ex
            End Try
        End With
    End Sub


    ''' <summary>
    ''' Unlike the other writers, the delete binds all four keys exactly as given. A 0 or
    ''' DateTime.MinValue is sent as a real value, not as NULL.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, _
           ByRef CdPessoaUsuaria As Int32, _
           ByRef CdProduto As Int32, _
           ByRef DtLmc As Date, _
           ByRef NoTanque As Byte) Implements IEstoqueLMCDAL._excluir
        'Declaração de Variáveis.
        Dim objComando As DbCommand

        'Atribuições

        objComando = Me._consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdProduto, DtLmc, NoTanque)

        ' These parameters were declared in _consultarComandoExcluir with matching names; a name
        ' that differs would throw when indexed here.
        objComando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        objComando.Parameters("@Cd_Produto").Value = CdProduto

        objComando.Parameters("@Dt_Lmc").Value = DtLmc

        objComando.Parameters("@No_Tanque").Value = NoTanque

        Try

            objComando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(objComando, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try


    End Sub

#Region "_existe"
    ''' <summary>
    ''' Returns True when the scalar query gives a non-empty text value, and False otherwise.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32, ByRef DtLmc As Date, ByRef NoTanque As Byte) As Boolean Implements IEstoqueLMCDAL._existe
        'Declaração de Variáveis.
        Dim SQLSelect As String
        Dim strRetorno As String

        SQLSelect = EstoqueLMCDALSQL._existeSQLSelect(CdPessoaUsuaria, CdProduto, DtLmc, NoTanque)

        Dim Adapter As New SqlCommand(SQLSelect, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Adapter
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProduto <> Nothing Then
            With Adapter
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If
        If DtLmc <> Nothing Then
            With Adapter
                .Parameters.Add("@DtLmc", SqlDbType.DateTime)
                .Parameters("@DtLmc").Value = DtLmc
            End With
        End If
        If NoTanque <> Nothing Then
            With Adapter
                .Parameters.Add("@NoTanque", SqlDbType.Int)
                .Parameters("@NoTanque").Value = NoTanque
            End With
        End If
        Try
            ' The scalar result is converted to String. When no row matches, ExecuteScalar returns
            ' Nothing, which VB treats as equal to String.Empty, so the method returns False.
            strRetorno = Adapter.ExecuteScalar()

            ' Any non-empty result, even "0", counts as found, because only emptiness is tested.
            If (strRetorno <> String.Empty) Then
                Return True
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Adapter, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
        Return False
    End Function
#End Region

#Region "_consultarIdentificador"
    ''' <summary>
    ''' Runs a parameterless scalar query and returns its result converted to Int32.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements IEstoqueLMCDAL._consultarIdentificador
        'Declaração de Variáveis.
        Dim SQLSelect As String

        'Atribuições

        'Instruções
        SQLSelect = EstoqueLMCDALSQL._consultarSQLSelectIdentificador()

        Dim Adapter As New SqlCommand(SQLSelect, BDados.Conexao)

        Try
            ' The Object returned by ExecuteScalar is converted implicitly to the Int32 return
            ' type.
            Return Adapter.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Adapter, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Function
#End Region

#Region "_obterNoCheckSum"
    ''' <summary>
    ''' Returns the checksum value for one record, or 0 when the query gives a NULL. Filters follow
    ''' the same zero-means-absent rule as _consultar.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32, ByRef DtLmc As Date, ByRef NoTanque As Byte) As Integer Implements IEstoqueLMCDAL._obterNoCheckSum
        'Declaração de Variáveis.
        Dim SQLSelect As String

        'Atribuições

        'Instruções

        SQLSelect = EstoqueLMCDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdProduto, DtLmc, NoTanque)

        Dim Adapter As New SqlCommand(SQLSelect, BDados.Conexao)

        If CdPessoaUsuaria <> Nothing Then
            With Adapter
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If CdProduto <> Nothing Then
            With Adapter
                .Parameters.Add("@CdProduto", SqlDbType.Int)
                .Parameters("@CdProduto").Value = CdProduto
            End With
        End If
        If DtLmc <> Nothing Then
            With Adapter
                .Parameters.Add("@DtLmc", SqlDbType.DateTime)
                .Parameters("@DtLmc").Value = DtLmc
            End With
        End If
        If NoTanque <> Nothing Then
            With Adapter
                .Parameters.Add("@NoTanque", SqlDbType.Int)
                .Parameters("@NoTanque").Value = NoTanque
            End With
        End If
        Try
            ' The query runs once to test for DBNull. When the result is not DBNull it runs a
            ' second time, and that second result is what gets returned.
            If IsDBNull(Adapter.ExecuteScalar()) Then
                Return 0
            Else
                Return Adapter.ExecuteScalar()
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Adapter, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try

    End Function
#End Region

#Region "_atualizarCheckSumDeRegistroPAF"
    ''' <summary>
    ''' Recomputes the stored checksum of one record identified by the four keys in the business
    ''' object. Zero keys are sent as NULL, so they match whatever the update SQL does with NULL.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EstoqueLMCBO As EstoqueLMCBO) Implements IEstoqueLMCDAL._atualizarCheckSumDeRegistroPAF
        'Declaração de Variáveis.
        Dim objComando As DbCommand

        'Atribuições
        objComando = Me._obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With EstoqueLMCBO
            If .CdPessoaUsuaria Then
                objComando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                objComando.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdProduto Then
                objComando.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                objComando.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If

            If .DtLmc <> Nothing Then
                objComando.Parameters("@Dt_Lmc").Value = .DtLmc
            Else
                objComando.Parameters("@Dt_Lmc").Value = Convert.DBNull
            End If

            If .NoTanque Then
                objComando.Parameters("@No_Tanque").Value = .NoTanque
            Else
                objComando.Parameters("@No_Tanque").Value = Convert.DBNull
            End If
        End With

        Try

            objComando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(objComando, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "_validarCheckSumDeRegistroPAF"
    ''' <summary>
    ''' Returns True only when the scalar check for the record gives 0. Any other number leaves
    ''' blnRetorno at its default of False.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef EstoqueLMCBO As EstoqueLMCBO) As Boolean Implements IEstoqueLMCDAL._validarCheckSumDeRegistroPAF
        'Declaração de Variáveis.
        Dim SQLSelect As String

        'Atribuições

        'Instruções
        SQLSelect = EstoqueLMCDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim Adapter As New SqlCommand(SQLSelect, BDados.Conexao)
        Dim blnRetorno As Boolean

        ' Parameters are declared inline here, with the same names and types that
        ' _obterComandoCheckSumDeRegistroPAF uses for the matching update.
        Adapter.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Adapter.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
        Adapter.Parameters.Add("@Dt_Lmc", SqlDbType.DateTime, 10, "Dt_Lmc")
        Adapter.Parameters.Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")

        With EstoqueLMCBO
            If .CdPessoaUsuaria Then
                Adapter.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                Adapter.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If .CdProduto Then
                Adapter.Parameters("@Cd_Produto").Value = .CdProduto
            Else
                Adapter.Parameters("@Cd_Produto").Value = Convert.DBNull
            End If

            If .DtLmc <> Nothing Then
                Adapter.Parameters("@Dt_Lmc").Value = .DtLmc
            Else
                Adapter.Parameters("@Dt_Lmc").Value = Convert.DBNull
            End If

            If .NoTanque Then
                Adapter.Parameters("@No_Tanque").Value = .NoTanque
            Else
                Adapter.Parameters("@No_Tanque").Value = Convert.DBNull
            End If
        End With

        Try
            ' The scalar is compared with 0 as an Object. For example, a result of 0 gives True
            ' and a result of 1 gives False.
            If Adapter.ExecuteScalar() = 0 Then
                blnRetorno = True
            End If
            Return blnRetorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Adapter, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "_atualizarCheckSumDeTabelaPAF"
    ''' <summary>
    ''' Recomputes the table-level checksum through a parameterless command that runs once.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IEstoqueLMCDAL._atualizarCheckSumDeTabelaPAF
        'Declaração de Variáveis.
        Dim objComando As DbCommand

        'Atribuições
        objComando = Me._obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try

            objComando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(objComando, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    'Metodos Privados
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As System.Data.Common.DbCommand
        'Declaração de Variáveis.
        Dim SQLUpdate As String

        'Atribuições

        'Instruções
        SQLUpdate = EstoqueLMCDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim sqlComand As New SqlCommand(SQLUpdate, conexao)

        Return sqlComand
    End Function
#End Region

#Region "_validarCheckSumDeTabelaPAF"
    ''' <summary>
    ''' Returns True when the table-level check query gives 0, and False for any other number.
    ''' </summary>
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IEstoqueLMCDAL._validarCheckSumDeTabelaPAF
        'Declaração de Variáveis.
        Dim SQLSelect As String

        'Atribuições

        'Instruções
        SQLSelect = EstoqueLMCDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim Adapter As New SqlCommand(SQLSelect, BDados.Conexao)
        Dim blnRetorno As Boolean = False

        Try
            ' There are no parameters, so the outcome depends only on the data currently in the
            ' table.
            If Adapter.ExecuteScalar() = 0 Then
                blnRetorno = True
            End If
            Return blnRetorno
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Adapter, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "_obterComandoCheckSumDeRegistroPAF"
    ''' <summary>
    ''' Builds the per-record checksum update with the four key parameters, leaving values for
    ''' _atualizarCheckSumDeRegistroPAF to fill before it executes.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As System.Data.Common.DbCommand
        'Declaração de Variáveis.
        Dim SQLUpdate As String

        'Atribuições

        'Instruções
        SQLUpdate = EstoqueLMCDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim sqlComand As New SqlCommand(SQLUpdate, conexao)


        sqlComand.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        sqlComand.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")

        sqlComand.Parameters.Add("@Dt_Lmc", SqlDbType.DateTime, 10, "Dt_Lmc")

        sqlComand.Parameters.Add("@No_Tanque", SqlDbType.Int, 10, "No_Tanque")

        Return sqlComand
    End Function
#End Region


    'Métodos Publicos.
    ' *****************************************************************************************************

#Region "_incluirEstoqueLmc"

    ''' <summary>
    ''' Runs one non-query for a user and date, filled in by _incluirEstoqueLmcSQL. It returns
    ''' nothing and ignores the number of rows affected.
    ''' </summary>
    Sub _incluirEstoqueLmc(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtLmc As Date) Implements IEstoqueLMCDAL._incluirEstoqueLmc
        'Declaração de Variáveis.
        Dim SQLIncluirMovimentacao As String

        'Atribuições

        'Instruções
        SQLIncluirMovimentacao = EstoqueLMCDALSQL._incluirEstoqueLmcSQL()

        Dim Adapter As New SqlCommand(SQLIncluirMovimentacao, BDados.Conexao)

        ' A user of 0 or an omitted date adds no parameter, so the SQL text then receives fewer
        ' values than its two inputs.
        If CdPessoaUsuaria <> Nothing Then
            With Adapter
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DtLmc <> Nothing Then
            With Adapter
                .Parameters.Add("@DtLmc", SqlDbType.DateTime)
                .Parameters("@DtLmc").Value = DtLmc
            End With
        End If

        Try
            Adapter.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Adapter, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "_excluirEstoqueLmc"

    ''' <summary>
    ''' Same shape as _incluirEstoqueLmc, but uses the SQL text from _excluirEstoqueLmcSQL. The
    ''' variable keeps its name SQLIncluirMovimentacao.
    ''' </summary>
    Sub _excluirEstoqueLmc(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtLmc As Date) Implements IEstoqueLMCDAL._excluirEstoqueLmc
        'Declaração de Variáveis.
        Dim SQLIncluirMovimentacao As String

        'Atribuições

        'Instruções
        SQLIncluirMovimentacao = EstoqueLMCDALSQL._excluirEstoqueLmcSQL()

        Dim Adapter As New SqlCommand(SQLIncluirMovimentacao, BDados.Conexao)

        ' A user of 0 or a DtLmc at DateTime.MinValue adds no parameter, following the same
        ' sentinel rule as the other filtered commands.
        If CdPessoaUsuaria <> Nothing Then
            With Adapter
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If DtLmc <> Nothing Then
            With Adapter
                .Parameters.Add("@DtLmc", SqlDbType.DateTime)
                .Parameters("@DtLmc").Value = DtLmc
            End With
        End If

        Try
            Adapter.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(Adapter, ex), ex)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

#End Region

End Class
