' Implements record persistence for the master records behind IECFRegistro60MestreDAL on SQL
' Server, keyed by user code, movement date and printer number. Each public method gets its SQL
' text from ECFRegistro60MestreDALSQL, builds a new SqlCommand on the connection held by
' BancoDeDados, fills parameters from the key values or from an ECFRegistro60MestreBO, and runs it
' as a reader, scalar or non-query. No state is kept between calls, since every command is created
' per call. BDados.Conexao must be a SqlConnection and already open before any method runs. A
' SqlException is rethrown as ExecuteSqlException, with a message built from the command and the
' error.
#Region " Option "

Option Explicit On

#End Region

#Region " Imports "

Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

#End Region

#Region " ECFRegistro60MestreDALSqlServer "

''' <summary>
''' Every interface member is implemented through a Private method, so callers can reach them only
''' through an IECFRegistro60MestreDAL reference.
''' </summary>
Public Class ECFRegistro60MestreDALSqlServer
    Implements IECFRegistro60MestreDAL

#Region " Métodos Públicos "

#Region " Selecionar "

    ''' <summary>
    ''' Returns an open reader over the rows matching whichever key values are given; the caller
    ''' owns the reader and must close it. Until then the connection cannot run other commands,
    ''' unless multiple active result sets are enabled.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, _
                     Optional ByVal CdPessoaUsuaria As Int32 = Nothing, _
                     Optional ByVal DtMovimento As Date = Nothing, _
                     Optional ByVal NoImpressora As Byte = Nothing _
                     ) As DbDataReader Implements IECFRegistro60MestreDAL._consultar

        '
        '   Cria o comando para executar a consulta de linhas com os dados do registro
        '
        Dim sql As String = ECFRegistro60MestreDALSQL._consultarSQLSelect(CdPessoaUsuaria, DtMovimento, NoImpressora)
        ' DirectCast throws InvalidCastException if the held connection is not a SqlConnection, so
        ' this class only works with a SQL Server connection.
        Dim cm As SqlCommand = New SqlCommand(sql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        '
        '   Adiciona os parametros, caso necessário
        '
        If CdPessoaUsuaria <> Nothing Then
            ' Comparing against Nothing means comparing against the type's default, so a user code
            ' of 0 adds no parameter. The same three values go to the SQL builder, so the SQL text
            ' and the parameter set are both chosen from the same inputs.
            With cm
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        ' Date's Nothing is 1/1/0001, so only that exact date counts as absent; any real date,
        ' even one with a time of day, is bound as a DateTime parameter.
        If DtMovimento <> Nothing Then
            With cm
                .Parameters.Add("@DtMovimento", System.Data.SqlDbType.DateTime)
                .Parameters("@DtMovimento").Value = DtMovimento
            End With
        End If
        ' NoImpressora is a Byte (0 to 255) bound as Int, and printer 0 equals Nothing. For
        ' example, printer 3 adds @NoImpressora = 3, but printer 0 adds nothing.
        If NoImpressora <> Nothing Then
            With cm
                .Parameters.Add("@NoImpressora", System.Data.SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If
        '
        '   Tenta executar a consulta completa
        '
        Try

            ' Execution happens only here, so errors in the SQL text or parameter values show up
            ' at this call and not when the command is built.
            Return cm.ExecuteReader()

        Catch ex As SqlClient.SqlException

            ' Only SQL Server errors are wrapped. The new exception keeps the original as its
            ' inner exception, and its message comes from both the command and the error.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cm, ex), _
                                          ex)

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Takes the same optional-key filtering path as _consultar, using SQL from _obterSQLSelect.
    ''' The ByRef arguments are only read, so the caller's variables are never changed.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, _
                    ByRef CdPessoaUsuaria As Int32, _
                    ByRef DtMovimento As Date, _
                    ByRef NoImpressora As Byte _
                    ) As DbDataReader Implements IECFRegistro60MestreDAL._obter

        '
        '   Cria o comando para executar a consulta de linhas com os dados do registro
        '
        Dim sql As String = ECFRegistro60MestreDALSQL._obterSQLSelect(CdPessoaUsuaria, DtMovimento, NoImpressora)
        ' The parameter names here lack underscores (@CdPessoaUsuaria), unlike the insert and
        ' update commands, so they must match the placeholders the select builder writes.
        Dim cm As SqlCommand = New SqlCommand(sql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        '
        '   Adiciona os parametros, caso necessário
        '
        If CdPessoaUsuaria <> Nothing Then
            With cm
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtMovimento <> Nothing Then
            With cm
                .Parameters.Add("@DtMovimento", System.Data.SqlDbType.DateTime)
                .Parameters("@DtMovimento").Value = DtMovimento
            End With
        End If
        If NoImpressora <> Nothing Then
            With cm
                .Parameters.Add("@NoImpressora", System.Data.SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If
        '
        '   Tenta executar a consulta completa
        '
        Try

            ' The returned reader stays tied to the connection, so the caller must close it before
            ' running another command on the same connection.
            Return cm.ExecuteReader()

        Catch ex As SqlClient.SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cm, ex), _
                                          ex)

        Catch ex As Exception

            Throw ex

        End Try

    End Function

#End Region

#Region " Salvar "

    ''' <summary>
    ''' Inserts one row from the business object. The command comes pre-built with all twelve
    ''' parameters, and this method only fills in their values, sending DBNull for any field it
    ''' treats as empty.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef ECFRegistro60MestreBO As ECFRegistro60MestreBO) Implements IECFRegistro60MestreDAL._incluir

        '
        '   Aponta o comando para a conexão
        '
        Dim cm As DbCommand

        With BDados

            ' The connection is passed straight to the command factory, and the command is not put
            ' in any transaction here; it runs under whatever the connection allows.
            cm = _consultarComandoIncluir(.Conexao)

        End With
        '
        '   Adiciona os parametros
        '
        With ECFRegistro60MestreBO

            ' A user code of 0 is stored as NULL rather than 0, so zero can never be saved as a
            ' real user code.
            If .CdPessoaUsuaria <> 0 Then

                cm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria

            Else

                cm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull

            End If

            ' The check is on the reference only, so any non-null string is sent as given and only
            ' Nothing becomes NULL.
            If .DsModeloECF IsNot Nothing Then

                cm.Parameters("@Ds_ModeloECF").Value = .DsModeloECF

            Else

                cm.Parameters("@Ds_ModeloECF").Value = Convert.DBNull

            End If

            ' For these fields only an actual DBNull value becomes NULL; any other value, zero
            ' included, is sent as is.
            If Not IsDBNull(.DsTransferiu) Then

                cm.Parameters("@Ds_Transferiu").Value = .DsTransferiu

            Else

                cm.Parameters("@Ds_Transferiu").Value = Convert.DBNull

            End If

            ' The default date 1/1/0001 becomes NULL, which also keeps a value below SQL Server's
            ' DateTime range from being sent.
            If .DtMovimento <> Nothing Then

                cm.Parameters("@Dt_Movimento").Value = .DtMovimento

            Else

                cm.Parameters("@Dt_Movimento").Value = Convert.DBNull

            End If

            If Not IsDBNull(.IcSincronizado) Then

                cm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado

            Else

                cm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull

            End If

            If Not IsDBNull(.NoCupomFiscalFinal) Then

                cm.Parameters("@No_CupomFiscalFinal").Value = .NoCupomFiscalFinal

            Else

                cm.Parameters("@No_CupomFiscalFinal").Value = Convert.DBNull

            End If

            If Not IsDBNull(.NoCupomFiscalInicial) Then

                cm.Parameters("@No_CupomFiscalInicial").Value = .NoCupomFiscalInicial

            Else

                cm.Parameters("@No_CupomFiscalInicial").Value = Convert.DBNull

            End If

            ' Printer 0 is stored as NULL, the same rule used for the user code.
            If .NoImpressora <> 0 Then

                cm.Parameters("@No_Impressora").Value = .NoImpressora

            Else

                cm.Parameters("@No_Impressora").Value = Convert.DBNull

            End If

            If Not IsDBNull(.NoReinicioDaOperacao) Then

                cm.Parameters("@No_ReinicioDaOperacao").Value = .NoReinicioDaOperacao

            Else

                cm.Parameters("@No_ReinicioDaOperacao").Value = Convert.DBNull

            End If

            If Not IsDBNull(.QtContReducoes) Then

                cm.Parameters("@Qt_ContReducoes").Value = .QtContReducoes

            Else

                cm.Parameters("@Qt_ContReducoes").Value = Convert.DBNull

            End If

            If Not IsDBNull(.VlGTotalFinal) Then

                cm.Parameters("@Vl_GTotalFinal").Value = .VlGTotalFinal

            Else

                cm.Parameters("@Vl_GTotalFinal").Value = Convert.DBNull

            End If

            If Not IsDBNull(.VlGTotalInicial) Then

                cm.Parameters("@Vl_GTotalInicial").Value = .VlGTotalInicial

            Else

                cm.Parameters("@Vl_GTotalInicial").Value = Convert.DBNull

            End If

        End With
        '
        '   Tenta executar a inclusão
        '
        Try

            ' The affected row count is discarded, so the caller gets no sign of how many rows
            ' were inserted.
            cm.ExecuteNonQuery()

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cm, ex), _
                                          ex)

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Updates a row using the same value-to-NULL rules as _incluir. Which row is matched depends
    ''' on the WHERE clause of the update SQL, which uses these same parameters.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef ECFRegistro60MestreBO As ECFRegistro60MestreBO) Implements IECFRegistro60MestreDAL._alterar

        '
        '   Aponta o comando para a conexão
        '
        Dim cm As DbCommand

        With BDados

            ' The update command declares the same twelve parameters as the insert one, so the
            ' value-filling blocks below match _incluir line for line.
            cm = _consultarComandoAtualizar(.Conexao)

        End With
        '
        '   Adiciona os parametros
        '
        With ECFRegistro60MestreBO

            ' If a key field turns into NULL here, such as user code 0, it may match no row in the
            ' WHERE clause, and the update then changes nothing without raising an error.
            If .CdPessoaUsuaria <> 0 Then

                cm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria

            Else

                cm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull

            End If

            If .DsModeloECF IsNot Nothing Then

                cm.Parameters("@Ds_ModeloECF").Value = .DsModeloECF

            Else

                cm.Parameters("@Ds_ModeloECF").Value = Convert.DBNull

            End If

            If Not IsDBNull(.DsTransferiu) Then

                cm.Parameters("@Ds_Transferiu").Value = .DsTransferiu

            Else

                cm.Parameters("@Ds_Transferiu").Value = Convert.DBNull

            End If

            If .DtMovimento <> Nothing Then

                cm.Parameters("@Dt_Movimento").Value = .DtMovimento

            Else

                cm.Parameters("@Dt_Movimento").Value = Convert.DBNull

            End If

            If Not IsDBNull(.IcSincronizado) Then

                cm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado

            Else

                cm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull

            End If

            If Not IsDBNull(.NoCupomFiscalFinal) Then

                cm.Parameters("@No_CupomFiscalFinal").Value = .NoCupomFiscalFinal

            Else

                cm.Parameters("@No_CupomFiscalFinal").Value = Convert.DBNull

            End If

            If Not IsDBNull(.NoCupomFiscalInicial) Then

                cm.Parameters("@No_CupomFiscalInicial").Value = .NoCupomFiscalInicial

            Else

                cm.Parameters("@No_CupomFiscalInicial").Value = Convert.DBNull

            End If

            ' Printer 0 becomes NULL, so a record saved with printer 0 and then updated keeps the
            ' same NULL key.
            If .NoImpressora <> 0 Then

                cm.Parameters("@No_Impressora").Value = .NoImpressora

            Else

                cm.Parameters("@No_Impressora").Value = Convert.DBNull

            End If

            If Not IsDBNull(.NoReinicioDaOperacao) Then

                cm.Parameters("@No_ReinicioDaOperacao").Value = .NoReinicioDaOperacao

            Else

                cm.Parameters("@No_ReinicioDaOperacao").Value = Convert.DBNull

            End If

            If Not IsDBNull(.QtContReducoes) Then

                cm.Parameters("@Qt_ContReducoes").Value = .QtContReducoes

            Else

                cm.Parameters("@Qt_ContReducoes").Value = Convert.DBNull

            End If

            If Not IsDBNull(.VlGTotalFinal) Then

                cm.Parameters("@Vl_GTotalFinal").Value = .VlGTotalFinal

            Else

                cm.Parameters("@Vl_GTotalFinal").Value = Convert.DBNull

            End If

            If Not IsDBNull(.VlGTotalInicial) Then

                cm.Parameters("@Vl_GTotalInicial").Value = .VlGTotalInicial

            Else

                cm.Parameters("@Vl_GTotalInicial").Value = Convert.DBNull

            End If

        End With
        '
        '   Tenta executar a alteração
        '
        Try

            cm.ExecuteNonQuery()

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cm, ex), _
                                          ex)

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

