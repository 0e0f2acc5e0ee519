' Writes the records of an EDI file to SQL Server and reads back identifiers, checksums, duplicate
' checks and validation findings. The records are the file header, its sales summaries, the
' receipts and adjustments under each summary, and TEF extract rows. Most operations pair a
' private builder with a public method. The builder fetches SQL text from ExtratoEDIDALSqlServer
' or AjusteEDIDALSQL and declares typed parameters; the public method fills them by name from a
' business object and executes on the caller's connection. Keys flow downward: receipts and
' adjustments copy the file id from the header and other keys from the summary, so those objects
' must hold their ids before child rows are inserted.
#Region "Imports"
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Comum

Imports System.Data.SqlClient
Imports BriviLio.Valor.Controlador.TelaPrincipal
#End Region

''' <summary>
''' Has no fields, so each call stands alone. Every command is created on BDados.Conexao at call
''' time and dropped when the method returns. That connection must already be open, because
''' executing a SqlCommand on a closed connection raises InvalidOperationException. Opening and
''' closing it is left to whoever owns the BancoDeDados.
''' </summary>
Public Class ExtratoEDIDAL
    Implements IExtratoEDIDAL


    ''' <summary>
    ''' Inserts one EDI file header row. The command comes from _consultarComandoIncluirArquivoEDI,
    ''' which must already have declared every parameter name assigned below. Looking up a name the
    ''' builder did not add throws before any SQL runs, and outside the Try, so that error is not
    ''' wrapped. Each value is copied from ArquivoEDIBO with a per-field null rule, then the command
    ''' runs. ArquivoEDIBO is passed ByRef but is only read here.
    ''' </summary>
    Public Sub _incluirArquivoEDI(ByRef BDados As BancoDeDados, ByRef ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO) Implements IExtratoEDIDAL._incluirArquivoEDI

        '// Obtém o comando de inserção
        Dim _comando As Common.DbCommand = Me._consultarComandoIncluirArquivoEDI(BDados.Conexao)

        '// Atualiza os parâmetros do comando antes de executá-lo
        With ArquivoEDIBO
            ' Text fields fall back to String.Empty rather than DBNull, so a missing establishment
            ' code is stored as an empty string. A non-null value, including an empty one, is
            ' passed through unchanged.
            If (Not ArquivoEDIBO.DsCodigoEstabelecimento Is Nothing) Then _comando.Parameters("@DsCodigoEstabelecimento").Value = ArquivoEDIBO.DsCodigoEstabelecimento Else _comando.Parameters("@DsCodigoEstabelecimento").Value = String.Empty
            If (Not ArquivoEDIBO.DsUsoAdministradoraCartao Is Nothing) Then _comando.Parameters("@DsUsoAdministradoraCartao").Value = ArquivoEDIBO.DsUsoAdministradoraCartao Else _comando.Parameters("@DsUsoAdministradoraCartao").Value = String.Empty
            If (Not ArquivoEDIBO.NmArquivo Is Nothing) Then _comando.Parameters("@NmArquivo").Value = ArquivoEDIBO.NmArquivo Else _comando.Parameters("@NmArquivo").Value = String.Empty
            ' In Visual Basic, comparing with Nothing compares against the type's default value. A
            ' Date left at its default, DateTime.MinValue, is therefore sent as DBNull rather than
            ' as that date. A DateTime parameter could not carry it anyway, since SQL Server's
            ' datetime range starts in 1753 and sending year 1 overflows.
            If (ArquivoEDIBO.DtEmissao <> Nothing) Then _comando.Parameters("@DtEmissao").Value = ArquivoEDIBO.DtEmissao Else _comando.Parameters("@DtEmissao").Value = DBNull.Value
            If (ArquivoEDIBO.HrInicioImportacao <> Nothing) Then _comando.Parameters("@HrInicioImportacao").Value = ArquivoEDIBO.HrInicioImportacao Else _comando.Parameters("@HrInicioImportacao").Value = DBNull.Value
            ' The same default comparison applies to numbers: an IdAdministradoraCartao of 0
            ' equals Nothing and is sent as DBNull, while 5 is sent as 5. A real value of 0 cannot
            ' be stored through this path.
            If (ArquivoEDIBO.IdAdministradoraCartao <> Nothing) Then _comando.Parameters("@IdAdministradoraCartao").Value = ArquivoEDIBO.IdAdministradoraCartao Else _comando.Parameters("@IdAdministradoraCartao").Value = DBNull.Value
            ' Fields tested with IsDBNull are passed through unless the property itself holds
            ' DBNull. A 0 here is sent as 0, unlike the fields above that are compared with
            ' Nothing.
            If (Not IsDBNull(ArquivoEDIBO.IdArquivoEDI)) Then _comando.Parameters("@IdArquivoEDI").Value = ArquivoEDIBO.IdArquivoEDI Else _comando.Parameters("@IdArquivoEDI").Value = DBNull.Value
            If (Not ArquivoEDIBO.NmEmpresa Is Nothing) Then _comando.Parameters("@NmEmpresa").Value = ArquivoEDIBO.NmEmpresa Else _comando.Parameters("@NmEmpresa").Value = String.Empty
            If (ArquivoEDIBO.NoEstabelecimento <> Nothing) Then _comando.Parameters("@NoEstabelecimento").Value = ArquivoEDIBO.NoEstabelecimento Else _comando.Parameters("@NoEstabelecimento").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.NoSequenciaArquivo)) Then _comando.Parameters("@NoSequenciaArquivo").Value = ArquivoEDIBO.NoSequenciaArquivo Else _comando.Parameters("@NoSequenciaArquivo").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.NoTipoMovimento)) Then _comando.Parameters("@NoTipoMovimento").Value = ArquivoEDIBO.NoTipoMovimento Else _comando.Parameters("@NoTipoMovimento").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.QtComprovanteVendaAcatado)) Then _comando.Parameters("@QtComprovanteVendaAcatado").Value = ArquivoEDIBO.QtComprovanteVendaAcatado Else _comando.Parameters("@QtComprovanteVendaAcatado").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.QtComprovanteVendaRejeitado)) Then _comando.Parameters("@QtComprovanteVendaRejeitado").Value = ArquivoEDIBO.QtComprovanteVendaRejeitado Else _comando.Parameters("@QtComprovanteVendaRejeitado").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.QtRegistros)) Then _comando.Parameters("@QtRegistros").Value = ArquivoEDIBO.QtRegistros Else _comando.Parameters("@QtRegistros").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.VlTotalBruto)) Then _comando.Parameters("@VlTotalBruto").Value = ArquivoEDIBO.VlTotalBruto Else _comando.Parameters("@VlTotalBruto").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.VlTotalDesconto)) Then _comando.Parameters("@VlTotalDesconto").Value = ArquivoEDIBO.VlTotalDesconto Else _comando.Parameters("@VlTotalDesconto").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.VlTotalGorjeta)) Then _comando.Parameters("@VlTotalGorjeta").Value = ArquivoEDIBO.VlTotalGorjeta Else _comando.Parameters("@VlTotalGorjeta").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.VlTotalLiquido)) Then _comando.Parameters("@VlTotalLiquido").Value = ArquivoEDIBO.VlTotalLiquido Else _comando.Parameters("@VlTotalLiquido").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.VlTotalParceladoSemJuros)) Then _comando.Parameters("@VlTotalParceladoSemJuros").Value = ArquivoEDIBO.VlTotalParceladoSemJuros Else _comando.Parameters("@VlTotalParceladoSemJuros").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.VlTotalRejeitado)) Then _comando.Parameters("@VlTotalRejeitado").Value = ArquivoEDIBO.VlTotalRejeitado Else _comando.Parameters("@VlTotalRejeitado").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.VlTotalRotativo)) Then _comando.Parameters("@VlTotalRotativo").Value = ArquivoEDIBO.VlTotalRotativo Else _comando.Parameters("@VlTotalRotativo").Value = DBNull.Value
        End With

        ' A timeout of 420 seconds (7 minutes) replaces the SqlCommand default of 30 seconds for
        ' this statement only.
        Try
            '// Executa o comando SQL
            _comando.CommandTimeout = 420
            ' The affected-row count is discarded, so the method reports success whenever SQL
            ' Server raises no error.
            _comando.ExecuteNonQuery()

        Catch ex As SqlException
            ' Database errors are rethrown as ExecuteSqlException. It carries the text
            ' MergeSqlEParametro derives from this command and the error, together with the
            ' original SqlException.
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            ' Any other exception raised inside the Try is rethrown as the same object without the
            ' command text, for example InvalidOperationException from a closed connection.
            Throw ex
        End Try

    End Sub

    Public Sub _alterarArquivoEDI(ByRef BDados As BancoDeDados, ByRef ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO) Implements IExtratoEDIDAL._alterarArquivoEDI

        '// Obtém o comando de atualização
        Dim _comando As Common.DbCommand = Me._consultarComandoAtualizarArquivoEDI(BDados.Conexao)

        '// Atualiza os parâmetros do comando antes de executá-lo
        With ArquivoEDIBO
            ' Same text rule as on insert: Nothing becomes String.Empty, never DBNull.
            If (Not ArquivoEDIBO.DsCodigoEstabelecimento Is Nothing) Then _comando.Parameters("@DsCodigoEstabelecimento").Value = ArquivoEDIBO.DsCodigoEstabelecimento Else _comando.Parameters("@DsCodigoEstabelecimento").Value = String.Empty
            If (Not ArquivoEDIBO.DsUsoAdministradoraCartao Is Nothing) Then _comando.Parameters("@DsUsoAdministradoraCartao").Value = ArquivoEDIBO.DsUsoAdministradoraCartao Else _comando.Parameters("@DsUsoAdministradoraCartao").Value = String.Empty
            ' An emission date at its default value is sent as DBNull, matching the insert.
            If (ArquivoEDIBO.DtEmissao <> Nothing) Then _comando.Parameters("@DtEmissao").Value = ArquivoEDIBO.DtEmissao Else _comando.Parameters("@DtEmissao").Value = DBNull.Value
            If (ArquivoEDIBO.IdAdministradoraCartao <> Nothing) Then _comando.Parameters("@IdAdministradoraCartao").Value = ArquivoEDIBO.IdAdministradoraCartao Else _comando.Parameters("@IdAdministradoraCartao").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.IdArquivoEDI)) Then _comando.Parameters("@IdArquivoEDI").Value = ArquivoEDIBO.IdArquivoEDI Else _comando.Parameters("@IdArquivoEDI").Value = DBNull.Value
            If (Not ArquivoEDIBO.NmEmpresa Is Nothing) Then _comando.Parameters("@NmEmpresa").Value = ArquivoEDIBO.NmEmpresa Else _comando.Parameters("@NmEmpresa").Value = String.Empty
            If (ArquivoEDIBO.NoEstabelecimento <> Nothing) Then _comando.Parameters("@NoEstabelecimento").Value = ArquivoEDIBO.NoEstabelecimento Else _comando.Parameters("@NoEstabelecimento").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.NoSequenciaArquivo)) Then _comando.Parameters("@NoSequenciaArquivo").Value = ArquivoEDIBO.NoSequenciaArquivo Else _comando.Parameters("@NoSequenciaArquivo").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.NoTipoMovimento)) Then _comando.Parameters("@NoTipoMovimento").Value = ArquivoEDIBO.NoTipoMovimento Else _comando.Parameters("@NoTipoMovimento").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.QtComprovanteVendaAcatado)) Then _comando.Parameters("@QtComprovanteVendaAcatado").Value = ArquivoEDIBO.QtComprovanteVendaAcatado Else _comando.Parameters("@QtComprovanteVendaAcatado").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.QtComprovanteVendaRejeitado)) Then _comando.Parameters("@QtComprovanteVendaRejeitado").Value = ArquivoEDIBO.QtComprovanteVendaRejeitado Else _comando.Parameters("@QtComprovanteVendaRejeitado").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.QtRegistros)) Then _comando.Parameters("@QtRegistros").Value = ArquivoEDIBO.QtRegistros Else _comando.Parameters("@QtRegistros").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.VlTotalBruto)) Then _comando.Parameters("@VlTotalBruto").Value = ArquivoEDIBO.VlTotalBruto Else _comando.Parameters("@VlTotalBruto").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.VlTotalDesconto)) Then _comando.Parameters("@VlTotalDesconto").Value = ArquivoEDIBO.VlTotalDesconto Else _comando.Parameters("@VlTotalDesconto").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.VlTotalGorjeta)) Then _comando.Parameters("@VlTotalGorjeta").Value = ArquivoEDIBO.VlTotalGorjeta Else _comando.Parameters("@VlTotalGorjeta").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.VlTotalLiquido)) Then _comando.Parameters("@VlTotalLiquido").Value = ArquivoEDIBO.VlTotalLiquido Else _comando.Parameters("@VlTotalLiquido").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.VlTotalParceladoSemJuros)) Then _comando.Parameters("@VlTotalParceladoSemJuros").Value = ArquivoEDIBO.VlTotalParceladoSemJuros Else _comando.Parameters("@VlTotalParceladoSemJuros").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.VlTotalRejeitado)) Then _comando.Parameters("@VlTotalRejeitado").Value = ArquivoEDIBO.VlTotalRejeitado Else _comando.Parameters("@VlTotalRejeitado").Value = DBNull.Value
            If (Not IsDBNull(ArquivoEDIBO.VlTotalRotativo)) Then _comando.Parameters("@VlTotalRotativo").Value = ArquivoEDIBO.VlTotalRotativo Else _comando.Parameters("@VlTotalRotativo").Value = DBNull.Value
        End With

        Try
            '// Executa o comando SQL
            _comando.CommandTimeout = 420
            ' ExecuteNonQuery's row count is ignored. An update that matches no row finishes
            ' without error, and the caller cannot tell it apart from one that changed a row.
            _comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Writes a partial update of the file header in which only fields holding a non-default value
    ''' are sent. The SQL text is generated per call by
    ''' ExtratoEDIDALSqlServer._atualizarArquivoEDISQL from nine values, and parameters are added
    ''' one by one here instead of by a builder. ArquivoEDIBO is received ByVal, but as an object
    ''' its properties are the caller's; they are only read.
    ''' </summary>
    Public Sub _atualizarArquivoEDI(ByRef BDados As BancoDeDados, ByVal ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO) Implements IExtratoEDIDAL._atualizarArquivoEDI

        ' The statement is built from the same nine values that decide, below, which parameters
        ' are added. A parameter referenced in the text but not added makes SQL Server reject the
        ' command with an undeclared-variable error. The conditions here and in the text builder
        ' must therefore stay in step.
        Dim sSQL As String = ExtratoEDIDALSqlServer._atualizarArquivoEDISQL(ArquivoEDIBO.IdAdministradoraCartao, _
                                            ArquivoEDIBO.NoEstabelecimento, _
                                            ArquivoEDIBO.IdArquivoEDI, _
                                            ArquivoEDIBO.NmEmpresa, _
                                            ArquivoEDIBO.NoTipoMovimento, _
                                            ArquivoEDIBO.QtRegistros, _
                                            ArquivoEDIBO.VlTotalRotativo, _
                                            ArquivoEDIBO.VlTotalParceladoSemJuros, _
                                            ArquivoEDIBO.HrFinalImportacao)

        Dim _comando As New SqlCommand(sSQL, BDados.Conexao)

        ' Each block adds its parameter only when the value differs from its type's default. For
        ' example, IdAdministradoraCartao = 0 adds no @IdAdministradoraCartao at all, which is not
        ' the same as sending DBNull. In that case the statement must not refer to that name.
        With ArquivoEDIBO
            '// Atualiza os parâmetros do comando antes de executá-lo
            If (.IdAdministradoraCartao <> Nothing) Then
                With _comando
                    .Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
                    .Parameters("@IdAdministradoraCartao").Value = ArquivoEDIBO.IdAdministradoraCartao
                End With
            End If

            If (.NoEstabelecimento <> Nothing) Then
                With _comando
                    .Parameters.Add("@NoEstabelecimento", SqlDbType.Int)
                    .Parameters("@NoEstabelecimento").Value = ArquivoEDIBO.NoEstabelecimento
                End With
            End If

            ' The file id follows the same rule, so a header whose IdArquivoEDI is still 0 gets no
            ' @IdArquivoEDI parameter.
            If (.IdArquivoEDI <> Nothing) Then
                With _comando
                    .Parameters.Add("@IdArquivoEDI", SqlDbType.Int)
                    .Parameters("@IdArquivoEDI").Value = ArquivoEDIBO.IdArquivoEDI
                End With
            End If

            ' A Visual Basic string comparison treats Nothing as equal to String.Empty, so both a
            ' null and an empty NmEmpresa skip the parameter.
            If (.NmEmpresa <> String.Empty) Then
                With _comando
                    ' Added without a size, the VarChar parameter takes its length from the value,
                    ' so nothing is truncated. This differs from the 30-character @NmEmpresa
                    ' declared by the insert and update builders.
                    .Parameters.Add("@NmEmpresa", SqlDbType.VarChar)
                    .Parameters("@NmEmpresa").Value = ArquivoEDIBO.NmEmpresa
                End With
            End If

            If (.NoTipoMovimento <> Nothing) Then
                With _comando
                    .Parameters.Add("@NoTipoMovimento", SqlDbType.Int)
                    .Parameters("@NoTipoMovimento").Value = ArquivoEDIBO.NoTipoMovimento
                End With
            End If
            If (.QtRegistros <> Nothing) Then
                With _comando
                    .Parameters.Add("@QtRegistros", SqlDbType.Int)
                    .Parameters("@QtRegistros").Value = ArquivoEDIBO.QtRegistros
                End With
            End If

            ' Decimal parameters are added without precision or scale, so SqlClient infers both
            ' from the value sent. A value of 0 is not sent at all.
            If (.VlTotalRotativo <> Nothing) Then
                With _comando
                    .Parameters.Add("@VlTotalRotativo", SqlDbType.Decimal)
                    .Parameters("@VlTotalRotativo").Value = ArquivoEDIBO.VlTotalRotativo
                End With
            End If

            If (.VlTotalParceladoSemJuros <> Nothing) Then
                With _comando
                    .Parameters.Add("@VlTotalParceladoSemJuros", SqlDbType.Decimal)
                    .Parameters("@VlTotalParceladoSemJuros").Value = ArquivoEDIBO.VlTotalParceladoSemJuros
                End With
            End If

            ' The final import time is sent only when set; a default date leaves the parameter
            ' out.
            If (.HrFinalImportacao <> Nothing) Then
                With _comando
                    .Parameters.Add("@HrFinalImportacao", SqlDbType.DateTime)
                    .Parameters("@HrFinalImportacao").Value = ArquivoEDIBO.HrFinalImportacao
                End With
            End If


        End With


        Try

            _comando.CommandTimeout = 420
            ' Runs under the same 420-second timeout as the insert; the affected-row count is
            ' ignored.
            _comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Runs the parameterless identifier query from ExtratoEDIDALSqlServer and returns its single
    ''' scalar. The Object from ExecuteScalar is converted to Integer on return. A query that yields
    ''' no row gives Nothing, which converts to 0.
    ''' </summary>
    Public Function _consultarIdentificadorArquivoEDI(ByRef BDados As BancoDeDados) As Integer Implements IExtratoEDIDAL._consultarIdentificadorArquivoEDI

        Dim sSQL As String = ExtratoEDIDALSqlServer._consultarSQLSelectIdentificadorArquivoEDI()
        Dim _comando As New SqlCommand(sSQL, BDados.Conexao)

        Try
            ' 420 seconds, as for the other file-header commands.
            _comando.CommandTimeout = 420
            Return _comando.ExecuteScalar()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the checksum scalar for EDI file rows, or 0 when the query yields DBNull. DBNull is
    ''' tested first because converting it to Integer would raise InvalidCastException. A query with
    ''' no row returns Nothing instead, which passes the test and still converts to 0.
    ''' </summary>
    Public Function _obterNoCheckSumArquivoEDI(ByRef BDados As BancoDeDados) As Integer Implements IExtratoEDIDAL._obterNoCheckSumArquivoEDI

        Dim sSQL As String = ExtratoEDIDALSqlServer._obterNoCheckSumSQLSelectArquivoEDI()
        Dim _comando As New SqlCommand(sSQL, BDados.Conexao)

        Try
            '// Obtém o checksum
            If (IsDBNull(_comando.ExecuteScalar())) Then
                Return 0
            Else
                _comando.CommandTimeout = 420
                Return _comando.ExecuteScalar()
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Creates the file-header insert command and declares its 21 parameters, each with type, size
    ''' and a source-column name. Values are assigned afterwards by _incluirArquivoEDI. The
    ''' source-column names matter only to a DataAdapter and play no part when the command is
    ''' executed directly.
    ''' </summary>
    Private Function _consultarComandoIncluirArquivoEDI(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sSQL As String = ExtratoEDIDALSqlServer._consultarSQLInsertArquivoEDI()
        Dim _comando As New SqlCommand(sSQL, conexao)

        '// Cria os parâmetros necessários para a inserção
        _comando.Parameters.Add("@DsCodigoEstabelecimento", SqlDbType.VarChar, 20, "DsCodigoEstabelecimento")
        ' For VarChar the size caps what is sent: SqlClient truncates a longer string to the
        ' declared length. A 300-character DsUsoAdministradoraCartao reaches the server as its
        ' first 255 characters instead of failing.
        _comando.Parameters.Add("@DsUsoAdministradoraCartao", SqlDbType.VarChar, 255, "DsUsoAdministradoraCartao")
        _comando.Parameters.Add("@NmArquivo", SqlDbType.VarChar, 100, "NmArquivo")
        ' For DateTime and Int the size argument has no effect, because those types travel with a
        ' fixed length. The 10 only fills the overload that also takes a source column.
        _comando.Parameters.Add("@DtEmissao", SqlDbType.DateTime, 10, "DtEmissao")
        _comando.Parameters.Add("@HrInicioImportacao", SqlDbType.DateTime, 10, "HrInicioImportacao")
        _comando.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
        _comando.Parameters.Add("@IdArquivoEDI", SqlDbType.Int, 10, "IdArquivoEDI")
        ' NmEmpresa is limited to 30 characters here, while _atualizarArquivoEDI sends the same
        ' field with no size limit.
        _comando.Parameters.Add("@NmEmpresa", SqlDbType.VarChar, 30, "NmEmpresa")
        _comando.Parameters.Add("@NoEstabelecimento", SqlDbType.Int, 10, "NoEstabelecimento")
        _comando.Parameters.Add("@NoSequenciaArquivo", SqlDbType.Int, 10, "NoSequenciaArquivo")
        _comando.Parameters.Add("@NoTipoMovimento", SqlDbType.Int, 10, "NoTipoMovimento")
        _comando.Parameters.Add("@QtComprovanteVendaAcatado", SqlDbType.Int, 10, "QtComprovanteVendaAcatado")
        _comando.Parameters.Add("@QtComprovanteVendaRejeitado", SqlDbType.Int, 10, "QtComprovanteVendaRejeitado")
        _comando.Parameters.Add("@QtRegistros", SqlDbType.Int, 10, "QtRegistros")
        ' Size is not precision for Decimal. With Precision and Scale left unset, SqlClient
        ' derives them from each value, so 1234.56 goes out with scale 2.
        _comando.Parameters.Add("@VlTotalBruto", SqlDbType.Decimal, 15, "VlTotalBruto")
        _comando.Parameters.Add("@VlTotalDesconto", SqlDbType.Int, 10, "VlTotalDesconto")
        _comando.Parameters.Add("@VlTotalGorjeta", SqlDbType.Decimal, 15, "VlTotalGorjeta")
        _comando.Parameters.Add("@VlTotalLiquido", SqlDbType.Decimal, 15, "VlTotalLiquido")
        _comando.Parameters.Add("@VlTotalParceladoSemJuros", SqlDbType.Decimal, 15, "VlTotalParceladoSemJuros")
        _comando.Parameters.Add("@VlTotalRejeitado", SqlDbType.Decimal, 15, "VlTotalRejeitado")
        _comando.Parameters.Add("@VlTotalRotativo", SqlDbType.Int, 10, "VlTotalRotativo")

        Return _comando

    End Function

    Private Function _consultarComandoAtualizarArquivoEDI(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sSQL As String = ExtratoEDIDALSqlServer._consultarSQLUpdateArquivoEDI()
        Dim _comando As New SqlCommand(sSQL, conexao)

        '// Cria os parâmetros necessários para a atualização
        _comando.Parameters.Add("@DsCodigoEstabelecimento", SqlDbType.VarChar, 20, "DsCodigoEstabelecimento")
        _comando.Parameters.Add("@DsUsoAdministradoraCartao", SqlDbType.VarChar, 255, "DsUsoAdministradoraCartao")
        _comando.Parameters.Add("@DtEmissao", SqlDbType.DateTime, 10, "DtEmissao")
        _comando.Parameters.Add("@HrInicioImportacao", SqlDbType.DateTime, 10, "HrInicioImportacao")
        _comando.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
        _comando.Parameters.Add("@IdArquivoEDI", SqlDbType.Int, 10, "IdArquivoEDI")
        _comando.Parameters.Add("@NmEmpresa", SqlDbType.VarChar, 30, "NmEmpresa")
        _comando.Parameters.Add("@NoEstabelecimento", SqlDbType.Int, 10, "NoEstabelecimento")
        _comando.Parameters.Add("@NoSequenciaArquivo", SqlDbType.Int, 10, "NoSequenciaArquivo")
        _comando.Parameters.Add("@NoTipoMovimento", SqlDbType.Int, 10, "NoTipoMovimento")
        _comando.Parameters.Add("@NoTipoArquivoEDI", SqlDbType.Int, 10, "NoTipoArquivoEDI")
        _comando.Parameters.Add("@QtComprovanteVendaAcatado", SqlDbType.Int, 10, "QtComprovanteVendaAcatado")
        _comando.Parameters.Add("@QtComprovanteVendaRejeitado", SqlDbType.Int, 10, "QtComprovanteVendaRejeitado")
        _comando.Parameters.Add("@QtRegistros", SqlDbType.Int, 10, "QtRegistros")
        _comando.Parameters.Add("@VlTotalBruto", SqlDbType.Decimal, 15, "VlTotalBruto")
        _comando.Parameters.Add("@VlTotalDesconto", SqlDbType.Int, 10, "VlTotalDesconto")
        _comando.Parameters.Add("@VlTotalGorjeta", SqlDbType.Decimal, 15, "VlTotalGorjeta")
        _comando.Parameters.Add("@VlTotalLiquido", SqlDbType.Decimal, 15, "VlTotalLiquido")
        _comando.Parameters.Add("@VlTotalParceladoSemJuros", SqlDbType.Decimal, 15, "VlTotalParceladoSemJuros")
        _comando.Parameters.Add("@VlTotalRejeitado", SqlDbType.Decimal, 15, "VlTotalRejeitado")
        _comando.Parameters.Add("@VlTotalRotativo", SqlDbType.Int, 10, "VlTotalRotativo")


        Return _comando

    End Function


    ''' <summary>
    ''' Runs the statement from _obterSQLInsertComprovantesGeradosDeVendas for one EDI file and
    ''' returns ExecuteNonQuery's affected-row count. For example, it returns 25 when 25 rows are
    ''' written, or -1 when the statement runs with SET NOCOUNT ON. No timeout is set, so the
    ''' 30-second default applies.
    ''' </summary>
    Public Function _GerarComprovantesGeradosDeVendas(ByRef BDados As BancoDeDados, ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO) As Integer Implements IExtratoEDIDAL._GerarComprovantesGeradosDeVendas

        Dim _comando As Common.DbCommand = _obterSQLInsertComprovantesGeradosDeVendas(BDados.Conexao)

        '// Atualiza os parâmetros do comando antes de executá-lo
        With ArquivoEDIBO
            ' Only the file id is needed, and it is assigned as is with no default-to-DBNull rule,
            ' so an id of 0 is sent as 0.
            _comando.Parameters.Item("@IdArquivoEDI").Value = .IdArquivoEDI
        End With

        '// Executa o comando SQL
        Try

            Return _comando.ExecuteNonQuery
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Collects the validation findings for one EDI file. _ValidarCriticas opens a reader, each row
    ''' becomes a new ExtratoCriticaArquivoEDIBO, and the list is returned. The method is declared
    ''' Friend, so code outside the assembly reaches it only through IExtratoEDIDAL.
    ''' </summary>
    Friend Function _ExecutaCriticas(ByRef BDados As BancoDeDados, ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO) As Generic.List(Of ExtratoCriticaArquivoEDIBO) Implements IExtratoEDIDAL._ExecutaCriticas

        Dim _arquivoEDIDAL As New ArquivoEDIDALSqlServer
        Dim _criticaArquivoEDI As ExtratoCriticaArquivoEDIBO
        Dim dataReader As Common.DbDataReader = Nothing
        Dim _ListaCriticas As New List(Of ExtratoCriticaArquivoEDIBO)


        Try

            ' The reader comes back open on the caller's connection. From here this method owns it
            ' and closes it in Finally.
            dataReader = Me._ValidarCriticas(BDados, ArquivoEDIBO)

            ' HasRows only skips the loop. With no rows the list stays empty, and an empty list,
            ' not Nothing, is returned.
            If dataReader.HasRows Then
                While dataReader.Read()
                    _criticaArquivoEDI = New ExtratoCriticaArquivoEDIBO
                    With _criticaArquivoEDI
                        ' Columns are read by position: 0 into VlIndexCritica, 1 into DsCritica, 2
                        ' into NmCliente. Reordering the query's columns changes which value lands
                        ' in which property, with no error as long as the types convert.
                        .VlIndexCritica = dataReader.Item(0)
                        .DsCritica = dataReader.Item(1)
                        .NmCliente = dataReader.Item(2)
                    End With
                    _ListaCriticas.Add(_criticaArquivoEDI)

                End While

            End If

            Return _ListaCriticas


        Catch ex As Exception
            ' Errors are rethrown unchanged. A SqlException raised while opening the reader has
            ' already been wrapped by _ValidarCriticas.
            Throw ex
        Finally
            ' The reader must be closed before this connection can run another command. Without
            ' Multiple Active Result Sets, SqlClient allows only one open reader per connection,
            ' so a reader left open would make the next write on BDados fail. The Nothing check
            ' covers a failure before the reader was assigned.
            If dataReader IsNot Nothing Then dataReader.Close()
        End Try

    End Function


    ''' <summary>
    ''' Executes the validation query for ArquivoEDIBO.IdArquivoEDI and returns the open
    ''' DbDataReader. The method is Private, yet it implements an interface member, so it is still
    ''' callable through IExtratoEDIDAL. Any caller must close the reader, as _ExecutaCriticas does.
    ''' </summary>
    Private Function _ValidarCriticas(ByRef BDados As BancoDeDados, ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO) As Common.DbDataReader Implements IExtratoEDIDAL._ValidarCriticas

        Dim _comando As Common.DbCommand = _obterSQLSelectValidacoesCriticas(BDados.Conexao)

        With ArquivoEDIBO
            _comando.Parameters.Item("@IdArquivoEDI").Value = .IdArquivoEDI
        End With

        Try

            ' ExecuteReader is called without CommandBehavior.CloseConnection, so closing the
            ' reader leaves the connection open for its owner. No timeout is set, so the 30-second
            ' default applies.
            Return _comando.ExecuteReader

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    Private Function _obterSQLSelectValidacoesCriticas(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sSQL As String = ExtratoEDIDALSqlServer._obterSQLSelectValidacoesCriticas()
        Dim _comando As New SqlCommand(sSQL, conexao)

        '// Cria os parâmetros
        _comando.Parameters.Add("@IdArquivoEDI", SqlDbType.BigInt, 15, "IdArquivoEDI")

        Return _comando

    End Function
    Private Function _obterSQLInsertComprovantesGeradosDeVendas(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sSQL As String = ExtratoEDIDALSqlServer._obterSQLInsertComprovantesGeradosDeVendas()
        Dim _comando As New SqlCommand(sSQL, conexao)

        '// Cria os parâmetros
        _comando.Parameters.Add("@IdArquivoEDI", SqlDbType.BigInt, 15, "IdArquivoEDI")

        Return _comando

    End Function
#Region "Resumo de Venda"

    ''' <summary>
    ''' Inserts one sales summary under ArquivoEDIBO. Row values come from ResumoDeVendaEDIBO except
    ''' the file id, which is taken from the header passed in. After execution, the affected-row
    ''' count decides whether the summary keeps its IdResumoDeVenda, which later receipt and
    ''' adjustment inserts copy.
    ''' </summary>
    Public Sub _incluirResumoDeVendaEDI(ByRef BDados As BancoDeDados, ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO, ByRef ResumoDeVendaEDIBO As ExtratoEDIBOResumoEDIBO) Implements IExtratoEDIDAL._incluirResumoDeVendaEDI

        '// Obtém o comando de inserção
        Dim _comando As Common.DbCommand = Me._consultarComandoIncluirResumoDeVendaEDI(BDados.Conexao)
        ' Holds the affected-row count returned by ExecuteNonQuery below. It is then tested to
        ' keep or clear the summary's IdResumoDeVenda.
        Dim NoIdResumoDeVendaEDI As Long = 0

        With ResumoDeVendaEDIBO
            ' For a String held in this VarChar field, the comparison with Nothing treats an empty
            ' string as Nothing. Both a null and an empty value are therefore stored as DBNull,
            ' whereas the header's text fields become String.Empty.
            If (.DsTipoNaAdministradoraEDI <> Nothing) Then _comando.Parameters("@DsTipoNaAdministradoraEDI").Value = .DsTipoNaAdministradoraEDI Else _comando.Parameters("@DsTipoNaAdministradoraEDI").Value = DBNull.Value
            ' A credit date at its default is sent as DBNull, avoiding the out-of-range minimum
            ' date.
            If (.DtCredito <> Nothing) Then _comando.Parameters("@DtCredito").Value = .DtCredito Else _comando.Parameters("@DtCredito").Value = DBNull.Value
            If (.DtResumoVenda <> Nothing) Then _comando.Parameters("@DtResumoVenda").Value = .DtResumoVenda Else _comando.Parameters("@DtResumoVenda").Value = DBNull.Value
            If (.DtCapturaTransacao <> Nothing) Then _comando.Parameters("@DtCapturaTransacao").Value = .DtCapturaTransacao Else _comando.Parameters("@DtCapturaTransacao").Value = DBNull.Value
            If (.IdAdministradoraCartao <> Nothing) Then _comando.Parameters("@IdAdministradoraCartao").Value = .IdAdministradoraCartao Else _comando.Parameters("@IdAdministradoraCartao").Value = DBNull.Value
            ' The file id comes from ArquivoEDIBO, not from the summary, so the summary's own
            ' IdArquivoEDI is not used on insert. An id of 0 is sent as DBNull.
            If (ArquivoEDIBO.IdArquivoEDI <> Nothing) Then _comando.Parameters("@IdArquivoEDI").Value = ArquivoEDIBO.IdArquivoEDI Else _comando.Parameters("@IdArquivoEDI").Value = DBNull.Value
            If (.IdBandeira <> Nothing) Then _comando.Parameters("@IdBandeira").Value = .IdBandeira Else _comando.Parameters("@IdBandeira").Value = DBNull.Value
            ' IdResumoDeVenda is sent as held. The same property is later copied into receipt and
            ' adjustment rows, unless it is reset below.
            If (Not IsDBNull(.IdResumoDeVenda)) Then _comando.Parameters("@IdResumoDeVenda").Value = .IdResumoDeVenda Else _comando.Parameters("@IdResumoDeVenda").Value = DBNull.Value
            If (Not IsDBNull(.NoAgencia)) Then _comando.Parameters("@NoAgencia").Value = .NoAgencia Else _comando.Parameters("@NoAgencia").Value = DBNull.Value
            If (Not IsDBNull(.NoBanco)) Then _comando.Parameters("@NoBanco").Value = .NoBanco Else _comando.Parameters("@NoBanco").Value = DBNull.Value
            If (Not IsDBNull(.NoConta)) Then _comando.Parameters("@NoConta").Value = .NoConta Else _comando.Parameters("@NoConta").Value = DBNull.Value
            If (.NoEstabelecimento <> Nothing) Then _comando.Parameters("@NoEstabelecimento").Value = .NoEstabelecimento Else _comando.Parameters("@NoEstabelecimento").Value = DBNull.Value
            If (Not IsDBNull(.NoResumoDeVenda)) Then _comando.Parameters("@NoResumoDeVenda").Value = .NoResumoDeVenda Else _comando.Parameters("@NoResumoDeVenda").Value = DBNull.Value
            If (Not IsDBNull(.NoTipoResumoVenda)) Then _comando.Parameters("@NoTipoResumoVenda").Value = .NoTipoResumoVenda Else _comando.Parameters("@NoTipoResumoVenda").Value = DBNull.Value
            If (Not IsDBNull(.QtComprovanteVendaAceito)) Then _comando.Parameters("@QtComprovanteVendaAceito").Value = .QtComprovanteVendaAceito Else _comando.Parameters("@QtComprovanteVendaAceito").Value = DBNull.Value
            If (Not IsDBNull(.QtComprovanteVendaRejeitado)) Then _comando.Parameters("@QtComprovanteVendaRejeitado").Value = .QtComprovanteVendaRejeitado Else _comando.Parameters("@QtComprovanteVendaRejeitado").Value = DBNull.Value
            If (Not IsDBNull(.VlBruto)) Then _comando.Parameters("@VlBruto").Value = .VlBruto Else _comando.Parameters("@VlBruto").Value = DBNull.Value
            If (Not IsDBNull(.VlDesconto)) Then _comando.Parameters("@VlDesconto").Value = .VlDesconto Else _comando.Parameters("@VlDesconto").Value = DBNull.Value
            If (Not IsDBNull(.VlLiquido)) Then _comando.Parameters("@VlLiquido").Value = .VlLiquido Else _comando.Parameters("@VlLiquido").Value = DBNull.Value
            If (Not IsDBNull(.VlRejeitado)) Then _comando.Parameters("@VlRejeitado").Value = .VlRejeitado Else _comando.Parameters("@VlRejeitado").Value = DBNull.Value
            If (Not IsDBNull(.TxComissao)) Then _comando.Parameters("@TxComissao").Value = .TxComissao Else _comando.Parameters("@TxComissao").Value = DBNull.Value
            If (Not IsDBNull(.TxGarantia)) Then _comando.Parameters("@TxGarantia").Value = .TxGarantia Else _comando.Parameters("@TxGarantia").Value = DBNull.Value
            ' Instalment fields default to 1 rather than DBNull, so a summary without instalment
            ' data is stored as instalment 1 of 1.
            If (Not IsDBNull(.QtParcela)) Then _comando.Parameters("@QtParcela").Value = .QtParcela Else _comando.Parameters("@QtParcela").Value = 1
            If (Not IsDBNull(.NoParcela)) Then _comando.Parameters("@NoParcela").Value = .NoParcela Else _comando.Parameters("@NoParcela").Value = 1
            ' A missing unique identifier is stored as an empty string, not DBNull.
            If (Not IsDBNull(.DsIdentificadorUnico)) Then _comando.Parameters("@DsIdentificadorUnico").Value = .DsIdentificadorUnico Else _comando.Parameters("@DsIdentificadorUnico").Value = String.Empty
            ' The flag defaults to 0 (false) when the property holds DBNull. The update builder
            ' declares no @IcVendaGeradaPeloRecebimento.
            If (Not IsDBNull(.IcVendaGeradaPeloRecebimento)) Then _comando.Parameters("@IcVendaGeradaPeloRecebimento").Value = .IcVendaGeradaPeloRecebimento Else _comando.Parameters("@IcVendaGeradaPeloRecebimento").Value = 0
        End With

        Try
            '// Executa o comando SQL
            _comando.CommandTimeout = 420
            ' Runs under a 420-second timeout. ExecuteNonQuery reports the rows affected, which is
            ' -1 when the statement runs with SET NOCOUNT ON.
            NoIdResumoDeVendaEDI = _comando.ExecuteNonQuery()

            ' When the insert reports no affected rows (0 or -1), the summary's IdResumoDeVenda is
            ' cleared to 0 on the caller's object. That zero then flows on:
            ' _incluirComprovanteDeVendaEDI and _incluirAjusteEDI compare it with Nothing and send
            ' @IdResumoDeVenda as DBNull. With 1 row affected, the id is left as it was.
            If Not (NoIdResumoDeVendaEDI > 0) Then ResumoDeVendaEDIBO.IdResumoDeVenda = 0

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    Public Sub _alterarResumoDeVendaEDI(ByRef BDados As BancoDeDados, ByRef ResumoDeVendaEDIBO As ExtratoEDIBOResumoEDIBO) Implements IExtratoEDIDAL._alterarResumoDeVendaEDI

        '// Obtém o comando de atualização
        Dim _comando As Common.DbCommand = Me._consultarComandoAtualizarResumoDeVendaEDI(BDados.Conexao)

        '// Atualiza os parâmetros do comando antes de executá-lo
        With ResumoDeVendaEDIBO
            If (.DsTipoNaAdministradoraEDI <> Nothing) Then _comando.Parameters("@DsTipoNaAdministradoraEDI").Value = .DsTipoNaAdministradoraEDI Else _comando.Parameters("@DsTipoNaAdministradoraEDI").Value = DBNull.Value
            If (.DtCredito <> Nothing) Then _comando.Parameters("@DtCredito").Value = .DtCredito Else _comando.Parameters("@DtCredito").Value = DBNull.Value
            If (.DtResumoVenda <> Nothing) Then _comando.Parameters("@DtResumoVenda").Value = .DtResumoVenda Else _comando.Parameters("@DtResumoVenda").Value = DBNull.Value
            If (.DtCapturaTransacao <> Nothing) Then _comando.Parameters("@DtCapturaTransacao").Value = .DtCapturaTransacao Else _comando.Parameters("@DtCapturaTransacao").Value = DBNull.Value
            If (.IdAdministradoraCartao <> Nothing) Then _comando.Parameters("@IdAdministradoraCartao").Value = .IdAdministradoraCartao Else _comando.Parameters("@IdAdministradoraCartao").Value = DBNull.Value
            If (.IdArquivoEDI <> Nothing) Then _comando.Parameters("@IdArquivoEDI").Value = .IdArquivoEDI Else _comando.Parameters("@IdArquivoEDI").Value = DBNull.Value
            If (.IdBandeira <> Nothing) Then _comando.Parameters("@IdBandeira").Value = .IdBandeira Else _comando.Parameters("@IdBandeira").Value = DBNull.Value
            If (Not IsDBNull(.IdResumoDeVenda)) Then _comando.Parameters("@IdResumoDeVenda").Value = .IdResumoDeVenda Else _comando.Parameters("@IdResumoDeVenda").Value = DBNull.Value
            If (Not IsDBNull(.NoAgencia)) Then _comando.Parameters("@NoAgencia").Value = .NoAgencia Else _comando.Parameters("@NoAgencia").Value = DBNull.Value
            If (Not IsDBNull(.NoBanco)) Then _comando.Parameters("@NoBanco").Value = .NoBanco Else _comando.Parameters("@NoBanco").Value = DBNull.Value
            If (Not IsDBNull(.NoConta)) Then _comando.Parameters("@NoConta").Value = .NoConta Else _comando.Parameters("@NoConta").Value = DBNull.Value
            If (.NoEstabelecimento <> Nothing) Then _comando.Parameters("@NoEstabelecimento").Value = .NoEstabelecimento Else _comando.Parameters("@NoEstabelecimento").Value = DBNull.Value
            If (Not IsDBNull(.NoResumoDeVenda)) Then _comando.Parameters("@NoResumoDeVenda").Value = .NoResumoDeVenda Else _comando.Parameters("@NoResumoDeVenda").Value = DBNull.Value
            If (Not IsDBNull(.NoTipoResumoVenda)) Then _comando.Parameters("@NoTipoResumoVenda").Value = .NoTipoResumoVenda Else _comando.Parameters("@NoTipoResumoVenda").Value = DBNull.Value
            If (Not IsDBNull(.QtComprovanteVendaAceito)) Then _comando.Parameters("@QtComprovanteVendaAceito").Value = .QtComprovanteVendaAceito Else _comando.Parameters("@QtComprovanteVendaAceito").Value = DBNull.Value
            If (Not IsDBNull(.QtComprovanteVendaRejeitado)) Then _comando.Parameters("@QtComprovanteVendaRejeitado").Value = .QtComprovanteVendaRejeitado Else _comando.Parameters("@QtComprovanteVendaRejeitado").Value = DBNull.Value
            If (Not IsDBNull(.VlBruto)) Then _comando.Parameters("@VlBruto").Value = .VlBruto Else _comando.Parameters("@VlBruto").Value = DBNull.Value
            If (Not IsDBNull(.VlDesconto)) Then _comando.Parameters("@VlDesconto").Value = .VlDesconto Else _comando.Parameters("@VlDesconto").Value = DBNull.Value
            If (Not IsDBNull(.VlLiquido)) Then _comando.Parameters("@VlLiquido").Value = .VlLiquido Else _comando.Parameters("@VlLiquido").Value = DBNull.Value
            If (Not IsDBNull(.VlRejeitado)) Then _comando.Parameters("@VlRejeitado").Value = .VlRejeitado Else _comando.Parameters("@VlRejeitado").Value = DBNull.Value
            If (Not IsDBNull(.TxComissao)) Then _comando.Parameters("@TxComissao").Value = .TxComissao Else _comando.Parameters("@TxComissao").Value = DBNull.Value
            If (Not IsDBNull(.TxGarantia)) Then _comando.Parameters("@TxGarantia").Value = .TxGarantia Else _comando.Parameters("@TxGarantia").Value = DBNull.Value
            ' The instalment defaults of 1 match the insert, so an update through these fields
            ' never sets them to NULL.
            If (Not IsDBNull(.QtParcela)) Then _comando.Parameters("@QtParcela").Value = .QtParcela Else _comando.Parameters("@QtParcela").Value = 1
            If (Not IsDBNull(.NoParcela)) Then _comando.Parameters("@NoParcela").Value = .NoParcela Else _comando.Parameters("@NoParcela").Value = 1
            If (Not IsDBNull(.DsIdentificadorUnico)) Then _comando.Parameters("@DsIdentificadorUnico").Value = .DsIdentificadorUnico Else _comando.Parameters("@DsIdentificadorUnico").Value = String.Empty
        End With

        Try
            '// Executa o comando SQL
            _comando.CommandTimeout = 180
            _comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns the sales-summary identifier scalar from ExtratoEDIDALSqlServer under a 180-second
    ''' timeout. An empty result converts to 0 on return.
    ''' </summary>
    Public Function _consultarIdentificadorResumoDeVendaEDI(ByRef BDados As BancoDeDados) As Integer Implements IExtratoEDIDAL._consultarIdentificadorResumoDeVendaEDI

        Dim sSQL As String = ExtratoEDIDALSqlServer._consultarSQLSelectIdentificadorResumoDeVendaEDI()
        Dim _comando As New SqlCommand(sSQL, BDados.Conexao)

        Try
            _comando.CommandTimeout = 180
            Return _comando.ExecuteScalar()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the sales-summary checksum, or 0 when the query yields DBNull, since DBNull cannot
    ''' be converted to Integer. No timeout is set, so the 30-second default applies.
    ''' </summary>
    Public Function _obterNoCheckSumResumoDeVendaEDI(ByRef BDados As BancoDeDados) As Integer Implements IExtratoEDIDAL._obterNoCheckSumResumoDeVendaEDI

        Dim sSQL As String = ExtratoEDIDALSqlServer._obterNoCheckSumSQLSelectResumoDeVendaEDI()
        Dim _comando As New SqlCommand(sSQL, BDados.Conexao)


        Try
            '// Obtém o checksum
            If (IsDBNull(_comando.ExecuteScalar())) Then
                Return 0
            Else
                Return _comando.ExecuteScalar()
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Declares the 26 parameters of the sales-summary insert, and _incluirResumoDeVendaEDI assigns
    ''' every one of them. An added parameter left unassigned keeps Value = Nothing, which SqlClient
    ''' treats as not supplied.
    ''' </summary>
    Private Function _consultarComandoIncluirResumoDeVendaEDI(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sSQL As String = ExtratoEDIDALSqlServer._consultarSQLInsertResumoDeVendaEDI
        Dim _comando As New SqlCommand(sSQL, conexao)

        '// Cria os parâmetros necessários para a inserção
        _comando.Parameters.Add("@DtCredito", SqlDbType.DateTime, 10, "DtCredito")


        _comando.Parameters.Add("@DtResumoVenda", SqlDbType.DateTime, 10, "DtResumoVenda")
        _comando.Parameters.Add("@DtCapturaTransacao", SqlDbType.DateTime, 10, "DtCapturaTransacao")
        _comando.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
        _comando.Parameters.Add("@IdArquivoEDI", SqlDbType.Int, 10, "IdArquivoEDI")
        _comando.Parameters.Add("@IdBandeira", SqlDbType.Int, 10, "IdBandeira")
        ' Identifier and bank-number fields use BigInt with size 15. The size does not limit a
        ' BigInt, which always travels as 8 bytes.
        _comando.Parameters.Add("@IdResumoDeVenda", SqlDbType.BigInt, 15, "IdResumoDeVenda")
        _comando.Parameters.Add("@NoAgencia", SqlDbType.BigInt, 15, "NoAgencia")
        _comando.Parameters.Add("@NoBanco", SqlDbType.BigInt, 15, "NoBanco")
        _comando.Parameters.Add("@NoConta", SqlDbType.BigInt, 15, "NoConta")
        _comando.Parameters.Add("@NoEstabelecimento", SqlDbType.BigInt, 15, "NoEstabelecimento")
        _comando.Parameters.Add("@NoResumoDeVenda", SqlDbType.BigInt, 15, "NoResumoDeVenda")
        _comando.Parameters.Add("@NoTipoResumoVenda", SqlDbType.BigInt, 15, "NoTipoResumoVenda")
        _comando.Parameters.Add("@QtComprovanteVendaAceito", SqlDbType.Int, 10, "QtComprovanteVendaAceito")
        _comando.Parameters.Add("@QtComprovanteVendaRejeitado", SqlDbType.Int, 10, "QtComprovanteVendaRejeitado")
        _comando.Parameters.Add("@VlBruto", SqlDbType.Decimal, 15, "VlBruto")
        _comando.Parameters.Add("@VlDesconto", SqlDbType.Decimal, 15, "VlDesconto")
        _comando.Parameters.Add("@VlLiquido", SqlDbType.Decimal, 15, "VlLiquido")
        _comando.Parameters.Add("@VlRejeitado", SqlDbType.Decimal, 15, "VlRejeitado")
        _comando.Parameters.Add("@TxComissao", SqlDbType.Decimal, 15, "TxComissao")
        _comando.Parameters.Add("@TxGarantia", SqlDbType.Decimal, 15, "TxGarantia")
        ' Text sizes cap what is sent: a 45-character DsTipoNaAdministradoraEDI is cut to 40, and
        ' DsIdentificadorUnico is cut to 50.
        _comando.Parameters.Add("@DsTipoNaAdministradoraEDI", SqlDbType.VarChar, 40, "DsTipoNaAdministradoraEDI")
        _comando.Parameters.Add("@NoParcela", SqlDbType.Int, 10, "NoParcela")
        _comando.Parameters.Add("@QtParcela", SqlDbType.Int, 10, "QtParcela")
        _comando.Parameters.Add("@DsIdentificadorUnico", SqlDbType.VarChar, 50, "DsIdentificadorUnico")
        ' The size of 6 has no effect on a Bit parameter, whose length is fixed.
        _comando.Parameters.Add("@IcVendaGeradaPeloRecebimento", SqlDbType.Bit, 6, "IcVendaGeradaPeloRecebimento")


        Return _comando

    End Function

    Private Function _consultarComandoAtualizarResumoDeVendaEDI(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sSQL As String = ExtratoEDIDALSqlServer._consultarSQLUpdateResumoDeVendaEDI()
        Dim _comando As New SqlCommand(sSQL, conexao)

        '// Cria os parâmetros necessários para a atualização
        _comando.Parameters.Add("@DtCredito", SqlDbType.DateTime, 10, "DtCredito")
        _comando.Parameters.Add("@DtResumoVenda", SqlDbType.DateTime, 10, "DtResumoVenda")
        _comando.Parameters.Add("@DtCapturaTransacao", SqlDbType.DateTime, 40, "DtCapturaTransacao")
        _comando.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
        _comando.Parameters.Add("@IdArquivoEDI", SqlDbType.Int, 10, "IdArquivoEDI")
        _comando.Parameters.Add("@IdBandeira", SqlDbType.Int, 10, "IdBandeira")
        _comando.Parameters.Add("@IdResumoDeVenda", SqlDbType.BigInt, 15, "IdResumoDeVenda")
        _comando.Parameters.Add("@NoAgencia", SqlDbType.BigInt, 15, "NoAgencia")
        _comando.Parameters.Add("@NoBanco", SqlDbType.BigInt, 15, "NoBanco")
        _comando.Parameters.Add("@NoConta", SqlDbType.BigInt, 15, "NoConta")
        _comando.Parameters.Add("@NoEstabelecimento", SqlDbType.BigInt, 15, "NoEstabelecimento")
        _comando.Parameters.Add("@NoResumoDeVenda", SqlDbType.BigInt, 15, "NoResumoDeVenda")
        _comando.Parameters.Add("@NoTipoResumoVenda", SqlDbType.BigInt, 15, "NoTipoResumoVenda")
        _comando.Parameters.Add("@QtComprovanteVendaAceito", SqlDbType.Int, 10, "QtComprovanteVendaAceito")
        _comando.Parameters.Add("@QtComprovanteVendaRejeitado", SqlDbType.Int, 10, "QtComprovanteVendaRejeitado")
        _comando.Parameters.Add("@VlBruto", SqlDbType.Decimal, 15, "VlBruto")
        _comando.Parameters.Add("@VlDesconto", SqlDbType.Decimal, 15, "VlDesconto")
        _comando.Parameters.Add("@VlLiquido", SqlDbType.Decimal, 15, "VlLiquido")
        _comando.Parameters.Add("@VlRejeitado", SqlDbType.Decimal, 15, "VlRejeitado")
        _comando.Parameters.Add("@TxComissao", SqlDbType.Decimal, 40, "TxComissao")
        _comando.Parameters.Add("@TxGarantia", SqlDbType.Decimal, 40, "TxGarantia")
        _comando.Parameters.Add("@DsTipoNaAdministradoraEDI", SqlDbType.VarChar, 40, "DsTipoNaAdministradoraEDI")
        _comando.Parameters.Add("@NoParcela", SqlDbType.Int, 10, "NoParcela")
        _comando.Parameters.Add("@QtParcela", SqlDbType.Int, 10, "QtParcela")
        _comando.Parameters.Add("@DsIdentificadorUnico", SqlDbType.VarChar, 50, "DsIdentificadorUnico")

        Return _comando

    End Function

#End Region

#Region "Comprovantes de Venda"

    ''' <summary>
    ''' Inserts one sales receipt under a sales summary. Receipt fields come from
    ''' ComprovanteDeVendaEDIBO, while the administrator id, summary id and establishment number
    ''' come from ResumoDeVendaEDIBO and the file id from ArquivoEDIBO. Receipts therefore always
    ''' carry their parents' keys, whatever the receipt object holds. This command has the longest
    ''' timeout in the class, 900 seconds.
    ''' </summary>
    Public Sub _incluirComprovanteDeVendaEDI(ByRef BDados As BancoDeDados, ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO, ResumoDeVendaEDIBO As ExtratoEDIBOResumoEDIBO, ByRef ComprovanteDeVendaEDIBO As ExtratoEDIBOComprovanteEDIBO) Implements IExtratoEDIDAL._incluirComprovanteDeVendaEDI

        Dim _comando As Common.DbCommand = Me._consultarComandoIncluirComprovanteDeVendaEDI(BDados.Conexao)

        '// Atualiza os parâmetros do comando antes de executá-lo
        With ComprovanteDeVendaEDIBO
            ' Text fields default to String.Empty, matching the header's text rule.
            If (Not .DsAutorizacao Is Nothing) Then _comando.Parameters("@DsAutorizacao").Value = .DsAutorizacao Else _comando.Parameters("@DsAutorizacao").Value = String.Empty
            If (Not .DsComprovanteVenda Is Nothing) Then _comando.Parameters("@DsComprovanteVenda").Value = .DsComprovanteVenda Else _comando.Parameters("@DsComprovanteVenda").Value = String.Empty
            If (Not .DsNumeroCartao Is Nothing) Then _comando.Parameters("@DsNumeroCartao").Value = .DsNumeroCartao Else _comando.Parameters("@DsNumeroCartao").Value = String.Empty
            If (Not .DsTerminal Is Nothing) Then _comando.Parameters("@DsTerminal").Value = .DsTerminal Else _comando.Parameters("@DsTerminal").Value = String.Empty
            If (.DtComprovanteVenda <> Nothing) Then _comando.Parameters("@DtComprovanteVenda").Value = .DtComprovanteVenda Else _comando.Parameters("@DtComprovanteVenda").Value = DBNull.Value
            If (.DtCredito <> Nothing) Then _comando.Parameters("@DtCredito").Value = .DtCredito Else _comando.Parameters("@DtCredito").Value = DBNull.Value
            ' The administrator id is the summary's, not the receipt's own. A value of 0 is sent
            ' as DBNull.
            If (ResumoDeVendaEDIBO.IdAdministradoraCartao <> Nothing) Then _comando.Parameters("@IdAdministradoraCartao").Value = ResumoDeVendaEDIBO.IdAdministradoraCartao Else _comando.Parameters("@IdAdministradoraCartao").Value = DBNull.Value
            If (ArquivoEDIBO.IdArquivoEDI <> Nothing) Then _comando.Parameters("@IdArquivoEDI").Value = ArquivoEDIBO.IdArquivoEDI Else _comando.Parameters("@IdArquivoEDI").Value = DBNull.Value
            If (Not IsDBNull(.IdComprovanteVenda)) Then _comando.Parameters("@IdComprovanteVenda").Value = .IdComprovanteVenda Else _comando.Parameters("@IdComprovanteVenda").Value = DBNull.Value
            ' An IdMotivoRejeicao of 0 is stored as DBNull.
            If (.IdMotivoRejeicao <> Nothing) Then _comando.Parameters("@IdMotivoRejeicao").Value = .IdMotivoRejeicao Else _comando.Parameters("@IdMotivoRejeicao").Value = DBNull.Value
            ' A summary whose IdResumoDeVenda was reset to 0 by _incluirResumoDeVendaEDI produces
            ' a receipt with a NULL @IdResumoDeVenda.
            If (ResumoDeVendaEDIBO.IdResumoDeVenda <> Nothing) Then _comando.Parameters("@IdResumoDeVenda").Value = ResumoDeVendaEDIBO.IdResumoDeVenda Else _comando.Parameters("@IdResumoDeVenda").Value = DBNull.Value
            If (.IdTipoCaptura <> Nothing) Then _comando.Parameters("@IdTipoCaptura").Value = .IdTipoCaptura Else _comando.Parameters("@IdTipoCaptura").Value = DBNull.Value
            If (ResumoDeVendaEDIBO.NoEstabelecimento <> Nothing) Then _comando.Parameters("@NoEstabelecimento").Value = ResumoDeVendaEDIBO.NoEstabelecimento Else _comando.Parameters("@NoEstabelecimento").Value = DBNull.Value
            If (Not IsDBNull(.VlComprovanteVenda)) Then _comando.Parameters("@VlComprovanteVenda").Value = .VlComprovanteVenda Else _comando.Parameters("@VlComprovanteVenda").Value = DBNull.Value
            If (Not IsDBNull(.VlDesconto)) Then _comando.Parameters("@VlDesconto").Value = .VlDesconto Else _comando.Parameters("@VlDesconto").Value = DBNull.Value
            If (Not IsDBNull(.VlLiquido)) Then _comando.Parameters("@VlLiquido").Value = .VlLiquido Else _comando.Parameters("@VlLiquido").Value = DBNull.Value
            ' @IcGeradoDaVenda is DBNull only when the property itself holds DBNull. Unlike the
            ' summary's flag, there is no fallback to 0.
            If (Not IsDBNull(.IcGeradoDaVenda)) Then _comando.Parameters("@IcGeradoDaVenda").Value = .IcGeradoDaVenda Else _comando.Parameters("@IcGeradoDaVenda").Value = DBNull.Value

        End With

        Try

            '// Executa o comando SQL
            _comando.CommandTimeout = 900
            ' 900 seconds is 15 minutes; the affected-row count is discarded.
            _comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    Public Sub _alterarComprovanteDeVendaEDI(ByRef BDados As BancoDeDados, ByRef ComprovanteDeVendaEDIBO As ComprovanteDeVendaEDIBO) Implements IExtratoEDIDAL._alterarComprovanteDeVendaEDI

        '// Obtém o comando de atualização
        Dim _comando As Common.DbCommand = Me._consultarComandoAtualizarComprovanteDeVendaEDI(BDados.Conexao)

        '// Atualiza os parâmetros do comando antes de executá-lo
        With ComprovanteDeVendaEDIBO
            If (Not .DsAutorizacao Is Nothing) Then _comando.Parameters("@DsAutorizacao").Value = .DsAutorizacao Else _comando.Parameters("@DsAutorizacao").Value = String.Empty
            If (Not .DsComprovanteVenda Is Nothing) Then _comando.Parameters("@DsComprovanteVenda").Value = .DsComprovanteVenda Else _comando.Parameters("@DsComprovanteVenda").Value = String.Empty
            If (Not .DsNumeroCartao Is Nothing) Then _comando.Parameters("@DsNumeroCartao").Value = .DsNumeroCartao Else _comando.Parameters("@DsNumeroCartao").Value = String.Empty
            If (Not .DsTerminal Is Nothing) Then _comando.Parameters("@DsTerminal").Value = .DsTerminal Else _comando.Parameters("@DsTerminal").Value = String.Empty
            If (.DtComprovanteVenda <> Nothing) Then _comando.Parameters("@DtComprovanteVenda").Value = .DtComprovanteVenda Else _comando.Parameters("@DtComprovanteVenda").Value = DBNull.Value
            If (.IdAdministradoraCartao <> Nothing) Then _comando.Parameters("@IdAdministradoraCartao").Value = .IdAdministradoraCartao Else _comando.Parameters("@IdAdministradoraCartao").Value = DBNull.Value
            If (.IdArquivoEDI <> Nothing) Then _comando.Parameters("@IdArquivoEDI").Value = .IdArquivoEDI Else _comando.Parameters("@IdArquivoEDI").Value = DBNull.Value
            If (Not IsDBNull(.IdComprovanteVenda)) Then _comando.Parameters("@IdComprovanteVenda").Value = .IdComprovanteVenda Else _comando.Parameters("@IdComprovanteVenda").Value = DBNull.Value
            If (.IdMotivoRejeicao <> Nothing) Then _comando.Parameters("@IdMotivoRejeicao").Value = .IdMotivoRejeicao Else _comando.Parameters("@IdMotivoRejeicao").Value = DBNull.Value
            If (.IdResumoDeVenda <> Nothing) Then _comando.Parameters("@IdResumoDeVenda").Value = .IdResumoDeVenda Else _comando.Parameters("@IdResumoDeVenda").Value = DBNull.Value
            If (.IdTipoCaptura <> Nothing) Then _comando.Parameters("@IdTipoCaptura").Value = .IdTipoCaptura Else _comando.Parameters("@IdTipoCaptura").Value = DBNull.Value
            If (.NoEstabelecimento <> Nothing) Then _comando.Parameters("@NoEstabelecimento").Value = .NoEstabelecimento Else _comando.Parameters("@NoEstabelecimento").Value = DBNull.Value
            If (Not IsDBNull(.VlComprovanteVenda)) Then _comando.Parameters("@VlComprovanteVenda").Value = .VlComprovanteVenda Else _comando.Parameters("@VlComprovanteVenda").Value = DBNull.Value
            If (Not IsDBNull(.VlDesconto)) Then _comando.Parameters("@VlDesconto").Value = .VlDesconto Else _comando.Parameters("@VlDesconto").Value = DBNull.Value
            If (Not IsDBNull(.VlLiquido)) Then _comando.Parameters("@VlLiquido").Value = .VlLiquido Else _comando.Parameters("@VlLiquido").Value = DBNull.Value
            If (Not IsDBNull(.IcGeradoDaVenda)) Then _comando.Parameters("@IcGeradoDaVenda").Value = .IcGeradoDaVenda Else _comando.Parameters("@IcGeradoDaVenda").Value = DBNull.Value
        End With


        Try

            '// Executa o comando SQL
            _comando.CommandTimeout = 180
            _comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Runs the receipt delete with no parameters. Which rows are removed is fixed entirely by the
    ''' SQL text from _consultarSQLDeleteComprovanteDeVendaEDI.
    ''' </summary>
    Public Sub _excluirComprovanteDeVendaEDI(ByRef BDados As BancoDeDados) Implements IExtratoEDIDAL._excluirComprovanteDeVendaEDI
        '// Obtém o comando de exclusão
        Dim _comando As Common.DbCommand = Me._consultarComandoExcluirComprovanteDeVendaEDI(BDados.Conexao)

        Try

            '// Executa o comando SQL
            _comando.CommandTimeout = 180
            ' 180-second timeout; the number of rows deleted is not returned.
            _comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Returns the receipt identifier scalar. No timeout is set, so the 30-second default applies,
    ''' and an empty result converts to 0.
    ''' </summary>
    Public Function _consultarIdentificadorComprovanteDeVendaEDI(ByRef BDados As BancoDeDados) As Integer Implements IExtratoEDIDAL._consultarIdentificadorComprovanteDeVendaEDI
        Dim sSQL As String = ExtratoEDIDALSqlServer._consultarSQLSelectIdentificadorComprovanteDeVendaEDI()
        Dim _comando As New SqlCommand(sSQL, BDados.Conexao)


        Try
            Return _comando.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the receipt checksum, or 0 when the query yields DBNull, under the default 30-second
    ''' timeout.
    ''' </summary>
    Public Function _obterNoCheckSumComprovanteDeVendaEDI(ByRef BDados As BancoDeDados) As Integer _
    Implements IExtratoEDIDAL._obterNoCheckSumComprovanteDeVendaEDI
        Dim sSQL As String = ExtratoEDIDALSqlServer._obterNoCheckSumSQLSelectComprovanteDeVendaEDI()
        Dim _comando As New SqlCommand(sSQL, BDados.Conexao)


        Try

            If (IsDBNull(_comando.ExecuteScalar())) Then

                Return 0

            Else

                Return _comando.ExecuteScalar()

            End If


        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Declares the 17 parameters of the receipt insert, all of which _incluirComprovanteDeVendaEDI
    ''' assigns.
    ''' </summary>
    Private Function _consultarComandoIncluirComprovanteDeVendaEDI(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sSQL As String = ExtratoEDIDALSqlServer._consultarSQLInsertComprovanteDeVendaEDI()
        Dim _comando As New SqlCommand(sSQL, conexao)

        '// Cria os parâmetros necessários para a inserção
        _comando.Parameters.Add("@DsAutorizacao", SqlDbType.VarChar, 10, "DsAutorizacao")
        _comando.Parameters.Add("@DsComprovanteVenda", SqlDbType.VarChar, 20, "DsComprovanteVenda")
        _comando.Parameters.Add("@DsNumeroCartao", SqlDbType.VarChar, 20, "DsNumeroCartao")
        ' DsTerminal is capped at 8 characters, so a terminal code "ABCDEFGHIJ" reaches the server
        ' as "ABCDEFGH".
        _comando.Parameters.Add("@DsTerminal", SqlDbType.VarChar, 8, "DsTerminal")
        _comando.Parameters.Add("@DtComprovanteVenda", SqlDbType.DateTime, 10, "DtComprovanteVenda")
        _comando.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
        _comando.Parameters.Add("@IdArquivoEDI", SqlDbType.Int, 10, "IdArquivoEDI")
        ' Receipt and summary ids are BigInt here, while the file id and establishment number are
        ' Int. Those two values must fit in 32 bits, or the conversion fails when the command
        ' executes.
        _comando.Parameters.Add("@IdComprovanteVenda", SqlDbType.BigInt, 15, "IdComprovanteVenda")
        _comando.Parameters.Add("@IdMotivoRejeicao", SqlDbType.Int, 10, "IdMotivoRejeicao")
        _comando.Parameters.Add("@IdResumoDeVenda", SqlDbType.BigInt, 15, "IdResumoDeVenda")
        _comando.Parameters.Add("@IdTipoCaptura", SqlDbType.Int, 10, "IdTipoCaptura")
        _comando.Parameters.Add("@NoEstabelecimento", SqlDbType.Int, 10, "NoEstabelecimento")
        _comando.Parameters.Add("@VlComprovanteVenda", SqlDbType.Decimal, 15, "VlComprovanteVenda")
        _comando.Parameters.Add("@VlDesconto", SqlDbType.Decimal, 15, "VlDesconto")
        _comando.Parameters.Add("@VlLiquido", SqlDbType.Decimal, 15, "VlLiquido")
        _comando.Parameters.Add("@IcGeradoDaVenda", SqlDbType.Bit, 6, "IcGeradoDaVenda")
        _comando.Parameters.Add("@DtCredito", SqlDbType.DateTime, 10, "DtCredito")
        Return _comando

    End Function


    Private Function _consultarComandoAtualizarComprovanteDeVendaEDI(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sSQL As String = ExtratoEDIDALSqlServer._consultarSQLUpdateComprovanteDeVendaEDI()
        Dim _comando As New SqlCommand(sSQL, conexao)


        '// Cria os parâmetros necessários para a atualização
        _comando.Parameters.Add("@DsAutorizacao", SqlDbType.VarChar, 10, "DsAutorizacao")
        _comando.Parameters.Add("@DsComprovanteVenda", SqlDbType.VarChar, 20, "DsComprovanteVenda")
        _comando.Parameters.Add("@DsNumeroCartao", SqlDbType.VarChar, 20, "DsNumeroCartao")
        _comando.Parameters.Add("@DsTerminal", SqlDbType.VarChar, 8, "DsTerminal")
        _comando.Parameters.Add("@DtComprovanteVenda", SqlDbType.DateTime, 10, "DtComprovanteVenda")
        _comando.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
        _comando.Parameters.Add("@IdArquivoEDI", SqlDbType.Int, 10, "IdArquivoEDI")
        _comando.Parameters.Add("@IdComprovanteVenda", SqlDbType.BigInt, 15, "IdComprovanteVenda")
        _comando.Parameters.Add("@IdMotivoRejeicao", SqlDbType.Int, 10, "IdMotivoRejeicao")
        _comando.Parameters.Add("@IdResumoDeVenda", SqlDbType.BigInt, 15, "IdResumoDeVenda")
        _comando.Parameters.Add("@IdTipoCaptura", SqlDbType.Int, 10, "IdTipoCaptura")
        _comando.Parameters.Add("@NoEstabelecimento", SqlDbType.Int, 10, "NoEstabelecimento")
        _comando.Parameters.Add("@VlComprovanteVenda", SqlDbType.Decimal, 15, "VlComprovanteVenda")
        _comando.Parameters.Add("@VlDesconto", SqlDbType.Decimal, 15, "VlDesconto")
        _comando.Parameters.Add("@VlLiquido", SqlDbType.Decimal, 15, "VlLiquido")
        _comando.Parameters.Add("@IcGeradoDaVenda", SqlDbType.Bit, 16, "IcGeradoDaVenda")

        Return _comando

    End Function

    ''' <summary>
    ''' Creates the receipt delete command with no parameters, so the connection is its only input.
    ''' </summary>
    Private Function _consultarComandoExcluirComprovanteDeVendaEDI(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sSQL As String = ExtratoEDIDALSqlServer._consultarSQLDeleteComprovanteDeVendaEDI()
        Dim _comando As New SqlCommand(sSQL, conexao)

        Return _comando

    End Function

#End Region

#Region "Ajuste"
    ''' <summary>
    ''' Inserts one adjustment row under a sales summary. As with receipts, the administrator id,
    ''' summary id and establishment number come from ResumoDeVendaEDIBO and the file id from
    ''' ArquivoEDIBO. The adjustment's own fields come from AjusteEDIBO. Runs under a 180-second
    ''' timeout.
    ''' </summary>
    Public Sub _incluirAjusteEDI(ByRef BDados As BancoDeDados, ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO, ResumoDeVendaEDIBO As ExtratoEDIBOResumoEDIBO, ByRef AjusteEDIBO As ExtratoEDIBOAjusteEDIBO) Implements IExtratoEDIDAL._incluirAjusteEDI

        '// Obtém o comando de inserção
        Dim _comando As Common.DbCommand = Me._consultarComandoIncluirAjusteEDI(BDados.Conexao)

        '// Atualiza os parâmetros do comando antes de executá-lo
        With AjusteEDIBO
            If (ResumoDeVendaEDIBO.IdAdministradoraCartao <> Nothing) Then _comando.Parameters("@IdAdministradoraCartao").Value = ResumoDeVendaEDIBO.IdAdministradoraCartao Else _comando.Parameters("@IdAdministradoraCartao").Value = DBNull.Value
            ' An IdAjusteEDI of 0 is sent as DBNull, so an adjustment without an assigned id goes
            ' in with a NULL id rather than 0.
            If (.IdAjusteEDI <> Nothing) Then _comando.Parameters("@IdAjusteEDI").Value = .IdAjusteEDI Else _comando.Parameters("@IdAjusteEDI").Value = DBNull.Value
            If (ArquivoEDIBO.IdArquivoEDI <> Nothing) Then _comando.Parameters("@IdArquivoEDI").Value = ArquivoEDIBO.IdArquivoEDI Else _comando.Parameters("@IdArquivoEDI").Value = DBNull.Value
            If (ResumoDeVendaEDIBO.IdResumoDeVenda <> Nothing) Then _comando.Parameters("@IdResumoDeVenda").Value = ResumoDeVendaEDIBO.IdResumoDeVenda Else _comando.Parameters("@IdResumoDeVenda").Value = DBNull.Value
            If (.IdTipoAjusteEDI <> Nothing) Then _comando.Parameters("@IdTipoAjusteEDI").Value = .IdTipoAjusteEDI Else _comando.Parameters("@IdTipoAjusteEDI").Value = DBNull.Value
            If (ResumoDeVendaEDIBO.NoEstabelecimento <> Nothing) Then _comando.Parameters("@NoEstabelecimento").Value = ResumoDeVendaEDIBO.NoEstabelecimento Else _comando.Parameters("@NoEstabelecimento").Value = DBNull.Value
            ' Text fields fall back to String.Empty, while the dates below become DBNull when left
            ' at their default.
            If (Not .DsComprovanteVendaOriginal Is Nothing) Then _comando.Parameters("@DsComprovanteVendaOriginal").Value = .DsComprovanteVendaOriginal Else _comando.Parameters("@DsComprovanteVendaOriginal").Value = String.Empty
            If (Not .DsNumeroCartao Is Nothing) Then _comando.Parameters("@DsNumeroCartao").Value = .DsNumeroCartao Else _comando.Parameters("@DsNumeroCartao").Value = String.Empty
            If (Not .DsNumeroDocumento Is Nothing) Then _comando.Parameters("@DsNumeroDocumento").Value = .DsNumeroDocumento Else _comando.Parameters("@DsNumeroDocumento").Value = String.Empty
            If (Not .DsTerminal Is Nothing) Then _comando.Parameters("@DsTerminal").Value = .DsTerminal Else _comando.Parameters("@DsTerminal").Value = String.Empty
            If (.DtPagamentoOriginal <> Nothing) Then _comando.Parameters("@DtPagamentoOriginal").Value = .DtPagamentoOriginal Else _comando.Parameters("@DtPagamentoOriginal").Value = DBNull.Value
            If (.DtSolicitacaoCancelamento <> Nothing) Then _comando.Parameters("@DtSolicitacaoCancelamento").Value = .DtSolicitacaoCancelamento Else _comando.Parameters("@DtSolicitacaoCancelamento").Value = DBNull.Value
            If (.DtTransacaoOriginal <> Nothing) Then _comando.Parameters("@DtTransacaoOriginal").Value = .DtTransacaoOriginal Else _comando.Parameters("@DtTransacaoOriginal").Value = DBNull.Value
            ' Numeric fields tested with IsDBNull keep 0 as 0.
            If (Not IsDBNull(.NoResumoDeVendaOriginal)) Then _comando.Parameters("@NoResumoDeVendaOriginal").Value = .NoResumoDeVendaOriginal Else _comando.Parameters("@NoResumoDeVendaOriginal").Value = DBNull.Value
            If (Not IsDBNull(.NoTipoAjusteEDI)) Then _comando.Parameters("@NoTipoAjusteEDI").Value = .NoTipoAjusteEDI Else _comando.Parameters("@NoTipoAjusteEDI").Value = DBNull.Value
            If (Not IsDBNull(.VlAjusteEDI)) Then _comando.Parameters("@VlAjusteEDI").Value = .VlAjusteEDI Else _comando.Parameters("@VlAjusteEDI").Value = DBNull.Value
        End With

        Try

            '// Executa o comando SQL
            _comando.CommandTimeout = 180
            _comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Updates an adjustment, taking all keys from the AjusteEDIBO object itself, with the insert's
    ''' null rules and a 180-second timeout. Its parameter type, AjusteEDIBO, is a different class
    ''' from the ExtratoEDIBOAjusteEDIBO used on insert.
    ''' </summary>
    Public Sub _alterarAjusteEDI(ByRef BDados As BancoDeDados, ByRef AjusteEDIBO As AjusteEDIBO) Implements IExtratoEDIDAL._alterarAjusteEDI

        '// Obtém o comando de atualização
        Dim _comando As Common.DbCommand = Me._consultarComandoAtualizarAjusteEDI(BDados.Conexao)

        '// Atualiza os parâmetros do comando antes de executá-lo
        With AjusteEDIBO
            If (.IdAdministradoraCartao <> Nothing) Then _comando.Parameters("@IdAdministradoraCartao").Value = .IdAdministradoraCartao Else _comando.Parameters("@IdAdministradoraCartao").Value = DBNull.Value
            If (.IdAjusteEDI <> Nothing) Then _comando.Parameters("@IdAjusteEDI").Value = .IdAjusteEDI Else _comando.Parameters("@IdAjusteEDI").Value = DBNull.Value
            If (.IdArquivoEDI <> Nothing) Then _comando.Parameters("@IdArquivoEDI").Value = .IdArquivoEDI Else _comando.Parameters("@IdArquivoEDI").Value = DBNull.Value
            If (.IdResumoDeVenda <> Nothing) Then _comando.Parameters("@IdResumoDeVenda").Value = .IdResumoDeVenda Else _comando.Parameters("@IdResumoDeVenda").Value = DBNull.Value
            If (.IdTipoAjusteEDI <> Nothing) Then _comando.Parameters("@IdTipoAjusteEDI").Value = .IdTipoAjusteEDI Else _comando.Parameters("@IdTipoAjusteEDI").Value = DBNull.Value
            If (.NoEstabelecimento <> Nothing) Then _comando.Parameters("@NoEstabelecimento").Value = .NoEstabelecimento Else _comando.Parameters("@NoEstabelecimento").Value = DBNull.Value
            If (Not .DsComprovanteVendaOriginal Is Nothing) Then _comando.Parameters("@DsComprovanteVendaOriginal").Value = .DsComprovanteVendaOriginal Else _comando.Parameters("@DsComprovanteVendaOriginal").Value = String.Empty
            If (Not .DsNumeroCartao Is Nothing) Then _comando.Parameters("@DsNumeroCartao").Value = .DsNumeroCartao Else _comando.Parameters("@DsNumeroCartao").Value = String.Empty
            If (Not .DsNumeroDocumento Is Nothing) Then _comando.Parameters("@DsNumeroDocumento").Value = .DsNumeroDocumento Else _comando.Parameters("@DsNumeroDocumento").Value = String.Empty
            If (Not .DsTerminal Is Nothing) Then _comando.Parameters("@DsTerminal").Value = .DsTerminal Else _comando.Parameters("@DsTerminal").Value = String.Empty
            If (.DtPagamentoOriginal <> Nothing) Then _comando.Parameters("@DtPagamentoOriginal").Value = .DtPagamentoOriginal Else _comando.Parameters("@DtPagamentoOriginal").Value = DBNull.Value
            If (.DtSolicitacaoCancelamento <> Nothing) Then _comando.Parameters("@DtSolicitacaoCancelamento").Value = .DtSolicitacaoCancelamento Else _comando.Parameters("@DtSolicitacaoCancelamento").Value = DBNull.Value
            If (.DtTransacaoOriginal <> Nothing) Then _comando.Parameters("@DtTransacaoOriginal").Value = .DtTransacaoOriginal Else _comando.Parameters("@DtTransacaoOriginal").Value = DBNull.Value
            If (Not IsDBNull(.NoResumoDeVendaOriginal)) Then _comando.Parameters("@NoResumoDeVendaOriginal").Value = .NoResumoDeVendaOriginal Else _comando.Parameters("@NoResumoDeVendaOriginal").Value = DBNull.Value
            If (Not IsDBNull(.NoTipoAjusteEDI)) Then _comando.Parameters("@NoTipoAjusteEDI").Value = .NoTipoAjusteEDI Else _comando.Parameters("@NoTipoAjusteEDI").Value = DBNull.Value
            If (Not IsDBNull(.VlAjusteEDI)) Then _comando.Parameters("@VlAjusteEDI").Value = .VlAjusteEDI Else _comando.Parameters("@VlAjusteEDI").Value = DBNull.Value
        End With

        Try

            '// Executa o comando SQL
            _comando.CommandTimeout = 180
            _comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Deletes adjustments identified by six key values. The values are assigned directly, with no
    ''' default-to-DBNull rule, so a key of 0 is sent as 0, unlike the insert path where the same 0
    ''' becomes DBNull.
    ''' </summary>
    Public Sub _excluirAjusteEDI(ByRef BDados As BancoDeDados, ByRef IdAdministradoraCartao As Integer, ByRef IdAjusteEDI As Integer, ByRef IdArquivoEDI As Integer, ByRef IdResumoDeVenda As Integer, ByRef IdTipoAjusteEDI As Integer, ByRef NoEstabelecimento As Integer) Implements IExtratoEDIDAL._excluirAjusteEDI
        '// Obtém o comando de exclusão
        Dim _comando As Common.DbCommand = Me._consultarComandoExcluirAjusteEDI(BDados.Conexao, IdAdministradoraCartao, IdAjusteEDI, IdArquivoEDI, IdResumoDeVenda, IdTipoAjusteEDI, NoEstabelecimento)

        ' All six names must already be declared by _consultarComandoExcluirAjusteEDI, which
        ' receives the same values but only declares the parameters.
        _comando.Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
        _comando.Parameters("@IdAjusteEDI").Value = IdAjusteEDI
        _comando.Parameters("@IdArquivoEDI").Value = IdArquivoEDI
        _comando.Parameters("@IdResumoDeVenda").Value = IdResumoDeVenda
        _comando.Parameters("@IdTipoAjusteEDI").Value = IdTipoAjusteEDI
        _comando.Parameters("@NoEstabelecimento").Value = NoEstabelecimento

        Try

            '// Executa o comando SQL
            _comando.CommandTimeout = 180
            ' 180-second timeout. The affected-row count is ignored, so deleting a row that does
            ' not exist is not reported.
            _comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Returns the adjustment identifier scalar. The SQL text comes from AjusteEDIDALSQL rather
    ''' than ExtratoEDIDALSqlServer, and the default 30-second timeout applies.
    ''' </summary>
    Public Function _consultarIdentificadorAjusteEDI(ByRef BDados As BancoDeDados) As Integer Implements IExtratoEDIDAL._consultarIdentificadorAjusteEDI

        Dim sSQL As String = AjusteEDIDALSQL._consultarSQLSelectIdentificador()
        Dim _comando As New SqlCommand(sSQL, BDados.Conexao)

        Try
            Return _comando.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the checksum for adjustments, narrowed by up to six keys. It overloads the TEF
    ''' version of _obterNoCheckSum further down; the two implement separate interface members and
    ''' are told apart by their parameter lists. The SQL text is generated from the six values, and
    ''' a parameter is added only for a key that is not 0.
    ''' </summary>
    Public Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdAdministradoraCartao As Integer, ByRef IdAjusteEDI As Integer, ByRef IdArquivoEDI As Integer,
                                     ByRef IdResumoDeVenda As Integer, ByRef IdTipoAjusteEDI As Integer, ByRef NoEstabelecimento As Integer) As Integer Implements IExtratoEDIDAL._obterNoCheckSum

        Dim sSQL As String = AjusteEDIDALSQL._obterNoCheckSumSQLSelect(IdAdministradoraCartao, IdAjusteEDI, IdArquivoEDI, IdResumoDeVenda, IdTipoAjusteEDI, NoEstabelecimento)
        Dim _comando As New SqlCommand(sSQL, BDados.Conexao)

        '// Atualiza os parâmetros do comando antes de executá-lo
        If (IdAdministradoraCartao <> Nothing) Then
            ' Example: keys (3, 0, 12, 0, 0, 45) add only @IdAdministradoraCartao, @IdArquivoEDI
            ' and @NoEstabelecimento. The generated text must not refer to the other three, or SQL
            ' Server reports an undeclared variable.
            With _comando
                .Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int)
                .Parameters("@IdAdministradoraCartao").Value = IdAdministradoraCartao
            End With
        End If

        If (IdAjusteEDI <> Nothing) Then
            With _comando
                .Parameters.Add("@IdAjusteEDI", SqlDbType.Int)
                .Parameters("@IdAjusteEDI").Value = IdAjusteEDI
            End With
        End If

        If (IdArquivoEDI <> Nothing) Then
            With _comando
                .Parameters.Add("@IdArquivoEDI", SqlDbType.Int)
                .Parameters("@IdArquivoEDI").Value = IdArquivoEDI
            End With
        End If

        If (IdResumoDeVenda <> Nothing) Then
            With _comando
                .Parameters.Add("@IdResumoDeVenda", SqlDbType.Int)
                .Parameters("@IdResumoDeVenda").Value = IdResumoDeVenda
            End With
        End If

        If (IdTipoAjusteEDI <> Nothing) Then
            With _comando
                .Parameters.Add("@IdTipoAjusteEDI", SqlDbType.Int)
                .Parameters("@IdTipoAjusteEDI").Value = IdTipoAjusteEDI
            End With
        End If

        If (NoEstabelecimento <> Nothing) Then
            With _comando
                .Parameters.Add("@NoEstabelecimento", SqlDbType.Int)
                .Parameters("@NoEstabelecimento").Value = NoEstabelecimento
            End With
        End If

        Try
            '// Obtém o checksum
            If (IsDBNull(_comando.ExecuteScalar())) Then
                ' A DBNull result maps to 0; the default 30-second timeout applies.
                Return 0
            Else
                Return _comando.ExecuteScalar()
            End If
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Declares the 16 parameters of the adjustment insert, all assigned by _incluirAjusteEDI.
    ''' </summary>
    Private Function _consultarComandoIncluirAjusteEDI(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sSQL As String = ExtratoEDIDALSqlServer._consultarSQLInsertAjusteEDI()
        Dim _comando As New SqlCommand(sSQL, conexao)

        '// Cria os parâmetros necessários para a inserção
        _comando.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
        _comando.Parameters.Add("@IdAjusteEDI", SqlDbType.Int, 10, "IdAjusteEDI")
        _comando.Parameters.Add("@IdArquivoEDI", SqlDbType.Int, 10, "IdArquivoEDI")
        _comando.Parameters.Add("@IdResumoDeVenda", SqlDbType.BigInt, 15, "IdResumoDeVenda")
        _comando.Parameters.Add("@IdTipoAjusteEDI", SqlDbType.Int, 10, "IdTipoAjusteEDI")
        _comando.Parameters.Add("@NoEstabelecimento", SqlDbType.Int, 10, "NoEstabelecimento")
        ' Text sizes cap what is sent: the original receipt, card and document numbers at 20
        ' characters each, and the terminal at 8.
        _comando.Parameters.Add("@DsComprovanteVendaOriginal", SqlDbType.VarChar, 20, "DsComprovanteVendaOriginal")
        _comando.Parameters.Add("@DsNumeroCartao", SqlDbType.VarChar, 20, "DsNumeroCartao")
        _comando.Parameters.Add("@DsNumeroDocumento", SqlDbType.VarChar, 20, "DsNumeroDocumento")
        _comando.Parameters.Add("@DsTerminal", SqlDbType.VarChar, 8, "DsTerminal")
        _comando.Parameters.Add("@DtPagamentoOriginal", SqlDbType.DateTime, 10, "DtPagamentoOriginal")
        _comando.Parameters.Add("@DtSolicitacaoCancelamento", SqlDbType.DateTime, 10, "DtSolicitacaoCancelamento")
        _comando.Parameters.Add("@DtTransacaoOriginal", SqlDbType.DateTime, 10, "DtTransacaoOriginal")
        _comando.Parameters.Add("@NoResumoDeVendaOriginal", SqlDbType.Int, 10, "NoResumoDeVendaOriginal")
        _comando.Parameters.Add("@NoTipoAjusteEDI", SqlDbType.Int, 10, "NoTipoAjusteEDI")
        _comando.Parameters.Add("@VlAjusteEDI", SqlDbType.Decimal, 15, "VlAjusteEDI")

        Return _comando

    End Function

    ''' <summary>
    ''' Declares the same 16 adjustment parameters for the update, and _alterarAjusteEDI sets every
    ''' one.
    ''' </summary>
    Private Function _consultarComandoAtualizarAjusteEDI(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sSQL As String = ExtratoEDIDALSqlServer._consultarSQLUpdateAjusteEDI()
        Dim _comando As New SqlCommand(sSQL, conexao)

        '// Cria os parâmetros necessários para a atualização
        _comando.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
        _comando.Parameters.Add("@IdAjusteEDI", SqlDbType.Int, 10, "IdAjusteEDI")
        _comando.Parameters.Add("@IdArquivoEDI", SqlDbType.Int, 10, "IdArquivoEDI")
        _comando.Parameters.Add("@IdResumoDeVenda", SqlDbType.BigInt, 15, "IdResumoDeVenda")
        _comando.Parameters.Add("@IdTipoAjusteEDI", SqlDbType.Int, 10, "IdTipoAjusteEDI")
        _comando.Parameters.Add("@NoEstabelecimento", SqlDbType.Int, 10, "NoEstabelecimento")
        _comando.Parameters.Add("@DsComprovanteVendaOriginal", SqlDbType.VarChar, 20, "DsComprovanteVendaOriginal")
        _comando.Parameters.Add("@DsNumeroCartao", SqlDbType.VarChar, 20, "DsNumeroCartao")
        _comando.Parameters.Add("@DsNumeroDocumento", SqlDbType.VarChar, 20, "DsNumeroDocumento")
        _comando.Parameters.Add("@DsTerminal", SqlDbType.VarChar, 8, "DsTerminal")
        _comando.Parameters.Add("@DtPagamentoOriginal", SqlDbType.DateTime, 10, "DtPagamentoOriginal")
        _comando.Parameters.Add("@DtSolicitacaoCancelamento", SqlDbType.DateTime, 10, "DtSolicitacaoCancelamento")
        _comando.Parameters.Add("@DtTransacaoOriginal", SqlDbType.DateTime, 10, "DtTransacaoOriginal")
        _comando.Parameters.Add("@NoResumoDeVendaOriginal", SqlDbType.Int, 10, "NoResumoDeVendaOriginal")
        _comando.Parameters.Add("@NoTipoAjusteEDI", SqlDbType.Int, 10, "NoTipoAjusteEDI")
        _comando.Parameters.Add("@VlAjusteEDI", SqlDbType.Decimal, 15, "VlAjusteEDI")

        Return _comando

    End Function

    ''' <summary>
    ''' Declares the six key parameters of the adjustment delete. Their values are assigned by
    ''' _excluirAjusteEDI after this returns.
    ''' </summary>
    Private Function _consultarComandoExcluirAjusteEDI(ByRef conexao As Common.DbConnection, ByRef IdAdministradoraCartao As Integer, _
                                                       ByRef IdAjusteEDI As Integer, ByRef IdArquivoEDI As Integer, _
                                                       ByRef IdResumoDeVenda As Integer, ByRef IdTipoAjusteEDI As Integer, ByRef NoEstabelecimento As Integer) As Common.DbCommand

        Dim sSQL As String = ExtratoEDIDALSqlServer._consultarSQLDeleteAjusteEDI()
        Dim _comando As New SqlCommand(sSQL, conexao)

        '// Cria os parâmetros necessários para a deleção
        _comando.Parameters.Add("@IdAdministradoraCartao", SqlDbType.Int, 10, "IdAdministradoraCartao")
        _comando.Parameters.Add("@IdAjusteEDI", SqlDbType.Int, 10, "IdAjusteEDI")
        _comando.Parameters.Add("@IdArquivoEDI", SqlDbType.Int, 10, "IdArquivoEDI")
        _comando.Parameters.Add("@IdResumoDeVenda", SqlDbType.BigInt, 15, "IdResumoDeVenda")
        _comando.Parameters.Add("@IdTipoAjusteEDI", SqlDbType.Int, 10, "IdTipoAjusteEDI")
        _comando.Parameters.Add("@NoEstabelecimento", SqlDbType.Int, 10, "NoEstabelecimento")

        Return _comando

    End Function
#End Region

#Region "Extrato TEF"

    ''' <summary>
    ''' Inserts one TEF extract row from ExtratoTEFBO. Null text fields fall into two groups. Store,
    ''' PDV, network, entry mode, brand and transaction state become DBNull, while card number,
    ''' product type, authorization and card type become String.Empty. No timeout is set, so the
    ''' 30-second default applies, unlike the 180 seconds used by the update.
    ''' </summary>
    Public Sub _incluirExtratoTEF(ByRef BDados As BancoDeDados, ExtratoTEFBO As ExtratoEDIBOExtratoTEFBO) _
        Implements IExtratoEDIDAL._incluirExtratoTEF

        '// Obtém o comando de inserção
        Dim _comando As Common.DbCommand = Me._consultarComandoIncluirExtratoTEF(BDados.Conexao)

        '// Atualiza os parâmetros do comando antes de executá-lo

        With ExtratoTEFBO
            ' An IdExtratoTef or IdTefHouse equal to 0 is sent as DBNull.
            If (.IdExtratoTef <> Nothing) Then _comando.Parameters("@IdExtratoTef").Value = .IdExtratoTef Else _comando.Parameters("@IdExtratoTef").Value = DBNull.Value
            If (.IdTefHouse <> Nothing) Then _comando.Parameters("@IdTefHouse").Value = .IdTefHouse Else _comando.Parameters("@IdTefHouse").Value = DBNull.Value
            If (.DtTransacao <> Nothing) Then _comando.Parameters("@DtTransacao").Value = .DtTransacao Else _comando.Parameters("@DtTransacao").Value = DBNull.Value
            ' IsNot Nothing lets an empty string through unchanged. An empty DsLoja is therefore
            ' stored as an empty string, while a null one is stored as DBNull.
            If (.DsLoja IsNot Nothing) Then _comando.Parameters("@DsLoja").Value = .DsLoja Else _comando.Parameters("@DsLoja").Value = DBNull.Value
            If (.DsNumeroCartao IsNot Nothing) Then _comando.Parameters("@DsNumeroCartao").Value = .DsNumeroCartao Else _comando.Parameters("@DsNumeroCartao").Value = String.Empty
            If (.DsPDV IsNot Nothing) Then _comando.Parameters("@DsPDV").Value = .DsPDV Else _comando.Parameters("@DsPDV").Value = DBNull.Value
            If (Not IsDBNull(.NoTransacaoTefHouse)) Then _comando.Parameters("@NoTransacaoTefHouse").Value = .NoTransacaoTefHouse Else _comando.Parameters("@NoTransacaoTefHouse").Value = DBNull.Value
            If (Not IsDBNull(.NoTransacaoAdquirente)) Then _comando.Parameters("@NoTransacaoAdquirente").Value = .NoTransacaoAdquirente Else _comando.Parameters("@NoTransacaoAdquirente").Value = DBNull.Value
            If (Not IsDBNull(.VlTransacao)) Then _comando.Parameters("@VlTransacao").Value = .VlTransacao Else _comando.Parameters("@VlTransacao").Value = DBNull.Value
            If (Not IsDBNull(.VlSaque)) Then _comando.Parameters("@VlSaque").Value = .VlSaque Else _comando.Parameters("@VlSaque").Value = DBNull.Value
            If (.NmRede IsNot Nothing) Then _comando.Parameters("@NmRede").Value = .NmRede Else _comando.Parameters("@NmRede").Value = DBNull.Value
            If (.DsTipoProduto IsNot Nothing) Then _comando.Parameters("@DsTipoProduto").Value = .DsTipoProduto Else _comando.Parameters("@DsTipoProduto").Value = String.Empty
            If (.DsAutorizacao IsNot Nothing) Then _comando.Parameters("@DsAutorizacao").Value = .DsAutorizacao Else _comando.Parameters("@DsAutorizacao").Value = String.Empty
            If (.NoEstabelecimento <> Nothing) Then _comando.Parameters("@NoEstabelecimento").Value = .NoEstabelecimento Else _comando.Parameters("@NoEstabelecimento").Value = DBNull.Value
            If (.DsModoEntrada IsNot Nothing) Then _comando.Parameters("@DsModoEntrada").Value = .DsModoEntrada Else _comando.Parameters("@DsModoEntrada").Value = DBNull.Value
            If (.DtDocumentoFiscal <> Nothing) Then _comando.Parameters("@DtDocumentoFiscal").Value = .DtDocumentoFiscal Else _comando.Parameters("@DtDocumentoFiscal").Value = DBNull.Value
            If (.NmBandeira IsNot Nothing) Then _comando.Parameters("@NmBandeira").Value = .NmBandeira Else _comando.Parameters("@NmBandeira").Value = DBNull.Value
            If (.DsTipoCartao IsNot Nothing) Then _comando.Parameters("@DsTipoCartao").Value = .DsTipoCartao Else _comando.Parameters("@DsTipoCartao").Value = String.Empty
            ' An instalment number of 0 is stored as DBNull here, whereas the sales-summary
            ' writers default a missing instalment to 1.
            If (.NoParcela <> Nothing) Then _comando.Parameters("@NoParcela").Value = .NoParcela Else _comando.Parameters("@NoParcela").Value = DBNull.Value
            If (.DsEstadoTransacao IsNot Nothing) Then _comando.Parameters("@DsEstadoTransacao").Value = .DsEstadoTransacao Else _comando.Parameters("@DsEstadoTransacao").Value = DBNull.Value
            If (Not IsDBNull(.NoDocumentoFiscal)) Then _comando.Parameters("@NoDocumentoFiscal").Value = .NoDocumentoFiscal Else _comando.Parameters("@NoDocumentoFiscal").Value = DBNull.Value
            ' The duplicate flag is sent as held unless the property contains DBNull. This insert
            ' does not call _verificaSeRegistroExiste, so any duplicate check has to happen before
            ' this method is called.
            If (Not IsDBNull(.IcDuplicado)) Then _comando.Parameters("@IcDuplicado").Value = .IcDuplicado Else _comando.Parameters("@IcDuplicado").Value = DBNull.Value
        End With

        Try
            '// Executa o comando SQL
            _comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Updates a TEF extract row with the insert's parameter set and null rules and a 180-second
    ''' timeout. The affected-row count is ignored.
    ''' </summary>
    Public Sub _alterarExtratoTEF(ByRef BDados As BancoDeDados, ByRef ExtratoTEFBO As ExtratoEDIBOExtratoTEFBO) _
        Implements IExtratoEDIDAL._alterarExtratoTEF

        '// Obtém o comando de atualização
        Dim _comando As Common.DbCommand = Me._consultarComandoAtualizarExtratoTEF(BDados.Conexao)

        '// Atualiza os parâmetros do comando antes de executá-lo

        With ExtratoTEFBO
            If (.IdExtratoTef <> Nothing) Then _comando.Parameters("@IdExtratoTef").Value = .IdExtratoTef Else _comando.Parameters("@IdExtratoTef").Value = DBNull.Value
            If (.IdTefHouse <> Nothing) Then _comando.Parameters("@IdTefHouse").Value = .IdTefHouse Else _comando.Parameters("@IdTefHouse").Value = DBNull.Value
            If (.DtTransacao <> Nothing) Then _comando.Parameters("@DtTransacao").Value = .DtTransacao Else _comando.Parameters("@DtTransacao").Value = DBNull.Value
            If (.DsLoja IsNot Nothing) Then _comando.Parameters("@DsLoja").Value = .DsLoja Else _comando.Parameters("@DsLoja").Value = DBNull.Value
            If (.DsNumeroCartao IsNot Nothing) Then _comando.Parameters("@DsNumeroCartao").Value = .DsNumeroCartao Else _comando.Parameters("@DsNumeroCartao").Value = String.Empty
            If (.DsPDV IsNot Nothing) Then _comando.Parameters("@DsPDV").Value = .DsPDV Else _comando.Parameters("@DsPDV").Value = DBNull.Value
            If (Not IsDBNull(.NoTransacaoTefHouse)) Then _comando.Parameters("@NoTransacaoTefHouse").Value = .NoTransacaoTefHouse Else _comando.Parameters("@NoTransacaoTefHouse").Value = DBNull.Value
            If (Not IsDBNull(.NoTransacaoAdquirente)) Then _comando.Parameters("@NoTransacaoAdquirente").Value = .NoTransacaoAdquirente Else _comando.Parameters("@NoTransacaoAdquirente").Value = DBNull.Value
            If (Not IsDBNull(.VlTransacao)) Then _comando.Parameters("@VlTransacao").Value = .VlTransacao Else _comando.Parameters("@VlTransacao").Value = DBNull.Value
            If (Not IsDBNull(.VlSaque)) Then _comando.Parameters("@VlSaque").Value = .VlSaque Else _comando.Parameters("@VlSaque").Value = DBNull.Value
            If (.NmRede IsNot Nothing) Then _comando.Parameters("@NmRede").Value = .NmRede Else _comando.Parameters("@NmRede").Value = DBNull.Value
            If (.DsTipoProduto IsNot Nothing) Then _comando.Parameters("@DsTipoProduto").Value = .DsTipoProduto Else _comando.Parameters("@DsTipoProduto").Value = String.Empty
            If (.DsAutorizacao IsNot Nothing) Then _comando.Parameters("@DsAutorizacao").Value = .DsAutorizacao Else _comando.Parameters("@DsAutorizacao").Value = String.Empty
            If (.NoEstabelecimento <> Nothing) Then _comando.Parameters("@NoEstabelecimento").Value = .NoEstabelecimento Else _comando.Parameters("@NoEstabelecimento").Value = DBNull.Value
            If (.DsModoEntrada IsNot Nothing) Then _comando.Parameters("@DsModoEntrada").Value = .DsModoEntrada Else _comando.Parameters("@DsModoEntrada").Value = DBNull.Value
            If (.DtDocumentoFiscal <> Nothing) Then _comando.Parameters("@DtDocumentoFiscal").Value = .DtDocumentoFiscal Else _comando.Parameters("@DtDocumentoFiscal").Value = DBNull.Value
            If (.NmBandeira IsNot Nothing) Then _comando.Parameters("@NmBandeira").Value = .NmBandeira Else _comando.Parameters("@NmBandeira").Value = DBNull.Value
            If (.DsTipoCartao IsNot Nothing) Then _comando.Parameters("@DsTipoCartao").Value = .DsTipoCartao Else _comando.Parameters("@DsTipoCartao").Value = String.Empty
            If (.NoParcela <> Nothing) Then _comando.Parameters("@NoParcela").Value = .NoParcela Else _comando.Parameters("@NoParcela").Value = DBNull.Value
            If (.DsEstadoTransacao IsNot Nothing) Then _comando.Parameters("@DsEstadoTransacao").Value = .DsEstadoTransacao Else _comando.Parameters("@DsEstadoTransacao").Value = DBNull.Value
            If (Not IsDBNull(.NoDocumentoFiscal)) Then _comando.Parameters("@NoDocumentoFiscal").Value = .NoDocumentoFiscal Else _comando.Parameters("@NoDocumentoFiscal").Value = DBNull.Value
            If (Not IsDBNull(.IcDuplicado)) Then _comando.Parameters("@IcDuplicado").Value = .IcDuplicado Else _comando.Parameters("@IcDuplicado").Value = DBNull.Value
        End With

        Try
            '// Executa o comando SQL
            _comando.CommandTimeout = 180
            _comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Deletes a TEF extract row by IdExtratoTEF. The value is assigned directly, so an id of 0 is
    ''' sent as 0 rather than DBNull.
    ''' </summary>
    Public Sub _excluirExtratoTEF(ByRef BDados As BancoDeDados, ByRef IdExtratoTEF As Integer) _
        Implements IExtratoEDIDAL._excluirExtratoTEF
        '// Obtém o comando de exclusão
        Dim _comando As Common.DbCommand = Me._consultarComandoExcluirExtratoTEF(BDados.Conexao, IdExtratoTEF)

        '// Atualiza os parâmetros do comando antes de executá-lo


        _comando.Parameters("@IdExtratoTEF").Value = IdExtratoTEF


        ' 180-second timeout. A missing row is not reported, because the row count is discarded.
        Try
            '// Executa o comando SQL
            _comando.CommandTimeout = 180
            _comando.ExecuteNonQuery()

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' <summary>
    ''' Returns the TEF identifier scalar under the default 30-second timeout. An empty result
    ''' converts to 0.
    ''' </summary>
    Public Function _consultarIdentificadorExtratoTEF(ByRef BDados As BancoDeDados) As Integer _
        Implements IExtratoEDIDAL._consultarIdentificadorExtratoTEF
        Dim sSQL As String = ExtratoEDIDALSqlServer._consultarSQLSelectIdentificadorExtratoTEF()
        Dim _comando As New SqlCommand(sSQL, BDados.Conexao)


        Try
            Return _comando.ExecuteScalar()
        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Reports whether a TEF row with the given transaction date, store and TEF-house transaction
    ''' number is already stored. It runs the scalar query from _verificaSeRegistroExisteSQL and
    ''' treats any value above 0 as a match. All three parameters are always added, so unlike the
    ''' checksum queries the SQL text is fixed.
    ''' </summary>
    Public Function _verificaSeRegistroExiste(ByRef BDados As BancoDeDados, ByVal DtTransacao As Date, ByVal DsLoja As String, ByVal NoTransacaoTefHouse As Long) As Boolean Implements IExtratoEDIDAL._verificaSeRegistroExiste
        Dim sSQL As String = ExtratoEDIDALSqlServer._verificaSeRegistroExisteSQL()
        Dim _comando As New SqlCommand(sSQL, BDados.Conexao)


        'Parâmetro Data
        With _comando
            .Parameters.Add("@DtTransacao", SqlDbType.DateTime)
            .Parameters("@DtTransacao").Value = DtTransacao
        End With

        'Parâmetro Loja
        With _comando
            ' Added with a type but no size, so the VarChar length is taken from DsLoja at
            ' execution and nothing is truncated.
            .Parameters.Add("@DsLoja", SqlDbType.VarChar)
            .Parameters("@DsLoja").Value = DsLoja
        End With

        'Parâmetro Numero da transação Tef House
        With _comando
            .Parameters.Add("@NoTransacaoTefHouse", SqlDbType.BigInt)
            .Parameters("@NoTransacaoTefHouse").Value = NoTransacaoTefHouse
        End With

        Try
            Dim NoRegistro As Long
            ' The scalar is converted to Long. A result of 2 gives True below and 0 gives False. A
            ' query returning no row yields Nothing, which converts to 0 and so also gives False.
            NoRegistro = _comando.ExecuteScalar()

            If NoRegistro > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdExtratoTEF As Integer) As Integer _
    Implements IExtratoEDIDAL._obterNoCheckSum
        Dim sSQL As String = ExtratoEDIDALSqlServer._obterNoCheckSumSQLSelectExtratoTEF(IdExtratoTEF)
        Dim _comando As New SqlCommand(sSQL, BDados.Conexao)

        '// Atualiza os parâmetros do comando antes de executá-lo
        If (IdExtratoTEF <> Nothing) Then
            With _comando
                .Parameters.Add("@IdExtratoTEF", SqlDbType.Int)
                .Parameters("@IdExtratoTEF").Value = IdExtratoTEF
            End With
        End If

        Try

            If (IsDBNull(_comando.ExecuteScalar())) Then

                Return 0

            Else

                Return _comando.ExecuteScalar()

            End If


        Catch ex As SqlException
            Throw New ExecuteSqlException(MergeSqlEParametro(_comando, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Declares the 22 parameters of the TEF extract insert, all of which _incluirExtratoTEF
    ''' assigns.
    ''' </summary>
    Private Function _consultarComandoIncluirExtratoTEF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sSQL As String = ExtratoEDIDALSqlServer._consultarSQLInsertExtratoTEF()
        Dim _comando As New SqlCommand(sSQL, conexao)

        '// Cria os parâmetros necessários para a inserção
        _comando.Parameters.Add("@IdExtratoTef", SqlDbType.BigInt, 18, "IdExtratoTef")
        _comando.Parameters.Add("@IdTefHouse", SqlDbType.Int, 10, "IdTefHouse")
        _comando.Parameters.Add("@DtTransacao", SqlDbType.DateTime, 15, "DtTransacao")
        ' Text caps: store, card number and PDV at 20 characters, network at 30, brand at 25 and
        ' transaction state at 50. Longer strings are truncated when sent.
        _comando.Parameters.Add("@DsLoja", SqlDbType.VarChar, 20, "DsLoja")
        _comando.Parameters.Add("@DsNumeroCartao", SqlDbType.VarChar, 20, "DsNumeroCartao")
        _comando.Parameters.Add("@DsPDV", SqlDbType.VarChar, 20, "DsPDV")
        _comando.Parameters.Add("@NoTransacaoTefHouse", SqlDbType.BigInt, 18, "NoTransacaoTefHouse")
        _comando.Parameters.Add("@NoTransacaoAdquirente", SqlDbType.BigInt, 18, "NoTransacaoAdquirente")
        _comando.Parameters.Add("@VlTransacao", SqlDbType.Decimal, 15, "VlTransacao")
        _comando.Parameters.Add("@VlSaque", SqlDbType.Decimal, 15, "VlSaque")
        _comando.Parameters.Add("@NmRede", SqlDbType.VarChar, 30, "NmRede")
        _comando.Parameters.Add("@DsTipoProduto", SqlDbType.VarChar, 20, "DsTipoProduto")
        _comando.Parameters.Add("@DsAutorizacao", SqlDbType.VarChar, 20, "DsAutorizacao")
        ' Transaction numbers and the establishment number are BigInt with size 18, and the size
        ' does not restrict them.
        _comando.Parameters.Add("@NoEstabelecimento", SqlDbType.BigInt, 18, "NoEstabelecimento")
        _comando.Parameters.Add("@DsModoEntrada", SqlDbType.VarChar, 20, "DsModoEntrada")
        _comando.Parameters.Add("@DtDocumentoFiscal", SqlDbType.DateTime, 15, "DtDocumentoFiscal")
        _comando.Parameters.Add("@NmBandeira", SqlDbType.VarChar, 25, "NmBandeira")
        _comando.Parameters.Add("@DsTipoCartao", SqlDbType.VarChar, 20, "DsTipoCartao")
        _comando.Parameters.Add("@NoParcela", SqlDbType.Int, 10, "NoParcela")
        _comando.Parameters.Add("@DsEstadoTransacao", SqlDbType.VarChar, 50, "DsEstadoTransacao")
        _comando.Parameters.Add("@NoDocumentoFiscal", SqlDbType.BigInt, 15, "NoDocumentoFiscal")
        _comando.Parameters.Add("@IcDuplicado", SqlDbType.Bit, 5, "IcDuplicado")

        Return _comando

    End Function
    ''' <summary>
    ''' Declares the same 22 parameters for the TEF extract update, and _alterarExtratoTEF assigns
    ''' every one.
    ''' </summary>
    Private Function _consultarComandoAtualizarExtratoTEF(ByRef conexao As Common.DbConnection) As Common.DbCommand

        Dim sSQL As String = ExtratoEDIDALSqlServer._consultarSQLUpdateExtratoTEF()
        Dim _comando As New SqlCommand(sSQL, conexao)

        '// Cria os parâmetros necessários para a atualização
        _comando.Parameters.Add("@IdExtratoTef", SqlDbType.BigInt, 18, "IdExtratoTef")
        _comando.Parameters.Add("@IdTefHouse", SqlDbType.Int, 10, "IdTefHouse")
        _comando.Parameters.Add("@DtTransacao", SqlDbType.DateTime, 15, "DtTransacao")
        _comando.Parameters.Add("@DsLoja", SqlDbType.VarChar, 20, "DsLoja")
        _comando.Parameters.Add("@DsNumeroCartao", SqlDbType.VarChar, 20, "DsNumeroCartao")
        _comando.Parameters.Add("@DsPDV", SqlDbType.VarChar, 20, "DsPDV")
        _comando.Parameters.Add("@NoTransacaoTefHouse", SqlDbType.BigInt, 18, "NoTransacaoTefHouse")
        _comando.Parameters.Add("@NoTransacaoAdquirente", SqlDbType.BigInt, 18, "NoTransacaoAdquirente")
        _comando.Parameters.Add("@VlTransacao", SqlDbType.Decimal, 15, "VlTransacao")
        _comando.Parameters.Add("@VlSaque", SqlDbType.Decimal, 15, "VlSaque")
        _comando.Parameters.Add("@NmRede", SqlDbType.VarChar, 30, "NmRede")
        _comando.Parameters.Add("@DsTipoProduto", SqlDbType.VarChar, 20, "DsTipoProduto")
        _comando.Parameters.Add("@DsAutorizacao", SqlDbType.VarChar, 20, "DsAutorizacao")
        _comando.Parameters.Add("@NoEstabelecimento", SqlDbType.BigInt, 18, "NoEstabelecimento")
        _comando.Parameters.Add("@DsModoEntrada", SqlDbType.VarChar, 20, "DsModoEntrada")
        _comando.Parameters.Add("@DtDocumentoFiscal", SqlDbType.DateTime, 15, "DtDocumentoFiscal")
        _comando.Parameters.Add("@NmBandeira", SqlDbType.VarChar, 25, "NmBandeira")
        _comando.Parameters.Add("@DsTipoCartao", SqlDbType.VarChar, 20, "DsTipoCartao")
        _comando.Parameters.Add("@NoParcela", SqlDbType.Int, 10, "NoParcela")
        _comando.Parameters.Add("@DsEstadoTransacao", SqlDbType.VarChar, 50, "DsEstadoTransacao")
        _comando.Parameters.Add("@NoDocumentoFiscal", SqlDbType.BigInt, 15, "NoDocumentoFiscal")
        _comando.Parameters.Add("@IcDuplicado", SqlDbType.Bit, 5, "IcDuplicado")

        Return _comando

    End Function
    Private Function _consultarComandoExcluirExtratoTEF(ByRef conexao As Common.DbConnection, ByRef IdExtratoTEF As Integer) As Common.DbCommand

        Dim sSQL As String = ExtratoEDIDALSqlServer._consultarSQLDeleteExtratoTEF()
        Dim _comando As New SqlCommand(sSQL, conexao)

        '// Cria os parâmetros necessários para a deleção
        _comando.Parameters.Add("@IdExtratoTEF", SqlDbType.Int, 10, "IdExtratoTEF")

        Return _comando

    End Function
#End Region

End Class
