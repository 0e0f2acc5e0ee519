' Implements the SQL Server data access for discount records: each method takes the connection
' held by BancoDeDados, gets its SQL text from DescontoFidelidadeAdministradoraDALSQL, binds
' parameters and runs the command. Queries return an open DbDataReader or a single scalar value.
' Insert, update and delete run on commands prepared by the three private _consultarComando
' builders at the end of the class. In the query methods, an argument equal to its type's default
' (0, Nothing, DateTime.MinValue, a blank string) counts as not supplied and gets no parameter.
' Every method that runs a command rethrows a SqlException as ExecuteSqlException, with a message
' built from the command and the error and the original error passed along.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common

''' <summary>
''' The interface members are implemented as Private, so callers reach them only through
''' IDescontoFidelidadeAdministradoraDAL, never through this class type.
''' </summary>
Public Class DescontoFidelidadeAdministradoraDALSqlServer
    Implements IDescontoFidelidadeAdministradoraDAL

#Region " Consultar "
    ''' <summary>
    ''' Runs a filtered search and returns an open reader over the matching rows. Any filter left at
    ''' its default is skipped, so a call with only BDados binds no parameters at all. The caller
    ''' owns the reader and must close it. While it is open, the same connection generally cannot
    ''' run another command unless it allows multiple active result sets.
    ''' </summary>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdDescontoFidelidadeAdministradora As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdProgramaFidelidadeAdministradora As Integer = Nothing, Optional ByVal DsCPFCliente As String = "", Optional ByVal DsIdentificacaoVenda As String = "", Optional ByVal DtDescontoFidelidadeAdministradora As DateTime = Nothing, Optional ByVal NoStatus As Integer = Nothing, Optional ByVal CdTipoNF As Integer = Nothing, Optional ByVal NoNota As Integer = Nothing, Optional ByVal CdAbastecimento As Integer = Nothing, Optional ByVal DtInicial As DateTime = Nothing, Optional ByVal DtFinal As DateTime = Nothing) As System.Data.Common.DbDataReader Implements IDescontoFidelidadeAdministradoraDAL._consultar

        Dim Sql As String
        ' The text is built from the same filter values. The parameters added below must match the
        ' placeholders it contains, or the server rejects the command with a SqlException.
        Sql = DescontoFidelidadeAdministradoraDALSQL._consultarSQLSelect(CdDescontoFidelidadeAdministradora, CdPessoaUsuaria, CdProgramaFidelidadeAdministradora, DsCPFCliente, DsIdentificacaoVenda, DtDescontoFidelidadeAdministradora, NoStatus, CdTipoNF, NoNota, CdAbastecimento, DtInicial, DtFinal)
        ' The command runs on the connection held by BDados, which must already be open, because
        ' ExecuteReader does not open it.
        Dim cmd As New SqlCommand(Sql, BDados.Conexao)

        ' For an Integer, comparing with Nothing means comparing with 0. A filter value of 0
        ' therefore cannot be searched for; it is read as no filter.
        If Not CdDescontoFidelidadeAdministradora = Nothing Then
            With cmd
                .Parameters.Add("@CdDescontoFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdDescontoFidelidadeAdministradora").Value = CdDescontoFidelidadeAdministradora
            End With
        End If

        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not CdProgramaFidelidadeAdministradora = Nothing Then
            With cmd
                .Parameters.Add("@CdProgramaFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdProgramaFidelidadeAdministradora").Value = CdProgramaFidelidadeAdministradora
            End With
        End If

        ' Trim makes a whitespace-only CPF count as empty, so "   " adds no parameter. When a
        ' parameter is added, the untrimmed value is what gets bound.
        If Not DsCPFCliente.Trim = "" Then
            With cmd
                ' No size is given for this VarChar, so SqlClient infers the size from the bound
                ' value.
                .Parameters.Add("@DsCPFCliente", SqlDbType.VarChar)
                .Parameters("@DsCPFCliente").Value = DsCPFCliente
            End With
        End If

        If Not DsIdentificacaoVenda.Trim = "" Then
            With cmd
                .Parameters.Add("@DsIdentificacaoVenda", SqlDbType.VarChar)
                .Parameters("@DsIdentificacaoVenda").Value = DsIdentificacaoVenda
            End With
        End If

        ' A DateTime compared with Nothing is compared with DateTime.MinValue, so only a date the
        ' caller actually set becomes a parameter.
        If Not DtDescontoFidelidadeAdministradora = Nothing Then
            With cmd
                .Parameters.Add("@DtDescontoFidelidadeAdministradora", SqlDbType.DateTime)
                .Parameters("@DtDescontoFidelidadeAdministradora").Value = DtDescontoFidelidadeAdministradora
            End With
        End If

        If Not NoStatus = Nothing Then
            With cmd
                .Parameters.Add("@NoStatus", SqlDbType.Int)
                .Parameters("@NoStatus").Value = NoStatus
            End With
        End If

        If Not CdTipoNF = Nothing Then
            With cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If Not NoNota = Nothing Then
            With cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        If Not CdAbastecimento = Nothing Then
            With cmd
                .Parameters.Add("@CdAbastecimento", SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If

        ' The range is bound only when both ends are set; passing just DtInicial or just DtFinal
        ' binds neither. SqlDbType.Date sends only the calendar day, so a time such as 18:30 on
        ' either end is dropped before the comparison.
        If Not DtInicial = Nothing AndAlso Not DtFinal = Nothing Then
            With cmd
                .Parameters.Add("@DtInicial", SqlDbType.Date)
                .Parameters("@DtInicial").Value = DtInicial
                .Parameters.Add("@DtFinal", SqlDbType.Date)
                .Parameters("@DtFinal").Value = DtFinal

            End With
        End If

        Try
            ' The reader is returned still open. Closing it is up to the caller, while BDados
            ' keeps ownership of the connection.
            Return cmd.ExecuteReader()
        Catch err As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, err), err)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region " Obter "
    ''' <summary>
    ''' Fetches a record by its two key values and returns an open reader that the caller must
    ''' close. A key of 0 gets no parameter, so the SQL text produced for that case cannot reference
    ''' it without the server raising an error.
    ''' </summary>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdDescontoFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader Implements IDescontoFidelidadeAdministradoraDAL._obter

        Dim Sql As String
        Sql = DescontoFidelidadeAdministradoraDALSQL._obterSQLSelect(CdDescontoFidelidadeAdministradora, CdPessoaUsuaria)
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        If Not CdDescontoFidelidadeAdministradora = Nothing Then
            With Cmd
                .Parameters.Add("@CdDescontoFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdDescontoFidelidadeAdministradora").Value = CdDescontoFidelidadeAdministradora
            End With
        End If

        If Not CdPessoaUsuaria = Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Return Cmd.ExecuteReader()
        Catch Err As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, Err), Err)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region " Incluir "
    ''' <summary>
    ''' Inserts one record built from the business object's properties. It uses the command from
    ''' _consultarComandoIncluir, where all fourteen parameters are already declared. The only
    ''' decision made per field is what stands in for a missing value.
    ''' </summary>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef DescontoFidelidadeAdministradoraBO As DescontoFidelidadeAdministradoraBO) Implements IDescontoFidelidadeAdministradoraDAL._incluir

        ' Each call builds a fresh command, so no parameter values carry over from an earlier
        ' insert.
        Dim ComandoParaAdicionarUsuario As DbCommand = _consultarComandoIncluir(BDados.Conexao)

        With DescontoFidelidadeAdministradoraBO
            ' An Integer key of 0 is sent as SQL NULL rather than as the number 0.
            If Not .CdDescontoFidelidadeAdministradora = Nothing Then
                ComandoParaAdicionarUsuario.Parameters("@Cd_DescontoFidelidadeAdministradora").Value = .CdDescontoFidelidadeAdministradora
            Else
                ComandoParaAdicionarUsuario.Parameters("@Cd_DescontoFidelidadeAdministradora").Value = Convert.DBNull
            End If

            If Not .CdPessoaUsuaria = Nothing Then
                ComandoParaAdicionarUsuario.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                ComandoParaAdicionarUsuario.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not .CdProgramaFidelidadeAdministradora = Nothing Then
                ComandoParaAdicionarUsuario.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = .CdProgramaFidelidadeAdministradora
            Else
                ComandoParaAdicionarUsuario.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = Convert.DBNull
            End If

            ' A missing CPF, sale identification or JSON is stored as an empty string instead of
            ' NULL. The two confirmation fields further down fall back to DBNull instead.
            If Not .DsCPFCliente Is Nothing Then
                ComandoParaAdicionarUsuario.Parameters("@Ds_CPFCliente").Value = .DsCPFCliente
            Else
                ComandoParaAdicionarUsuario.Parameters("@Ds_CPFCliente").Value = String.Empty
            End If

            If Not .DsIdentificacaoVenda Is Nothing Then
                ComandoParaAdicionarUsuario.Parameters("@Ds_IdentificacaoVenda").Value = .DsIdentificacaoVenda
            Else
                ComandoParaAdicionarUsuario.Parameters("@Ds_IdentificacaoVenda").Value = String.Empty
            End If

            If Not .DsJSon Is Nothing Then
                ComandoParaAdicionarUsuario.Parameters("@Ds_JSon").Value = .DsJSon
            Else
                ComandoParaAdicionarUsuario.Parameters("@Ds_JSon").Value = String.Empty
            End If

            ' DateTime.MinValue, the Nothing value of DateTime, is sent as DBNull. It lies below
            ' the smallest value SQL Server's datetime type accepts, so sending it as is would
            ' fail.
            If Not .DtDescontoFidelidadeAdministradora = Nothing Then
                ComandoParaAdicionarUsuario.Parameters("@Dt_DescontoFidelidadeAdministradora").Value = .DtDescontoFidelidadeAdministradora
            Else
                ComandoParaAdicionarUsuario.Parameters("@Dt_DescontoFidelidadeAdministradora").Value = Convert.DBNull
            End If

            ' IsDBNull only tests whether the property holds DBNull.Value, so a value of False or
            ' 0 passes through unchanged. The next four fields follow the same pattern.
            If Not IsDBNull(.IcSincronizado) Then
                ComandoParaAdicionarUsuario.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                ComandoParaAdicionarUsuario.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoBDFezAtualizacao) Then
                ComandoParaAdicionarUsuario.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                ComandoParaAdicionarUsuario.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoStatus) Then
                ComandoParaAdicionarUsuario.Parameters("@No_Status").Value = .NoStatus
            Else
                ComandoParaAdicionarUsuario.Parameters("@No_Status").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlCompra) Then
                ComandoParaAdicionarUsuario.Parameters("@Vl_Compra").Value = .VlCompra
            Else
                ComandoParaAdicionarUsuario.Parameters("@Vl_Compra").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlDesconto) Then
                ComandoParaAdicionarUsuario.Parameters("@Vl_Desconto").Value = .VlDesconto
            Else
                ComandoParaAdicionarUsuario.Parameters("@Vl_Desconto").Value = Convert.DBNull
            End If

            ' For both confirmation fields, Nothing becomes SQL NULL, not an empty string.
            If Not .DsJSonConfirmacao Is Nothing Then
                ComandoParaAdicionarUsuario.Parameters("@Ds_JSonConfirmacao").Value = .DsJSonConfirmacao
            Else
                ComandoParaAdicionarUsuario.Parameters("@Ds_JSonConfirmacao").Value = Convert.DBNull
            End If

            If Not .DsIdentificacaoVendaConfirmacao Is Nothing Then
                ComandoParaAdicionarUsuario.Parameters("@Ds_IdentificacaoVendaConfirmacao").Value = .DsIdentificacaoVendaConfirmacao
            Else
                ComandoParaAdicionarUsuario.Parameters("@Ds_IdentificacaoVendaConfirmacao").Value = Convert.DBNull
            End If

        End With

        Try
            ' The affected-row count from ExecuteNonQuery is discarded, and only a SqlException is
            ' wrapped with the command's details.
            ComandoParaAdicionarUsuario.ExecuteNonQuery()
        Catch err As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(ComandoParaAdicionarUsuario, err), err)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
