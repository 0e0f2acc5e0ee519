' Reads and writes NCM sub-position rows in SQL Server, each keyed by a chapter, position and
' sub-position code. Query methods get their SQL text from NCMSubPosicaoDALSQL, passing it the key
' values. They then bind an @CdNCM... parameter for each key that is not -1. Write methods take a
' command prepared by the builders in the Comandos region, whose parameters are named @Cd_NCM...,
' and fill it from an NCMSubPosicaoBO. Every command runs on BDados.Conexao, which must already be
' open. Every SqlException is rethrown as ExecuteSqlException, with the command and its parameter
' values merged into the message.
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' The members are private, so callers reach them only through INCMSubPosicaoDAL. The value -1 is
''' the shared marker for "no key value" in every method that binds keys, with the exception of
''' _excluir.
''' </summary>
Public Class NCMSubPosicaoDALSqlServer
    Implements INCMSubPosicaoDAL

#Region "Consultas"
    Private Function _consultar( _
            ByRef BDados As BancoDeDados _
            , Optional ByVal CdNCMCapitulo As Int32 = -1 _
            , Optional ByVal CdNCMPosicao As Int32 = -1 _
            , Optional ByVal CdNCMSubPosicao As Int32 = -1 _
    ) As DbDataReader Implements INCMSubPosicaoDAL._consultar

        ' The builder receives the same three values that drive the -1 checks below, so the text
        ' and the bound parameters are decided by the same inputs.
        Dim COMANDO_SQL As String = NCMSubPosicaoDALSQL._consultarSQLSelect(CdNCMCapitulo, CdNCMPosicao, CdNCMSubPosicao)

        Dim cmd As SqlCommand = New SqlCommand(COMANDO_SQL, BDados.Conexao)

        ' Query parameters are named without an underscore (@CdNCMCapitulo). The insert, update
        ' and delete commands use @Cd_NCMCapitulo, so the two naming styles must not be mixed when
        ' editing SQL text.
        If Not CdNCMCapitulo = -1 Then
            With cmd
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If

        If Not CdNCMPosicao = -1 Then
            With cmd
                .Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
                .Parameters("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If

        If Not CdNCMSubPosicao = -1 Then
            With cmd
                .Parameters.Add("@CdNCMSubPosicao", SqlDbType.Int)
                .Parameters("@CdNCMSubPosicao").Value = CdNCMSubPosicao
            End With
        End If

        ' The reader is returned while still open, and the caller must close it. Until then the
        ' connection is tied to this reader and normally cannot run another command unless
        ' multiple active result sets are enabled.
        Try
            Dim dr As SqlDataReader
            dr = cmd.ExecuteReader()
            Return dr
        Catch ex As SqlException
            ' MergeSqlEParametro adds the command and its parameter values to the message, and the
            ' original SqlException is kept as the inner exception.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Function

    ''' <summary>
    ''' Works like _consultar, but all three keys are required and a different SQL builder supplies
    ''' the text. A key passed as -1 is still left unbound. The ByRef keys are only read here, so
    ''' the caller's variables are not changed.
    ''' </summary>
    Private Function _obter( _
            ByRef BDados As BancoDeDados _
            , ByRef CdNCMCapitulo As Int32 _
            , ByRef CdNCMPosicao As Int32 _
            , ByRef CdNCMSubPosicao As Int32 _
    ) As DbDataReader Implements INCMSubPosicaoDAL._obter


        Dim COMANDO_SQL As String = NCMSubPosicaoDALSQL._obterSQLSelect(CdNCMCapitulo, CdNCMPosicao, CdNCMSubPosicao)

        Dim cmd As SqlCommand = New SqlCommand(COMANDO_SQL, BDados.Conexao)

        If Not CdNCMCapitulo = -1 Then
            With cmd
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If

        If Not CdNCMPosicao = -1 Then
            With cmd
                .Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
                .Parameters("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If

        If Not CdNCMSubPosicao = -1 Then
            With cmd
                .Parameters.Add("@CdNCMSubPosicao", SqlDbType.Int)
                .Parameters("@CdNCMSubPosicao").Value = CdNCMSubPosicao
            End With
        End If

        ' As in _consultar, the caller receives an open reader and is responsible for closing it.
        Try
            Dim dr As SqlDataReader
            dr = cmd.ExecuteReader()
            Return dr
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Function
#End Region

#Region "Metodos"
    ''' <summary>
    ''' Fills all four parameters declared by _consultarComandoIncluir, so every placeholder gets a
    ''' value. A key of -1 is written as NULL: for example, CdNCMSubPosicao = -1 inserts NULL into
    ''' Cd_NCMSubPosicao.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados _
            , ByRef NCMSubPosicaoBO As NCMSubPosicaoBO _
    ) Implements INCMSubPosicaoDAL._incluir

        Dim cmd As DbCommand
        With BDados
            cmd = _consultarComandoIncluir(.Conexao)
        End With

        With NCMSubPosicaoBO

            If Not .CdNCMCapitulo = -1 Then
                cmd.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
            Else
                cmd.Parameters("@Cd_NCMCapitulo").Value = Convert.DBNull
            End If

            If Not .CdNCMPosicao = -1 Then
                cmd.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao
            Else
                cmd.Parameters("@Cd_NCMPosicao").Value = Convert.DBNull
            End If

            If Not .CdNCMSubPosicao = -1 Then
                cmd.Parameters("@Cd_NCMSubPosicao").Value = .CdNCMSubPosicao
            Else
                cmd.Parameters("@Cd_NCMSubPosicao").Value = Convert.DBNull
            End If

            ' An IcSincronizado that already holds DBNull is sent as NULL, and any other value is
            ' bound to the Bit parameter as it is.
            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With

        ' The affected-row count is discarded, so an insert that touches no rows and one that
        ' succeeds look the same to the caller.
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Sub

    ''' <summary>
    ''' Binds values exactly as _incluir does, but against the update text. Which parameters select
    ''' the row and which set column values is decided by that SQL text, not here.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados _
            , ByRef NCMSubPosicaoBO As NCMSubPosicaoBO _
    ) Implements INCMSubPosicaoDAL._alterar

        Dim cmd As DbCommand
        With BDados
            cmd = _consultarComandoAtualizar(.Conexao)
        End With

        With NCMSubPosicaoBO
            If Not .CdNCMCapitulo = -1 Then
                cmd.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
            Else
                cmd.Parameters("@Cd_NCMCapitulo").Value = Convert.DBNull
            End If

            If Not .CdNCMPosicao = -1 Then
                cmd.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao
            Else
                cmd.Parameters("@Cd_NCMPosicao").Value = Convert.DBNull
            End If

            If Not .CdNCMSubPosicao = -1 Then
                cmd.Parameters("@Cd_NCMSubPosicao").Value = .CdNCMSubPosicao
            Else
                cmd.Parameters("@Cd_NCMSubPosicao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

        End With

        ' As with the insert, the affected-row count is ignored, so an update that matches no row
        ' raises no error.
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the other methods, no key is checked for -1 here. A -1 is sent to the server as the
    ''' literal value -1 rather than NULL.
    ''' </summary>
    Private Sub _excluir( _
            ByRef BDados As BancoDeDados _
            , ByRef CdNCMCapitulo As Int32 _
            , ByRef CdNCMPosicao As Int32 _
            , ByRef CdNCMSubPosicao As Int32 _
    ) Implements INCMSubPosicaoDAL._excluir

        ' The builder only declares the three @Cd_NCM parameters, and their values are assigned
        ' just below.
        Dim cmd As DbCommand
        With BDados
            cmd = _consultarComandoExcluir(.Conexao, CdNCMCapitulo, CdNCMPosicao, CdNCMSubPosicao)
        End With

        cmd.Parameters("@Cd_NCMCapitulo").Value = CdNCMCapitulo
        cmd.Parameters("@Cd_NCMPosicao").Value = CdNCMPosicao
        cmd.Parameters("@Cd_NCMSubPosicao").Value = CdNCMSubPosicao

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Sub

    ''' <summary>
    ''' Binds keys as _consultar does and runs the query as a scalar. The first column of the first
    ''' row decides the result.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados _
            , ByRef CdNCMCapitulo As Int32 _
            , ByRef CdNCMPosicao As Int32 _
            , ByRef CdNCMSubPosicao As Int32 _
    ) As Boolean Implements INCMSubPosicaoDAL._existe

        Dim COMANDO_SQL As String = NCMSubPosicaoDALSQL._existeSQLSelect(CdNCMCapitulo, CdNCMPosicao, CdNCMSubPosicao)

        Dim cmd As SqlCommand = New SqlCommand(COMANDO_SQL, BDados.Conexao)

        If Not CdNCMCapitulo = -1 Then
            With cmd
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If

        If Not CdNCMPosicao = -1 Then
            With cmd
                .Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
                .Parameters("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If

        If Not CdNCMSubPosicao = -1 Then
            With cmd
                .Parameters.Add("@CdNCMSubPosicao", SqlDbType.Int)
                .Parameters("@CdNCMSubPosicao").Value = CdNCMSubPosicao
            End With
        End If

        Try
            ' The scalar is converted to String. With no rows, ExecuteScalar returns Nothing,
            ' which compares equal to String.Empty, so the method returns False. A row whose first
            ' column is 7 gives "7" and therefore True.
            Dim ret As String = cmd.ExecuteScalar()
            If Not ret = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Function
#End Region

#Region "Outros"
    ''' <summary>
    ''' Runs a parameterless scalar query and converts the result to Int32 on return. A Nothing
    ''' result from an empty result set converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32 Implements INCMSubPosicaoDAL._consultarIdentificador
        Dim COMANDO_SQL As String = NCMSubPosicaoDALSQL._consultarSQLSelectIdentificador()

        Dim cmd As SqlCommand = New SqlCommand(COMANDO_SQL, BDados.Conexao)

        Try
            Return cmd.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Function

    ''' <summary>
    ''' Returns the scalar of the check-sum query for one key set, using the same -1 binding rules
    ''' as _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum( _
            ByRef BDados As BancoDeDados _
            , ByRef CdNCMCapitulo As Int32 _
            , ByRef CdNCMPosicao As Int32 _
            , ByRef CdNCMSubPosicao As Int32 _
    ) As Int32 Implements INCMSubPosicaoDAL._obterNoCheckSum

        Dim COMANDO_SQL As String = NCMSubPosicaoDALSQL._obterNoCheckSumSQLSelect(CdNCMCapitulo, CdNCMPosicao, CdNCMSubPosicao)

        Dim cmd As SqlCommand = New SqlCommand(COMANDO_SQL, BDados.Conexao)

        If Not CdNCMCapitulo = -1 Then
            With cmd
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If

        If Not CdNCMPosicao = -1 Then
            With cmd
                .Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
                .Parameters("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If

        If Not CdNCMSubPosicao = -1 Then
            With cmd
                .Parameters.Add("@CdNCMSubPosicao", SqlDbType.Int)
                .Parameters("@CdNCMSubPosicao").Value = CdNCMSubPosicao
            End With
        End If

        Try
            ' A DBNull result gives 0, and so does Nothing, because it passes the IsDBNull test
            ' and then converts to 0. Any other value is converted to Int32 on return.
            If Not IsDBNull(cmd.ExecuteScalar()) Then
                Return cmd.ExecuteScalar()
            Else
                Return 0
            End If


        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Function

    ''' <summary>
    ''' Recomputes the stored check-sum for the single row identified by the keys in the BO. A -1
    ''' key is mapped to NULL, as in _incluir, and IcSincronizado plays no part.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados _
            , ByRef NCMSubPosicaoBO As NCMSubPosicaoBO _
    ) Implements INCMSubPosicaoDAL._atualizarCheckSumDeRegistroPAF

        Dim cmd As DbCommand
        With BDados
            cmd = _obterComandoCheckSumDeRegistroPAF(.Conexao)
        End With

        With NCMSubPosicaoBO
            If Not .CdNCMCapitulo = -1 Then
                cmd.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
            Else
                cmd.Parameters("@Cd_NCMCapitulo").Value = Convert.DBNull
            End If

            If Not .CdNCMPosicao = -1 Then
                cmd.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao
            Else
                cmd.Parameters("@Cd_NCMPosicao").Value = Convert.DBNull
            End If

            If Not .CdNCMSubPosicao = -1 Then
                cmd.Parameters("@Cd_NCMSubPosicao").Value = .CdNCMSubPosicao
            Else
                cmd.Parameters("@Cd_NCMSubPosicao").Value = Convert.DBNull
            End If

        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Sub

    ''' <summary>
    ''' Updates the table-level check-sum through a command that has no parameters, so the SQL text
    ''' it uses must contain no placeholders.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados _
    ) Implements INCMSubPosicaoDAL._atualizarCheckSumDeTabelaPAF

        Dim cmd As DbCommand
        With BDados
            cmd = _obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)
        End With

        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the scalar equals 0. For example, a scalar of 3 gives False.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF( _
            ByRef BDados As BancoDeDados _
    ) As Boolean Implements INCMSubPosicaoDAL._validarCheckSumDeTabelaPAF

        Dim COMANDO_SQL As String = NCMSubPosicaoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

        Dim cmd As SqlCommand = New SqlCommand(COMANDO_SQL, BDados.Conexao)
        Dim Result As Boolean = False
        Try
            If cmd.ExecuteScalar = 0 Then
                Result = True
            End If
            Return Result
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try
    End Function

    Private Function _validarCheckSumDeRegistroPAF( _
            ByRef BDados As BancoDeDados _
            , ByRef NCMSubPosicaoBO As NCMSubPosicaoBO _
    ) As Boolean Implements INCMSubPosicaoDAL._validarCheckSumDeRegistroPAF

        Dim COMANDO_SQL As String = NCMSubPosicaoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

        Dim cmd As SqlCommand = New SqlCommand(COMANDO_SQL, BDados.Conexao)

        With NCMSubPosicaoBO
            If Not .CdNCMCapitulo = -1 Then
                cmd.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
                cmd.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
            End If
            If Not .CdNCMPosicao = -1 Then
                cmd.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
                cmd.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao
            End If
            If Not .CdNCMSubPosicao = -1 Then
                cmd.Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")
                cmd.Parameters("@Cd_NCMSubPosicao").Value = .CdNCMSubPosicao
            End If
        End With

        ' Result starts as False, the default for Boolean, so any non-zero scalar leaves it False.
        Dim Result As Boolean
        Try
            If cmd.ExecuteScalar = 0 Then
                Result = True
            End If
            Return Result
        Catch ex As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
        Catch ex2 As Exception
            Throw ex2
        End Try
    End Function