#End Region

#Region " Excluir "

    ''' <summary>
    ''' Deletes the row matching the three key values. Unlike the insert and update methods, the
    ''' values are sent as given, so printer 0 is sent as 0 and not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) Implements IECFRegistro60MestreDAL._excluir

        '
        '   Aponta o comando para a conexão
        '
        Dim cm As DbCommand

        With BDados

            ' The factory receives the key values but builds only the parameter definitions; the
            ' values are set just below.
            cm = _consultarComandoExcluir(.Conexao, CdPessoaUsuaria, DtMovimento, NoImpressora)

        End With
        '
        '   Adiciona os parametros
        '
        With cm

            ' The Date default 1/1/0001 is bound directly here with no check, and it lies outside
            ' SQL Server's DateTime range.
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@Dt_Movimento").Value = DtMovimento
            .Parameters("@No_Impressora").Value = NoImpressora

        End With
        '
        '   Tenta executar a exclusão
        '
        Try

            cm.ExecuteNonQuery()

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cm, ex), _
                                          ex)

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Reports whether a matching row exists by reading the first column of the first row as a
    ''' string. It uses the same optional-key parameter rules as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Int32, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As Boolean Implements IECFRegistro60MestreDAL._existe

        '
        '   Cria o comando para executar a consulta de linhas com os dados do registro
        '
        Dim sql As String = ECFRegistro60MestreDALSQL._existeSQLSelect(CdPessoaUsuaria, DtMovimento, NoImpressora)
        ' A key equal to its type's default adds no parameter, so with all three keys at default
        ' the check depends only on how the builder writes its SQL for that case.
        Dim cm As SqlCommand = New SqlCommand(sql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        '
        '   Adiciona os parametros, caso necessário
        '
        If CdPessoaUsuaria <> Nothing Then
            With cm
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtMovimento <> Nothing Then
            With cm
                .Parameters.Add("@DtMovimento", System.Data.SqlDbType.DateTime)
                .Parameters("@DtMovimento").Value = DtMovimento
            End With
        End If
        If NoImpressora <> Nothing Then
            With cm
                .Parameters.Add("@NoImpressora", System.Data.SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If
        '
        '   Tenta executar a consulta completa
        '
        Dim dr As String

        Try

            ' ExecuteScalar returns Nothing when no row comes back, and CType turns that into a
            ' Nothing String.
            dr = CType(cm.ExecuteScalar(), String)

            ' VB string comparison treats Nothing as equal to an empty string, so a missing row
            ' and an empty first column both give False, while any text, such as "1", gives True.
            If dr <> String.Empty Then
                Return True
            End If

            Return False

        Catch ex As SqlClient.SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cm, ex), _
                                          ex)

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns the integer from the first column of the first row of the identifier query, which
    ''' takes no parameters.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IECFRegistro60MestreDAL._consultarIdentificador

        '
        '   Cria o comando para executar a consulta de linhas com os dados do registro
        '
        Dim sql As String = ECFRegistro60MestreDALSQL._consultarSQLSelectIdentificador()
        Dim cm As SqlCommand = New SqlCommand(sql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        '
        '   Tenta executar a consulta completa
        '
        Try

            ' When the query returns no rows, ExecuteScalar gives Nothing, and CType converts
            ' Nothing to 0.
            Return CType(cm.ExecuteScalar(), Integer)

        Catch ex As SqlClient.SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cm, ex), _
                                          ex)

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Returns the stored checksum number for the keyed record, or 0 when the database value is
    ''' NULL. It uses the same optional-key parameters as _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                              ByRef CdPessoaUsuaria As Int32, _
                              ByRef DtMovimento As Date, _
                              ByRef NoImpressora As Byte _
                            ) As Integer Implements IECFRegistro60MestreDAL._obterNoCheckSum

        '
        '   Cria o comando para executar a consulta de linhas com os dados do registro
        '
        Dim sql As String = ECFRegistro60MestreDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, DtMovimento, NoImpressora)
        Dim cm As SqlCommand = New SqlCommand(sql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))
        '
        '   Adiciona os parametros, caso necessário
        '
        If CdPessoaUsuaria <> Nothing Then
            With cm
                .Parameters.Add("@CdPessoaUsuaria", System.Data.SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If
        If DtMovimento <> Nothing Then
            With cm
                .Parameters.Add("@DtMovimento", System.Data.SqlDbType.DateTime)
                .Parameters("@DtMovimento").Value = DtMovimento
            End With
        End If
        If NoImpressora <> Nothing Then
            With cm
                .Parameters.Add("@NoImpressora", System.Data.SqlDbType.Int)
                .Parameters("@NoImpressora").Value = NoImpressora
            End With
        End If
        '
        '   Tenta executar a consulta completa
        '
        Try

            Dim dbCampoDeDados As Object
            ' The first execution is used only to test for a database NULL.
            dbCampoDeDados = cm.ExecuteScalar()

            ' A DBNull result means the column is NULL, and 0 is returned instead of letting the
            ' cast below throw.
            If IsDBNull(dbCampoDeDados) Then
                Return 0
            Else
                ' The command runs a second time, and that second result is the one converted and
                ' returned.
                Return CType(cm.ExecuteScalar(), Integer)
            End If

        Catch ex As SqlClient.SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cm, ex), _
                                          ex)

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Runs the per-record checksum update for the row matching the three keys in the business
    ''' object. It uses the same zero-or-default-to-NULL rules as _incluir.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ECFRegistro60MestreBO As ECFRegistro60MestreBO) Implements IECFRegistro60MestreDAL._atualizarCheckSumDeRegistroPAF

        '
        '   Aponta o comando para a conexão
        '
        Dim cm As DbCommand

        With BDados

            cm = _obterComandoCheckSumDeRegistroPAF(.Conexao)

        End With
        '
        '   Adiciona os parametros
        '
        With ECFRegistro60MestreBO


            ' Only the key fields are bound. The command holds just these three parameters, so
            ' whatever it computes is left to the SQL from _selectUpDateCheckSumDeRegistroPAFSQL.
            If .CdPessoaUsuaria <> 0 Then

                cm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria

            Else

                cm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull

            End If


            If .DtMovimento <> Nothing Then

                cm.Parameters("@Dt_Movimento").Value = .DtMovimento

            Else

                cm.Parameters("@Dt_Movimento").Value = Convert.DBNull

            End If

            If .NoImpressora <> 0 Then

                cm.Parameters("@No_Impressora").Value = .NoImpressora

            Else

                cm.Parameters("@No_Impressora").Value = Convert.DBNull

            End If

        End With
        '
        '   Tenta executar a alteração
        '
        Try

            cm.ExecuteNonQuery()

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cm, ex), _
                                          ex)

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Runs the table-wide checksum update, a statement with no parameters that applies to the
    ''' table as a whole.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IECFRegistro60MestreDAL._atualizarCheckSumDeTabelaPAF

        '
        '   Aponta o comando para a conexão
        '
        Dim cm As DbCommand

        With BDados

            ' The factory returns a bare command with no parameters, so nothing has to be filled
            ' before running it.
            cm = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)

        End With
        '
        '   Tenta executar a alteração
        '
        Try

            cm.ExecuteNonQuery()

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cm, ex), _
                                          ex)

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the table checksum validation query's scalar result equals 0; any
    ''' other value gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IECFRegistro60MestreDAL._validarCheckSumDeTabelaPAF
        '
        '   Cria o comando para executar a consulta de linhas com os dados do registro
        '
        Dim sql As String = ECFRegistro60MestreDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim cm As SqlCommand = New SqlCommand(sql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        ' Starts as False so that any non-zero result falls through to False.
        Dim result As Boolean = False

        '
        '   Tenta executar a consulta completa
        '
        Try
            Dim dbCampoDeDados As Object

            dbCampoDeDados = cm.ExecuteScalar()


            ' With Option Strict off, this Object-to-0 test is late-bound, so a numeric 0 of any
            ' numeric type passes. For example, 0 gives True and 5 gives False.
            If dbCampoDeDados = 0 Then
                result = True
            End If

            Return result

        Catch ex As SqlClient.SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cm, ex), _
                                          ex)

        Catch ex As Exception

            Throw ex

        End Try


    End Function

    ''' <summary>
    ''' Validates the checksum of one record, identified by the three keys of the business object.
    ''' It returns True when the query's scalar result equals 0.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ECFRegistro60MestreBO As ECFRegistro60MestreBO) As Boolean Implements IECFRegistro60MestreDAL._validarCheckSumDeRegistroPAF
        '
        '   Cria o comando para executar a consulta de linhas com os dados do registro
        '
        Dim sql As String = ECFRegistro60MestreDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim cm As SqlCommand = New SqlCommand(sql, DirectCast(BDados.Conexao, SqlClient.SqlConnection))

        ' A Boolean starts as False in VB, so the result stays False unless the check below sets
        ' it.
        Dim result As Boolean

        '
        '   Adiciona os parametros, caso necessário
        '
        With cm
            ' The parameters are declared here rather than through a factory. The fourth argument
            ' is a source column used only by data adapters; the values are set directly below.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
            .Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        End With

        With ECFRegistro60MestreBO

            If .CdPessoaUsuaria <> 0 Then

                cm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria

            Else

                cm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull

            End If


            If .DtMovimento <> Nothing Then

                cm.Parameters("@Dt_Movimento").Value = .DtMovimento

            Else

                cm.Parameters("@Dt_Movimento").Value = Convert.DBNull

            End If

            If .NoImpressora <> 0 Then

                cm.Parameters("@No_Impressora").Value = .NoImpressora

            Else

                cm.Parameters("@No_Impressora").Value = Convert.DBNull

            End If

        End With
        '
        '   Tenta executar a consulta completa
        '
        Try
            Dim dbCampoDeDados As Object

            dbCampoDeDados = cm.ExecuteScalar()

            ' Same rule as the table check: a result of 0 means valid, and any other value leaves
            ' the result False.
            If dbCampoDeDados = 0 Then
                result = True
            End If

            Return result

        Catch ex As SqlClient.SqlException

            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cm, ex), _
                                          ex)

        Catch ex As Exception

            Throw ex

        End Try

    End Function