#End Region

#Region " Alterar "
    ''' <summary>
    ''' Uses the same field-to-parameter rules as _incluir, on the command from
    ''' _consultarComandoAtualizar: empty strings stand in for the three text fields and DBNull for
    ''' the confirmation fields and zero keys. Changing the mapping in one method without the other
    ''' would make insert and update store the same field differently.
    ''' </summary>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef DescontoFidelidadeAdministradoraBO As DescontoFidelidadeAdministradoraBO) Implements IDescontoFidelidadeAdministradoraDAL._alterar

        Dim ComandoParaAdicionarUsuario As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

        With DescontoFidelidadeAdministradoraBO

            ' A key of 0 is sent as NULL. If the update text compares it with =, NULL matches no
            ' row, so nothing is changed.
            If Not .CdDescontoFidelidadeAdministradora = Nothing Then
                ComandoParaAdicionarUsuario.Parameters("@Cd_DescontoFidelidadeAdministradora").Value = .CdDescontoFidelidadeAdministradora
            Else
                ComandoParaAdicionarUsuario.Parameters("@Cd_DescontoFidelidadeAdministradora").Value = Convert.DBNull
            End If

            If Not .CdPessoaUsuaria = Nothing Then
                ComandoParaAdicionarUsuario.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                ComandoParaAdicionarUsuario.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not .CdProgramaFidelidadeAdministradora = Nothing Then
                ComandoParaAdicionarUsuario.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = .CdProgramaFidelidadeAdministradora
            Else
                ComandoParaAdicionarUsuario.Parameters("@Cd_ProgramaFidelidadeAdministradora").Value = Convert.DBNull
            End If

            If Not .DsCPFCliente Is Nothing Then
                ComandoParaAdicionarUsuario.Parameters("@Ds_CPFCliente").Value = .DsCPFCliente
            Else
                ComandoParaAdicionarUsuario.Parameters("@Ds_CPFCliente").Value = String.Empty
            End If

            If Not .DsIdentificacaoVenda Is Nothing Then
                ComandoParaAdicionarUsuario.Parameters("@Ds_IdentificacaoVenda").Value = .DsIdentificacaoVenda
            Else
                ComandoParaAdicionarUsuario.Parameters("@Ds_IdentificacaoVenda").Value = String.Empty
            End If

            If Not .DsJSon Is Nothing Then
                ComandoParaAdicionarUsuario.Parameters("@Ds_JSon").Value = .DsJSon
            Else
                ComandoParaAdicionarUsuario.Parameters("@Ds_JSon").Value = String.Empty
            End If

            If Not .DtDescontoFidelidadeAdministradora = Nothing Then
                ComandoParaAdicionarUsuario.Parameters("@Dt_DescontoFidelidadeAdministradora").Value = .DtDescontoFidelidadeAdministradora
            Else
                ComandoParaAdicionarUsuario.Parameters("@Dt_DescontoFidelidadeAdministradora").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                ComandoParaAdicionarUsuario.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                ComandoParaAdicionarUsuario.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoBDFezAtualizacao) Then
                ComandoParaAdicionarUsuario.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                ComandoParaAdicionarUsuario.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoStatus) Then
                ComandoParaAdicionarUsuario.Parameters("@No_Status").Value = .NoStatus
            Else
                ComandoParaAdicionarUsuario.Parameters("@No_Status").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlCompra) Then
                ComandoParaAdicionarUsuario.Parameters("@Vl_Compra").Value = .VlCompra
            Else
                ComandoParaAdicionarUsuario.Parameters("@Vl_Compra").Value = Convert.DBNull
            End If

            If Not IsDBNull(.VlDesconto) Then
                ComandoParaAdicionarUsuario.Parameters("@Vl_Desconto").Value = .VlDesconto
            Else
                ComandoParaAdicionarUsuario.Parameters("@Vl_Desconto").Value = Convert.DBNull
            End If

            If Not .DsJSonConfirmacao Is Nothing Then
                ComandoParaAdicionarUsuario.Parameters("@Ds_JSonConfirmacao").Value = .DsJSonConfirmacao
            Else
                ComandoParaAdicionarUsuario.Parameters("@Ds_JSonConfirmacao").Value = Convert.DBNull
            End If

            If Not .DsIdentificacaoVendaConfirmacao Is Nothing Then
                ComandoParaAdicionarUsuario.Parameters("@Ds_IdentificacaoVendaConfirmacao").Value = .DsIdentificacaoVendaConfirmacao
            Else
                ComandoParaAdicionarUsuario.Parameters("@Ds_IdentificacaoVendaConfirmacao").Value = Convert.DBNull
            End If

        End With

        Try
            ' The affected-row count is ignored, so an update that changes no row finishes without
            ' any error.
            ComandoParaAdicionarUsuario.ExecuteNonQuery()
        Catch err As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(ComandoParaAdicionarUsuario, err), err)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
