''' <summary>
''' Provides SQL Server data access for TEF statement records through the IExtratoTEFDAL contract,
''' casting the shared BancoDeDados connection to a SqlConnection for every call. The query methods
''' get their SQL text from ExtratoTEFDALSQL and return open readers or scalar results. The insert
''' and update methods each take a command with typed, empty parameters from a private builder, then
''' copy every ExtratoTEFBO property into it, turning absent values into empty strings or database
''' NULLs. Every method rethrows a SqlException as an ExecuteSqlException whose message merges the
''' command text and its parameters, with the original exception kept as the inner one.
''' </summary>
Public Class ExtratoTEFDALSqlServer
    Implements IExtratoTEFDAL

#Region "Detalhamento da Implementação dos métodos da interface"

#Region "Consultar Coleção de Objetos"

    ''' <summary>
    ''' Detalha a implementação do método de Consultar Coleção de Extratos
    ''' </summary>
    ''' <param name="BDados">Objeto de banco de dados</param>     
    ''' <param name="IdExtratoTef">Identificador do extrato</param>     
    ''' <returns>DbDataReader contendo a coleção de extratos consultada</returns>
    ''' <remarks></remarks>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal IdExtratoTef As Integer = 0) As Data.Common.DbDataReader Implements IExtratoTEFDAL._consultar

        'verifica qual o SQL de consulta deve ser usado
        Dim strSQL As String = ExtratoTEFDALSQL._consultarSQLSelect(IdExtratoTef)

        'instancia o comando a ser executado
        Dim objCmd As New Data.SqlClient.SqlCommand(strSQL, DirectCast(BDados.Conexao, Data.SqlClient.SqlConnection))
        ' The parameter is declared only for a non-zero id, and the SQL builder above gets that
        ' same id, so the text and the parameter list stay in step. For example, id 0 yields a
        ' command with no parameters, and id 7 yields one Int parameter with value 7.
        If IdExtratoTef <> 0 Then
            With objCmd
                .Parameters.Add("@IdExtratoTef", Data.SqlDbType.Int)
                .Parameters("@IdExtratoTef").Value = IdExtratoTef
            End With
        End If
        ' ExecuteReader needs the connection held by BDados to be open already. The returned
        ' reader keeps using that connection, so the caller must read and close it before running
        ' another command on the same connection.
        Try
            'retorna um Datareader populado com o resultado da consulta
            Return objCmd.ExecuteReader
        Catch ex As Data.SqlClient.SqlException
            ' Wrapping the error keeps the original SqlException as the inner exception and adds a
            ' message built from the command and its parameter values. Callers can then see which
            ' statement and values failed.
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(objCmd, ex), ex)
        Catch ex As Exception
            ' Errors that are not SqlExceptions, such as an invalid cast of the connection, are
            ' passed to the caller unchanged in type.
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Detalha a implementação do método de Obter um Extrato
    ''' </summary>
    ''' <param name="BDados">Objeto de banco de dados</param>     
    ''' <param name="IdExtratoTef">Identificador do extrato</param>     
    ''' <returns>DbDataReader contendo o extrato obtido</returns>
    ''' <remarks></remarks>
    Function _obter(ByRef BDados As BancoDeDados, ByRef IdExtratoTef As Integer) As Data.Common.DbDataReader Implements IExtratoTEFDAL._obter

        'verifica qual o SQL de obter deve ser usado
        Dim strSQL As String = ExtratoTEFDALSQL._obterSQLSelect(IdExtratoTef)

        'instancia o comando a ser executado
        Dim objCmd As New Data.SqlClient.SqlCommand(strSQL, DirectCast(BDados.Conexao, Data.SqlClient.SqlConnection))
        ' As in _consultar, the parameter exists only for a non-zero id, matching the SQL text
        ' that _obterSQLSelect picked for that id. IdExtratoTef is passed ByRef but is only read
        ' here.
        If IdExtratoTef <> 0 Then
            With objCmd
                .Parameters.Add("@IdExtratoTef", Data.SqlDbType.Int)
                .Parameters("@IdExtratoTef").Value = IdExtratoTef
            End With
        End If
        Try
            'retorna um Datareader populado com o resultado da obtenção
            Return objCmd.ExecuteReader
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(objCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


#End Region

#Region "Incluir"

    ''' <summary>
    ''' Detalha a implementação do método de Incluir um Extrato
    ''' </summary>
    ''' <param name="BDados">Objeto de banco de dados</param>          
    ''' <param name="ExtratoTEFBO">Extrato</param>     
    ''' <remarks></remarks>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ExtratoTEFBO As ExtratoTEFBO) Implements IExtratoTEFDAL._incluir
        'prepara o comando para incluir um registro            
        Dim objCmd As Data.Common.DbCommand
        ' The builder returns a command whose parameters are declared but have no values yet. Each
        ' name assigned below must match a name added in _consultarComandoIncluir exactly, or the
        ' Parameters lookup throws before anything runs.
        objCmd = Me._consultarComandoIncluir(BDados.Conexao)
        ' Every parameter gets a value in this block, so no declared parameter is left unset when
        ' ExecuteNonQuery runs. Strings that are Nothing become empty strings, while ids equal to
        ' 0 and dates equal to Date.MinValue become NULL.
        With ExtratoTEFBO

            ' An id of 0 counts as not yet assigned and is sent as NULL, so whatever the insert
            ' SQL does with a NULL id decides the outcome.
            If .IdExtratoTef <> 0 Then
                objCmd.Parameters("@IdExtratoTef").Value = .IdExtratoTef
            Else
                objCmd.Parameters("@IdExtratoTef").Value = Convert.DBNull
            End If

            ' A missing string is stored as an empty string, not NULL. A later read therefore
            ' returns "" for that column, not DBNull. The same rule applies to every Ds and Nm
            ' field below.
            If .DsAutorizacao IsNot Nothing Then
                objCmd.Parameters("@DsAutorizacao").Value = .DsAutorizacao
            Else
                objCmd.Parameters("@DsAutorizacao").Value = String.Empty
            End If

            If .DsEstadoTransacao IsNot Nothing Then
                objCmd.Parameters("@DsEstadoTransacao").Value = .DsEstadoTransacao
            Else
                objCmd.Parameters("@DsEstadoTransacao").Value = String.Empty
            End If

            If .DsLoja IsNot Nothing Then
                objCmd.Parameters("@DsLoja").Value = .DsLoja
            Else
                objCmd.Parameters("@DsLoja").Value = String.Empty
            End If

            If .DsModoEntrada IsNot Nothing Then
                objCmd.Parameters("@DsModoEntrada").Value = .DsModoEntrada
            Else
                objCmd.Parameters("@DsModoEntrada").Value = String.Empty
            End If

            If .DsNumeroCartao IsNot Nothing Then
                objCmd.Parameters("@DsNumeroCartao").Value = .DsNumeroCartao
            Else
                objCmd.Parameters("@DsNumeroCartao").Value = String.Empty
            End If

            If .DsPDV IsNot Nothing Then
                objCmd.Parameters("@DsPDV").Value = .DsPDV
            Else
                objCmd.Parameters("@DsPDV").Value = String.Empty
            End If

            If .DsTipoCartao IsNot Nothing Then
                objCmd.Parameters("@DsTipoCartao").Value = .DsTipoCartao
            Else
                objCmd.Parameters("@DsTipoCartao").Value = String.Empty
            End If

            If .DsTipoProduto IsNot Nothing Then
                objCmd.Parameters("@DsTipoProduto").Value = .DsTipoProduto
            Else
                objCmd.Parameters("@DsTipoProduto").Value = String.Empty
            End If

            ' Date.MinValue counts as an unset date and becomes NULL. SQL Server's datetime type
            ' cannot hold year 1, so sending MinValue would fail with an out-of-range error.
            If .DtDocumentoFiscal <> Date.MinValue Then
                objCmd.Parameters("@DtDocumentoFiscal").Value = .DtDocumentoFiscal
            Else
                objCmd.Parameters("@DtDocumentoFiscal").Value = Convert.DBNull
            End If

            If .DtTransacao <> Date.MinValue Then
                objCmd.Parameters("@DtTransacao").Value = .DtTransacao
            Else
                objCmd.Parameters("@DtTransacao").Value = Convert.DBNull
            End If

            ' A property that holds DBNull is sent as NULL. Any other value is sent as it is and
            ' converted to the parameter's SqlDbType. The same pattern covers the No and Vl fields
            ' below.
            If Not IsDBNull(.IcDuplicado) Then
                objCmd.Parameters("@IcDuplicado").Value = .IcDuplicado
            Else
                objCmd.Parameters("@IcDuplicado").Value = Convert.DBNull
            End If

            ' As with IdExtratoTef, 0 means no TEF house is linked, and the column receives NULL.
            If .IdTefHouse <> 0 Then
                objCmd.Parameters("@IdTefHouse").Value = .IdTefHouse
            Else
                objCmd.Parameters("@IdTefHouse").Value = Convert.DBNull
            End If

            If .NmBandeira IsNot Nothing Then
                objCmd.Parameters("@NmBandeira").Value = .NmBandeira
            Else
                objCmd.Parameters("@NmBandeira").Value = String.Empty
            End If

            If .NmRede IsNot Nothing Then
                objCmd.Parameters("@NmRede").Value = .NmRede
            Else
                objCmd.Parameters("@NmRede").Value = String.Empty
            End If

            If Not IsDBNull(.NoDocumentoFiscal) Then
                objCmd.Parameters("@NoDocumentoFiscal").Value = .NoDocumentoFiscal
            Else
                objCmd.Parameters("@NoDocumentoFiscal").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoEstabelecimento) Then
                objCmd.Parameters("@NoEstabelecimento").Value = .NoEstabelecimento
            Else
                objCmd.Parameters("@NoEstabelecimento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoParcela) Then
                objCmd.Parameters("@NoParcela").Value = .NoParcela
            Else
                objCmd.Parameters("@NoParcela").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoTransacaoAdquirente) Then
                objCmd.Parameters("@NoTransacaoAdquirente").Value = .NoTransacaoAdquirente
            Else
                objCmd.Parameters("@NoTransacaoAdquirente").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoTransacaoTefHouse) Then
                objCmd.Parameters("@NoTransacaoTefHouse").Value = .NoTransacaoTefHouse
            Else
                objCmd.Parameters("@NoTransacaoTefHouse").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlSaque) Then
                objCmd.Parameters("@VlSaque").Value = .VlSaque
            Else
                objCmd.Parameters("@VlSaque").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTransacao) Then
                objCmd.Parameters("@VlTransacao").Value = .VlTransacao
            Else
                objCmd.Parameters("@VlTransacao").Value = Convert.DBNull
            End If


        End With

        'executa rotina
        Try
            ' Runs the INSERT on the caller's connection. Any transaction the server requires must
            ' already be attached to the connection by the caller, because this command sets none.
            objCmd.ExecuteNonQuery()

        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(objCmd, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try


    End Sub

#End Region

#Region "Alterar"

    ''' <summary>
    ''' Detalha a implementação do método de Alterar um Extrato
    ''' </summary>
    ''' <param name="BDados">Objeto de banco de dados</param>     
    ''' <param name="ExtratoTEFBO">Extrato</param>     
    ''' <remarks></remarks>
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ExtratoTEFBO As ExtratoTEFBO) Implements IExtratoTEFDAL._alterar

        'prepara o comando Atualizar para atualizar um registro            
        Dim objCmd As Data.Common.DbCommand = Me._consultarComandoAtualizar(BDados.Conexao)
        ' Applies the same value rules as _incluir, so an object saved and then updated sends
        ' identical parameter values for unchanged fields. If a field is added, both methods and
        ' both builders must change together.
        With ExtratoTEFBO
            ' An id of 0 is sent as NULL, so the update's key condition depends on how the UPDATE
            ' SQL treats a NULL key.
            If .IdExtratoTef <> 0 Then
                objCmd.Parameters("@IdExtratoTef").Value = .IdExtratoTef
            Else
                objCmd.Parameters("@IdExtratoTef").Value = Convert.DBNull
            End If

            If .DsAutorizacao IsNot Nothing Then
                objCmd.Parameters("@DsAutorizacao").Value = .DsAutorizacao
            Else
                objCmd.Parameters("@DsAutorizacao").Value = String.Empty
            End If

            If .DsEstadoTransacao IsNot Nothing Then
                objCmd.Parameters("@DsEstadoTransacao").Value = .DsEstadoTransacao
            Else
                objCmd.Parameters("@DsEstadoTransacao").Value = String.Empty
            End If

            If .DsLoja IsNot Nothing Then
                objCmd.Parameters("@DsLoja").Value = .DsLoja
            Else
                objCmd.Parameters("@DsLoja").Value = String.Empty
            End If

            If .DsModoEntrada IsNot Nothing Then
                objCmd.Parameters("@DsModoEntrada").Value = .DsModoEntrada
            Else
                objCmd.Parameters("@DsModoEntrada").Value = String.Empty
            End If

            If .DsNumeroCartao IsNot Nothing Then
                objCmd.Parameters("@DsNumeroCartao").Value = .DsNumeroCartao
            Else
                objCmd.Parameters("@DsNumeroCartao").Value = String.Empty
            End If

            If .DsPDV IsNot Nothing Then
                objCmd.Parameters("@DsPDV").Value = .DsPDV
            Else
                objCmd.Parameters("@DsPDV").Value = String.Empty
            End If

            If .DsTipoCartao IsNot Nothing Then
                objCmd.Parameters("@DsTipoCartao").Value = .DsTipoCartao
            Else
                objCmd.Parameters("@DsTipoCartao").Value = String.Empty
            End If

            If .DsTipoProduto IsNot Nothing Then
                objCmd.Parameters("@DsTipoProduto").Value = .DsTipoProduto
            Else
                objCmd.Parameters("@DsTipoProduto").Value = String.Empty
            End If

            If .DtDocumentoFiscal <> Date.MinValue Then
                objCmd.Parameters("@DtDocumentoFiscal").Value = .DtDocumentoFiscal
            Else
                objCmd.Parameters("@DtDocumentoFiscal").Value = Convert.DBNull
            End If

            If .DtTransacao <> Date.MinValue Then
                objCmd.Parameters("@DtTransacao").Value = .DtTransacao
            Else
                objCmd.Parameters("@DtTransacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcDuplicado) Then
                objCmd.Parameters("@IcDuplicado").Value = .IcDuplicado
            Else
                objCmd.Parameters("@IcDuplicado").Value = Convert.DBNull
            End If

            If .IdTefHouse <> 0 Then
                objCmd.Parameters("@IdTefHouse").Value = .IdTefHouse
            Else
                objCmd.Parameters("@IdTefHouse").Value = Convert.DBNull
            End If

            If .NmBandeira IsNot Nothing Then
                objCmd.Parameters("@NmBandeira").Value = .NmBandeira
            Else
                objCmd.Parameters("@NmBandeira").Value = String.Empty
            End If

            If .NmRede IsNot Nothing Then
                objCmd.Parameters("@NmRede").Value = .NmRede
            Else
                objCmd.Parameters("@NmRede").Value = String.Empty
            End If

            If Not IsDBNull(.NoDocumentoFiscal) Then
                objCmd.Parameters("@NoDocumentoFiscal").Value = .NoDocumentoFiscal
            Else
                objCmd.Parameters("@NoDocumentoFiscal").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoEstabelecimento) Then
                objCmd.Parameters("@NoEstabelecimento").Value = .NoEstabelecimento
            Else
                objCmd.Parameters("@NoEstabelecimento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoParcela) Then
                objCmd.Parameters("@NoParcela").Value = .NoParcela
            Else
                objCmd.Parameters("@NoParcela").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoTransacaoAdquirente) Then
                objCmd.Parameters("@NoTransacaoAdquirente").Value = .NoTransacaoAdquirente
            Else
                objCmd.Parameters("@NoTransacaoAdquirente").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoTransacaoTefHouse) Then
                objCmd.Parameters("@NoTransacaoTefHouse").Value = .NoTransacaoTefHouse
            Else
                objCmd.Parameters("@NoTransacaoTefHouse").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlSaque) Then
                objCmd.Parameters("@VlSaque").Value = .VlSaque
            Else
                objCmd.Parameters("@VlSaque").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlTransacao) Then
                objCmd.Parameters("@VlTransacao").Value = .VlTransacao
            Else
                objCmd.Parameters("@VlTransacao").Value = Convert.DBNull
            End If

        End With

        'executa rotina
        Try
            ' ExecuteNonQuery's affected-row count is discarded. Updating an id that does not
            ' exist therefore raises no error here.
            objCmd.ExecuteNonQuery()

        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(objCmd, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try


    End Sub

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Detalha a implementação do método de Excluir um Extrato
    ''' </summary>
    ''' <param name="BDados">Objeto de banco de dados</param>     
    ''' <param name="IdExtratoTef">Identificador do extrato</param> 
    ''' <remarks></remarks>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdExtratoTef As Integer) Implements IExtratoTEFDAL._excluir
        'prepara o comando para excluir o registro            
        Dim objCmd As Data.Common.DbCommand = Me._consultarComandoExcluir(BDados.Conexao, IdExtratoTef)
        ' The value is set here, after the builder has declared the parameter, because the builder
        ' only adds it without a value. The Integer id is widened to fit the BigInt parameter.
        objCmd.Parameters("@IdExtratoTef").Value = IdExtratoTef

        'executa a rotina
        Try
            ' As with the update, the affected-row count is ignored, so deleting a missing id
            ' finishes silently.
            objCmd.ExecuteNonQuery()

        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(objCmd, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try

    End Sub

#End Region

#Region "Existe"

    ''' <summary>
    ''' Detalha a implementação do método de verificar se um extrato existe 
    ''' </summary>
    ''' <param name="BDados">Objeto de banco de dados</param>     
    ''' <param name="IdExtratoTef">Identificador do extrato</param> 
    ''' <returns>True se existe e False se não existe</returns>
    ''' <remarks></remarks>
    Function _existe(ByRef BDados As BancoDeDados, ByRef IdExtratoTef As Integer) As Boolean Implements IExtratoTEFDAL._existe

        'verifica qual o SQL de consulta deve ser usado
        Dim strSQL As String = ExtratoTEFDALSQL._existeSQLSelect(IdExtratoTef)

        'instancia o comando a ser executado
        Dim objCmd As New Data.SqlClient.SqlCommand(strSQL, DirectCast(BDados.Conexao, Data.SqlClient.SqlConnection))
        ' The parameter is added only for a non-zero id, in step with the text _existeSQLSelect
        ' picked for that same id.
        If IdExtratoTef <> 0 Then
            With objCmd
                .Parameters.Add("@IdExtratoTef", Data.SqlDbType.Int)
                .Parameters("@IdExtratoTef").Value = IdExtratoTef
            End With
        End If
        ' The scalar result is checked as text, so any non-empty first column of the first row
        ' counts as existing.
        Dim strResultadoExiste As String
        Try
            ' When the query returns no row, ExecuteScalar gives Nothing and CStr keeps it as
            ' Nothing.
            strResultadoExiste = CStr(objCmd.ExecuteScalar)
            ' In Visual Basic, Nothing compares equal to String.Empty. So no row gives False, and
            ' a row whose first column reads "1" gives True.
            If strResultadoExiste <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(objCmd, ex), ex)

        Catch ex As Exception
            Throw ex

        End Try
    End Function


    ''' <summary>
    ''' Detalha a implementação do método de consulta do identificador
    ''' </summary>
    ''' <param name="BDados">Objeto de banco de dados</param>     
    ''' <returns>Próximo identificador disponível</returns>
    ''' <remarks></remarks>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IExtratoTEFDAL._consultarIdentificador

        'verifica qual o SQL de consulta deve ser usado
        Dim strSQL As String = ExtratoTEFDALSQL._consultarSQLSelectIdentificador()

        'instancia o comando a ser executado
        Dim objCmd As New Data.SqlClient.SqlCommand(strSQL, DirectCast(BDados.Conexao, Data.SqlClient.SqlConnection))

        ' CInt converts the first column of the first row into the next identifier. A result of
        ' Nothing, when no row is returned, converts to 0.
        Try
            'retorna o resultado da consulta
            Return CInt(objCmd.ExecuteScalar())
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(objCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Detalha a implementação do método que retorna o número de checksum do extrato
    ''' </summary>
    ''' <param name="BDados">Objeto de banco de dados</param>     
    ''' <param name="IdExtratoTef">Identificador do extrato</param> 
    ''' <returns>Número de checksum do extrato</returns>
    ''' <remarks></remarks>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdExtratoTef As Integer) As Integer Implements IExtratoTEFDAL._obterNoCheckSum

        ' The SQL text is chosen by the same id that decides below whether the parameter is
        ' declared.
        Dim strSQL As String = ExtratoTEFDALSQL._obterNoCheckSumSQLSelect(IdExtratoTef)

        'instancia o comando a ser executado
        Dim objCmd As New Data.SqlClient.SqlCommand(strSQL, DirectCast(BDados.Conexao, Data.SqlClient.SqlConnection))

        ' The parameter exists only for a non-zero id, matching the text picked by
        ' _obterNoCheckSumSQLSelect.
        If IdExtratoTef <> 0 Then
            With objCmd
                .Parameters.Add("@IdExtratoTef", Data.SqlDbType.Int)
                .Parameters("@IdExtratoTef").Value = IdExtratoTef
            End With
        End If

        ' A NULL checksum is reported as 0, so callers cannot tell a NULL checksum from a stored
        ' 0.
        Try
            'retorna o resultado da consulta ou zero se for nulo
            If IsDBNull(objCmd.ExecuteScalar) Then
                Return 0
            Else
                ' The query runs a second time to read the value, so the result comes from a
                ' separate round trip to the server.
                Return CInt(objCmd.ExecuteScalar)
            End If
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(objCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Detalha a implementação do método que consulta os extratos TEF filtrados
    ''' </summary>
    ''' <param name="BDados">Objeto de banco de dados</param>     
    ''' <param name="IdTefHouse">Identificador da TEF House</param>
    ''' <param name="DsCNPJ">CNPJ</param>
    ''' <param name="IdExtratoTef">Identificador do extrato</param>
    ''' <returns>DbDataReader contendo os extratos consultados</returns>
    ''' <remarks></remarks>
    Function _consultarExtratoTEFE(ByRef BDados As BancoDeDados, ByVal IdTefHouse As Integer, ByVal DsCNPJ As String, ByVal IdExtratoTef As Long) As Data.Common.DbDataReader Implements IExtratoTEFDAL._consultarExtratoTEFE

        'verifica qual o SQL de consulta deve ser usado
        Dim strSQL As String = ExtratoTEFDALSQL._consultarExtratoFEFSQL()
        'instancia o comando a ser executado
        Dim objCmd As New Data.SqlClient.SqlCommand(strSQL, DirectCast(BDados.Conexao, Data.SqlClient.SqlConnection))
        ' Each filter is declared only when it carries a value: 0 skips @IdTefHouse, an empty CNPJ
        ' skips @DsCNPJ, and -1 skips @IdExtratoTef. The SQL text is fixed and takes no arguments,
        ' so it runs with whichever of these parameters were declared.
        If IdTefHouse <> 0 Then
            With objCmd
                .Parameters.Add("@IdTefHouse", Data.SqlDbType.Int)
                .Parameters("@IdTefHouse").Value = IdTefHouse
            End With
        End If
        ' Visual Basic treats Nothing as equal to String.Empty here, so a Nothing CNPJ also leaves
        ' @DsCNPJ out.
        If DsCNPJ <> String.Empty Then
            With objCmd
                .Parameters.Add("@DsCNPJ", Data.SqlDbType.VarChar)
                .Parameters("@DsCNPJ").Value = DsCNPJ
            End With
        End If
        ' Unlike the other methods, the sentinel here is -1, not 0. An id of 0 is therefore sent
        ' as a real filter value, and the parameter is BigInt because the argument is a Long.
        If Not IdExtratoTef = -1 Then
            With objCmd
                .Parameters.Add("@IdExtratoTef", Data.SqlDbType.BigInt)
                .Parameters("@IdExtratoTef").Value = IdExtratoTef
            End With
        End If

        ' The caller owns the returned reader and must close it to free the connection for the
        ' next command.
        Try
            'retorna um Datareader populado com o resultado da consulta
            Return objCmd.ExecuteReader
        Catch ex As Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Comum.Conversor.ParaString.MergeSqlEParametro(objCmd, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Rotinas auxiliares"

#Region "Consultar comando SQL auxiliares"

    ''' <summary>
    ''' Rotina auxiliar que monta o comando de inclusão de um extrato
    ''' </summary>
    ''' <param name="conexao">Objeto de conexão</param>     
    ''' <returns>DBCommand com o comando de inclusão de um extrato</returns>
    ''' <remarks></remarks>
    Private Function _consultarComandoIncluir(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        'Prepara o SQL de inserção (Insert)
        Dim strSQL As String = ExtratoTEFDALSQL._consultarSQLInsert()
        ' The builder only declares the parameters, and _incluir assigns their values. Keeping
        ' creation and filling apart means the type and size list lives in one place for the
        ' insert.
        Dim objCmd As New Data.SqlClient.SqlCommand(strSQL, DirectCast(conexao, Data.SqlClient.SqlConnection))

        'Prepara os parâmetros do comando
        With objCmd

            ' Each Add takes the parameter name, its SQL type, a size and a source column name.
            ' The source column is used only by data adapters and plays no part in the direct
            ' execution done by _incluir.
            .Parameters.Add("@DsAutorizacao", Data.SqlDbType.VarChar, 20, "DsAutorizacao")
            .Parameters.Add("@DsEstadoTransacao", Data.SqlDbType.VarChar, 50, "DsEstadoTransacao")
            .Parameters.Add("@DsLoja", Data.SqlDbType.VarChar, 20, "DsLoja")
            .Parameters.Add("@DsModoEntrada", Data.SqlDbType.VarChar, 20, "DsModoEntrada")
            .Parameters.Add("@DsNumeroCartao", Data.SqlDbType.VarChar, 20, "DsNumeroCartao")
            .Parameters.Add("@DsPDV", Data.SqlDbType.VarChar, 20, "DsPDV")
            .Parameters.Add("@DsTipoCartao", Data.SqlDbType.VarChar, 20, "DsTipoCartao")
            .Parameters.Add("@DsTipoProduto", Data.SqlDbType.VarChar, 20, "DsTipoProduto")
            ' The sizes given for DateTime, Bit, BigInt and Int are not needed, since those types
            ' have a fixed length on the server.
            .Parameters.Add("@DtDocumentoFiscal", Data.SqlDbType.DateTime, 10, "DtDocumentoFiscal")
            .Parameters.Add("@DtTransacao", Data.SqlDbType.DateTime, 10, "DtTransacao")
            ' A Bit parameter sends True as 1 and False as 0.
            .Parameters.Add("@IcDuplicado", Data.SqlDbType.Bit, 6, "IcDuplicado")
            ' IdExtratoTef is declared as BigInt here, but the business object's value is assigned
            ' as is. An Integer id such as 42 is widened and sent as 42.
            .Parameters.Add("@IdExtratoTef", Data.SqlDbType.BigInt, 18, "IdExtratoTef")
            .Parameters.Add("@IdTefHouse", Data.SqlDbType.Int, 10, "IdTefHouse")
            .Parameters.Add("@NmBandeira", Data.SqlDbType.VarChar, 25, "NmBandeira")
            .Parameters.Add("@NmRede", Data.SqlDbType.VarChar, 30, "NmRede")
            .Parameters.Add("@NoDocumentoFiscal", Data.SqlDbType.BigInt, 18, "NoDocumentoFiscal")
            .Parameters.Add("@NoEstabelecimento", Data.SqlDbType.BigInt, 18, "NoEstabelecimento")
            .Parameters.Add("@NoParcela", Data.SqlDbType.Int, 10, "NoParcela")
            .Parameters.Add("@NoTransacaoAdquirente", Data.SqlDbType.BigInt, 18, "NoTransacaoAdquirente")
            .Parameters.Add("@NoTransacaoTefHouse", Data.SqlDbType.BigInt, 18, "NoTransacaoTefHouse")
            ' The decimal parameters get a size but no precision or scale here, so the values are
            ' sent as the decimals they are.
            .Parameters.Add("@VlSaque", Data.SqlDbType.Decimal, 15, "VlSaque")
            .Parameters.Add("@VlTransacao", Data.SqlDbType.Decimal, 15, "VlTransacao")

        End With

        ' The parameters are returned without values. Running this command before the caller
        ' assigns every one would send unset parameters.
        Return objCmd

    End Function


    ''' <summary>
    ''' Rotina auxiliar que monta o comando de atualização de um extrato
    ''' </summary>
    ''' <param name="conexao">Objeto de conexão</param>     
    ''' <returns>DBCommand com o comando de alteração de um extrato</returns>
    ''' <remarks></remarks>
    Private Function _consultarComandoAtualizar(ByRef conexao As Data.Common.DbConnection) As Data.Common.DbCommand

        'Prepara o SQL de atualização (Update)
        Dim strSQL As String = ExtratoTEFDALSQL._consultarSQLUpdate()
        ' The list mirrors _consultarComandoIncluir one for one, so _alterar can fill both
        ' commands with the same assignments.
        Dim objCmd As New Data.SqlClient.SqlCommand(strSQL, DirectCast(conexao, Data.SqlClient.SqlConnection))

        'Prepara os parâmetros do comando
        With objCmd
            ' A string longer than its declared size is cut to that size when sent. For example, a
            ' 25-character DsAutorizacao would be sent as its first 20 characters.
            .Parameters.Add("@DsAutorizacao", Data.SqlDbType.VarChar, 20, "DsAutorizacao")
            .Parameters.Add("@DsEstadoTransacao", Data.SqlDbType.VarChar, 50, "DsEstadoTransacao")
            .Parameters.Add("@DsLoja", Data.SqlDbType.VarChar, 20, "DsLoja")
            .Parameters.Add("@DsModoEntrada", Data.SqlDbType.VarChar, 20, "DsModoEntrada")
            .Parameters.Add("@DsNumeroCartao", Data.SqlDbType.VarChar, 20, "DsNumeroCartao")
            .Parameters.Add("@DsPDV", Data.SqlDbType.VarChar, 20, "DsPDV")
            .Parameters.Add("@DsTipoCartao", Data.SqlDbType.VarChar, 20, "DsTipoCartao")
            .Parameters.Add("@DsTipoProduto", Data.SqlDbType.VarChar, 20, "DsTipoProduto")
            .Parameters.Add("@DtDocumentoFiscal", Data.SqlDbType.DateTime, 10, "DtDocumentoFiscal")
            .Parameters.Add("@DtTransacao", Data.SqlDbType.DateTime, 10, "DtTransacao")
            .Parameters.Add("@IcDuplicado", Data.SqlDbType.Bit, 6, "IcDuplicado")
            ' IdExtratoTef is declared alongside the data columns, so the UPDATE text can use it
            ' as the row key.
            .Parameters.Add("@IdExtratoTef", Data.SqlDbType.BigInt, 18, "IdExtratoTef")
            .Parameters.Add("@IdTefHouse", Data.SqlDbType.Int, 10, "IdTefHouse")
            .Parameters.Add("@NmBandeira", Data.SqlDbType.VarChar, 25, "NmBandeira")
            .Parameters.Add("@NmRede", Data.SqlDbType.VarChar, 30, "NmRede")
            .Parameters.Add("@NoDocumentoFiscal", Data.SqlDbType.BigInt, 18, "NoDocumentoFiscal")
            .Parameters.Add("@NoEstabelecimento", Data.SqlDbType.BigInt, 18, "NoEstabelecimento")
            .Parameters.Add("@NoParcela", Data.SqlDbType.Int, 10, "NoParcela")
            .Parameters.Add("@NoTransacaoAdquirente", Data.SqlDbType.BigInt, 18, "NoTransacaoAdquirente")
            .Parameters.Add("@NoTransacaoTefHouse", Data.SqlDbType.BigInt, 18, "NoTransacaoTefHouse")
            .Parameters.Add("@VlSaque", Data.SqlDbType.Decimal, 15, "VlSaque")
            .Parameters.Add("@VlTransacao", Data.SqlDbType.Decimal, 15, "VlTransacao")

        End With

        Return objCmd

    End Function


    ''' <summary>
    ''' Rotina auxiliar que monta o comando de exclusão de um extrato
    ''' </summary>
    ''' <param name="conexao">Objeto de conexão</param>     
    ''' <param name="IdExtratoTef">Identificador do extrato</param>
    ''' <returns>DBCommand com o comando de exclusão de extrato</returns>
    ''' <remarks></remarks>
    Private Function _consultarComandoExcluir(ByRef conexao As Data.Common.DbConnection, ByRef IdExtratoTef As Integer) As Data.Common.DbCommand

        'Prepara o SQL de exclusão (Delete)
        Dim strSQL As String = ExtratoTEFDALSQL._consultarSQLDelete()
        ' The DELETE text is fixed and takes no arguments. The command targets one row only
        ' through the @IdExtratoTef parameter declared below.
        Dim objCmd As New Data.SqlClient.SqlCommand(strSQL, DirectCast(conexao, Data.SqlClient.SqlConnection))

        'Prepara os parâmetros do comando
        With objCmd
            ' The parameter is declared here without a value, and _excluir sets the id after this
            ' method returns.
            .Parameters.Add("@IdExtratoTef", Data.SqlDbType.BigInt, 15, "IdExtratoTef")
        End With

        ' The command goes back to _excluir, which gives the parameter its value and then runs it.
        Return objCmd

    End Function

#End Region

#End Region

End Class
