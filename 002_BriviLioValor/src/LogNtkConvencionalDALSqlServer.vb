' Reads and writes rows of a log table on SQL Server through ADO.NET commands. The SQL text comes
' from LogNtkConvencionalDALSQL, and this class binds the parameters, runs the command and
' translates errors. Lookups take the two keys CdPessoaUsuaria and NoLogNtkConvencional, where
' zero means that key is left unbound. Writes copy the properties of a LogNtkConvencionalBO into a
' fixed set of 49 typed parameters, turning empty values into database NULL. Each operation builds
' a new SqlCommand on the connection held by BancoDeDados, which must already be open, and every
' SqlException is rewrapped as ExecuteSqlException.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices.RuntimeHelpers

Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Exceptions

''' <summary>
''' Classe com as funções de banco de dados do SqlServer.
''' </summary>
Public Class LogNtkConvencionalDALSqlServer : Implements ILogNtkConvencionalDAL

#Region "Consulta"
    ''' <summary>Funcão utilizada para consultar na base de dados</summary>
    ''' <param name="BDados">Objeto de Banco de dados(Conexão)</param>
    ''' <param name="CdPessoaUsuaria">(Opcional) PK - Código do usuário que logou no PDV.</param>
    ''' <param name="NoLogNtkConvencional">(Opcional) PK - Número de identificação <br></br>Inteiro Positivo Sequencial. </param>
    ''' <returns>Objeto DbDataReader</returns>
    Private Function _consultar(ByRef BDados As BancoDeDados,
                        Optional CdPessoaUsuaria As Integer = 0,
                        Optional NoLogNtkConvencional As Integer = 0) As System.Data.Common.DbDataReader Implements ILogNtkConvencionalDAL._consultar

        ' _consultar returns a reader over the rows matched by whichever keys are non-zero. When
        ' both are zero, which is their default, no parameter is bound, so the query text alone
        ' decides what comes back.
        Dim SQL As String
        ' The text is built from the same two values that decide, below, which parameters get
        ' added, so the two steps must stay in step. If the builder puts @CdPessoaUsuaria in the
        ' text but the parameter is not added, SQL Server rejects the command for an undeclared
        ' variable.
        SQL = LogNtkConvencionalDALSQL._consultarSQLSelect(CdPessoaUsuaria,
                                           NoLogNtkConvencional)

        ' ExecuteReader below needs BDados.Conexao to be open already. On a closed connection it
        ' throws InvalidOperationException, which leaves through the general Catch rather than
        ' being wrapped.
        Dim cmm As New SqlCommand(SQL, BDados.Conexao)

        ' Zero stands for "no filter". CdPessoaUsuaria = 7 adds @CdPessoaUsuaria = 7, while
        ' CdPessoaUsuaria = 0 adds nothing, so a real key value of zero can never be bound through
        ' this method.
        If CdPessoaUsuaria <> 0 Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' The second key follows the same rule. The lookup parameter names have no underscore
        ' (@NoLogNtkConvencional), unlike the @No_LogNtkConvencional used by the insert, update
        ' and delete commands, so each name must match the text of its own SQL builder.
        If NoLogNtkConvencional <> 0 Then
            With cmm
                .Parameters.Add("@NoLogNtkConvencional", SqlDbType.Int)
                .Parameters("@NoLogNtkConvencional").Value = NoLogNtkConvencional
            End With
        End If

        Try
            ' The reader is returned open and the caller owns it. The caller must close it,
            ' because while it stays open the same connection cannot run another command unless it
            ' allows multiple active result sets.
            Return cmm.ExecuteReader
        Catch ex As SqlException
            ' Only SqlException is wrapped. The original is kept as innerException, so the server
            ' error number and state stay reachable. The message comes from
            ' Conversor.ParaString.MergeSqlEParametro, given the command and the error.
            Throw New ExecuteSqlException(mensagem:=Conversor.ParaString.MergeSqlEParametro(cmm, ex), innerException:=ex)
        Catch ex As Exception
            ' Any other exception, such as a closed connection or a failed value conversion,
            ' leaves unwrapped. Callers that catch only ExecuteSqlException therefore see just the
            ' errors raised as SqlException.
            Throw ex
        End Try

    End Function

    ''' <summary>Funcão utilizada para consultar na base de dados</summary>
    ''' <param name="BDados">Objeto de Banco de dados(Conexão)</param>
    ''' <param name="CdPessoaUsuaria">PK - Código do usuário que logou no PDV.</param>
    ''' <param name="NoLogNtkConvencional">PK - Número de identificação <br></br>Inteiro Positivo Sequencial. </param>
    ''' <returns>Objeto DbDataReader</returns>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkConvencional As Integer) As System.Data.Common.DbDataReader Implements ILogNtkConvencionalDAL._obter

        ' _obter follows the same pattern as _consultar, but both keys are required and the text
        ' comes from _obterSQLSelect. A zero still means that key's parameter is skipped, so
        ' _obter(BDados, 5, 0) binds only @CdPessoaUsuaria. The ByRef keys are not changed here.
        Dim SQL As String
        SQL = LogNtkConvencionalDALSQL._obterSQLSelect(CdPessoaUsuaria,
                                          NoLogNtkConvencional)

        ' Uses the same connection as every other method in the class; nothing here opens or
        ' closes it.
        Dim cmm As New SqlCommand(SQL, BDados.Conexao)

        ' Repeats the zero test from _consultar, so the parameter list matches the text
        ' _obterSQLSelect produced for these same values.
        If CdPessoaUsuaria <> 0 Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoLogNtkConvencional <> 0 Then
            With cmm
                .Parameters.Add("@NoLogNtkConvencional", SqlDbType.Int)
                .Parameters("@NoLogNtkConvencional").Value = NoLogNtkConvencional
            End With
        End If

        Try
            ' As in _consultar, the open reader passes to the caller, who must close it before the
            ' connection runs anything else.
            Return cmm.ExecuteReader
        Catch ex As SqlException
            Throw New ExecuteSqlException(mensagem:=Conversor.ParaString.MergeSqlEParametro(cmm, ex), innerException:=ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Inclusão"

    ''' <summary>Funcão utilizada para incluir na base de dados</summary>
    ''' <param name="BDados">(ByRef) Objeto de Banco de dados(Conexão).</param>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef LogNtkConvencionalBO As LogNtkConvencionalBO) Implements ILogNtkConvencionalDAL._incluir

        ' _incluir gets a command whose 49 parameters are declared but have no values, fills every
        ' one of them from LogNtkConvencionalBO, then runs the insert text. A declared parameter
        ' left with no value would make SqlClient reject the command, so each property is assigned
        ' even when it is empty.
        Dim cmm As DbCommand
        cmm = _consultarComandoIncluir(BDados.Conexao)


        ' Three empty-value tests apply in this block. Varchar-backed properties are tested with
        ' IsNot Nothing, integer and bit ones with IsDBNull, and CdPessoaUsuaria,
        ' NoLogNtkConvencional and NoTransacaoTEF are tested against zero. In every case the empty
        ' branch stores Convert.DBNull, which is DBNull.Value and is sent as SQL NULL.
        With LogNtkConvencionalBO
            ' For example, C000Comando = Nothing sends NULL, while an empty string "" is not
            ' Nothing and is sent as an empty varchar.
            If .C000Comando IsNot Nothing Then
                cmm.Parameters("@C000_Comando").Value = .C000Comando
            Else
                cmm.Parameters("@C000_Comando").Value = Convert.DBNull
            End If

            ' IsDBNull is True only for a DBNull value, so any other value, including 0, is sent
            ' as it is. A C001Identificacao of 0 is stored as 0 rather than NULL, unlike the
            ' zero-tested keys further down.
            If Not IsDBNull(.C001Identificacao) Then
                cmm.Parameters("@C001_Identificacao").Value = .C001Identificacao
            Else
                cmm.Parameters("@C001_Identificacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C002DocumentoFiscal) Then
                cmm.Parameters("@C002_DocumentoFiscal").Value = .C002DocumentoFiscal
            Else
                cmm.Parameters("@C002_DocumentoFiscal").Value = Convert.DBNull
            End If

            ' C003ValorTotal goes to an Int parameter, so its value must convert to a 32-bit
            ' integer. A value that cannot be converted fails when ExecuteNonQuery runs, not when
            ' it is assigned here.
            If Not IsDBNull(.C003ValorTotal) Then
                cmm.Parameters("@C003_ValorTotal").Value = .C003ValorTotal
            Else
                cmm.Parameters("@C003_ValorTotal").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C004TipoMoeda) Then
                cmm.Parameters("@C004_TipoMoeda").Value = .C004TipoMoeda
            Else
                cmm.Parameters("@C004_TipoMoeda").Value = Convert.DBNull
            End If

            If .C007IdentificacaoCliente IsNot Nothing Then
                cmm.Parameters("@C007_IdentificacaoCliente").Value = .C007IdentificacaoCliente
            Else
                cmm.Parameters("@C007_IdentificacaoCliente").Value = Convert.DBNull
            End If

            If .C009StatusTransacao IsNot Nothing Then
                cmm.Parameters("@C009_StatusTransacao").Value = .C009StatusTransacao
            Else
                cmm.Parameters("@C009_StatusTransacao").Value = Convert.DBNull
            End If

            If .C010RedeAdquirente IsNot Nothing Then
                cmm.Parameters("@C010_RedeAdquirente").Value = .C010RedeAdquirente
            Else
                cmm.Parameters("@C010_RedeAdquirente").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C011TipoTransacao) Then
                cmm.Parameters("@C011_TipoTransacao").Value = .C011TipoTransacao
            Else
                cmm.Parameters("@C011_TipoTransacao").Value = Convert.DBNull
            End If

            If .C012NSURedeAdquirente IsNot Nothing Then
                cmm.Parameters("@C012_NSURedeAdquirente").Value = .C012NSURedeAdquirente
            Else
                cmm.Parameters("@C012_NSURedeAdquirente").Value = Convert.DBNull
            End If

            If .C013CodigoAutorizacao IsNot Nothing Then
                cmm.Parameters("@C013_CodigoAutorizacao").Value = .C013CodigoAutorizacao
            Else
                cmm.Parameters("@C013_CodigoAutorizacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C017TipoParcelamento) Then
                cmm.Parameters("@C017_TipoParcelamento").Value = .C017TipoParcelamento
            Else
                cmm.Parameters("@C017_TipoParcelamento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C018NoParcelas) Then
                cmm.Parameters("@C018_NoParcelas").Value = .C018NoParcelas
            Else
                cmm.Parameters("@C018_NoParcelas").Value = Convert.DBNull
            End If

            ' C022DataComprovante is sent as text into an 8-character varchar, not as a date, so
            ' whatever format the property holds is stored unchanged.
            If .C022DataComprovante IsNot Nothing Then
                cmm.Parameters("@C022_DataComprovante").Value = .C022DataComprovante
            Else
                cmm.Parameters("@C022_DataComprovante").Value = Convert.DBNull
            End If

            If .C023HoraComprovante IsNot Nothing Then
                cmm.Parameters("@C023_HoraComprovante").Value = .C023HoraComprovante
            Else
                cmm.Parameters("@C023_HoraComprovante").Value = Convert.DBNull
            End If

            If .C025NSUOriginal IsNot Nothing Then
                cmm.Parameters("@C025_NSUOriginal").Value = .C025NSUOriginal
            Else
                cmm.Parameters("@C025_NSUOriginal").Value = Convert.DBNull
            End If

            ' The date-like text fields have different length limits in the parameter
            ' declarations: C022DataComprovante 8, C026DataTransacaoOriginal 10 and
            ' C717DataHoraCupomFiscal 12. A format change must fit the limit of each field.
            If .C026DataTransacaoOriginal IsNot Nothing Then
                cmm.Parameters("@C026_DataTransacaoOriginal").Value = .C026DataTransacaoOriginal
            Else
                cmm.Parameters("@C026_DataTransacaoOriginal").Value = Convert.DBNull
            End If

            If .C027CodControlePayGo IsNot Nothing Then
                cmm.Parameters("@C027_CodControlePayGo").Value = .C027CodControlePayGo
            Else
                cmm.Parameters("@C027_CodControlePayGo").Value = Convert.DBNull
            End If

            If .C030MensagemOperador IsNot Nothing Then
                cmm.Parameters("@C030_MensagemOperador").Value = .C030MensagemOperador
            Else
                cmm.Parameters("@C030_MensagemOperador").Value = Convert.DBNull
            End If

            If .C040NomeCartaoAdm IsNot Nothing Then
                cmm.Parameters("@C040_NomeCartaoAdm").Value = .C040NomeCartaoAdm
            Else
                cmm.Parameters("@C040_NomeCartaoAdm").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C706CapacidadeAutomacao) Then
                cmm.Parameters("@C706_CapacidadeAutomacao").Value = .C706CapacidadeAutomacao
            Else
                cmm.Parameters("@C706_CapacidadeAutomacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C707ValorOriginal) Then
                cmm.Parameters("@C707_ValorOriginal").Value = .C707ValorOriginal
            Else
                cmm.Parameters("@C707_ValorOriginal").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C708ValorTroco) Then
                cmm.Parameters("@C708_ValorTroco").Value = .C708ValorTroco
            Else
                cmm.Parameters("@C708_ValorTroco").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C709ValorDesconto) Then
                cmm.Parameters("@C709_ValorDesconto").Value = .C709ValorDesconto
            Else
                cmm.Parameters("@C709_ValorDesconto").Value = Convert.DBNull
            End If

            If .C716NomeEmpresaAutomacao IsNot Nothing Then
                cmm.Parameters("@C716_NomeEmpresaAutomacao").Value = .C716NomeEmpresaAutomacao
            Else
                cmm.Parameters("@C716_NomeEmpresaAutomacao").Value = Convert.DBNull
            End If

            If .C717DataHoraCupomFiscal IsNot Nothing Then
                cmm.Parameters("@C717_DataHoraCupomFiscal").Value = .C717DataHoraCupomFiscal
            Else
                cmm.Parameters("@C717_DataHoraCupomFiscal").Value = Convert.DBNull
            End If

            If .C718NoTerminal IsNot Nothing Then
                cmm.Parameters("@C718_NoTerminal").Value = .C718NoTerminal
            Else
                cmm.Parameters("@C718_NoTerminal").Value = Convert.DBNull
            End If

            If .C719CodEstabelecimento IsNot Nothing Then
                cmm.Parameters("@C719_CodEstabelecimento").Value = .C719CodEstabelecimento
            Else
                cmm.Parameters("@C719_CodEstabelecimento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C729StatusConfirmacaoTransacao) Then
                cmm.Parameters("@C729_StatusConfirmacaoTransacao").Value = .C729StatusConfirmacaoTransacao
            Else
                cmm.Parameters("@C729_StatusConfirmacaoTransacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C730Operacao) Then
                cmm.Parameters("@C730_Operacao").Value = .C730Operacao
            Else
                cmm.Parameters("@C730_Operacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C731TipoCartao) Then
                cmm.Parameters("@C731_TipoCartao").Value = .C731TipoCartao
            Else
                cmm.Parameters("@C731_TipoCartao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C732TipoFinanciamento) Then
                cmm.Parameters("@C732_TipoFinanciamento").Value = .C732TipoFinanciamento
            Else
                cmm.Parameters("@C732_TipoFinanciamento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C733VersaoInterface) Then
                cmm.Parameters("@C733_VersaoInterface").Value = .C733VersaoInterface
            Else
                cmm.Parameters("@C733_VersaoInterface").Value = Convert.DBNull
            End If

            If .C735NomeAplicacaoAutomacao IsNot Nothing Then
                cmm.Parameters("@C735_NomeAplicacaoAutomacao").Value = .C735NomeAplicacaoAutomacao
            Else
                cmm.Parameters("@C735_NomeAplicacaoAutomacao").Value = Convert.DBNull
            End If

            If .C736VersaoAplicacaoAutomacao IsNot Nothing Then
                cmm.Parameters("@C736_VersaoAplicacaoAutomacao").Value = .C736VersaoAplicacaoAutomacao
            Else
                cmm.Parameters("@C736_VersaoAplicacaoAutomacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C737TipoImpressaoViasComprovante) Then
                cmm.Parameters("@C737_TipoImpressaoViasComprovante").Value = .C737TipoImpressaoViasComprovante
            Else
                cmm.Parameters("@C737_TipoImpressaoViasComprovante").Value = Convert.DBNull
            End If

            If .C738RegistroCertificacao IsNot Nothing Then
                cmm.Parameters("@C738_RegistroCertificacao").Value = .C738RegistroCertificacao
            Else
                cmm.Parameters("@C738_RegistroCertificacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C739CodRedeAdquirente) Then
                cmm.Parameters("@C739_CodRedeAdquirente").Value = .C739CodRedeAdquirente
            Else
                cmm.Parameters("@C739_CodRedeAdquirente").Value = Convert.DBNull
            End If

            If .C740NumCartao IsNot Nothing Then
                cmm.Parameters("@C740_NumCartao").Value = .C740NumCartao
            Else
                cmm.Parameters("@C740_NumCartao").Value = Convert.DBNull
            End If

            If .C741NomeCliente IsNot Nothing Then
                cmm.Parameters("@C741_NomeCliente").Value = .C741NomeCliente
            Else
                cmm.Parameters("@C741_NomeCliente").Value = Convert.DBNull
            End If

            If .C742NomeCartao IsNot Nothing Then
                cmm.Parameters("@C742_NomeCartao").Value = .C742NomeCartao
            Else
                cmm.Parameters("@C742_NomeCartao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C743ValorDevido) Then
                cmm.Parameters("@C743_ValorDevido").Value = .C743ValorDevido
            Else
                cmm.Parameters("@C743_ValorDevido").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C744ValorReajustado) Then
                cmm.Parameters("@C744_ValorReajustado").Value = .C744ValorReajustado
            Else
                cmm.Parameters("@C744_ValorReajustado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C999RegistroFinalizador) Then
                cmm.Parameters("@C999_RegistroFinalizador").Value = .C999RegistroFinalizador
            Else
                cmm.Parameters("@C999_RegistroFinalizador").Value = Convert.DBNull
            End If

            ' Zero means "no user" here: CdPessoaUsuaria = 0 sends NULL and 42 sends 42. _excluir,
            ' by contrast, sends a zero key as 0.
            If .CdPessoaUsuaria <> 0 Then
                cmm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoBDFezAtualizacao) Then
                cmm.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                cmm.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If

            ' A NoLogNtkConvencional of 0 is stored as NULL rather than 0, and 15 is sent as 15.
            ' This method assigns no number itself, so whatever the caller put in the property is
            ' what gets inserted.
            If .NoLogNtkConvencional <> 0 Then
                cmm.Parameters("@No_LogNtkConvencional").Value = .NoLogNtkConvencional
            Else
                cmm.Parameters("@No_LogNtkConvencional").Value = Convert.DBNull
            End If

            ' NoTransacaoTEF follows the same zero-to-NULL rule. 0 sends NULL, and any other
            ' integer, negative ones included, is sent unchanged.
            If .NoTransacaoTEF <> 0 Then
                cmm.Parameters("@No_TransacaoTEF").Value = .NoTransacaoTEF
            Else
                cmm.Parameters("@No_TransacaoTEF").Value = Convert.DBNull
            End If

        End With
        ' The Try covers only the execution. An error while filling parameters, such as a
        ' misspelled name in the lookups above, leaves the method as an IndexOutOfRangeException,
        ' not as ExecuteSqlException.
        Try

            ' The affected-row count from ExecuteNonQuery is discarded, so only an exception
            ' signals that the insert failed.
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(mensagem:=Conversor.ParaString.MergeSqlEParametro(cmm, ex), innerException:=ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Métoco responsável por criar o componente command do ADO.Net para executar  
    ''' </summary>
    ''' <param name="conexao">Objeto de conexão com o banco de dados</param>
    ''' <returns>Objeto de comando da conexão criada</returns>
    Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String
        ' _consultarComandoIncluir only prepares the command. It takes the insert text, declares
        ' each parameter with its type, size and source column, and returns the command without
        ' running it and without values; _incluir then fills and runs it.
        SQL = LogNtkConvencionalDALSQL._consultarSQLInsert

        ' conexao is passed where SqlCommand expects a SqlConnection, so it must really be a
        ' SqlConnection. A connection from another provider fails at this point.
        Dim cmm As New SqlCommand(SQL, conexao)

        ' The names declared here must match both the placeholders in the insert text and the
        ' names _incluir looks up. Looking up a name that was never added throws
        ' IndexOutOfRangeException from the parameter collection.
        With cmm

            ' For VarChar parameters the size is a maximum length, and a longer string is cut to
            ' that length when sent. A C000Comando of "ABCD" reaches the server as "ABC" without
            ' any error.
            .Parameters.Add("@C000_Comando", SqlDbType.VarChar, 3, "C000_Comando")
            ' For Int parameters the size of 10 has no effect on the four-byte value sent. The
            ' last argument, the source column, matters only when a data adapter maps rows, and
            ' this class uses none.
            .Parameters.Add("@C001_Identificacao", SqlDbType.Int, 10, "C001_Identificacao")
            .Parameters.Add("@C002_DocumentoFiscal", SqlDbType.Int, 10, "C002_DocumentoFiscal")
            .Parameters.Add("@C003_ValorTotal", SqlDbType.Int, 10, "C003_ValorTotal")
            .Parameters.Add("@C004_TipoMoeda", SqlDbType.Int, 10, "C004_TipoMoeda")
            .Parameters.Add("@C007_IdentificacaoCliente", SqlDbType.VarChar, 16, "C007_IdentificacaoCliente")
            .Parameters.Add("@C009_StatusTransacao", SqlDbType.VarChar, 3, "C009_StatusTransacao")
            .Parameters.Add("@C010_RedeAdquirente", SqlDbType.VarChar, 8, "C010_RedeAdquirente")
            .Parameters.Add("@C011_TipoTransacao", SqlDbType.Int, 10, "C011_TipoTransacao")
            .Parameters.Add("@C012_NSURedeAdquirente", SqlDbType.VarChar, 40, "C012_NSURedeAdquirente")
            .Parameters.Add("@C013_CodigoAutorizacao", SqlDbType.VarChar, 6, "C013_CodigoAutorizacao")
            .Parameters.Add("@C017_TipoParcelamento", SqlDbType.Int, 10, "C017_TipoParcelamento")
            .Parameters.Add("@C018_NoParcelas", SqlDbType.Int, 10, "C018_NoParcelas")
            .Parameters.Add("@C022_DataComprovante", SqlDbType.VarChar, 8, "C022_DataComprovante")
            .Parameters.Add("@C023_HoraComprovante", SqlDbType.VarChar, 6, "C023_HoraComprovante")
            .Parameters.Add("@C025_NSUOriginal", SqlDbType.VarChar, 40, "C025_NSUOriginal")
            .Parameters.Add("@C026_DataTransacaoOriginal", SqlDbType.VarChar, 10, "C026_DataTransacaoOriginal")
            .Parameters.Add("@C027_CodControlePayGo", SqlDbType.VarChar, 30, "C027_CodControlePayGo")
            .Parameters.Add("@C030_MensagemOperador", SqlDbType.VarChar, 40, "C030_MensagemOperador")
            .Parameters.Add("@C040_NomeCartaoAdm", SqlDbType.VarChar, 12, "C040_NomeCartaoAdm")
            .Parameters.Add("@C706_CapacidadeAutomacao", SqlDbType.Int, 10, "C706_CapacidadeAutomacao")
            .Parameters.Add("@C707_ValorOriginal", SqlDbType.Int, 10, "C707_ValorOriginal")
            .Parameters.Add("@C708_ValorTroco", SqlDbType.Int, 10, "C708_ValorTroco")
            .Parameters.Add("@C709_ValorDesconto", SqlDbType.Int, 10, "C709_ValorDesconto")
            .Parameters.Add("@C716_NomeEmpresaAutomacao", SqlDbType.VarChar, 40, "C716_NomeEmpresaAutomacao")
            .Parameters.Add("@C717_DataHoraCupomFiscal", SqlDbType.VarChar, 12, "C717_DataHoraCupomFiscal")
            .Parameters.Add("@C718_NoTerminal", SqlDbType.VarChar, 50, "C718_NoTerminal")
            .Parameters.Add("@C719_CodEstabelecimento", SqlDbType.VarChar, 50, "C719_CodEstabelecimento")
            .Parameters.Add("@C729_StatusConfirmacaoTransacao", SqlDbType.Int, 10, "C729_StatusConfirmacaoTransacao")
            .Parameters.Add("@C730_Operacao", SqlDbType.Int, 10, "C730_Operacao")
            .Parameters.Add("@C731_TipoCartao", SqlDbType.Int, 10, "C731_TipoCartao")
            .Parameters.Add("@C732_TipoFinanciamento", SqlDbType.Int, 10, "C732_TipoFinanciamento")
            .Parameters.Add("@C733_VersaoInterface", SqlDbType.Int, 10, "C733_VersaoInterface")
            .Parameters.Add("@C735_NomeAplicacaoAutomacao", SqlDbType.VarChar, 40, "C735_NomeAplicacaoAutomacao")
            .Parameters.Add("@C736_VersaoAplicacaoAutomacao", SqlDbType.VarChar, 20, "C736_VersaoAplicacaoAutomacao")
            .Parameters.Add("@C737_TipoImpressaoViasComprovante", SqlDbType.Int, 10, "C737_TipoImpressaoViasComprovante")
            .Parameters.Add("@C738_RegistroCertificacao", SqlDbType.VarChar, 20, "C738_RegistroCertificacao")
            .Parameters.Add("@C739_CodRedeAdquirente", SqlDbType.Int, 10, "C739_CodRedeAdquirente")
            ' C740NumCartao accepts up to 19 characters. Under the truncation rule above, a
            ' 20-character string loses its last character.
            .Parameters.Add("@C740_NumCartao", SqlDbType.VarChar, 19, "C740_NumCartao")
            .Parameters.Add("@C741_NomeCliente", SqlDbType.VarChar, 40, "C741_NomeCliente")
            .Parameters.Add("@C742_NomeCartao", SqlDbType.VarChar, 40, "C742_NomeCartao")
            .Parameters.Add("@C743_ValorDevido", SqlDbType.Int, 10, "C743_ValorDevido")
            .Parameters.Add("@C744_ValorReajustado", SqlDbType.Int, 10, "C744_ValorReajustado")
            .Parameters.Add("@C999_RegistroFinalizador", SqlDbType.Int, 10, "C999_RegistroFinalizador")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            ' The size of 6 has no effect on a Bit parameter. A Boolean True is sent as 1 and
            ' False as 0, and only DBNull yields NULL.
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
            .Parameters.Add("@No_LogNtkConvencional", SqlDbType.Int, 10, "No_LogNtkConvencional")
            .Parameters.Add("@No_TransacaoTEF", SqlDbType.Int, 10, "No_TransacaoTEF")
        End With

        ' A new command is built on every call, so parameter values never carry over from one
        ' insert to the next.
        Return cmm

    End Function