#End Region

#Region " Métodos Privados "

#Region " Selecionar "

#End Region

#Region " Salvar "

    ''' <summary>
    ''' Builds the insert command with all twelve parameters declared but no values, and the caller
    ''' must fill every one before running it. The names with underscores must match the
    ''' placeholders in _consultarSQLInsert.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        '
        '   Cria o comando para inserir um novo registro
        '
        Dim sql As String = ECFRegistro60MestreDALSQL._consultarSQLInsert()
        Dim cm As SqlCommand = New SqlCommand(sql, DirectCast(conexao, SqlClient.SqlConnection))
        '
        '   Adiciona os parametros
        '
        With cm
            ' The sizes given for Int, DateTime and Bit parameters have no effect on these
            ' fixed-size SQL types.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            ' The declared VarChar sizes, 5 for the model and 1 for the transfer flag, set the
            ' maximum length sent for each text field.
            .Parameters.Add("@Ds_ModeloECF", SqlDbType.VarChar, 5, "Ds_ModeloECF")
            .Parameters.Add("@Ds_Transferiu", SqlDbType.VarChar, 1, "Ds_Transferiu")
            .Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_CupomFiscalFinal", SqlDbType.Int, 10, "No_CupomFiscalFinal")
            .Parameters.Add("@No_CupomFiscalInicial", SqlDbType.Int, 10, "No_CupomFiscalInicial")
            .Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
            .Parameters.Add("@No_ReinicioDaOperacao", SqlDbType.Int, 10, "No_ReinicioDaOperacao")
            .Parameters.Add("@Qt_ContReducoes", SqlDbType.Int, 10, "Qt_ContReducoes")
            .Parameters.Add("@Vl_GTotalFinal", SqlDbType.Decimal, 15, "Vl_GTotalFinal")
            .Parameters.Add("@Vl_GTotalInicial", SqlDbType.Decimal, 15, "Vl_GTotalInicial")
        End With

        '
        '   Retorna o comando
        '
        Return cm

    End Function

    ''' <summary>
    ''' Declares the same twelve parameters as the insert factory, which must stay in step with the
    ''' placeholders of _consultarSQLUpdate.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        '
        '   Cria o comando para alterar um registro
        '
        Dim sql As String = ECFRegistro60MestreDALSQL._consultarSQLUpdate()
        Dim cm As SqlCommand = New SqlCommand(sql, DirectCast(conexao, SqlClient.SqlConnection))
        '
        '   Adiciona os parametros
        '
        With cm

            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ds_ModeloECF", SqlDbType.VarChar, 5, "Ds_ModeloECF")
            .Parameters.Add("@Ds_Transferiu", SqlDbType.VarChar, 1, "Ds_Transferiu")
            .Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_CupomFiscalFinal", SqlDbType.Int, 10, "No_CupomFiscalFinal")
            .Parameters.Add("@No_CupomFiscalInicial", SqlDbType.Int, 10, "No_CupomFiscalInicial")
            .Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
            .Parameters.Add("@No_ReinicioDaOperacao", SqlDbType.Int, 10, "No_ReinicioDaOperacao")
            .Parameters.Add("@Qt_ContReducoes", SqlDbType.Int, 10, "Qt_ContReducoes")
            .Parameters.Add("@Vl_GTotalFinal", SqlDbType.Decimal, 15, "Vl_GTotalFinal")
            .Parameters.Add("@Vl_GTotalInicial", SqlDbType.Decimal, 15, "Vl_GTotalInicial")
        End With

        '
        '   Retorna o comando
        '
        Return cm

    End Function

    ''' <summary>
    ''' Declares only the three key parameters needed by the delete SQL, and leaves setting their
    ''' values to _excluir.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Int32, ByRef DtMovimento As Date, ByRef NoImpressora As Byte) As System.Data.Common.DbCommand

        '
        '   Cria o comando para excluir um registro
        '
        Dim sql As String = ECFRegistro60MestreDALSQL._consultarSQLDelete()
        Dim cm As SqlCommand = New SqlCommand(sql, DirectCast(conexao, SqlConnection))
        '
        '   informa os parametros
        '
        With cm
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
            .Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")
        End With

        '
        '   Retorna o comando
        '
        Return cm

    End Function

#End Region

    ''' <summary>
    ''' Builds the per-record checksum update command with the three key parameters. Their values
    ''' are filled in by _atualizarCheckSumDeRegistroPAF.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        '
        '   Cria o comando para exercutar o checkSum do registro
        '
        Dim sql As String = ECFRegistro60MestreDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim cm As SqlCommand = New SqlCommand(sql, DirectCast(conexao, SqlConnection))
        '
        '   informa os parametros
        '
        With cm

            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
            .Parameters.Add("@No_Impressora", SqlDbType.Int, 10, "No_Impressora")

        End With

        '
        '   Retorna o comando
        '
        Return cm

    End Function

    ''' <summary>
    ''' Builds the table checksum update command on the given connection, with no parameters.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        '
        '   Cria o comando para exercutar o checkSum da tabela
        '
        Dim sql As String = ECFRegistro60MestreDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        ' The DirectCast to SqlConnection throws InvalidCastException if the connection is of
        ' another provider type.
        Return New SqlCommand(sql, DirectCast(conexao, SqlConnection))

    End Function

#End Region


End Class

#End Region