#End Region

#Region " Excluir "
    ''' <summary>
    ''' Deletes the record identified by the two keys. Unlike the other methods, a key of 0 is bound
    ''' here as the number 0, neither skipped nor turned into DBNull.
    ''' </summary>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdDescontoFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer) Implements IDescontoFidelidadeAdministradoraDAL._excluir

        ' The builder receives the keys but only declares the parameters. The values are assigned
        ' on the next two lines, so those assignments are required.
        Dim ComandoParaAdicionarUsuario As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdDescontoFidelidadeAdministradora, CdPessoaUsuaria)

        ComandoParaAdicionarUsuario.Parameters("@Cd_DescontoFidelidadeAdministradora").Value = CdDescontoFidelidadeAdministradora
        ComandoParaAdicionarUsuario.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

        Try
            ' As in _alterar, deleting a key that matches no row raises no error.
            ComandoParaAdicionarUsuario.ExecuteNonQuery()
        Catch err As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(ComandoParaAdicionarUsuario, err), err)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
#End Region

#Region " Existe "
    ''' <summary>
    ''' Reports whether the existence query returns a non-empty first value.
    ''' </summary>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdDescontoFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IDescontoFidelidadeAdministradoraDAL._existe
        Dim Sql As String
        Sql = DescontoFidelidadeAdministradoraDALSQL._existeSQLSelect(CdDescontoFidelidadeAdministradora, CdPessoaUsuaria)
        Dim cmd As New SqlCommand(Sql, BDados.Conexao)

        If Not CdDescontoFidelidadeAdministradora = Nothing Then
            With cmd
                .Parameters.Add("@CdDescontoFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdDescontoFidelidadeAdministradora").Value = CdDescontoFidelidadeAdministradora
            End With
        End If

        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            Dim retorno As String
            ' The scalar is converted to String by late binding. When the query returns no row,
            ' ExecuteScalar yields Nothing, and in Visual Basic Nothing = String.Empty is True, so
            ' the result is False. A returned value such as 5 becomes "5" and gives True.
            retorno = cmd.ExecuteScalar()
            If Not retorno = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch err As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, err), err)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region " ConsultarIdentificador "
    ''' <summary>
    ''' Runs a parameterless scalar query and returns its result as an Integer, unchanged apart from
    ''' the conversion.
    ''' </summary>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IDescontoFidelidadeAdministradoraDAL._consultarIdentificador
        Dim Sql As String
        Sql = DescontoFidelidadeAdministradoraDALSQL._consultarSQLSelectIdentificador()
        Dim cmd As New SqlCommand(Sql, BDados.Conexao)

        Try
            Dim retorno As Integer
            ' The Object from ExecuteScalar is converted implicitly. An empty result (Nothing)
            ' becomes 0, and a value such as 42 returns 42.
            retorno = cmd.ExecuteScalar()
            Return retorno
        Catch err As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, err), err)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region " ObterNoCheckSum "
    ''' <summary>
    ''' Returns the scalar value for the given keys as an Int32, with zero keys left unbound as in
    ''' _obter.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdDescontoFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer) As System.Int32 Implements IDescontoFidelidadeAdministradoraDAL._obterNoCheckSum

        Dim Sql As String
        Sql = DescontoFidelidadeAdministradoraDALSQL._obterNoCheckSumSQLSelect(CdDescontoFidelidadeAdministradora, CdPessoaUsuaria)
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        If Not CdDescontoFidelidadeAdministradora = Nothing Then
            With Cmd
                .Parameters.Add("@CdDescontoFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdDescontoFidelidadeAdministradora").Value = CdDescontoFidelidadeAdministradora
            End With
        End If

        If Not CdPessoaUsuaria = Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The query runs once to test the result for DBNull and, when it is not DBNull, a
            ' second time to read it. Returning Nothing from an Int32 function yields 0, so a NULL
            ' result and a stored 0 look the same to the caller. When no row comes back,
            ' ExecuteScalar gives Nothing rather than DBNull, and CType turns that into 0 as well.
            If IsDBNull(Cmd.ExecuteScalar()) Then
                Return Nothing
            Else
                Return CType(Cmd.ExecuteScalar(), Integer)
            End If
        Catch Err As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, Err), Err)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region " VerificarSeExisteValidarCodigoParaNotaOuAbastecimentoEmAndamento "
    ''' <summary>
    ''' Returns the single string value of a query. Its text depends on which of the note type, note
    ''' number and fueling code are non-zero. The user code is not passed to the SQL builder; it is
    ''' only bound as a parameter, and only when it is non-zero.
    ''' </summary>
    Private Function _verificarSeExisteValidarCodigoParaNotaOuAbastecimentoEmAndamento(ByRef BDados As BancoDeDados,
                                                                            ByVal CdPessoaUsuaria As Integer,
                                                                            Optional ByVal CdTipoNF As Integer = Nothing,
                                                                            Optional ByVal NoNota As Integer = Nothing,
                                                                            Optional ByVal CdAbatecimento As Integer = Nothing) As System.String Implements IDescontoFidelidadeAdministradoraDAL._verificarSeExisteValidarCodigoParaNotaOuAbastecimentoEmAndamento

        Dim Sql As String
        Sql = DescontoFidelidadeAdministradoraDALSQL._verificarSeExisteValidarCodigoParaNotaOuAbastecimentoEmAndamentoSQL(CdTipoNF, NoNota, CdAbatecimento)
        Dim Cmd As New SqlCommand(Sql, BDados.Conexao)

        If Not CdPessoaUsuaria = Nothing Then
            With Cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not CdTipoNF = Nothing Then
            With Cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If Not NoNota = Nothing Then
            With Cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        ' This parameter is named @CdAbatecimento, not @CdAbastecimento as elsewhere in this
        ' class, so the builder's text has to use this exact spelling.
        If Not CdAbatecimento = Nothing Then
            With Cmd
                .Parameters.Add("@CdAbatecimento", SqlDbType.Int)
                .Parameters("@CdAbatecimento").Value = CdAbatecimento
            End With
        End If

        Try
            ' When no row comes back, CType leaves Nothing as Nothing, so callers get a null
            ' string in that case.
            Return CType(Cmd.ExecuteScalar(), String)
        Catch Err As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, Err), Err)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region " ConsultarDescontoFidelidadeAdministradoraEmAndamento "
    ''' <summary>
    ''' Returns an open reader over the rows selected by the builder's text for a user and program,
    ''' narrowed by note type, note number or fueling code when these are non-zero. All five
    ''' arguments are required, so a caller without a note or fueling code passes 0, which binds
    ''' nothing for that filter.
    ''' </summary>
    Private Function _consultarDescontoFidelidadeAdministradoraEmAndamento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProgramaFidelidadeAdministradora As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal CdAbastecimento As Integer) As System.Data.Common.DbDataReader Implements IDescontoFidelidadeAdministradoraDAL._consultarDescontoFidelidadeAdministradoraEmAndamento

        Dim Sql As String
        ' Only the three note and fueling arguments shape the SQL text. User and program are bound
        ' as parameters, and are skipped like the others when they are 0.
        Sql = DescontoFidelidadeAdministradoraDALSQL._consultarDescontoFidelidadeAdministradoraEmAndamentoSQL(CdTipoNF, NoNota, CdAbastecimento)
        Dim cmd As New SqlCommand(Sql, BDados.Conexao)

        If Not CdPessoaUsuaria = Nothing Then
            With cmd
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not CdProgramaFidelidadeAdministradora = Nothing Then
            With cmd
                .Parameters.Add("@CdProgramaFidelidadeAdministradora", SqlDbType.Int)
                .Parameters("@CdProgramaFidelidadeAdministradora").Value = CdProgramaFidelidadeAdministradora
            End With
        End If

        If Not CdTipoNF = Nothing Then
            With cmd
                .Parameters.Add("@CdTipoNF", SqlDbType.Int)
                .Parameters("@CdTipoNF").Value = CdTipoNF
            End With
        End If

        If Not NoNota = Nothing Then
            With cmd
                .Parameters.Add("@NoNota", SqlDbType.Int)
                .Parameters("@NoNota").Value = NoNota
            End With
        End If

        If Not CdAbastecimento = Nothing Then
            With cmd
                .Parameters.Add("@CdAbastecimento", SqlDbType.Int)
                .Parameters("@CdAbastecimento").Value = CdAbastecimento
            End With
        End If

        Try
            ' As in _consultar, the caller must close the returned reader before reusing the
            ' connection for another command.
            Return cmd.ExecuteReader()
        Catch err As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, err), err)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region " ObterDescontoPorMesOuDiaPorCPF "
    ''' <summary>
    ''' Returns an Integer scalar for a CPF on a given date. IcIncluirDia is the only argument that
    ''' changes the SQL text the builder produces.
    ''' </summary>
    Private Function _obterDescontoPorMesOuDiaPorCPF(ByRef BDados As BancoDeDados, ByVal DsCPFCliente As String, ByVal DtConsulta As DateTime, ByVal IcIncluirDia As Boolean) As Integer Implements IDescontoFidelidadeAdministradoraDAL._obterDescontoPorMesOuDiaPorCPF

        Dim Sql As String
        Sql = DescontoFidelidadeAdministradoraDALSQL._obterDescontoPorMesOuDiaPorCPFSQL(IcIncluirDia)
        Dim cmd As New SqlCommand(Sql, BDados.Conexao)

        ' In Visual Basic, comparing a Nothing string with String.Empty is True, so both a null
        ' and an empty CPF add no parameter. Unlike _consultar there is no Trim, so "   " is bound
        ' as is.
        If Not DsCPFCliente = String.Empty Then
            With cmd
                .Parameters.Add("@DsCPFCliente", SqlDbType.VarChar)
                .Parameters("@DsCPFCliente").Value = DsCPFCliente
            End With
        End If

        If Not DtConsulta = Nothing Then
            With cmd
                ' SqlDbType.Date sends only the day, so a DtConsulta at 23:59 and one at 00:00 on
                ' the same day are bound identically.
                .Parameters.Add("@DtConsulta", SqlDbType.Date)
                .Parameters("@DtConsulta").Value = DtConsulta
            End With
        End If

        Try
            Dim retorno As Integer
            ' An empty result (Nothing) is converted to 0, and a result of 3 returns 3.
            retorno = cmd.ExecuteScalar()
            Return retorno
        Catch err As SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, err), err)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region " _consultarComandoIncluir "
    ''' <summary>
    ''' Builds the insert command with every parameter declared but no values; _incluir fills them
    ''' in. The names here must match both the insert text and the names _incluir looks up, because
    ''' Parameters(name) throws when a name is absent.
    ''' </summary>
    Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String
        sql = DescontoFidelidadeAdministradoraDALSQL._consultarSQLInsert()

        Dim Comando As System.Data.SqlClient.SqlCommand
        Comando = New System.Data.SqlClient.SqlCommand(sql, conexao)

        With Comando
            ' The fourth argument is the source column name, used only when the command runs
            ' through a data adapter. For fixed-size types such as Int, Bit and DateTime the size
            ' argument has no effect.
            .Parameters.Add("@Cd_DescontoFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_DescontoFidelidadeAdministradora")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_ProgramaFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_ProgramaFidelidadeAdministradora")
            ' Strings longer than the declared size are cut to that length by SqlClient before
            ' sending: 11 characters for the CPF, 200 for the identification fields and 8000 for
            ' the JSON fields.
            .Parameters.Add("@Ds_CPFCliente", SqlDbType.VarChar, 11, "Ds_CPFCliente")
            .Parameters.Add("@Ds_IdentificacaoVenda", SqlDbType.VarChar, 200, "Ds_IdentificacaoVenda")
            .Parameters.Add("@Ds_JSon", SqlDbType.VarChar, 8000, "Ds_JSon")
            .Parameters.Add("@Dt_DescontoFidelidadeAdministradora", SqlDbType.DateTime, 10, "Dt_DescontoFidelidadeAdministradora")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
            .Parameters.Add("@No_Status", SqlDbType.Int, 10, "No_Status")
            ' The Decimal parameters get a size of 15 but no Precision or Scale, which SqlClient
            ' then infers from the bound value.
            .Parameters.Add("@Vl_Compra", SqlDbType.Decimal, 15, "Vl_Compra")
            .Parameters.Add("@Vl_Desconto", SqlDbType.Decimal, 15, "Vl_Desconto")
            .Parameters.Add("@Ds_JSonConfirmacao", SqlDbType.VarChar, 8000, "Ds_JSonConfirmacao")
            .Parameters.Add("@Ds_IdentificacaoVendaConfirmacao", SqlDbType.VarChar, 200, "Ds_IdentificacaoVendaConfirmacao")
        End With

        Return Comando

    End Function
