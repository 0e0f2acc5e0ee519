' Runs create, read, update and delete commands and checksum checks against SQL Server for the
' TipoCorrecaoNotaSaida records, as the SQL Server side of ITipoCorrecaoNotaSaidaDAL. Each method
' gets its SQL text from TipoCorrecaoNotaSaidaDALSQL and builds a SqlCommand on the caller's
' BDados.Conexao. It binds the key or business object values as parameters and runs the command.
' No method here opens, closes or owns the connection, so the caller must hand in an open one.
' Every SqlException is rethrown as ExecuteSqlException built from the failing command and the
' original error.
Option Explicit On
Imports System.Data.SqlClient
Imports System.Data
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common

''' <summary>
''' Classe de persistência relacionado à tabela [TipoCorrecaoNotaSaida].
''' Responsavel pelas ações de CRUD na tabela [TipoCorrecaoNotaSaida]
''' 
''' - Para utilizar o pool de conexões sempre passar a connection como parametro.
''' </summary>
''' <remarks>
''' Data de criação:  14/01/2014 
''' </remarks>
Public Class TipoCorrecaoNotaSaidaDALSqlServer
    Implements ITipoCorrecaoNotaSaidaDAL


#Region " Métodos de DAL Void "

    ''' <summary>
    '''  Método responsavel por consultar as TipoCorrecaoNotaSaida.
    ''' </summary>
    ''' <param name="BDados">Conexao.</param>
    ''' <remarks>Data de criação:  14/01/2014 
    ''' </remarks>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoCorrecaoNotaSaida As Integer = 0) As System.Data.Common.DbDataReader Implements ITipoCorrecaoNotaSaidaDAL._consultar

        ' Implemented privately, so it can only be reached through the ITipoCorrecaoNotaSaidaDAL
        ' interface. The SQL builder receives the same code that decides below whether a parameter
        ' is bound, so text and parameters follow one value.
        Dim sql As String
        sql = TipoCorrecaoNotaSaidaDALSQL._consultarSQLSelect(CdTipoCorrecaoNotaSaida)

        Dim comando As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))


        ' With the default code 0 no parameter is attached at all, so the command runs with
        ' whatever text the builder produced for 0. With code 7, @CdTipoCorrecaoNotaSaida is bound
        ' as Int with value 7.
        If (CdTipoCorrecaoNotaSaida <> 0) Then

            With comando
                .Parameters.Add("@CdTipoCorrecaoNotaSaida", SqlDbType.Int)

                .Parameters.Item("@CdTipoCorrecaoNotaSaida").Value = CdTipoCorrecaoNotaSaida
            End With
        End If
        Try
            ' The open reader is handed to the caller, who must close it before running another
            ' command on the same SqlConnection, unless that connection allows multiple active
            ' result sets.
            Return comando.ExecuteReader
        Catch ex As SqlException
            ' The wrapper takes a message merged from the command and the SQL error and keeps the
            ' SqlException as inner exception, so callers see which statement and values failed.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    '''  Método responsavel por obter o registro de TipoCorrecaoNotaSaida
    ''' </summary>
    ''' <param name="BDados">Conexao.</param>
    ''' <param name="CdTipoCorrecaoNotaSaida">Chave primária.</param>
    ''' <remarks>Data de criação:  14/01/2014 
    ''' </remarks>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoCorrecaoNotaSaida As Integer) As System.Data.Common.DbDataReader Implements ITipoCorrecaoNotaSaidaDAL._obter

        ' Same flow as _consultar, but the key is required and passed ByRef. A key of 0 still
        ' leaves the command without a bound parameter.
        Dim sql As String
        sql = TipoCorrecaoNotaSaidaDALSQL._obterSQLSelect(CdTipoCorrecaoNotaSaida)

        Dim comando As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))


        If (CdTipoCorrecaoNotaSaida <> 0) Then

            With comando
                .Parameters.Add("@CdTipoCorrecaoNotaSaida", SqlDbType.Int)

                .Parameters.Item("@CdTipoCorrecaoNotaSaida").Value = CdTipoCorrecaoNotaSaida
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

    ''' <summary>
    '''  Método responsavel por incluir uma TipoCorrecaoNotaSaida.
    ''' </summary>
    ''' <param name="BDados">Conexao.</param>
    ''' <param name="TipoCorrecaoNotaSaidaBO">Objeto de negócio.</param>
    ''' <remarks>Data de criação:  14/01/2014 
    ''' </remarks>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoCorrecaoNotaSaidaBO As TipoCorrecaoNotaSaidaBO) Implements ITipoCorrecaoNotaSaidaDAL._incluir
        ' The builder declares the three parameters with types and sizes, and this method only
        ' fills their values, so names here must match those in _consultarComandoIncluir exactly.
        Dim comando As DbCommand = _consultarComandoIncluir(BDados.Conexao)
        With TipoCorrecaoNotaSaidaBO
            ' For an Integer, comparing with Nothing means comparing with 0. A code of 5 is sent
            ' as 5, while a code of 0 is sent as NULL.
            If .CdTipoCorrecaoNotaSaida <> Nothing Then
                comando.Parameters("@Cd_TipoCorrecaoNotaSaida").Value = .CdTipoCorrecaoNotaSaida
            Else
                comando.Parameters("@Cd_TipoCorrecaoNotaSaida").Value = Convert.DBNull
            End If
            ' A description of Nothing becomes NULL. The builder declares the parameter as VarChar
            ' of size 60.
            If .DsTipoCorrecaoNotaSaida IsNot Nothing Then
                comando.Parameters("@Ds_TipoCorrecaoNotaSaida").Value = .DsTipoCorrecaoNotaSaida
            Else
                comando.Parameters("@Ds_TipoCorrecaoNotaSaida").Value = Convert.DBNull
            End If
            ' Whichever branch runs, the synchronization flag reaches the parameter unchanged, a
            ' DBNull value staying DBNull.
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With
        Try
            ' The affected row count returned by ExecuteNonQuery is ignored, so an insert that
            ' touches no row raises nothing here.
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    '''  Método responsavel por alterar uma TipoCorrecaoNotaSaida.
    ''' </summary>
    ''' <param name="BDados">Conexao.</param>
    ''' <param name="TipoCorrecaoNotaSaidaBO">Objeto de negócio.</param>
    ''' <remarks>Data de criação:  14/01/2014 
    ''' </remarks>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoCorrecaoNotaSaidaBO As TipoCorrecaoNotaSaidaBO) Implements ITipoCorrecaoNotaSaidaDAL._alterar
        ' Uses the same value mapping as _incluir on the update text, including the key, so a key
        ' of 0 is likewise sent as NULL.
        Dim comando As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
        With TipoCorrecaoNotaSaidaBO
            If .CdTipoCorrecaoNotaSaida <> Nothing Then
                comando.Parameters("@Cd_TipoCorrecaoNotaSaida").Value = .CdTipoCorrecaoNotaSaida
            Else
                comando.Parameters("@Cd_TipoCorrecaoNotaSaida").Value = Convert.DBNull
            End If
            If .DsTipoCorrecaoNotaSaida IsNot Nothing Then
                comando.Parameters("@Ds_TipoCorrecaoNotaSaida").Value = .DsTipoCorrecaoNotaSaida
            Else
                comando.Parameters("@Ds_TipoCorrecaoNotaSaida").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                comando.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                comando.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    '''  Método responsavel por excluir uma TipoCorrecaoNotaSaida.
    ''' </summary>
    ''' <param name="BDados">Conexao.</param>
    ''' <param name="CdTipoCorrecaoNotaSaida">Chave primária.</param>
    ''' <remarks>Data de criação:  14/01/2014 
    ''' </remarks>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoCorrecaoNotaSaida As Integer) Implements ITipoCorrecaoNotaSaidaDAL._excluir
        ' The builder only declares @Cd_TipoCorrecaoNotaSaida, and the key value is assigned on
        ' the next line. Unlike _incluir, a key of 0 is sent as 0, not NULL.
        Dim comando As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdTipoCorrecaoNotaSaida)

        comando.Parameters("@Cd_TipoCorrecaoNotaSaida").Value = CdTipoCorrecaoNotaSaida

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    '''  Método responsavel verificar se um registro já existe no banco de dados.
    ''' </summary>
    ''' <param name="BDados">Conexao.</param>
    ''' <param name="CdTipoCorrecaoNotaSaida">Chave primária.</param>
    ''' <remarks>Data de criação:  14/01/2014 
    ''' </remarks>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoCorrecaoNotaSaida As Integer) As Boolean Implements ITipoCorrecaoNotaSaidaDAL._existe
        ' Answers whether the key yields a non-empty scalar, using the parameter name without
        ' underscore, like _consultar and _obter.
        Dim sql As String
        Dim registroEncontrado As String
        sql = TipoCorrecaoNotaSaidaDALSQL._existeSQLSelect(CdTipoCorrecaoNotaSaida)

        Dim comando As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        If (CdTipoCorrecaoNotaSaida <> 0) Then

            With comando
                .Parameters.Add("@CdTipoCorrecaoNotaSaida", SqlDbType.Int)

                .Parameters.Item("@CdTipoCorrecaoNotaSaida").Value = CdTipoCorrecaoNotaSaida
            End With
        End If

        Try
            ' If the query returns no row, ExecuteScalar gives Nothing, and VB treats Nothing as
            ' equal to String.Empty, so the result is False. A returned value such as 3 converts
            ' to "3" and gives True.
            registroEncontrado = CType(comando.ExecuteScalar(), String)

            If registroEncontrado <> String.Empty Then Return True
            Return False

        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    '''  Método responsável por ler o ultimo id.
    ''' </summary>
    ''' <remarks>Data de criação:  14/01/2014 
    ''' </remarks>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ITipoCorrecaoNotaSaidaDAL._consultarIdentificador
        ' Reads one scalar from the identifier query with no parameters, using the caller's
        ' connection.
        Dim sql As String
        sql = TipoCorrecaoNotaSaidaDALSQL._consultarSQLSelectIdentificador()
        Dim comando As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        Try
            ' A NULL scalar makes CInt raise InvalidCastException, which the general Catch
            ' rethrows unwrapped.
            Return CInt(comando.ExecuteScalar())
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region " Métodos de Integridade de Dados "
    ''' <summary>
    ''' Método reponsável por obter o hashkey de um registro.
    ''' </summary>
    ''' <param name="CdTipoCorrecaoNotaSaida">Chave tabela</param>
    ''' <returns>Retorna o ChecSum de um determinado Registro</returns>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                                      ByRef CdTipoCorrecaoNotaSaida As Integer) As Integer Implements ITipoCorrecaoNotaSaidaDAL._obterNoCheckSum
        ' Returns the stored checksum for one key. A key of 0 binds no parameter, as in
        ' _consultar.
        Dim sql As String
        sql = TipoCorrecaoNotaSaidaDALSQL._obterNoCheckSumSQLSelect(CdTipoCorrecaoNotaSaida)

        Dim comando As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))

        If (CdTipoCorrecaoNotaSaida <> 0) Then
            With comando
                .Parameters.Add("@CdTipoCorrecaoNotaSaida", SqlDbType.Int)
                .Parameters.Item("@CdTipoCorrecaoNotaSaida").Value = CdTipoCorrecaoNotaSaida
            End With
        End If
        Try
            ' A DBNull checksum maps to 0. Otherwise the scalar query is executed again and its
            ' result converted with CInt.
            If IsDBNull(comando.ExecuteScalar) Then
                Return 0
            Else
                Return CInt(comando.ExecuteScalar)
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Método responsável por Atualizar o ChecSum de um determinado Registro
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                                ByRef TipoCorrecaoNotaSaidaBO As TipoCorrecaoNotaSaidaBO) Implements ITipoCorrecaoNotaSaidaDAL._atualizarCheckSumDeRegistroPAF
        ' Only the key is bound, with 0 sent as NULL, so the update text works out the new
        ' checksum from the key alone.
        Dim comando As DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)
        With TipoCorrecaoNotaSaidaBO
            If .CdTipoCorrecaoNotaSaida <> Nothing Then
                comando.Parameters("@Cd_TipoCorrecaoNotaSaida").Value = .CdTipoCorrecaoNotaSaida
            Else
                comando.Parameters("@Cd_TipoCorrecaoNotaSaida").Value = Convert.DBNull
            End If
        End With
        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As Comum.BancoDeDados) Implements ITipoCorrecaoNotaSaidaDAL._atualizarCheckSumDeTabelaPAF
        ' Runs the table-wide checksum update text with no parameters, through a command from
        ' _obterComandoAtualizarCheckSumDeTabelaPAF.
        Dim comando As DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            comando.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the validation query's scalar equals 0. Any other value leaves the
    ''' initial False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As Comum.BancoDeDados) As Boolean Implements ITipoCorrecaoNotaSaidaDAL._validarCheckSumDeTabelaPAF
        Dim sql As String
        sql = TipoCorrecaoNotaSaidaDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim comando As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        Dim validarCheckSum As Boolean = False
        Try
            ' The scalar is compared as an Object against 0 without an explicit conversion, so the
            ' comparison relies on VB late-bound equality.
            If comando.ExecuteScalar = 0 Then
                validarCheckSum = True
            End If

            Return validarCheckSum
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same rule as the table check, True only for a scalar of 0, but for a single row identified
    ''' by the business object's key.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As Comum.BancoDeDados,
                                                   ByRef TipoCorrecaoNotaSaidaBO As TipoCorrecaoNotaSaidaBO) As Boolean Implements ITipoCorrecaoNotaSaidaDAL._validarCheckSumDeRegistroPAF
        Dim sql As String
        sql = TipoCorrecaoNotaSaidaDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim comando As New SqlCommand(sql, CType(BDados.Conexao, SqlConnection))
        Dim validarCheckSum As Boolean
        ' Here the parameter is declared inline, with the same name, type, size and source column
        ' as in the private builders.
        comando.Parameters.Add("@Cd_TipoCorrecaoNotaSaida", SqlDbType.Int, 10, "Cd_TipoCorrecaoNotaSaida")

        With TipoCorrecaoNotaSaidaBO
            If .CdTipoCorrecaoNotaSaida <> Nothing Then
                comando.Parameters("@Cd_TipoCorrecaoNotaSaida").Value = .CdTipoCorrecaoNotaSaida
            Else
                comando.Parameters("@Cd_TipoCorrecaoNotaSaida").Value = Convert.DBNull
            End If

        End With

        Try
            If comando.ExecuteScalar = 0 Then
                validarCheckSum = True
            End If
            Return validarCheckSum
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region " Métodos Privados "

    ''' <summary>
    ''' Prepares but does not execute the insert command. Parameter names carry underscores, unlike
    ''' the query methods above, and each value is filled by the caller of this builder.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String
        sql = TipoCorrecaoNotaSaidaDALSQL._consultarSQLInsert()
        Dim comando As New SqlCommand(sql, CType(conexao, SqlConnection))

        comando.Parameters.Add("@Cd_TipoCorrecaoNotaSaida", SqlDbType.Int, 10, "Cd_TipoCorrecaoNotaSaida")
        comando.Parameters.Add("@Ds_TipoCorrecaoNotaSaida", SqlDbType.VarChar, 60, "Ds_TipoCorrecaoNotaSaida")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Return comando
    End Function

    ''' <summary>
    ''' Declares the same three parameters as the insert builder, so _alterar can reuse the insert's
    ''' value mapping unchanged.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String
        sql = TipoCorrecaoNotaSaidaDALSQL._consultarSQLUpdate()
        Dim comando As New SqlCommand(sql, CType(conexao, SqlConnection))

        comando.Parameters.Add("@Cd_TipoCorrecaoNotaSaida", SqlDbType.Int, 10, "Cd_TipoCorrecaoNotaSaida")
        comando.Parameters.Add("@Ds_TipoCorrecaoNotaSaida", SqlDbType.VarChar, 60, "Ds_TipoCorrecaoNotaSaida")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        Return comando
    End Function

    ''' <summary>
    ''' The key argument is accepted but not bound here, and _excluir assigns the value after this
    ''' returns.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdTipoCorrecaoNotaSaida As Integer) As DbCommand
        Dim sql As String
        sql = TipoCorrecaoNotaSaidaDALSQL._consultarSQLDelete()
        Dim comando As New SqlCommand(sql, CType(conexao, SqlConnection))
        comando.Parameters.Add("@Cd_TipoCorrecaoNotaSaida", SqlDbType.Int, 10, "Cd_TipoCorrecaoNotaSaida")
        Return comando
    End Function

    ''' <summary>
    ''' Declares only the key parameter, which _atualizarCheckSumDeRegistroPAF fills from the
    ''' business object.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String
        sql = TipoCorrecaoNotaSaidaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim comando As New SqlCommand(sql, CType(conexao, SqlConnection))
        comando.Parameters.Add("@Cd_TipoCorrecaoNotaSaida", SqlDbType.Int, 10, "Cd_TipoCorrecaoNotaSaida")
        Return comando
    End Function

    ''' <summary>
    ''' Returns a parameterless command for the table checksum update, bound to the given connection
    ''' but not executed.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand
        Dim sql As String
        sql = TipoCorrecaoNotaSaidaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
        Dim comando As New SqlCommand(sql, CType(conexao, SqlConnection))
        Return comando
    End Function

#End Region

End Class