#End Region

#Region "Comandos"
    ''' <summary>
    ''' Declares the four insert parameters without values; _incluir fills them. The size arguments
    ''' 10 and 6 do not limit fixed-length Int and Bit values. The last argument only names a source
    ''' column.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim COMANDO_SQL As String = NCMSubPosicaoDALSQL._consultarSQLInsert()

        Dim cmd As SqlCommand = New SqlCommand(COMANDO_SQL, conexao)

        cmd.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
        cmd.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
        cmd.Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")

        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")


        Return cmd
    End Function

    ''' <summary>
    ''' Declares the same four parameters as the insert builder. _alterar relies on the names
    ''' matching exactly.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim COMANDO_SQL As String = NCMSubPosicaoDALSQL._consultarSQLUpdate()

        Dim cmd As SqlCommand = New SqlCommand(COMANDO_SQL, conexao)

        cmd.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
        cmd.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
        cmd.Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")


        cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")

        Return cmd
    End Function

    ''' <summary>
    ''' Only the three key parameters are declared here, and _excluir assigns their values after
    ''' this returns.
    ''' </summary>
    Private Function _consultarComandoExcluir( _
            ByRef conexao As DbConnection _
            , ByRef CdNCMCapitulo As Int32 _
            , ByRef CdNCMPosicao As Int32 _
            , ByRef CdNCMSubPosicao As Int32 _
    ) As DbCommand

        Dim COMANDO_SQL As String = NCMSubPosicaoDALSQL._consultarSQLDelete()

        Dim cmd As SqlCommand = New SqlCommand(COMANDO_SQL, conexao)

        cmd.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
        cmd.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
        cmd.Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")

        Return cmd
    End Function

    ''' <summary>
    ''' Declares only the three key parameters for the per-row check-sum update, with no
    ''' IcSincronizado. This matches what _atualizarCheckSumDeRegistroPAF fills.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        Dim COMANDO_SQL As String = NCMSubPosicaoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim cmd As SqlCommand = New SqlCommand(COMANDO_SQL, conexao)

        cmd.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
        cmd.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
        cmd.Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")

        Return cmd
    End Function

    ''' <summary>
    ''' Returns the command with no parameters declared, because _atualizarCheckSumDeTabelaPAF
    ''' executes it without binding anything.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        Dim COMANDO_SQL As String = NCMSubPosicaoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Return New SqlCommand(COMANDO_SQL, conexao)
    End Function

#End Region

End Class
