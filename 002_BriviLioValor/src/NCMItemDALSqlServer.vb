' Reads and writes rows of an NCM item table on SQL Server, each row keyed by four integer codes
' (capitulo, item, posicao, subposicao) and carrying a synchronized flag. Every operation gets its
' SQL text from NCMItemDALSQL, builds a SqlCommand on the connection held by the BancoDeDados
' argument, binds the codes as parameters and runs it. Any SqlException is wrapped in
' ExecuteSqlException, with a message built from the command and the error. The value -1 marks a
' code as absent everywhere: read methods then leave that parameter out, and the insert and update
' methods send DBNull. The class also runs the per-row and whole-table checksum update and
' validation statements that NCMItemDALSQL provides.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Data.OleDb
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Comum.Modelos

''' <summary>
''' Every member is Private, and the public ones implement INCMItemDAL, so callers reach them only
''' through an INCMItemDAL reference, never through a variable typed as this class. The connection
''' in BDados must already be open, because SqlCommand execution requires it and nothing here opens
''' it.
''' </summary>
Public Class NCMItemDALSqlServer
    Implements INCMItemDAL

#Region "CONSULTAR"

    ''' <summary>
    ''' Returns an open SqlDataReader over the rows matching whichever codes are not -1. Every
    ''' argument defaults to -1, so a call with only BDados binds no filter parameters at all. The
    ''' reader keeps the connection busy until the caller closes it, so the caller owns it and must
    ''' close it before running another command on the same connection, unless the connection allows
    ''' multiple active result sets.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdNCMCapitulo As Integer = -1, Optional ByVal CdNCMItem As Integer = -1, Optional ByVal CdNCMPosicao As Integer = -1, Optional ByVal CdNCMSubPosicao As Integer = -1) As DbDataReader Implements INCMItemDAL._consultar

        ' The text is built from the same four values, so its placeholders must stay in step with
        ' the parameters added below. Those names have no underscore (@CdNCMCapitulo), unlike the
        ' write commands, which use @Cd_NCMCapitulo.
        Dim Consulta As String = NCMItemDALSQL._consultarSQLSelect(CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubPosicao)

        ' BDados.Conexao is used as given and is neither opened nor closed here, so the
        ' connection's lifetime belongs to the caller.
        Dim Comando As SqlCommand = New SqlCommand(Consulta, BDados.Conexao)

        ' -1 means no filter on this code. For example, CdNCMCapitulo = 84 with the other three at
        ' -1 adds only @CdNCMCapitulo = 84, and a real code of -1 can therefore never be searched
        ' for.
        If CdNCMCapitulo <> -1 Then
            With Comando
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If
        If CdNCMItem <> -1 Then
            With Comando
                .Parameters.Add("@CdNCMItem", SqlDbType.Int)
                .Parameters("@CdNCMItem").Value = CdNCMItem
            End With
        End If
        If CdNCMPosicao <> -1 Then
            With Comando
                .Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
                .Parameters("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If
        If CdNCMSubPosicao <> -1 Then
            With Comando
                .Parameters.Add("@CdNCMSubPosicao", SqlDbType.Int)
                .Parameters("@CdNCMSubPosicao").Value = CdNCMSubPosicao
            End With
        End If


        Dim Resultado As SqlDataReader
        Try
            ' Failures other than SqlException, such as the InvalidOperationException from a
            ' closed connection or one that already has an open reader, fall to the generic catch
            ' and propagate unwrapped.
            Resultado = Comando.ExecuteReader
            Return (Resultado)
        Catch ex As SqlException
            ' Only SqlException is wrapped. MergeSqlEParametro is handed both the command and the
            ' error to build the new message, and the original exception is kept as the inner
            ' exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "OBTER"

    ''' <summary>
    ''' Filters and binds exactly as _consultar does, but against the text from _obterSQLSelect and
    ''' with all four codes required as arguments. Passing -1 still drops that filter, and the
    ''' caller must close the returned reader.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As DbDataReader Implements INCMItemDAL._obter

        Dim Consulta As String = NCMItemDALSQL._obterSQLSelect(CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubPosicao)

        Dim Comando As SqlCommand = New SqlCommand(Consulta, BDados.Conexao)

        If CdNCMCapitulo <> -1 Then
            With Comando
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If
        If CdNCMItem <> -1 Then
            With Comando
                .Parameters.Add("@CdNCMItem", SqlDbType.Int)
                .Parameters("@CdNCMItem").Value = CdNCMItem
            End With
        End If
        If CdNCMPosicao <> -1 Then
            With Comando
                .Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
                .Parameters("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If
        If CdNCMSubPosicao <> -1 Then
            With Comando
                .Parameters.Add("@CdNCMSubPosicao", SqlDbType.Int)
                .Parameters("@CdNCMSubPosicao").Value = CdNCMSubPosicao
            End With
        End If

        Dim Resultado As SqlDataReader
        Try
            Resultado = Comando.ExecuteReader
            Return (Resultado)
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "INCLUIR"

    ''' <summary>
    ''' Inserts one row from the business object. _consultarComandoIncluir creates a fresh command
    ''' on each call with all five parameters already declared, so this method assigns values only.
    ''' Every declared parameter always receives either the property value or DBNull.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef NCMItemBO As NCMItemBO) Implements INCMItemDAL._incluir

        Dim ComandoIncluir As DbCommand
        ComandoIncluir = _consultarComandoIncluir(BDados.Conexao)

        With NCMItemBO

            ' A code of -1 is stored as NULL, not as -1. For example, CdNCMSubPosicao = -1 writes
            ' NULL into that column, so the insert works only where the column accepts NULL.
            If Not (.CdNCMCapitulo = -1) Then
                ComandoIncluir.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
            Else
                ComandoIncluir.Parameters("@Cd_NCMCapitulo").Value = Convert.DBNull
            End If
            If Not (.CdNCMItem = -1) Then
                ComandoIncluir.Parameters("@Cd_NCMItem").Value = .CdNCMItem
            Else
                ComandoIncluir.Parameters("@Cd_NCMItem").Value = Convert.DBNull
            End If
            If Not (.CdNCMPosicao = -1) Then
                ComandoIncluir.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao
            Else
                ComandoIncluir.Parameters("@Cd_NCMPosicao").Value = Convert.DBNull
            End If
            If Not (.CdNCMSubPosicao = -1) Then
                ComandoIncluir.Parameters("@Cd_NCMSubPosicao").Value = .CdNCMSubPosicao
            Else
                ComandoIncluir.Parameters("@Cd_NCMSubPosicao").Value = Convert.DBNull
            End If
            ' IcSincronizado is tested with IsDBNull instead of against -1. A property holding
            ' DBNull.Value becomes SQL NULL, and any other value is passed to the Bit parameter as
            ' it is.
            If Not (IsDBNull(.IcSincronizado)) Then
                ComandoIncluir.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                ComandoIncluir.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With

        Try
            ' The affected-row count returned by ExecuteNonQuery is discarded, so the caller gets
            ' no sign of how many rows the statement changed.
            ComandoIncluir.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(ComandoIncluir, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "ALTERAR"

    ''' <summary>
    ''' Updates a row using the same value mapping as _incluir: -1 codes and a DBNull IcSincronizado
    ''' become SQL NULL. Which row changes and which columns are set is decided by the text from
    ''' _consultarSQLUpdate; this method binds all five parameters on every call.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef NCMItemBO As NCMItemBO) Implements INCMItemDAL._alterar

        Dim ComandoAlterar As DbCommand
        ComandoAlterar = _consultarComandoAtualizar(BDados.Conexao)

        With NCMItemBO

            If Not (.CdNCMCapitulo = -1) Then
                ComandoAlterar.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
            Else
                ComandoAlterar.Parameters("@Cd_NCMCapitulo").Value = Convert.DBNull
            End If
            If Not (.CdNCMItem = -1) Then
                ComandoAlterar.Parameters("@Cd_NCMItem").Value = .CdNCMItem
            Else
                ComandoAlterar.Parameters("@Cd_NCMItem").Value = Convert.DBNull
            End If
            If Not (.CdNCMPosicao = -1) Then
                ComandoAlterar.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao
            Else
                ComandoAlterar.Parameters("@Cd_NCMPosicao").Value = Convert.DBNull
            End If
            If Not (.CdNCMSubPosicao = -1) Then
                ComandoAlterar.Parameters("@Cd_NCMSubPosicao").Value = .CdNCMSubPosicao
            Else
                ComandoAlterar.Parameters("@Cd_NCMSubPosicao").Value = Convert.DBNull
            End If
            If Not (IsDBNull(.IcSincronizado)) Then
                ComandoAlterar.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                ComandoAlterar.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
        End With

        Try
            ' As with the insert, the updated-row count is discarded, so nothing here reports a
            ' key that matched no row.
            ComandoAlterar.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(ComandoAlterar, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "EXCLUIR"

    ''' <summary>
    ''' Deletes by the four codes. Unlike the insert and update, no -1 check is made: each code is
    ''' bound exactly as given, so -1 reaches the server as the integer -1, not as NULL.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) Implements INCMItemDAL._excluir

        Dim ComandoExcluir As DbCommand
        ComandoExcluir = _consultarComandoExcluir(BDados.Conexao, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubPosicao)

        ' The builder has already declared these four parameters, so only values are set here. The
        ' names must match the ones declared in _consultarComandoExcluir exactly.
        ComandoExcluir.Parameters("@Cd_NCMCapitulo").Value = CdNCMCapitulo
        ComandoExcluir.Parameters("@Cd_NCMItem").Value = CdNCMItem
        ComandoExcluir.Parameters("@Cd_NCMPosicao").Value = CdNCMPosicao
        ComandoExcluir.Parameters("@Cd_NCMSubPosicao").Value = CdNCMSubPosicao

        Try
            ComandoExcluir.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(ComandoExcluir, ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

#End Region

#Region "EXISTE"

    ''' <summary>
    ''' Reports whether the query from _existeSQLSelect returns a non-empty first value. Its
    ''' parameters follow the same -1 omission rule as _consultar.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As Boolean Implements INCMItemDAL._existe

        Dim Consulta As String = NCMItemDALSQL._existeSQLSelect(CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubPosicao)

        Dim Comando As SqlCommand = New SqlCommand(Consulta, BDados.Conexao)

        If CdNCMCapitulo <> -1 Then
            With Comando
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If
        If CdNCMItem <> -1 Then
            With Comando
                .Parameters.Add("@CdNCMItem", SqlDbType.Int)
                .Parameters("@CdNCMItem").Value = CdNCMItem
            End With
        End If
        If CdNCMPosicao <> -1 Then
            With Comando
                .Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
                .Parameters("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If
        If CdNCMSubPosicao <> -1 Then
            With Comando
                .Parameters.Add("@CdNCMSubPosicao", SqlDbType.Int)
                .Parameters("@CdNCMSubPosicao").Value = CdNCMSubPosicao
            End With
        End If

        Dim Resultado As String
        Try
            ' ExecuteScalar returns the first column of the first row as an Object, which is
            ' converted implicitly to String. With no rows it returns Nothing, which VB treats as
            ' equal to String.Empty, so the result is False; a value such as 12 becomes "12" and
            ' gives True.
            Resultado = Comando.ExecuteScalar()
            If Resultado <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

#End Region

#Region "CONSULTAR IDENTIFICADOR"

    ''' <summary>
    ''' Runs the text from _consultarSQLSelectIdentificador with no parameters and converts the
    ''' single scalar result to Integer. If no row comes back, the Nothing from ExecuteScalar
    ''' converts to 0.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements INCMItemDAL._consultarIdentificador

        Dim Consulta As String = NCMItemDALSQL._consultarSQLSelectIdentificador()

        Dim Comando As SqlCommand = New SqlCommand(Consulta, BDados.Conexao)

        Dim Resultado As Integer
        Try
            Resultado = Comando.ExecuteScalar
            Return Resultado
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

#End Region

#Region "OBTER NO CHECKSUM"

    ''' <summary>
    ''' Returns the scalar result of the query from _obterNoCheckSumSQLSelect as an Integer, or 0
    ''' when that result is NULL. Its parameters follow the -1 omission rule of _consultar.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As Integer Implements INCMItemDAL._obterNoCheckSum

        Dim Consulta As String = NCMItemDALSQL._obterNoCheckSumSQLSelect(CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubPosicao)

        Dim Comando As SqlCommand = New SqlCommand(Consulta, BDados.Conexao)

        If CdNCMCapitulo <> -1 Then
            With Comando
                .Parameters.Add("@CdNCMCapitulo", SqlDbType.Int)
                .Parameters("@CdNCMCapitulo").Value = CdNCMCapitulo
            End With
        End If
        If CdNCMItem <> -1 Then
            With Comando
                .Parameters.Add("@CdNCMItem", SqlDbType.Int)
                .Parameters("@CdNCMItem").Value = CdNCMItem
            End With
        End If
        If CdNCMPosicao <> -1 Then
            With Comando
                .Parameters.Add("@CdNCMPosicao", SqlDbType.Int)
                .Parameters("@CdNCMPosicao").Value = CdNCMPosicao
            End With
        End If
        If CdNCMSubPosicao <> -1 Then
            With Comando
                .Parameters.Add("@CdNCMSubPosicao", SqlDbType.Int)
                .Parameters("@CdNCMSubPosicao").Value = CdNCMSubPosicao
            End With
        End If

        Dim Resultado As Integer
        Try
            ' The query runs twice: once to test for DBNull and again to read the value, so the
            ' number returned comes from the second run. A NULL result returns 0, and so does an
            ' empty result, because its Nothing is not DBNull but converts to 0. A value of 4521
            ' returns 4521.
            If IsDBNull(Comando.ExecuteScalar) Then
                Return 0
            End If
            Resultado = Comando.ExecuteScalar()
            Return Resultado
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "CHECKSUM DE REGISTRO DO PAF ATUALIZAR"

    ''' <summary>
    ''' Runs the update text from _selectUpDateCheckSumDeRegistroPAFSQL for the row identified by
    ''' the object's four codes, mapping -1 to NULL as _incluir does. IcSincronizado is not bound,
    ''' because this command declares only the four key parameters.
    ''' </summary>
    Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMItemBO As NCMItemBO) Implements INCMItemDAL._atualizarCheckSumDeRegistroPAF

        Dim ComandoIncluir As DbCommand
        ' The builder returns a new command with the four key parameters declared but no values,
        ' so every one of them must be assigned below before execution.
        ComandoIncluir = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

        With NCMItemBO

            If Not (.CdNCMCapitulo = -1) Then
                ComandoIncluir.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
            Else
                ComandoIncluir.Parameters("@Cd_NCMCapitulo").Value = Convert.DBNull
            End If
            If Not (.CdNCMItem = -1) Then
                ComandoIncluir.Parameters("@Cd_NCMItem").Value = .CdNCMItem
            Else
                ComandoIncluir.Parameters("@Cd_NCMItem").Value = Convert.DBNull
            End If
            If Not (.CdNCMPosicao = -1) Then
                ComandoIncluir.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao
            Else
                ComandoIncluir.Parameters("@Cd_NCMPosicao").Value = Convert.DBNull
            End If
            If Not (.CdNCMSubPosicao = -1) Then
                ComandoIncluir.Parameters("@Cd_NCMSubPosicao").Value = .CdNCMSubPosicao
            Else
                ComandoIncluir.Parameters("@Cd_NCMSubPosicao").Value = Convert.DBNull
            End If
        End With

        Try
            ComandoIncluir.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(ComandoIncluir, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "CHECKSUM DE TABELA DO PAF ATUALIZAR"

    ''' <summary>
    ''' Runs the table-level update text with no parameters. It reads nothing from a business object
    ''' and discards the affected-row count.
    ''' </summary>
    Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements INCMItemDAL._atualizarCheckSumDeTabelaPAF

        Dim ComandoIncluir As DbCommand
        ComandoIncluir = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

        Try
            ComandoIncluir.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(ComandoIncluir, ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

#End Region

#Region "CHECKSUM DE TABELA DO PAF VALIDAR"

    ''' <summary>
    ''' Returns True only when the scalar from _selectValidarCheckSumDeTabelaPAFSQL compares equal
    ''' to 0. For example, 0 gives True and 7 gives False. The comparison between the Object result
    ''' and 0 is late-bound and relies on VB's implicit conversion of the returned value.
    ''' </summary>
    Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements INCMItemDAL._validarCheckSumDeTabelaPAF

        Dim Sql As String
        Sql = NCMItemDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
        Dim Comando As SqlCommand = New SqlCommand(Sql, BDados.Conexao)

        Dim validarChek As Boolean = False
        Try
            If Comando.ExecuteScalar = 0 Then
                validarChek = True
            End If
            Return validarChek
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

#End Region

#Region "CHECKSUM DE REGISTRO DE PAF VALIDAR"

    ''' <summary>
    ''' Validates a single row by its four codes, using the same rule as the table check: True only
    ''' when the result equals 0. Its parameters are declared inline here instead of in a separate
    ''' builder.
    ''' </summary>
    Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NCMItemBO As NCMItemBO) As Boolean Implements INCMItemDAL._validarCheckSumDeRegistroPAF

        Dim Sql As String
        Sql = NCMItemDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
        Dim Comando As SqlCommand = New SqlCommand(Sql, BDados.Conexao)

        Comando.Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
        Comando.Parameters.Add("@Cd_NCMItem", SqlDbType.Int, 10, "Cd_NCMItem")
        Comando.Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
        Comando.Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")

        With NCMItemBO
            ' Unlike the write methods, a -1 code leaves this parameter's Value unassigned instead
            ' of setting DBNull. A real code is bound normally.
            If Not (.CdNCMCapitulo = -1) Then
                Comando.Parameters("@Cd_NCMCapitulo").Value = .CdNCMCapitulo
            End If
            If Not (.CdNCMItem = -1) Then
                Comando.Parameters("@Cd_NCMItem").Value = .CdNCMItem
            End If
            If Not (.CdNCMPosicao = -1) Then
                Comando.Parameters("@Cd_NCMPosicao").Value = .CdNCMPosicao
            End If
            If Not (.CdNCMSubPosicao = -1) Then
                Comando.Parameters("@Cd_NCMSubPosicao").Value = .CdNCMSubPosicao
            End If
        End With

        Dim validarChek As Boolean = False
        Try
            If Comando.ExecuteScalar = 0 Then
                validarChek = True
            End If
            Return validarChek
        Catch ex As SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(Comando, ex), ex)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

#End Region

#Region "Comandos"

#Region "Comando Incluir"

    ''' <summary>
    ''' Builds the insert command with five parameters declared and no values; _incluir assigns
    ''' every value before running it. The declared return type is DbCommand, but the object is
    ''' always a SqlCommand, which matches the SqlException handling in the callers.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim Consulta As String = NCMItemDALSQL._consultarSQLInsert()


        Dim Comando As New SqlCommand(Consulta, conexao)

        With Comando
            ' The last argument names a source column, which only a data adapter reads. These
            ' commands are executed directly, so only the parameter name and type matter here, and
            ' the names must match the placeholders in the insert text.
            .Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
            .Parameters.Add("@Cd_NCMItem", SqlDbType.Int, 10, "Cd_NCMItem")
            .Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
            .Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With

        Return Comando
    End Function

#End Region

#Region "Comando Atualizar"

    ''' <summary>
    ''' Declares the same five parameters as the insert builder, paired with the update text.
    ''' _alterar relies on these exact names, so renaming one here needs the same change there and
    ''' in the SQL text.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim Consulta As String = NCMItemDALSQL._consultarSQLUpdate()

        Dim Comando As New SqlCommand(Consulta, conexao)

        With Comando
            .Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
            .Parameters.Add("@Cd_NCMItem", SqlDbType.Int, 10, "Cd_NCMItem")
            .Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
            .Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        End With

        Return Comando
    End Function

#End Region

#Region "Comando Excluir"

    ''' <summary>
    ''' Declares the four key parameters for the delete text, and _excluir then fills in their
    ''' values. Adding a key column would mean changing the declarations here, the assignments in
    ''' _excluir and the SQL text together.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As DbCommand

        Dim Consulta As String = NCMItemDALSQL._consultarSQLDelete()

        Dim Comando As New SqlCommand(Consulta, conexao)

        With Comando
            .Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
            .Parameters.Add("@Cd_NCMItem", SqlDbType.Int, 10, "Cd_NCMItem")
            .Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
            .Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")
        End With
        Return Comando

    End Function

#End Region

#Region "COMANDO CHECKSUM DE REGISTRO DO PAF"

    ''' <summary>
    ''' Declares the four key parameters for the per-row checksum update.
    ''' _atualizarCheckSumDeRegistroPAF assigns their values and uses DBNull for -1 codes.
    ''' </summary>
    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As DbCommand

        Dim SqlUpDate As String
        SqlUpDate = NCMItemDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

        Dim comandoUpdate As New SqlCommand(SqlUpDate, conexao)

        With comandoUpdate
            .Parameters.Add("@Cd_NCMCapitulo", SqlDbType.Int, 10, "Cd_NCMCapitulo")
            .Parameters.Add("@Cd_NCMItem", SqlDbType.Int, 10, "Cd_NCMItem")
            .Parameters.Add("@Cd_NCMPosicao", SqlDbType.Int, 10, "Cd_NCMPosicao")
            .Parameters.Add("@Cd_NCMSubPosicao", SqlDbType.Int, 10, "Cd_NCMSubPosicao")
        End With

        Return comandoUpdate
    End Function

#End Region

#Region "COMANDO TUALIZARCHECKSUMDETABELAPAFCKSUMDEREGISTROPAF"

    ''' <summary>
    ''' Wraps the table-level checksum update text in a command with no parameters, so that text
    ''' must not refer to any.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As DbCommand

        Dim SqlUpDate As String
        SqlUpDate = NCMItemDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

        Dim comandoUpdate As New SqlCommand(SqlUpDate, conexao)
        Return (comandoUpdate)
    End Function

#End Region

#End Region


End Class