#End Region

#Region "Alteração"

    ''' <summary>Funcão utilizada para alterar na base de dados</summary>
    ''' <param name="BDados">(ByRef) Objeto de Banco de dados(Conexão).</param>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef LogNtkConvencionalBO As LogNtkConvencionalBO) Implements ILogNtkConvencionalDAL._alterar

        Dim cmm As DbCommand
        ' _alterar repeats the value mapping of _incluir but runs the update text. Every parameter
        ' is filled again from the BO, so a property left Nothing, DBNull or, for the three
        ' zero-tested fields, 0 writes NULL wherever the update text uses that parameter.
        cmm = _consultarComandoAtualizar(BDados.Conexao)

        With LogNtkConvencionalBO
            If .C000Comando IsNot Nothing Then
                cmm.Parameters("@C000_Comando").Value = .C000Comando
            Else
                cmm.Parameters("@C000_Comando").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C001Identificacao) Then
                cmm.Parameters("@C001_Identificacao").Value = .C001Identificacao
            Else
                cmm.Parameters("@C001_Identificacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C002DocumentoFiscal) Then
                cmm.Parameters("@C002_DocumentoFiscal").Value = .C002DocumentoFiscal
            Else
                cmm.Parameters("@C002_DocumentoFiscal").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C003ValorTotal) Then
                cmm.Parameters("@C003_ValorTotal").Value = .C003ValorTotal
            Else
                cmm.Parameters("@C003_ValorTotal").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C004TipoMoeda) Then
                cmm.Parameters("@C004_TipoMoeda").Value = .C004TipoMoeda
            Else
                cmm.Parameters("@C004_TipoMoeda").Value = Convert.DBNull
            End If

            If .C007IdentificacaoCliente IsNot Nothing Then
                cmm.Parameters("@C007_IdentificacaoCliente").Value = .C007IdentificacaoCliente
            Else
                cmm.Parameters("@C007_IdentificacaoCliente").Value = Convert.DBNull
            End If

            If .C009StatusTransacao IsNot Nothing Then
                cmm.Parameters("@C009_StatusTransacao").Value = .C009StatusTransacao
            Else
                cmm.Parameters("@C009_StatusTransacao").Value = Convert.DBNull
            End If

            If .C010RedeAdquirente IsNot Nothing Then
                cmm.Parameters("@C010_RedeAdquirente").Value = .C010RedeAdquirente
            Else
                cmm.Parameters("@C010_RedeAdquirente").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C011TipoTransacao) Then
                cmm.Parameters("@C011_TipoTransacao").Value = .C011TipoTransacao
            Else
                cmm.Parameters("@C011_TipoTransacao").Value = Convert.DBNull
            End If

            If .C012NSURedeAdquirente IsNot Nothing Then
                cmm.Parameters("@C012_NSURedeAdquirente").Value = .C012NSURedeAdquirente
            Else
                cmm.Parameters("@C012_NSURedeAdquirente").Value = Convert.DBNull
            End If

            If .C013CodigoAutorizacao IsNot Nothing Then
                cmm.Parameters("@C013_CodigoAutorizacao").Value = .C013CodigoAutorizacao
            Else
                cmm.Parameters("@C013_CodigoAutorizacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C017TipoParcelamento) Then
                cmm.Parameters("@C017_TipoParcelamento").Value = .C017TipoParcelamento
            Else
                cmm.Parameters("@C017_TipoParcelamento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C018NoParcelas) Then
                cmm.Parameters("@C018_NoParcelas").Value = .C018NoParcelas
            Else
                cmm.Parameters("@C018_NoParcelas").Value = Convert.DBNull
            End If

            If .C022DataComprovante IsNot Nothing Then
                cmm.Parameters("@C022_DataComprovante").Value = .C022DataComprovante
            Else
                cmm.Parameters("@C022_DataComprovante").Value = Convert.DBNull
            End If

            If .C023HoraComprovante IsNot Nothing Then
                cmm.Parameters("@C023_HoraComprovante").Value = .C023HoraComprovante
            Else
                cmm.Parameters("@C023_HoraComprovante").Value = Convert.DBNull
            End If

            If .C025NSUOriginal IsNot Nothing Then
                cmm.Parameters("@C025_NSUOriginal").Value = .C025NSUOriginal
            Else
                cmm.Parameters("@C025_NSUOriginal").Value = Convert.DBNull
            End If

            If .C026DataTransacaoOriginal IsNot Nothing Then
                cmm.Parameters("@C026_DataTransacaoOriginal").Value = .C026DataTransacaoOriginal
            Else
                cmm.Parameters("@C026_DataTransacaoOriginal").Value = Convert.DBNull
            End If

            If .C027CodControlePayGo IsNot Nothing Then
                cmm.Parameters("@C027_CodControlePayGo").Value = .C027CodControlePayGo
            Else
                cmm.Parameters("@C027_CodControlePayGo").Value = Convert.DBNull
            End If

            If .C030MensagemOperador IsNot Nothing Then
                cmm.Parameters("@C030_MensagemOperador").Value = .C030MensagemOperador
            Else
                cmm.Parameters("@C030_MensagemOperador").Value = Convert.DBNull
            End If

            If .C040NomeCartaoAdm IsNot Nothing Then
                cmm.Parameters("@C040_NomeCartaoAdm").Value = .C040NomeCartaoAdm
            Else
                cmm.Parameters("@C040_NomeCartaoAdm").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C706CapacidadeAutomacao) Then
                cmm.Parameters("@C706_CapacidadeAutomacao").Value = .C706CapacidadeAutomacao
            Else
                cmm.Parameters("@C706_CapacidadeAutomacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C707ValorOriginal) Then
                cmm.Parameters("@C707_ValorOriginal").Value = .C707ValorOriginal
            Else
                cmm.Parameters("@C707_ValorOriginal").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C708ValorTroco) Then
                cmm.Parameters("@C708_ValorTroco").Value = .C708ValorTroco
            Else
                cmm.Parameters("@C708_ValorTroco").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C709ValorDesconto) Then
                cmm.Parameters("@C709_ValorDesconto").Value = .C709ValorDesconto
            Else
                cmm.Parameters("@C709_ValorDesconto").Value = Convert.DBNull
            End If

            If .C716NomeEmpresaAutomacao IsNot Nothing Then
                cmm.Parameters("@C716_NomeEmpresaAutomacao").Value = .C716NomeEmpresaAutomacao
            Else
                cmm.Parameters("@C716_NomeEmpresaAutomacao").Value = Convert.DBNull
            End If

            If .C717DataHoraCupomFiscal IsNot Nothing Then
                cmm.Parameters("@C717_DataHoraCupomFiscal").Value = .C717DataHoraCupomFiscal
            Else
                cmm.Parameters("@C717_DataHoraCupomFiscal").Value = Convert.DBNull
            End If

            If .C718NoTerminal IsNot Nothing Then
                cmm.Parameters("@C718_NoTerminal").Value = .C718NoTerminal
            Else
                cmm.Parameters("@C718_NoTerminal").Value = Convert.DBNull
            End If

            If .C719CodEstabelecimento IsNot Nothing Then
                cmm.Parameters("@C719_CodEstabelecimento").Value = .C719CodEstabelecimento
            Else
                cmm.Parameters("@C719_CodEstabelecimento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C729StatusConfirmacaoTransacao) Then
                cmm.Parameters("@C729_StatusConfirmacaoTransacao").Value = .C729StatusConfirmacaoTransacao
            Else
                cmm.Parameters("@C729_StatusConfirmacaoTransacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C730Operacao) Then
                cmm.Parameters("@C730_Operacao").Value = .C730Operacao
            Else
                cmm.Parameters("@C730_Operacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C731TipoCartao) Then
                cmm.Parameters("@C731_TipoCartao").Value = .C731TipoCartao
            Else
                cmm.Parameters("@C731_TipoCartao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C732TipoFinanciamento) Then
                cmm.Parameters("@C732_TipoFinanciamento").Value = .C732TipoFinanciamento
            Else
                cmm.Parameters("@C732_TipoFinanciamento").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C733VersaoInterface) Then
                cmm.Parameters("@C733_VersaoInterface").Value = .C733VersaoInterface
            Else
                cmm.Parameters("@C733_VersaoInterface").Value = Convert.DBNull
            End If

            If .C735NomeAplicacaoAutomacao IsNot Nothing Then
                cmm.Parameters("@C735_NomeAplicacaoAutomacao").Value = .C735NomeAplicacaoAutomacao
            Else
                cmm.Parameters("@C735_NomeAplicacaoAutomacao").Value = Convert.DBNull
            End If

            If .C736VersaoAplicacaoAutomacao IsNot Nothing Then
                cmm.Parameters("@C736_VersaoAplicacaoAutomacao").Value = .C736VersaoAplicacaoAutomacao
            Else
                cmm.Parameters("@C736_VersaoAplicacaoAutomacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C737TipoImpressaoViasComprovante) Then
                cmm.Parameters("@C737_TipoImpressaoViasComprovante").Value = .C737TipoImpressaoViasComprovante
            Else
                cmm.Parameters("@C737_TipoImpressaoViasComprovante").Value = Convert.DBNull
            End If

            If .C738RegistroCertificacao IsNot Nothing Then
                cmm.Parameters("@C738_RegistroCertificacao").Value = .C738RegistroCertificacao
            Else
                cmm.Parameters("@C738_RegistroCertificacao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C739CodRedeAdquirente) Then
                cmm.Parameters("@C739_CodRedeAdquirente").Value = .C739CodRedeAdquirente
            Else
                cmm.Parameters("@C739_CodRedeAdquirente").Value = Convert.DBNull
            End If

            If .C740NumCartao IsNot Nothing Then
                cmm.Parameters("@C740_NumCartao").Value = .C740NumCartao
            Else
                cmm.Parameters("@C740_NumCartao").Value = Convert.DBNull
            End If

            If .C741NomeCliente IsNot Nothing Then
                cmm.Parameters("@C741_NomeCliente").Value = .C741NomeCliente
            Else
                cmm.Parameters("@C741_NomeCliente").Value = Convert.DBNull
            End If

            If .C742NomeCartao IsNot Nothing Then
                cmm.Parameters("@C742_NomeCartao").Value = .C742NomeCartao
            Else
                cmm.Parameters("@C742_NomeCartao").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C743ValorDevido) Then
                cmm.Parameters("@C743_ValorDevido").Value = .C743ValorDevido
            Else
                cmm.Parameters("@C743_ValorDevido").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C744ValorReajustado) Then
                cmm.Parameters("@C744_ValorReajustado").Value = .C744ValorReajustado
            Else
                cmm.Parameters("@C744_ValorReajustado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.C999RegistroFinalizador) Then
                cmm.Parameters("@C999_RegistroFinalizador").Value = .C999RegistroFinalizador
            Else
                cmm.Parameters("@C999_RegistroFinalizador").Value = Convert.DBNull
            End If

            If .CdPessoaUsuaria <> 0 Then
                cmm.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                cmm.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If

            If Not IsDBNull(.IcSincronizado) Then
                cmm.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                cmm.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If

            If Not IsDBNull(.NoBDFezAtualizacao) Then
                cmm.Parameters("@No_BDFezAtualizacao").Value = .NoBDFezAtualizacao
            Else
                cmm.Parameters("@No_BDFezAtualizacao").Value = Convert.DBNull
            End If

            ' In an update, the key fields go through the same zero-to-NULL rule as the data
            ' fields, so a BO with NoLogNtkConvencional = 0 sends NULL for it. How the update text
            ' uses the key parameters decides which row, if any, changes.
            If .NoLogNtkConvencional <> 0 Then
                cmm.Parameters("@No_LogNtkConvencional").Value = .NoLogNtkConvencional
            Else
                cmm.Parameters("@No_LogNtkConvencional").Value = Convert.DBNull
            End If

            If .NoTransacaoTEF <> 0 Then
                cmm.Parameters("@No_TransacaoTEF").Value = .NoTransacaoTEF
            Else
                cmm.Parameters("@No_TransacaoTEF").Value = Convert.DBNull
            End If

        End With
        Try

            ' As with the insert, the number of rows changed is ignored. An update whose keys
            ' match no row completes without error, so callers who need to know whether the row
            ' existed can check with _existe first.
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(mensagem:=Conversor.ParaString.MergeSqlEParametro(cmm, ex), innerException:=ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Métoco responsável por criar o componente command do ADO.Net para executar  
    ''' </summary>
    ''' <param name="conexao">Objeto de conexão com o banco de dados</param>
    ''' <returns>Objeto de comando da conexão criada</returns>
    Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand

        Dim SQL As String
        ' Declares the same 49 parameters as _consultarComandoIncluir, with identical types and
        ' sizes, for the update text. A new column must be added to both builders and to both fill
        ' blocks, because each one is written out separately.
        SQL = LogNtkConvencionalDALSQL._consultarSQLUpdate

        ' Same precondition as the insert builder: conexao must be a SqlConnection.
        Dim cmm As New SqlCommand(SQL, conexao)

        With cmm

            .Parameters.Add("@C000_Comando", SqlDbType.VarChar, 3, "C000_Comando")
            .Parameters.Add("@C001_Identificacao", SqlDbType.Int, 10, "C001_Identificacao")
            .Parameters.Add("@C002_DocumentoFiscal", SqlDbType.Int, 10, "C002_DocumentoFiscal")
            .Parameters.Add("@C003_ValorTotal", SqlDbType.Int, 10, "C003_ValorTotal")
            .Parameters.Add("@C004_TipoMoeda", SqlDbType.Int, 10, "C004_TipoMoeda")
            .Parameters.Add("@C007_IdentificacaoCliente", SqlDbType.VarChar, 16, "C007_IdentificacaoCliente")
            .Parameters.Add("@C009_StatusTransacao", SqlDbType.VarChar, 3, "C009_StatusTransacao")
            .Parameters.Add("@C010_RedeAdquirente", SqlDbType.VarChar, 8, "C010_RedeAdquirente")
            .Parameters.Add("@C011_TipoTransacao", SqlDbType.Int, 10, "C011_TipoTransacao")
            .Parameters.Add("@C012_NSURedeAdquirente", SqlDbType.VarChar, 40, "C012_NSURedeAdquirente")
            .Parameters.Add("@C013_CodigoAutorizacao", SqlDbType.VarChar, 6, "C013_CodigoAutorizacao")
            .Parameters.Add("@C017_TipoParcelamento", SqlDbType.Int, 10, "C017_TipoParcelamento")
            .Parameters.Add("@C018_NoParcelas", SqlDbType.Int, 10, "C018_NoParcelas")
            .Parameters.Add("@C022_DataComprovante", SqlDbType.VarChar, 8, "C022_DataComprovante")
            .Parameters.Add("@C023_HoraComprovante", SqlDbType.VarChar, 6, "C023_HoraComprovante")
            .Parameters.Add("@C025_NSUOriginal", SqlDbType.VarChar, 40, "C025_NSUOriginal")
            .Parameters.Add("@C026_DataTransacaoOriginal", SqlDbType.VarChar, 10, "C026_DataTransacaoOriginal")
            .Parameters.Add("@C027_CodControlePayGo", SqlDbType.VarChar, 30, "C027_CodControlePayGo")
            .Parameters.Add("@C030_MensagemOperador", SqlDbType.VarChar, 40, "C030_MensagemOperador")
            .Parameters.Add("@C040_NomeCartaoAdm", SqlDbType.VarChar, 12, "C040_NomeCartaoAdm")
            .Parameters.Add("@C706_CapacidadeAutomacao", SqlDbType.Int, 10, "C706_CapacidadeAutomacao")
            .Parameters.Add("@C707_ValorOriginal", SqlDbType.Int, 10, "C707_ValorOriginal")
            .Parameters.Add("@C708_ValorTroco", SqlDbType.Int, 10, "C708_ValorTroco")
            .Parameters.Add("@C709_ValorDesconto", SqlDbType.Int, 10, "C709_ValorDesconto")
            .Parameters.Add("@C716_NomeEmpresaAutomacao", SqlDbType.VarChar, 40, "C716_NomeEmpresaAutomacao")
            .Parameters.Add("@C717_DataHoraCupomFiscal", SqlDbType.VarChar, 12, "C717_DataHoraCupomFiscal")
            .Parameters.Add("@C718_NoTerminal", SqlDbType.VarChar, 50, "C718_NoTerminal")
            .Parameters.Add("@C719_CodEstabelecimento", SqlDbType.VarChar, 50, "C719_CodEstabelecimento")
            .Parameters.Add("@C729_StatusConfirmacaoTransacao", SqlDbType.Int, 10, "C729_StatusConfirmacaoTransacao")
            .Parameters.Add("@C730_Operacao", SqlDbType.Int, 10, "C730_Operacao")
            .Parameters.Add("@C731_TipoCartao", SqlDbType.Int, 10, "C731_TipoCartao")
            .Parameters.Add("@C732_TipoFinanciamento", SqlDbType.Int, 10, "C732_TipoFinanciamento")
            .Parameters.Add("@C733_VersaoInterface", SqlDbType.Int, 10, "C733_VersaoInterface")
            .Parameters.Add("@C735_NomeAplicacaoAutomacao", SqlDbType.VarChar, 40, "C735_NomeAplicacaoAutomacao")
            .Parameters.Add("@C736_VersaoAplicacaoAutomacao", SqlDbType.VarChar, 20, "C736_VersaoAplicacaoAutomacao")
            .Parameters.Add("@C737_TipoImpressaoViasComprovante", SqlDbType.Int, 10, "C737_TipoImpressaoViasComprovante")
            .Parameters.Add("@C738_RegistroCertificacao", SqlDbType.VarChar, 20, "C738_RegistroCertificacao")
            .Parameters.Add("@C739_CodRedeAdquirente", SqlDbType.Int, 10, "C739_CodRedeAdquirente")
            .Parameters.Add("@C740_NumCartao", SqlDbType.VarChar, 19, "C740_NumCartao")
            .Parameters.Add("@C741_NomeCliente", SqlDbType.VarChar, 40, "C741_NomeCliente")
            .Parameters.Add("@C742_NomeCartao", SqlDbType.VarChar, 40, "C742_NomeCartao")
            .Parameters.Add("@C743_ValorDevido", SqlDbType.Int, 10, "C743_ValorDevido")
            .Parameters.Add("@C744_ValorReajustado", SqlDbType.Int, 10, "C744_ValorReajustado")
            .Parameters.Add("@C999_RegistroFinalizador", SqlDbType.Int, 10, "C999_RegistroFinalizador")
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
            .Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
            .Parameters.Add("@No_BDFezAtualizacao", SqlDbType.Int, 10, "No_BDFezAtualizacao")
            .Parameters.Add("@No_LogNtkConvencional", SqlDbType.Int, 10, "No_LogNtkConvencional")
            .Parameters.Add("@No_TransacaoTEF", SqlDbType.Int, 10, "No_TransacaoTEF")
        End With

        ' Returned without running; _alterar assigns every value before executing it.
        Return cmm

    End Function

#End Region

#Region "Exclusão"

    ''' <summary>Funcão utilizada para excluir na base de dados</summary>
    ''' <param name="BDados">(ByRef) Objeto de Banco de dados(Conexão).</param>
    ''' <param name="CdPessoaUsuaria"> - Código do usuário que logou no PDV.</param>
    ''' <param name="NoLogNtkConvencional"> - Número de identificação 
    ''' <br></br>Inteiro Positivo Sequencial. </param>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkConvencional As Integer) Implements ILogNtkConvencionalDAL._excluir

        Dim cmm As System.Data.Common.DbCommand
        ' _excluir gets a command with only the two key parameters declared, assigns both, and
        ' runs the delete text.
        cmm = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoLogNtkConvencional)
        With cmm

            ' Unlike the lookups, both keys are always assigned, even when zero. _excluir(BDados,
            ' 3, 0) sends @No_LogNtkConvencional = 0, not NULL and not omitted.
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria

            .Parameters("@No_LogNtkConvencional").Value = NoLogNtkConvencional

        End With

        Try
            ' The count of deleted rows is discarded, so deleting a key that does not exist
            ' completes without error.
            cmm.ExecuteNonQuery()
        Catch ex As SqlException
            Throw New ExecuteSqlException(mensagem:=Conversor.ParaString.MergeSqlEParametro(cmm, ex), innerException:=ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Métoco responsável por criar o component command do ADO.Net para executar.
    ''' </summary>
    ''' <param name="conexao">Objeto de conexão com o banco de dados</param>
    ''' <returns>Objeto de comando da conexão criada</returns>
    Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkConvencional As Integer) As DbCommand

        Dim SQL As String
        ' The delete text from _consultarSQLDelete takes no arguments, so its placeholders do not
        ' vary. Both @Cd_PessoaUsuaria and @No_LogNtkConvencional must be declared here on every
        ' call.
        SQL = LogNtkConvencionalDALSQL._consultarSQLDelete

        Dim cmm As New SqlCommand(SQL, conexao)

        With cmm

            ' These names use the underscore spelling of the write commands, and the by-name
            ' lookups in _excluir depend on that exact spelling.
            .Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

            .Parameters.Add("@No_LogNtkConvencional", SqlDbType.Int, 10, "No_LogNtkConvencional")

        End With

        ' Returned without values; _excluir assigns both keys before executing.
        Return cmm

    End Function

#End Region

#Region "Existe"

    ''' <summary>Funcão utilizada para Verificar se já existe um registro com a(s) chave(s) primária(s) 
    '''            informada(s)</summary>
    ''' <param name="BDados">(ByRef) Objeto de Banco de dados(Conexão).</param>
    ''' <param name="CdPessoaUsuaria">PK - Código do usuário que logou no PDV.</param>
    ''' <param name="NoLogNtkConvencional">PK - Número de identificação <br></br>Inteiro Positivo Sequencial. </param>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkConvencional As Integer) As Boolean Implements ILogNtkConvencionalDAL._existe

        Dim SQL As String
        ' _existe runs the text from _existeSQLSelect and reports whether its first result
        ' converts to a non-empty string.
        SQL = LogNtkConvencionalDALSQL._existeSQLSelect(CdPessoaUsuaria,
                                        NoLogNtkConvencional)

        Dim cmm As New SqlCommand(SQL, BDados.Conexao)

        ' Uses the same zero-means-unbound rule as _consultar. _existe(BDados, 4, 0) binds only
        ' @CdPessoaUsuaria, so the answer depends on what the text built for that combination
        ' tests.
        If CdPessoaUsuaria <> 0 Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoLogNtkConvencional <> 0 Then
            With cmm
                .Parameters.Add("@NoLogNtkConvencional", SqlDbType.Int)
                .Parameters("@NoLogNtkConvencional").Value = NoLogNtkConvencional
            End With
        End If

        Try

            Dim ocorrencia As String
            ' ExecuteScalar returns the first column of the first row, or Nothing when no row
            ' comes back. Assigning it to a String converts the value, so a found value of 1
            ' becomes "1".
            ocorrencia = cmm.ExecuteScalar

            ' VB string comparison treats Nothing as equal to String.Empty, so no row gives False.
            ' Any returned value with non-empty text, such as "1" or even "0", gives True.
            If ocorrencia <> String.Empty Then
                Return True
            Else
                Return False
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(mensagem:=Conversor.ParaString.MergeSqlEParametro(cmm, ex), innerException:=ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Consulta Identificador"

    ''' <summary>Funcão utilizada para consultar na base de dados</summary>
    ''' <param name="BDados">Objeto de Banco de dados(Conexão)</param>
    ''' <returns>o próximo número de identificação do banco</returns>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer _
                                      Implements ILogNtkConvencionalDAL._consultarIdentificador

        Dim SQL As String
        ' Runs the text from _consultarSQLSelectIdentificador, which takes no arguments, and
        ' returns its scalar as an Integer.
        SQL = LogNtkConvencionalDALSQL._consultarSQLSelectIdentificador()

        ' No parameters are added, so the identifier text must contain no placeholders.
        Dim cmm As New SqlCommand(SQL, BDados.Conexao)

        Try
            Dim identificador As Integer
            ' Assigning the Object result to an Integer converts it. When the query returns no
            ' row, ExecuteScalar gives Nothing, which converts to 0, so the method returns 0
            ' instead of raising an error.
            identificador = cmm.ExecuteScalar
            Return identificador
        Catch ex As SqlException
            Throw New ExecuteSqlException(mensagem:=Conversor.ParaString.MergeSqlEParametro(cmm, ex), innerException:=ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Returns an integer read through the text built by _obterNoCheckSumSQLSelect for the two
    ''' keys, with 0 standing for a NULL result or no row. The keys are bound with the same
    ''' zero-means-absent rule as the other lookups.
    ''' </summary>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoLogNtkConvencional As Integer) As Integer Implements ILogNtkConvencionalDAL._obterNoCheckSum

        Dim SQL As String
        SQL = LogNtkConvencionalDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria,
                                          NoLogNtkConvencional)

        Dim cmm As New SqlCommand(SQL, BDados.Conexao)

        ' As in _obter, a key is bound only when it is non-zero, so the text from
        ' _obterNoCheckSumSQLSelect may reference a key parameter only for a non-zero value.
        If CdPessoaUsuaria <> 0 Then
            With cmm
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If NoLogNtkConvencional <> 0 Then
            With cmm
                .Parameters.Add("@NoLogNtkConvencional", SqlDbType.Int)
                .Parameters("@NoLogNtkConvencional").Value = NoLogNtkConvencional
            End With
        End If

        Try

            ' The query runs once for this DBNull test and again below for the value returned. A
            ' NULL first column returns 0 straight away.
            If IsDBNull(cmm.ExecuteScalar) Then
                Return 0
            Else
                ' CInt converts the second result, so a stored 5 returns 5. When no row comes
                ' back, ExecuteScalar gives Nothing, which IsDBNull does not match and CInt turns
                ' into 0. A missing row and a NULL value therefore both return 0, and callers
                ' cannot tell them apart.
                Return CInt(cmm.ExecuteScalar)
            End If

        Catch ex As SqlException
            Throw New ExecuteSqlException(mensagem:=Conversor.ParaString.MergeSqlEParametro(cmm, ex), innerException:=ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

End Class