#End Region

#Region " _consultarComandoAtualizar "
    ''' <summary>
    ''' Declares the same fourteen parameters as _consultarComandoIncluir, paired with the update
    ''' text. This list has to stay in step with the names _alterar assigns.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
        Dim sql As String
        sql = DescontoFidelidadeAdministradoraDALSQL._consultarSQLUpdate()

        Dim Comando As System.Data.SqlClient.SqlCommand
        Comando = New System.Data.SqlClient.SqlCommand(sql, conexao)

        With Comando
            .Parameters.Add("@Cd_DescontoFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_DescontoFidelidadeAdministradora")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Cd_ProgramaFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_ProgramaFidelidadeAdministradora")
            .Parameters.Add("@Ds_CPFCliente", SqlDbType.VarChar, 11, "Ds_CPFCliente")
            .Parameters.Add("@Ds_IdentificacaoVenda", SqlDbType.VarChar, 200, "Ds_IdentificacaoVenda")
            .Parameters.Add("@Ds_JSon", SqlDbType.VarChar, 8000, "Ds_JSon")
            .Parameters.Add("@Dt_DescontoFidelidadeAdministradora", SqlDbType.DateTime, 10, "Dt_DescontoFidelidadeAdministradora")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
            .Parameters.Add("@No_Status", SqlDbType.Int, 10, "No_Status")
            .Parameters.Add("@Vl_Compra", SqlDbType.Decimal, 15, "Vl_Compra")
            .Parameters.Add("@Vl_Desconto", SqlDbType.Decimal, 15, "Vl_Desconto")
            .Parameters.Add("@Ds_JSonConfirmacao", SqlDbType.VarChar, 8000, "Ds_JSonConfirmacao")
            .Parameters.Add("@Ds_IdentificacaoVendaConfirmacao", SqlDbType.VarChar, 200, "Ds_IdentificacaoVendaConfirmacao")
        End With

        Return Comando

    End Function
#End Region

#Region " _consultarComandoExcluir "
    ''' <summary>
    ''' Builds the delete command with only the two key parameters. The key arguments are accepted
    ''' but not read here, because _excluir assigns the values afterwards.
    ''' </summary>
    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection,
                                              ByRef CdDescontoFidelidadeAdministradora As Integer,
                                              ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbCommand

        Dim sql As String
        sql = DescontoFidelidadeAdministradoraDALSQL._consultarSQLDelete()

        Dim Comando As System.Data.SqlClient.SqlCommand
        Comando = New System.Data.SqlClient.SqlCommand(sql, conexao)

        With Comando
            .Parameters.Add("@Cd_DescontoFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_DescontoFidelidadeAdministradora")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        End With

        Return Comando

    End Function
#End Region

End Class
