' Reads and writes terminal TEF parameter rows in SQL Server, keyed by an integer user-person
' code, for the IParametroTerminalTEFDAL contract. The SQL text comes from
' ParametroTerminalTEFDALSQL. Each public method builds a SqlCommand on BDados.Conexao, binds its
' parameters and executes it. The private builders declare the typed parameters in advance, and
' _incluir, _alterar and _excluir then fill them by name. All calls share the connection held in
' BDados, which must already be open. A SqlException becomes an ExecuteSqlException whose message
' is built from the failing command; any other exception is rethrown.
Imports BriviLio.Valor.Comum

''' <summary>
''' The class holds no fields, and each call works only on the connection passed in, so one instance
''' can serve any number of calls.
''' </summary>
Public Class ParametroTerminalTEFDALSqlServer : Implements IParametroTerminalTEFDAL

#Region "Métodos"
    ''' <summary>
    ''' Returns an open SqlDataReader that the caller owns and must close. While it stays open, the
    ''' same connection cannot run another command unless it allows multiple active result sets. The
    ''' default 0 for CdPessoaUsuaria also reaches the SQL builder.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0) As System.Data.Common.DbDataReader Implements IParametroTerminalTEFDAL._consultar

        Dim SQL As String = ParametroTerminalTEFDALSQL._consultarSQLSelect(CdPessoaUsuaria)
        Dim comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(SQL, BDados.Conexao)

        ' @CdPessoaUsuaria is bound only for a nonzero code, so with 0 the text from
        ' _consultarSQLSelect must not reference it. This name has no underscore, unlike
        ' @Cd_PessoaUsuaria in the insert, update and delete commands.
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Dim resultado As System.Data.SqlClient.SqlDataReader

            resultado = comando.ExecuteReader()

            Return resultado
        Catch ex As System.Data.SqlClient.SqlException
            ' The new exception's message is built by MergeSqlEParametro from the command and the
            ' error, and the original SqlException is kept as the inner exception.
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CType(comando, IDbCommand), ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IParametroTerminalTEFDAL._obter

        Dim SQL As String = ParametroTerminalTEFDALSQL._obterSQLSelect(CdPessoaUsuaria)
        Dim comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Dim resultado As System.Data.SqlClient.SqlDataReader

            resultado = comando.ExecuteReader()

            Return resultado
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CType(comando, IDbCommand), ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the insert from _consultarComandoIncluir, copying each ParametroTerminalTEFBO property
    ''' into its declared parameter. Where a property counts as missing, DBNull is sent so the
    ''' column is stored as NULL.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroTerminalTEFBO As ParametroTerminalTEFBO) Implements IParametroTerminalTEFDAL._incluir

        Dim comando As System.Data.Common.DbCommand

        With BDados
            comando = Me._consultarComandoIncluir(.Conexao)
        End With

        With ParametroTerminalTEFBO

            ' For an Integer, Nothing means 0, so a code of 0 is stored as NULL rather than as 0.
            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If

            ' IsNot Nothing catches only a null reference, so an empty path string is sent as an
            ' empty string, not as NULL.
            If .DsCaminhoArquivosTerminalTEF IsNot Nothing Then
                comando.Parameters("@Ds_CaminhoArquivosTerminalTEF").Value = .DsCaminhoArquivosTerminalTEF
            Else
                comando.Parameters("@Ds_CaminhoArquivosTerminalTEF").Value = System.Convert.DBNull
            End If

            If .DsMensgaemInicialTerminalTEF IsNot Nothing Then
                comando.Parameters("@Ds_MensgaemInicialTerminalTEF").Value = .DsMensgaemInicialTerminalTEF
            Else
                comando.Parameters("@Ds_MensgaemInicialTerminalTEF").Value = System.Convert.DBNull
            End If

            ' IsDBNull is True only when the property holds DBNull.Value; any other value,
            ' including 0 or False, is sent unchanged.
            If Not IsDBNull(.NoPortaServidorDeTerminalTEF) Then
                comando.Parameters("@No_PortaServidorDeTerminalTEF").Value = .NoPortaServidorDeTerminalTEF
            Else
                comando.Parameters("@No_PortaServidorDeTerminalTEF").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoTimeOutTerminalTEF) Then
                comando.Parameters("@No_TimeOutTerminalTEF").Value = .NoTimeOutTerminalTEF
            Else
                comando.Parameters("@No_TimeOutTerminalTEF").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.QtMaximoConexoesSimultaneas) Then
                comando.Parameters("@Qt_MaximoConexoesSimultaneas").Value = .QtMaximoConexoesSimultaneas
            Else
                comando.Parameters("@Qt_MaximoConexoesSimultaneas").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.IcPermitidoPreAbastecimento) Then
                comando.Parameters("@Ic_PermitidoPreAbastecimento").Value = .IcPermitidoPreAbastecimento
            Else
                comando.Parameters("@Ic_PermitidoPreAbastecimento").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoModoIdentificarFrentista) Then
                comando.Parameters("@No_ModoIdentificarFrentista").Value = .NoModoIdentificarFrentista
            Else
                comando.Parameters("@No_ModoIdentificarFrentista").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoModoIdentificarCaixa) Then
                comando.Parameters("@No_ModoIdentificarCaixa").Value = .NoModoIdentificarCaixa
            Else
                comando.Parameters("@No_ModoIdentificarCaixa").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoModoIdentificarFrentista) Then
                comando.Parameters("@No_ModoIdentificarFrentista").Value = .NoModoIdentificarFrentista
            Else
                comando.Parameters("@No_ModoIdentificarFrentista").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoModoIdentificarCaixa) Then
                comando.Parameters("@No_ModoIdentificarCaixa").Value = .NoModoIdentificarCaixa
            Else
                comando.Parameters("@No_ModoIdentificarCaixa").Value = System.Convert.DBNull
            End If

            ' On a String, <> Nothing uses VB string comparison, where Nothing and a zero-length
            ' string are equal. So a null server name and an empty one are both stored as NULL,
            ' unlike the path and message fields above.
            If .DsServidorSitef <> Nothing Then
                comando.Parameters("@Ds_ServidorSitef").Value = .DsServidorSitef
            Else
                comando.Parameters("@Ds_ServidorSitef").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.QtTempoMaximoMinutosMostrarAbastecimento) Then
                comando.Parameters("@Qt_TempoMaximoMinutosMostrarAbastecimento").Value = .QtTempoMaximoMinutosMostrarAbastecimento
            Else
                comando.Parameters("@Qt_TempoMaximoMinutosMostrarAbastecimento").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.QtMaximaDeParcelas) Then
                comando.Parameters("@Qt_MaximaDeParcelas").Value = .QtMaximaDeParcelas
            Else
                comando.Parameters("@Qt_MaximaDeParcelas").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoTipoParcelamento) Then
                comando.Parameters("@No_TipoParcelamento").Value = .NoTipoParcelamento
            Else
                comando.Parameters("@No_TipoParcelamento").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoTipoRecebimentoAceito) Then
                comando.Parameters("@No_TipoRecebimentoAceito").Value = .NoTipoRecebimentoAceito
            Else
                comando.Parameters("@No_TipoRecebimentoAceito").Value = System.Convert.DBNull
            End If

            ' The store text follows the same rule as the server name: null or empty becomes NULL.
            If .DsLoja <> Nothing Then
                comando.Parameters("@Ds_Loja").Value = .DsLoja
            Else
                comando.Parameters("@Ds_Loja").Value = System.Convert.DBNull
            End If

        End With

        Try

            ' The affected-row count is ignored, so this method gives no signal of how many rows
            ' were inserted.
            comando.ExecuteNonQuery()

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CType(comando, IDbCommand), ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroTerminalTEFBO As ParametroTerminalTEFBO) Implements IParametroTerminalTEFDAL._alterar

        Dim comando As System.Data.Common.DbCommand

        With BDados
            comando = Me._consultarComandoAtualizar(.Conexao)
        End With

        With ParametroTerminalTEFBO

            ' As in _incluir, a code of 0 is sent as NULL.
            If .CdPessoaUsuaria <> Nothing Then
                comando.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                comando.Parameters("@Cd_PessoaUsuaria").Value = System.Convert.DBNull
            End If

            ' Only a null path becomes NULL here; an empty path is written as an empty string.
            If .DsCaminhoArquivosTerminalTEF IsNot Nothing Then
                comando.Parameters("@Ds_CaminhoArquivosTerminalTEF").Value = .DsCaminhoArquivosTerminalTEF
            Else
                comando.Parameters("@Ds_CaminhoArquivosTerminalTEF").Value = System.Convert.DBNull
            End If

            If .DsMensgaemInicialTerminalTEF IsNot Nothing Then
                comando.Parameters("@Ds_MensgaemInicialTerminalTEF").Value = .DsMensgaemInicialTerminalTEF
            Else
                comando.Parameters("@Ds_MensgaemInicialTerminalTEF").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoPortaServidorDeTerminalTEF) Then
                comando.Parameters("@No_PortaServidorDeTerminalTEF").Value = .NoPortaServidorDeTerminalTEF
            Else
                comando.Parameters("@No_PortaServidorDeTerminalTEF").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoTimeOutTerminalTEF) Then
                comando.Parameters("@No_TimeOutTerminalTEF").Value = .NoTimeOutTerminalTEF
            Else
                comando.Parameters("@No_TimeOutTerminalTEF").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.QtMaximoConexoesSimultaneas) Then
                comando.Parameters("@Qt_MaximoConexoesSimultaneas").Value = .QtMaximoConexoesSimultaneas
            Else
                comando.Parameters("@Qt_MaximoConexoesSimultaneas").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.IcPermitidoPreAbastecimento) Then
                comando.Parameters("@Ic_PermitidoPreAbastecimento").Value = .IcPermitidoPreAbastecimento
            Else
                comando.Parameters("@Ic_PermitidoPreAbastecimento").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoModoIdentificarFrentista) Then
                comando.Parameters("@No_ModoIdentificarFrentista").Value = .NoModoIdentificarFrentista
            Else
                comando.Parameters("@No_ModoIdentificarFrentista").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoModoIdentificarCaixa) Then
                comando.Parameters("@No_ModoIdentificarCaixa").Value = .NoModoIdentificarCaixa
            Else
                comando.Parameters("@No_ModoIdentificarCaixa").Value = System.Convert.DBNull
            End If

            ' A null server name and an empty one both become NULL, as in _incluir.
            If .DsServidorSitef <> Nothing Then
                comando.Parameters("@Ds_ServidorSitef").Value = .DsServidorSitef
            Else
                comando.Parameters("@Ds_ServidorSitef").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.QtTempoMaximoMinutosMostrarAbastecimento) Then
                comando.Parameters("@Qt_TempoMaximoMinutosMostrarAbastecimento").Value = .QtTempoMaximoMinutosMostrarAbastecimento
            Else
                comando.Parameters("@Qt_TempoMaximoMinutosMostrarAbastecimento").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.QtMaximaDeParcelas) Then
                comando.Parameters("@Qt_MaximaDeParcelas").Value = .QtMaximaDeParcelas
            Else
                comando.Parameters("@Qt_MaximaDeParcelas").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoTipoParcelamento) Then
                comando.Parameters("@No_TipoParcelamento").Value = .NoTipoParcelamento
            Else
                comando.Parameters("@No_TipoParcelamento").Value = System.Convert.DBNull
            End If

            If Not IsDBNull(.NoTipoRecebimentoAceito) Then
                comando.Parameters("@No_TipoRecebimentoAceito").Value = .NoTipoRecebimentoAceito
            Else
                comando.Parameters("@No_TipoRecebimentoAceito").Value = System.Convert.DBNull
            End If

            ' A null store text and an empty one both become NULL.
            If .DsLoja <> Nothing Then
                comando.Parameters("@Ds_Loja").Value = .DsLoja
            Else
                comando.Parameters("@Ds_Loja").Value = System.Convert.DBNull
            End If

        End With

        Try

            ' The affected-row count is discarded, so updating a code that has no row completes
            ' without any error.
            comando.ExecuteNonQuery()

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CType(comando, IDbCommand), ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) Implements IParametroTerminalTEFDAL._excluir

        Dim comando As System.Data.Common.DbCommand

        With BDados
            comando = Me._consultarComandoExcluir(.Conexao, CdPessoaUsuaria)
        End With

        comando.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try

            comando.ExecuteNonQuery()

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CType(comando, IDbCommand), ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the scalar query yields a value whose CStr form is non-empty. With no row,
    ''' ExecuteScalar returns Nothing, CStr keeps it Nothing, and VB compares Nothing equal to
    ''' String.Empty, so the result is False.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IParametroTerminalTEFDAL._existe

        Dim SQL As String = ParametroTerminalTEFDALSQL._existeSQLSelect(CdPessoaUsuaria)
        Dim comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(SQL, BDados.Conexao)

        ' As in _consultar, the code is bound only when it is nonzero.
        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Dim resultado As String

            resultado = CStr(comando.ExecuteScalar())

            If resultado <> String.Empty Then
                Return True
            End If

            Return False
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CType(comando, IDbCommand), ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs a parameterless scalar query and converts its first value with CInt. An empty result
    ''' (Nothing) becomes 0, while a NULL value fails the conversion and goes out through the
    ''' general catch.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IParametroTerminalTEFDAL._consultarIdentificador

        Dim SQL As String = ParametroTerminalTEFDALSQL._consultarSQLSelectIdentificador()

        Dim comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(SQL, BDados.Conexao)

        Try
            Return CInt(comando.ExecuteScalar())
        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CType(comando, IDbCommand), ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns 0 when the query yields NULL. With no row, ExecuteScalar gives Nothing, which CInt
    ''' also turns into 0, so a missing row and a zero checksum look the same to callers.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Integer Implements IParametroTerminalTEFDAL._obterNoCheckSum

        Dim SQL As String = ParametroTerminalTEFDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria)
        Dim comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(SQL, BDados.Conexao)

        If CdPessoaUsuaria <> 0 Then
            With comando
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            If IsDBNull(comando.ExecuteScalar) Then

                Return 0

            Else

                Return CInt(comando.ExecuteScalar())

            End If

        Catch ex As System.Data.SqlClient.SqlException
            Throw New ExecuteSqlException(Conversor.ParaString.MergeSqlEParametro(CType(comando, IDbCommand), ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Métodos Privados"
    ''' <summary>
    ''' Declares every insert parameter by name, SQL type and size, with no values. _incluir fills
    ''' these by name through the collection indexer, so each name it sets must be declared here or
    ''' that lookup throws.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQL As String = ParametroTerminalTEFDALSQL._consultarSQLInsert()
        Dim comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(SQL, conexao)

        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        ' The VarChar sizes cap the text that is sent: SqlClient cuts a longer value to the
        ' declared size, for example a 250-character path to 200.
        comando.Parameters.Add("@Ds_CaminhoArquivosTerminalTEF", SqlDbType.VarChar, 200, "Ds_CaminhoArquivosTerminalTEF")
        comando.Parameters.Add("@Ds_MensgaemInicialTerminalTEF", SqlDbType.VarChar, 20, "Ds_MensgaemInicialTerminalTEF")
        comando.Parameters.Add("@No_PortaServidorDeTerminalTEF", SqlDbType.Int, 10, "No_PortaServidorDeTerminalTEF")
        comando.Parameters.Add("@No_TimeOutTerminalTEF", SqlDbType.Int, 10, "No_TimeOutTerminalTEF")
        comando.Parameters.Add("@Qt_MaximoConexoesSimultaneas", SqlDbType.Int, 10, "Qt_MaximoConexoesSimultaneas")
        comando.Parameters.Add("@Ic_PermitidoPreAbastecimento", SqlDbType.Bit, 6, "Ic_PermitidoPreAbastecimento")
        comando.Parameters.Add("@No_ModoIdentificarFrentista", SqlDbType.Int, 10, "No_ModoIdentificarFrentista")
        comando.Parameters.Add("@No_ModoIdentificarCaixa", SqlDbType.Int, 10, "No_ModoIdentificarCaixa")
        comando.Parameters.Add("@Ds_ServidorSitef", SqlDbType.VarChar, 100, "Ds_ServidorSitef")
        comando.Parameters.Add("@Qt_TempoMaximoMinutosMostrarAbastecimento", SqlDbType.Int, 10, "Qt_TempoMaximoMinutosMostrarAbastecimento")
        comando.Parameters.Add("@Qt_MaximaDeParcelas", SqlDbType.Int, 10, "Qt_MaximaDeParcelas")
        comando.Parameters.Add("@No_TipoParcelamento", SqlDbType.Int, 10, "No_TipoParcelamento")
        comando.Parameters.Add("@No_TipoRecebimentoAceito", SqlDbType.Int, 10, "No_TipoRecebimentoAceito")
        comando.Parameters.Add("@Ds_Loja", SqlDbType.VarChar, 20, "Ds_Loja")
        Return comando

    End Function

    ''' <summary>
    ''' Declares the same fifteen parameters as the insert builder. This list must stay aligned with
    ''' the setters in _alterar and with the SQL from _consultarSQLUpdate.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQL As String = ParametroTerminalTEFDALSQL._consultarSQLUpdate()
        Dim comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(SQL, conexao)

        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@Ds_CaminhoArquivosTerminalTEF", SqlDbType.VarChar, 200, "Ds_CaminhoArquivosTerminalTEF")
        comando.Parameters.Add("@Ds_MensgaemInicialTerminalTEF", SqlDbType.VarChar, 20, "Ds_MensgaemInicialTerminalTEF")
        comando.Parameters.Add("@No_PortaServidorDeTerminalTEF", SqlDbType.Int, 10, "No_PortaServidorDeTerminalTEF")
        comando.Parameters.Add("@No_TimeOutTerminalTEF", SqlDbType.Int, 10, "No_TimeOutTerminalTEF")
        comando.Parameters.Add("@Qt_MaximoConexoesSimultaneas", SqlDbType.Int, 10, "Qt_MaximoConexoesSimultaneas")
        comando.Parameters.Add("@Ic_PermitidoPreAbastecimento", SqlDbType.Bit, 6, "Ic_PermitidoPreAbastecimento")
        comando.Parameters.Add("@No_ModoIdentificarFrentista", SqlDbType.Int, 10, "No_ModoIdentificarFrentista")
        comando.Parameters.Add("@No_ModoIdentificarCaixa", SqlDbType.Int, 10, "No_ModoIdentificarCaixa")
        comando.Parameters.Add("@Ds_ServidorSitef", SqlDbType.VarChar, 100, "Ds_ServidorSitef")
        comando.Parameters.Add("@Qt_TempoMaximoMinutosMostrarAbastecimento", SqlDbType.Int, 10, "Qt_TempoMaximoMinutosMostrarAbastecimento")
        comando.Parameters.Add("@Qt_MaximaDeParcelas", SqlDbType.Int, 10, "Qt_MaximaDeParcelas")
        comando.Parameters.Add("@No_TipoParcelamento", SqlDbType.Int, 10, "No_TipoParcelamento")
        comando.Parameters.Add("@No_TipoRecebimentoAceito", SqlDbType.Int, 10, "No_TipoRecebimentoAceito")
        comando.Parameters.Add("@Ds_Loja", SqlDbType.VarChar, 20, "Ds_Loja")
        Return comando

    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbCommand

        Dim SQL As String = ParametroTerminalTEFDALSQL._consultarSQLDelete()
        Dim comando As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(SQL, conexao)

        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        Return comando

    End Function
#End Region

End Class
