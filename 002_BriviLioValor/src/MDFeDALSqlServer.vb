' Reads and writes MDFe rows in SQL Server for the IMDFeDAL interface, running each statement on
' the open connection carried by the BancoDeDados passed into the call. SQL text comes from
' MDFeDALSQL, and the methods here only attach parameters and execute. Query and progress-update
' methods add a parameter only when its value is set (non-zero integer, non-empty string, both
' dates given, status not -1), so the SQL text must never reference a placeholder whose parameter
' was skipped. Insert and update work differently. They take a command with a fixed, fully
' declared parameter set from _consultarComandoIncluir or _consultarComandoAtualizar and fill
' every slot, mapping zero codes and missing values to DBNull or an empty string. Each execution
' turns a SqlException into an ExecuteSqlException whose message ParaString.MergeSqlEParametro
' builds from the command and the error.
Imports System.Text
Imports BriviLio.Valor.Comum.Constante
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Every member is Private, and the methods reach callers only through their Implements clauses, so
''' outside code calls them through an IMDFeDAL reference. Renaming an interface member means
''' changing the matching Implements clause here. No state is kept between calls: each method builds
''' a fresh command on the connection it is handed.
''' </summary>
Public Class MDFeDALSqlServer
    Implements IMDFeDAL

    ' Valor padrão dos filtros numéricos não informados.
    Private Const ZERO As Integer = 0

    ''' <summary>
    ''' Consultar MDFe na base de dados.
    ''' </summary>
    ''' <param name="BDados">Banco de dados</param>
    ''' <param name="CdPessoaUsuaria">Chave da empresa logada.</param>
    ''' <param name="NoMDFe">Identificador do MDFe.</param>
    ''' <param name="DtInicial">Data inicial da busca.</param>
    ''' <param name="DtFinal">Data final da busca.</param>
    ''' <returns>DataReader</returns>
    Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = ZERO, Optional ByVal NoMDFe As Integer = ZERO, Optional ByVal DtInicial As Date = Nothing, Optional ByVal DtFinal As Date = Nothing, Optional NoStatusMDFe As Integer = -1, Optional DsChave As String = "") As Common.DbDataReader Implements IMDFeDAL._consultar
        ' The filter values go to the SQL builder and also to the parameter code below, and the
        ' two must agree. A placeholder such as @NoMDFe may appear in the text only when the
        ' matching value is set here, because SQL Server rejects a reference to a variable that
        ' was never declared.
        Dim sql As String = MDFeDALSQL._consultarSQLSelect(CdPessoaUsuaria, NoMDFe, DtInicial, DtFinal, NoStatusMDFe, DsChave)
        Dim dcl As SqlClient.SqlCommand
        ' The command borrows BDados.Conexao and neither opens nor closes it, so the connection
        ' must already be open when this runs.
        dcl = New SqlClient.SqlCommand(sql, BDados.Conexao)

        ' Zero counts as not informed, so no @CdPessoaUsuaria is added. For example,
        ' CdPessoaUsuaria = 12 adds an Int parameter holding 12, while 0 adds nothing.
        If Not CdPessoaUsuaria = ZERO Then
            With dcl
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        ' The document number is filtered only when non-zero. With CdPessoaUsuaria and NoMDFe set
        ' to 12 and 305, the command carries two Int parameters from this pair; with both zero it
        ' carries none.
        If Not NoMDFe = ZERO Then
            With dcl
                .Parameters.Add("@NoMDFe", SqlDbType.Int)
                .Parameters("@NoMDFe").Value = NoMDFe
            End With
        End If

        ' The date range applies only as a pair. A start date with DtFinal left as Nothing adds
        ' neither parameter, because an unset Date holds its minimum value rather than null and
        ' this test needs both ends set. SqlDbType.Date sends only the calendar day, so any time
        ' part of the values is dropped.
        If Not DtInicial = Nothing AndAlso Not DtFinal = Nothing Then
            With dcl
                .Parameters.Add("@DtInicial", SqlDbType.Date)
                .Parameters("@DtInicial").Value = DtInicial
                .Parameters.Add("@DtFinal", SqlDbType.Date)
                .Parameters("@DtFinal").Value = DtFinal
            End With
        End If

        ' Status uses -1 as its not-set marker instead of ZERO, so a status whose value is 0 can
        ' still be filtered on. Any value other than -1, including 0, adds @NoStatusMDFe.
        If Not NoStatusMDFe = -1 Then
            With dcl
                .Parameters.Add("@NoStatusMDFe", SqlDbType.Int)
                .Parameters("@NoStatusMDFe").Value = NoStatusMDFe
            End With
        End If

        ' An empty key adds no @DsChave. A key that is Nothing also compares equal to String.Empty
        ' under Visual Basic string comparison, so it is skipped the same way.
        If Not DsChave = String.Empty Then
            With dcl
                .Parameters.Add("@DsChave", SqlDbType.VarChar)
                .Parameters("@DsChave").Value = DsChave
            End With
        End If

        Try
            ' The open reader goes back to the caller, who owns it and must close it. Unless the
            ' connection allows multiple active result sets, no other command can run on that
            ' connection until the reader is closed.
            Return dcl.ExecuteReader()
        Catch ex As SqlClient.SqlException
            ' SQL errors are rethrown as ExecuteSqlException, and the SqlException stays as the
            ' inner exception, so callers can still reach the server error details.
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dcl, ex), ex)
        Catch ex As Exception
            ' Any other exception leaves with its own type, so callers can tell SQL failures apart
            ' by catching ExecuteSqlException.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Obter MDFe na base de dados.
    ''' </summary>
    ''' <param name="BDados">Banco de dados</param>
    ''' <param name="CdPessoaUsuaria">Chave da empresa logada.</param>
    ''' <param name="NoMDFe">Identificador do MDFe.</param>
    ''' <returns>DataReader</returns>
    Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoMDFe As Integer) As Common.DbDataReader Implements IMDFeDAL._obter
        ' Both keys are ByRef but are only read here. The same zero-means-absent rule decides
        ' which parameters are attached, and the SQL builder receives the same two values so its
        ' text can match.
        Dim sql As String = MDFeDALSQL._obterSQLSelect(CdPessoaUsuaria, NoMDFe)
        Dim dcl As SqlClient.SqlCommand
        dcl = New SqlClient.SqlCommand(sql, BDados.Conexao)

        ' Zero leaves a key out, so a call with CdPessoaUsuaria = 0 and NoMDFe = 305 sends only
        ' @NoMDFe.
        If Not CdPessoaUsuaria = ZERO Then
            With dcl
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not NoMDFe = ZERO Then
            With dcl
                .Parameters.Add("@NoMDFe", SqlDbType.Int)
                .Parameters("@NoMDFe").Value = NoMDFe
            End With
        End If

        Try
            ' As in _consultar, the caller receives an open reader and must close it.
            Return dcl.ExecuteReader()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dcl, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Incluir MDFe na base de dados.
    ''' </summary>
    ''' <param name="BDados">Banco de dados</param>
    ''' <param name="MDFeBO">Objeto do MDFe que deve ser incluído.</param>
    Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef MDFeBO As MDFeBO) Implements IMDFeDAL._incluir
        Dim dcl As Common.DbCommand
        ' The command arrives with every parameter slot declared but without values, and every
        ' slot must receive one below. A declared parameter whose Value stays Nothing is not sent,
        ' and the statement then fails for a missing parameter.
        dcl = _consultarComandoIncluir(BDados.Conexao)

        With MDFeBO
            ' Integer codes use zero as not informed and are written as DBNull, so this path never
            ' stores 0 in these columns. For example, CdMotorista = 0 stores NULL, while
            ' CdMotorista = 7 stores 7.
            If Not .CdCidadeOrigem = ZERO Then
                dcl.Parameters("@Cd_CidadeOrigem").Value = .CdCidadeOrigem
            Else
                dcl.Parameters("@Cd_CidadeOrigem").Value = Convert.DBNull
            End If
            If Not .CdMotorista = ZERO Then
                dcl.Parameters("@Cd_Motorista").Value = .CdMotorista
            Else
                dcl.Parameters("@Cd_Motorista").Value = Convert.DBNull
            End If
            If Not .CdTransportador = ZERO Then
                dcl.Parameters("@Cd_Transportador").Value = .CdTransportador
            Else
                dcl.Parameters("@Cd_Transportador").Value = Convert.DBNull
            End If
            If Not .CdPessoaUsuaria = ZERO Then
                dcl.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                dcl.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not .CdUfFim = ZERO Then
                dcl.Parameters("@Cd_UfFim").Value = .CdUfFim
            Else
                dcl.Parameters("@Cd_UfFim").Value = Convert.DBNull
            End If
            If Not .CdVeiculoReboque1 = ZERO Then
                dcl.Parameters("@Cd_VeiculoReboque1").Value = .CdVeiculoReboque1
            Else
                dcl.Parameters("@Cd_VeiculoReboque1").Value = Convert.DBNull
            End If
            If Not .CdVeiculoReboque2 = ZERO Then
                dcl.Parameters("@Cd_VeiculoReboque2").Value = .CdVeiculoReboque2
            Else
                dcl.Parameters("@Cd_VeiculoReboque2").Value = Convert.DBNull
            End If
            If Not .CdVeiculoReboque3 = ZERO Then
                dcl.Parameters("@Cd_VeiculoReboque3").Value = .CdVeiculoReboque3
            Else
                dcl.Parameters("@Cd_VeiculoReboque3").Value = Convert.DBNull
            End If
            If Not .CdVeiculoTracao = ZERO Then
                dcl.Parameters("@Cd_VeiculoTracao").Value = .CdVeiculoTracao
            Else
                dcl.Parameters("@Cd_VeiculoTracao").Value = Convert.DBNull
            End If
            ' In this group of text fields, Nothing becomes an empty string rather than NULL, so
            ' the column receives an empty string. An empty string already set on the object
            ' passes through unchanged.
            If Not .DsChave Is Nothing Then
                dcl.Parameters("@Ds_Chave").Value = .DsChave
            Else
                dcl.Parameters("@Ds_Chave").Value = String.Empty
            End If
            If Not .DsLoteAbertura Is Nothing Then
                dcl.Parameters("@Ds_LoteAbertura").Value = .DsLoteAbertura
            Else
                dcl.Parameters("@Ds_LoteAbertura").Value = String.Empty
            End If
            If Not .DsLoteFechamento Is Nothing Then
                dcl.Parameters("@Ds_LoteFechamento").Value = .DsLoteFechamento
            Else
                dcl.Parameters("@Ds_LoteFechamento").Value = String.Empty
            End If
            If Not .DsObservacao Is Nothing Then
                dcl.Parameters("@Ds_Observacao").Value = .DsObservacao
            Else
                dcl.Parameters("@Ds_Observacao").Value = String.Empty
            End If
            If Not .DsProtocoloAbertura Is Nothing Then
                dcl.Parameters("@Ds_ProtocoloAbertura").Value = .DsProtocoloAbertura
            Else
                dcl.Parameters("@Ds_ProtocoloAbertura").Value = String.Empty
            End If
            If Not .DsProtocoloCancelamento Is Nothing Then
                dcl.Parameters("@Ds_ProtocoloCancelamento").Value = .DsProtocoloCancelamento
            Else
                dcl.Parameters("@Ds_ProtocoloCancelamento").Value = String.Empty
            End If
            If Not .DsProtocoloFechamento Is Nothing Then
                dcl.Parameters("@Ds_ProtocoloFechamento").Value = .DsProtocoloFechamento
            Else
                dcl.Parameters("@Ds_ProtocoloFechamento").Value = String.Empty
            End If
            If Not .DsProtocoloEncerramento Is Nothing Then
                dcl.Parameters("@Ds_ProtocoloEncerramento").Value = .DsProtocoloEncerramento
            Else
                dcl.Parameters("@Ds_ProtocoloEncerramento").Value = String.Empty
            End If
            ' A Date left as Nothing holds the type's minimum value, which is earlier than any
            ' value SQL Server's DateTime accepts, so it is mapped to DBNull instead of being
            ' sent.
            If Not .DtSaida = Nothing Then
                dcl.Parameters("@Dt_Saida").Value = .DtSaida
            Else
                dcl.Parameters("@Dt_Saida").Value = Convert.DBNull
            End If
            ' These properties are tested only against DBNull, not against zero. A zero flag,
            ' count, weight or amount is therefore stored as zero rather than NULL, unlike the
            ' code fields above.
            If Not IsDBNull(.IcSincronizado) Then
                dcl.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                dcl.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            ' The document number follows the code rule: zero is sent as NULL, not as 0.
            If Not .NoMDFe = ZERO Then
                dcl.Parameters("@No_MDFe").Value = .NoMDFe
            Else
                dcl.Parameters("@No_MDFe").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoModal) Then
                dcl.Parameters("@No_Modal").Value = .NoModal
            Else
                dcl.Parameters("@No_Modal").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoStatusMDFe) Then
                dcl.Parameters("@No_StatusMDFe").Value = .NoStatusMDFe
            Else
                dcl.Parameters("@No_StatusMDFe").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoEmissao) Then
                dcl.Parameters("@No_TipoEmissao").Value = .NoTipoEmissao
            Else
                dcl.Parameters("@No_TipoEmissao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoEmitente) Then
                dcl.Parameters("@No_TipoEmitente").Value = .NoTipoEmitente
            Else
                dcl.Parameters("@No_TipoEmitente").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoTransportador) Then
                dcl.Parameters("@No_TipoTransportador").Value = .NoTipoTransportador
            Else
                dcl.Parameters("@No_TipoTransportador").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDocumento) Then
                dcl.Parameters("@Qt_Documento").Value = .QtDocumento
            Else
                dcl.Parameters("@Qt_Documento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtPesoCarga) Then
                dcl.Parameters("@Qt_PesoCarga").Value = .QtPesoCarga
            Else
                dcl.Parameters("@Qt_PesoCarga").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlTotalCarga) Then
                dcl.Parameters("@Vl_TotalCarga").Value = .VlTotalCarga
            Else
                dcl.Parameters("@Vl_TotalCarga").Value = Convert.DBNull
            End If
            ' From here on, text fields that are Nothing become DBNull. DsXML, DsMotivoRejeicao,
            ' DsApolice and DsAverbacao therefore store NULL, while the key, batch, observation
            ' and protocol fields above store an empty string.
            If Not .DsXML Is Nothing Then
                dcl.Parameters("@Ds_XML").Value = .DsXML
            Else
                dcl.Parameters("@Ds_XML").Value = Convert.DBNull
            End If
            If Not .DsMotivoRejeicao Is Nothing Then
                dcl.Parameters("@Ds_MotivoRejeicao").Value = .DsMotivoRejeicao
            Else
                dcl.Parameters("@Ds_MotivoRejeicao").Value = Convert.DBNull
            End If
            If Not .CdPessoaContratante = ZERO Then
                dcl.Parameters("@Cd_PessoaContratante").Value = .CdPessoaContratante
            Else
                dcl.Parameters("@Cd_PessoaContratante").Value = Convert.DBNull
            End If
            If Not .CdPessoaSeguradora = ZERO Then
                dcl.Parameters("@Cd_PessoaSeguradora").Value = .CdPessoaSeguradora
            Else
                dcl.Parameters("@Cd_PessoaSeguradora").Value = Convert.DBNull
            End If
            If Not .CdProdutoTransportador = ZERO Then
                dcl.Parameters("@Cd_ProdutoTransportador").Value = .CdProdutoTransportador
            Else
                dcl.Parameters("@Cd_ProdutoTransportador").Value = Convert.DBNull
            End If
            ' This field is tested against DBNull like the other No_ and Qt_ fields, so a zero
            ' passes through as zero.
            If Not IsDBNull(.NoResponsavelSeguro) Then
                dcl.Parameters("@No_ResponsavelSeguro").Value = .NoResponsavelSeguro
            Else
                dcl.Parameters("@No_ResponsavelSeguro").Value = Convert.DBNull
            End If
            If Not .DsApolice Is Nothing Then
                dcl.Parameters("@Ds_Apolice").Value = .DsApolice
            Else
                dcl.Parameters("@Ds_Apolice").Value = Convert.DBNull
            End If
            If Not .DsAverbacao Is Nothing Then
                dcl.Parameters("@Ds_Averbacao").Value = .DsAverbacao
            Else
                dcl.Parameters("@Ds_Averbacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoUnidadeDeMedidaDoPeso) Then
                dcl.Parameters("@No_UnidadeDeMedidaDoPeso").Value = .NoUnidadeDeMedidaDoPeso
            Else
                dcl.Parameters("@No_UnidadeDeMedidaDoPeso").Value = Convert.DBNull
            End If

        End With

        Try
            ' The statement runs once and the affected-row count is discarded, so no row count is
            ' checked here.
            dcl.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dcl, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Atualizando MDFe na base de dados.
    ''' </summary>
    ''' <param name="BDados">Banco de dados</param>
    ''' <param name="MDFeBO">Objeto do MDFe que deve ser atualizado.</param>
    Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef MDFeBO As MDFeBO) Implements IMDFeDAL._alterar
        Dim dcl As Common.DbCommand
        ' The update command carries the same parameter names as the insert command. SqlClient
        ' binds parameters by name, so their declaration order does not matter.
        dcl = _consultarComandoAtualizar(BDados.Conexao)

        With MDFeBO
            ' The mapping matches _incluir, and every parameter is filled from the object. The
            ' object must therefore carry every field, not just the changed ones, and a zero code
            ' is sent as NULL rather than skipped.
            If Not .CdCidadeOrigem = ZERO Then
                dcl.Parameters("@Cd_CidadeOrigem").Value = .CdCidadeOrigem
            Else
                dcl.Parameters("@Cd_CidadeOrigem").Value = Convert.DBNull
            End If
            If Not .CdMotorista = ZERO Then
                dcl.Parameters("@Cd_Motorista").Value = .CdMotorista
            Else
                dcl.Parameters("@Cd_Motorista").Value = Convert.DBNull
            End If
            If Not .CdTransportador = ZERO Then
                dcl.Parameters("@Cd_Transportador").Value = .CdTransportador
            Else
                dcl.Parameters("@Cd_Transportador").Value = Convert.DBNull
            End If
            If Not .CdPessoaUsuaria = ZERO Then
                dcl.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
            Else
                dcl.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
            End If
            If Not .CdUfFim = ZERO Then
                dcl.Parameters("@Cd_UfFim").Value = .CdUfFim
            Else
                dcl.Parameters("@Cd_UfFim").Value = Convert.DBNull
            End If
            If Not .CdVeiculoReboque1 = ZERO Then
                dcl.Parameters("@Cd_VeiculoReboque1").Value = .CdVeiculoReboque1
            Else
                dcl.Parameters("@Cd_VeiculoReboque1").Value = Convert.DBNull
            End If
            If Not .CdVeiculoReboque2 = ZERO Then
                dcl.Parameters("@Cd_VeiculoReboque2").Value = .CdVeiculoReboque2
            Else
                dcl.Parameters("@Cd_VeiculoReboque2").Value = Convert.DBNull
            End If
            If Not .CdVeiculoReboque3 = ZERO Then
                dcl.Parameters("@Cd_VeiculoReboque3").Value = .CdVeiculoReboque3
            Else
                dcl.Parameters("@Cd_VeiculoReboque3").Value = Convert.DBNull
            End If
            If Not .CdVeiculoTracao = ZERO Then
                dcl.Parameters("@Cd_VeiculoTracao").Value = .CdVeiculoTracao
            Else
                dcl.Parameters("@Cd_VeiculoTracao").Value = Convert.DBNull
            End If
            ' Text fields get the same empty-string fallback as in _incluir. Change both methods
            ' together so that inserted and updated rows store missing text the same way.
            If Not .DsChave Is Nothing Then
                dcl.Parameters("@Ds_Chave").Value = .DsChave
            Else
                dcl.Parameters("@Ds_Chave").Value = String.Empty
            End If
            If Not .DsLoteAbertura Is Nothing Then
                dcl.Parameters("@Ds_LoteAbertura").Value = .DsLoteAbertura
            Else
                dcl.Parameters("@Ds_LoteAbertura").Value = String.Empty
            End If
            If Not .DsLoteFechamento Is Nothing Then
                dcl.Parameters("@Ds_LoteFechamento").Value = .DsLoteFechamento
            Else
                dcl.Parameters("@Ds_LoteFechamento").Value = String.Empty
            End If
            If Not .DsProtocoloEncerramento Is Nothing Then
                dcl.Parameters("@Ds_ProtocoloEncerramento").Value = .DsProtocoloEncerramento
            Else
                dcl.Parameters("@Ds_ProtocoloEncerramento").Value = String.Empty
            End If
            If Not .DsObservacao Is Nothing Then
                dcl.Parameters("@Ds_Observacao").Value = .DsObservacao
            Else
                dcl.Parameters("@Ds_Observacao").Value = String.Empty
            End If
            If Not .DsProtocoloAbertura Is Nothing Then
                dcl.Parameters("@Ds_ProtocoloAbertura").Value = .DsProtocoloAbertura
            Else
                dcl.Parameters("@Ds_ProtocoloAbertura").Value = String.Empty
            End If
            If Not .DsProtocoloCancelamento Is Nothing Then
                dcl.Parameters("@Ds_ProtocoloCancelamento").Value = .DsProtocoloCancelamento
            Else
                dcl.Parameters("@Ds_ProtocoloCancelamento").Value = String.Empty
            End If
            If Not .DsProtocoloFechamento Is Nothing Then
                dcl.Parameters("@Ds_ProtocoloFechamento").Value = .DsProtocoloFechamento
            Else
                dcl.Parameters("@Ds_ProtocoloFechamento").Value = String.Empty
            End If
            ' As in _incluir, the minimum Date value that marks an unset date is sent as DBNull.
            If Not .DtSaida = Nothing Then
                dcl.Parameters("@Dt_Saida").Value = .DtSaida
            Else
                dcl.Parameters("@Dt_Saida").Value = Convert.DBNull
            End If
            If Not IsDBNull(.IcSincronizado) Then
                dcl.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
            Else
                dcl.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
            End If
            If Not .NoMDFe = ZERO Then
                dcl.Parameters("@No_MDFe").Value = .NoMDFe
            Else
                dcl.Parameters("@No_MDFe").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoModal) Then
                dcl.Parameters("@No_Modal").Value = .NoModal
            Else
                dcl.Parameters("@No_Modal").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoStatusMDFe) Then
                dcl.Parameters("@No_StatusMDFe").Value = .NoStatusMDFe
            Else
                dcl.Parameters("@No_StatusMDFe").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoEmissao) Then
                dcl.Parameters("@No_TipoEmissao").Value = .NoTipoEmissao
            Else
                dcl.Parameters("@No_TipoEmissao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoEmitente) Then
                dcl.Parameters("@No_TipoEmitente").Value = .NoTipoEmitente
            Else
                dcl.Parameters("@No_TipoEmitente").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoTipoTransportador) Then
                dcl.Parameters("@No_TipoTransportador").Value = .NoTipoTransportador
            Else
                dcl.Parameters("@No_TipoTransportador").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtDocumento) Then
                dcl.Parameters("@Qt_Documento").Value = .QtDocumento
            Else
                dcl.Parameters("@Qt_Documento").Value = Convert.DBNull
            End If
            If Not IsDBNull(.QtPesoCarga) Then
                dcl.Parameters("@Qt_PesoCarga").Value = .QtPesoCarga
            Else
                dcl.Parameters("@Qt_PesoCarga").Value = Convert.DBNull
            End If
            If Not IsDBNull(.VlTotalCarga) Then
                dcl.Parameters("@Vl_TotalCarga").Value = .VlTotalCarga
            Else
                dcl.Parameters("@Vl_TotalCarga").Value = Convert.DBNull
            End If
            ' As in _incluir, these four text fields fall back to DBNull, not to an empty string.
            If Not .DsXML Is Nothing Then
                dcl.Parameters("@Ds_XML").Value = .DsXML
            Else
                dcl.Parameters("@Ds_XML").Value = Convert.DBNull
            End If
            If Not .DsMotivoRejeicao Is Nothing Then
                dcl.Parameters("@Ds_MotivoRejeicao").Value = .DsMotivoRejeicao
            Else
                dcl.Parameters("@Ds_MotivoRejeicao").Value = Convert.DBNull
            End If
            If Not .CdPessoaContratante = ZERO Then
                dcl.Parameters("@Cd_PessoaContratante").Value = .CdPessoaContratante
            Else
                dcl.Parameters("@Cd_PessoaContratante").Value = Convert.DBNull
            End If
            If Not .CdPessoaSeguradora = ZERO Then
                dcl.Parameters("@Cd_PessoaSeguradora").Value = .CdPessoaSeguradora
            Else
                dcl.Parameters("@Cd_PessoaSeguradora").Value = Convert.DBNull
            End If
            If Not .CdProdutoTransportador = ZERO Then
                dcl.Parameters("@Cd_ProdutoTransportador").Value = .CdProdutoTransportador
            Else
                dcl.Parameters("@Cd_ProdutoTransportador").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoResponsavelSeguro) Then
                dcl.Parameters("@No_ResponsavelSeguro").Value = .NoResponsavelSeguro
            Else
                dcl.Parameters("@No_ResponsavelSeguro").Value = Convert.DBNull
            End If
            If Not .DsApolice Is Nothing Then
                dcl.Parameters("@Ds_Apolice").Value = .DsApolice
            Else
                dcl.Parameters("@Ds_Apolice").Value = Convert.DBNull
            End If
            If Not .DsAverbacao Is Nothing Then
                dcl.Parameters("@Ds_Averbacao").Value = .DsAverbacao
            Else
                dcl.Parameters("@Ds_Averbacao").Value = Convert.DBNull
            End If
            If Not IsDBNull(.NoUnidadeDeMedidaDoPeso) Then
                dcl.Parameters("@No_UnidadeDeMedidaDoPeso").Value = .NoUnidadeDeMedidaDoPeso
            Else
                dcl.Parameters("@No_UnidadeDeMedidaDoPeso").Value = Convert.DBNull
            End If

        End With

        Try
            ' The affected-row count is not checked, so an update whose parameters match no row
            ' completes without error.
            dcl.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dcl, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Excluindo MDFe na base de dados.
    ''' </summary>
    ''' <param name="BDados">Banco de dados</param>
    ''' <param name="CdPessoaUsuaria">Identificador da pessoa.</param>
    ''' <param name="NoMDFe">Identificador do MDFe.</param>
    Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoMDFe As Integer) Implements IMDFeDAL._excluir
        Dim dcl As Common.DbCommand
        ' The builder declares @Cd_PessoaUsuaria and @No_MDFe without values, and they are set
        ' right after.
        dcl = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, NoMDFe)

        ' Both values are set unconditionally, even when zero, unlike the query methods that skip
        ' zero filters. A zero key is therefore sent as the number 0.
        With dcl
            .Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
            .Parameters("@No_MDFe").Value = NoMDFe
        End With

        Try
            ' The number of deleted rows is discarded, so deleting a row that does not exist
            ' raises no error.
            dcl.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dcl, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Verificar existência de MDFe número na base de dados.
    ''' </summary>
    ''' <param name="BDados">Banco de dados</param>
    ''' <param name="CdPessoaUsuaria">Identificador da pessoa.</param>
    ''' <param name="NoMDFe">Identificador do MDFe.</param>
    Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoMDFe As Integer) As Boolean Implements IMDFeDAL._existe
        ' Parameters follow the zero-means-absent rule, so the SQL text built from the same two
        ' values must reference only the parameters that are present.
        Dim sql As String = MDFeDALSQL._existeSQLSelect(CdPessoaUsuaria, NoMDFe)
        Dim dcl As SqlClient.SqlCommand
        dcl = New SqlClient.SqlCommand(sql, BDados.Conexao)
        If Not CdPessoaUsuaria = ZERO Then
            With dcl
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not NoMDFe = ZERO Then
            With dcl
                .Parameters.Add("@NoMDFe", SqlDbType.Int)
                .Parameters("@NoMDFe").Value = NoMDFe
            End With
        End If
        Dim dbRetorno As String

        Try
            ' ExecuteScalar returns the first column of the first row, or Nothing when no row
            ' comes back. Assigning Nothing to the String leaves it Nothing, and Visual Basic's <>
            ' treats Nothing as equal to String.Empty, so no row gives False. A returned 5 becomes
            ' "5" and gives True, while a value that converts to an empty string also gives False.
            dbRetorno = dcl.ExecuteScalar
            If dbRetorno <> String.Empty Then Return True
            Return False
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dcl, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Consultar último identificador do MDFe.
    ''' </summary>
    ''' <param name="BDados">Banco de dados</param>
    ''' <param name="CdPessoaUsuaria">Chave da pessoa logada.</param>
    Private Function _consultarIdentificador(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Integer Implements IMDFeDAL._consultarIdentificador
        ' The SQL builder takes no arguments, so the text is the same for every company code.
        ' CdPessoaUsuaria decides only whether @CdPessoaUsuaria is declared, and with 0 it is not.
        Dim sql As String = MDFeDALSQL._consultarSQLSelectIdentificador()
        Dim dcl As SqlClient.SqlCommand
        dcl = New SqlClient.SqlCommand(sql, BDados.Conexao)

        If Not CdPessoaUsuaria = ZERO Then
            With dcl
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        Try
            ' The scalar result, an Object, is converted to Integer on return, so a stored 41
            ' comes back as 41.
            Return dcl.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dcl, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Obter NoCheckSumMDFe do MDFe
    ''' </summary>
    ''' <param name="BDados">Banco de dados</param>
    ''' <param name="NoMDFe">Identificador do MDFe.</param>
    ''' <returns>Checksum</returns>
    Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoMDFe As Integer) As Integer Implements IMDFeDAL._obterNoCheckSum
        ' The builder receives both keys here, so the text and the parameters can agree on which
        ' filters apply.
        Dim sql As String = MDFeDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, NoMDFe)
        Dim dcl As SqlClient.SqlCommand
        dcl = New SqlClient.SqlCommand(sql, BDados.Conexao)

        If Not CdPessoaUsuaria = ZERO Then
            With dcl
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not NoMDFe = ZERO Then
            With dcl
                .Parameters.Add("@NoMDFe", SqlDbType.Int)
                .Parameters("@NoMDFe").Value = NoMDFe
            End With
        End If

        Try
            ' A NULL result is returned as ZERO. Otherwise the query runs again and that result is
            ' converted to Integer. When no row matches, ExecuteScalar gives Nothing, which is not
            ' DBNull, and Nothing converts to 0, so a missing row also yields 0.
            If IsDBNull(dcl.ExecuteScalar) Then Return ZERO
            Return dcl.ExecuteScalar
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dcl, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Atualizar andamento do MDFe.
    ''' </summary>
    ''' <param name="BDados">Banco de dados</param>
    ''' <param name="DsMotivoRejeicao">Motivo da rejeição.</param>
    ''' <param name="DsProtocoloAbertura">Número do protocolo de abertura.</param>
    ''' <param name="DsProtocoloFechamento">Número do protocolo de fechamento.</param>
    ''' <param name="DsProtocoloCancelamento">Número do protocolo de cancelamento.</param>
    ''' <param name="NoStatus">Status do MDFe.</param>
    Private Sub _atualizarAndamentoMDFe(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoMDFe As Integer, ByVal DsMotivoRejeicao As String, Optional DsChave As String = "", Optional ByVal DsLoteAbertura As String = "", Optional ByVal DsLoteFechamento As String = "", Optional ByVal DsProtocoloAbertura As String = "", Optional ByVal DsProtocoloFechamento As String = "", Optional ByVal DsProtocoloCancelamento As String = "", Optional DsProtocoloEncerramento As String = "", Optional ByVal NoStatus As StatusNFE = Nothing) Implements IMDFeDAL._atualizarAndamentoMDFe
        ' The same values go to the SQL builder. The code below adds a parameter only for each
        ' value that is set, so the text must reference only those parameters.
        Dim sql As String = MDFeDALSQL._atualizarAndamentoMDFeSQL(CdPessoaUsuaria, NoMDFe, DsMotivoRejeicao, DsChave, DsLoteAbertura, DsLoteFechamento, DsProtocoloAbertura, DsProtocoloFechamento, DsProtocoloCancelamento, DsProtocoloEncerramento, NoStatus)
        Dim dcl As SqlClient.SqlCommand
        dcl = New SqlClient.SqlCommand(sql, BDados.Conexao)

        If Not CdPessoaUsuaria = ZERO Then
            With dcl
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not NoMDFe = ZERO Then
            With dcl
                .Parameters.Add("@NoMDFe", SqlDbType.Int)
                .Parameters("@NoMDFe").Value = NoMDFe
            End With
        End If

        ' Every optional text value follows one pattern: empty or Nothing means leave out. A call
        ' that passes only DsProtocoloFechamento adds @DsProtocoloFechamento and none of the other
        ' batch or protocol parameters.
        If Not DsChave = String.Empty Then
            With dcl
                .Parameters.Add("@DsChave", SqlDbType.VarChar)
                .Parameters("@DsChave").Value = DsChave
            End With
        End If

        If Not DsLoteAbertura = String.Empty Then
            With dcl
                .Parameters.Add("@DsLoteAbertura", SqlDbType.VarChar)
                .Parameters("@DsLoteAbertura").Value = DsLoteAbertura
            End With
        End If

        If Not DsLoteFechamento = String.Empty Then
            With dcl
                .Parameters.Add("@DsLoteFechamento", SqlDbType.VarChar)
                .Parameters("@DsLoteFechamento").Value = DsLoteFechamento
            End With
        End If

        If Not DsProtocoloAbertura = String.Empty Then
            With dcl
                .Parameters.Add("@DsProtocoloAbertura", SqlDbType.VarChar)
                .Parameters("@DsProtocoloAbertura").Value = DsProtocoloAbertura
            End With
        End If

        If Not DsProtocoloFechamento = String.Empty Then
            With dcl
                .Parameters.Add("@DsProtocoloFechamento", SqlDbType.VarChar)
                .Parameters("@DsProtocoloFechamento").Value = DsProtocoloFechamento
            End With
        End If

        If Not DsProtocoloCancelamento = String.Empty Then
            With dcl
                .Parameters.Add("@DsProtocoloCancelamento", SqlDbType.VarChar)
                .Parameters("@DsProtocoloCancelamento").Value = DsProtocoloCancelamento
            End With
        End If

        If Not DsProtocoloEncerramento = String.Empty Then
            With dcl
                .Parameters.Add("@DsProtocoloEncerramento", SqlDbType.VarChar)
                .Parameters("@DsProtocoloEncerramento").Value = DsProtocoloEncerramento
            End With
        End If

        ' NoStatus defaults to Nothing, which for an enum is the member with value 0. A status
        ' whose value is 0 therefore looks the same as no status and adds no @NoStatus. A non-zero
        ' status is sent as an Int parameter.
        If Not NoStatus = Nothing Then
            With dcl
                .Parameters.Add("@NoStatus", SqlDbType.Int)
                .Parameters("@NoStatus").Value = NoStatus
            End With
        End If

        ' The rejection reason is the only parameter added without a test, so it is always
        ' declared. An empty string is sent as an empty string rather than omitted.
        With dcl
            .Parameters.Add("@DsMotivoRejeicao", SqlDbType.VarChar)
            .Parameters("@DsMotivoRejeicao").Value = DsMotivoRejeicao
        End With

        Try
            dcl.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dcl, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Salvar XML gerado para o MDFe.
    ''' </summary>
    ''' <param name="BDados">Banco de dados</param>
    ''' <param name="CdPessoaUsuaria">Código da pessoa logada.</param>
    ''' <param name="NoMDFe">Identificador da MDFe.</param>
    ''' <param name="DsChave">Chave da MDFe.</param>
    ''' <param name="DsXML">String do arquivo XML.</param>
    Private Sub _salvarXML(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoMDFe As Integer, ByVal DsChave As String, ByVal DsXML As String, NmPasta As String) Implements IMDFeDAL._salvarXML
        ' The SQL text is built without arguments, so it cannot change with the values below.
        ' Skipping a parameter is harmless only when that fixed text does not reference it.
        Dim sql As String = MDFeDALSQL._salvarXMLSQL
        Dim dcl As SqlClient.SqlCommand
        dcl = New SqlClient.SqlCommand(sql, BDados.Conexao)

        If Not CdPessoaUsuaria = ZERO Then
            With dcl
                .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
            End With
        End If

        If Not NoMDFe = ZERO Then
            With dcl
                .Parameters.Add("@NoMDFe", SqlDbType.Int)
                .Parameters("@NoMDFe").Value = NoMDFe
            End With
        End If

        ' The XML goes as bytes to a VarBinary parameter. ASCIIEncoding.UTF8 is the inherited
        ' Encoding.UTF8 property, so the text is encoded as UTF-8, not ASCII. For example, "ção"
        ' becomes five bytes: two each for the accented letters and one for the o. Empty XML adds
        ' no parameter.
        If Not DsXML = String.Empty Then
            With dcl
                .Parameters.Add("@DsXML", SqlDbType.VarBinary)
                .Parameters("@DsXML").Value = ASCIIEncoding.UTF8.GetBytes(DsXML)
            End With
        End If

        Try
            ' The database write comes first. If it throws, no folder or file is created, so a
            ' disk copy never appears after a failed database write.
            dcl.ExecuteNonQuery()
            ' Salvar também físico.

            If Not IO.Directory.Exists(CAMIMHO_ARQUIVOS_COMUNS & "\" & NmPasta) Then
                IO.Directory.CreateDirectory(CAMIMHO_ARQUIVOS_COMUNS & "\" & NmPasta)
            End If

            ' The file is named after DsChave with an .xml extension and is written only when
            ' absent. Saving the same key twice keeps the first file, even though the database
            ' command above runs each time. WriteAllText writes UTF-8 without a byte order mark.
            If Not IO.File.Exists(CAMIMHO_ARQUIVOS_COMUNS & "\" & NmPasta & "\" & DsChave & ".xml") Then
                IO.File.WriteAllText(
                                    CAMIMHO_ARQUIVOS_COMUNS & "\" & NmPasta & "\" & DsChave & ".xml",
                                    DsXML)
            End If

        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dcl, ex), ex)
        Catch ex As Exception
            ' File-system errors, such as denied access or an unreachable path, reach this handler
            ' after the database command has already run, and they leave with their own type.
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Atualizar MDFe com protocolo.
    ''' </summary>
    ''' <param name="BDados">Banco de dados</param>
    ''' <param name="DsChaveMDFe">Chave da MDFe.</param>
    ''' <param name="DsProtocoloAbertura">Dados do protocolo da receita.</param>
    Private Sub _atualizarMDFeComProtocolo(ByRef BDados As BancoDeDados, ByVal DsChaveMDFe As String, ByVal DsProtocoloAbertura As String) Implements IMDFeDAL._atualizarMDFeComProtocolo
        ' The builder takes no arguments, and the key passed here reaches the statement only as
        ' the @DsChaveMDFe parameter.
        Dim sql As String = MDFeDALSQL._atualizarMDFeComProtocoloSQL()
        Dim dcl As SqlClient.SqlCommand
        dcl = New SqlClient.SqlCommand(sql, BDados.Conexao)

        ' An empty key or protocol adds no parameter. Because the text cannot change with the
        ' arguments, any placeholder it keeps for that value is then undeclared, and SQL Server
        ' rejects the statement, which surfaces as ExecuteSqlException.
        If Not DsChaveMDFe = String.Empty Then
            With dcl
                .Parameters.Add("@DsChaveMDFe", SqlDbType.VarChar)
                .Parameters("@DsChaveMDFe").Value = DsChaveMDFe
            End With
        End If

        If Not DsProtocoloAbertura = String.Empty Then
            With dcl
                .Parameters.Add("@DsProtocoloAbertura", SqlDbType.VarChar)
                .Parameters("@DsProtocoloAbertura").Value = DsProtocoloAbertura
            End With
        End If

        Try
            dcl.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(dcl, ex), ex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Consultar comando para incluir um MDFe.
    ''' </summary>
    ''' <param name="conexao">Conexão a ser utilizada.</param>
    ''' <returns>Retorna comando.</returns>
    Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
        ' The insert command is built with each parameter declared by name, type, size and source
        ' column, but no values, and _incluir fills each one. If _incluir uses a name not declared
        ' here, the name lookup throws IndexOutOfRangeException before the statement runs.
        Dim sql As String = MDFeDALSQL._consultarSQLInsert()
        Dim dcl As SqlClient.SqlCommand
        dcl = New SqlClient.SqlCommand(sql, conexao)

        ' The size argument matters only for variable-length types and has no effect for Int, Bit
        ' and DateTime. The fourth argument names a source column, which only a DataAdapter
        ' filling parameters from a DataRow uses; the direct execution in this class ignores it.
        dcl.Parameters.Add("@Cd_CidadeOrigem", SqlDbType.Int, 10, "Cd_CidadeOrigem")
        dcl.Parameters.Add("@Cd_Motorista", SqlDbType.Int, 10, "Cd_Motorista")
        dcl.Parameters.Add("@Cd_Transportador", SqlDbType.Int, 10, "Cd_Transportador")
        dcl.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        dcl.Parameters.Add("@Cd_UfFim", SqlDbType.Int, 10, "Cd_UfFim")
        dcl.Parameters.Add("@Cd_VeiculoReboque1", SqlDbType.Int, 10, "Cd_VeiculoReboque1")
        dcl.Parameters.Add("@Cd_VeiculoReboque2", SqlDbType.Int, 10, "Cd_VeiculoReboque2")
        dcl.Parameters.Add("@Cd_VeiculoReboque3", SqlDbType.Int, 10, "Cd_VeiculoReboque3")
        dcl.Parameters.Add("@Cd_VeiculoTracao", SqlDbType.Int, 10, "Cd_VeiculoTracao")
        ' String sizes cap how much text is sent. A Ds_Chave longer than 44 characters, or a
        ' Ds_Observacao longer than 500, is cut to that length rather than rejected.
        dcl.Parameters.Add("@Ds_Chave", SqlDbType.VarChar, 44, "Ds_Chave")
        dcl.Parameters.Add("@Ds_LoteAbertura", SqlDbType.VarChar, 30, "Ds_LoteAbertura")
        dcl.Parameters.Add("@Ds_LoteFechamento", SqlDbType.VarChar, 30, "Ds_LoteFechamento")
        dcl.Parameters.Add("@Ds_Observacao", SqlDbType.VarChar, 500, "Ds_Observacao")
        dcl.Parameters.Add("@Ds_ProtocoloAbertura", SqlDbType.VarChar, 30, "Ds_ProtocoloAbertura")
        dcl.Parameters.Add("@Ds_ProtocoloCancelamento", SqlDbType.VarChar, 30, "Ds_ProtocoloCancelamento")
        dcl.Parameters.Add("@Ds_ProtocoloFechamento", SqlDbType.VarChar, 30, "Ds_ProtocoloFechamento")
        dcl.Parameters.Add("@Dt_Saida", SqlDbType.DateTime, 10, "Dt_Saida")
        dcl.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        dcl.Parameters.Add("@No_MDFe", SqlDbType.Int, 10, "No_MDFe")
        dcl.Parameters.Add("@No_Modal", SqlDbType.Int, 10, "No_Modal")
        dcl.Parameters.Add("@No_StatusMDFe", SqlDbType.Int, 10, "No_StatusMDFe")
        dcl.Parameters.Add("@No_TipoEmissao", SqlDbType.Int, 10, "No_TipoEmissao")
        dcl.Parameters.Add("@No_TipoEmitente", SqlDbType.Int, 10, "No_TipoEmitente")
        dcl.Parameters.Add("@No_TipoTransportador", SqlDbType.Int, 10, "No_TipoTransportador")
        dcl.Parameters.Add("@Qt_Documento", SqlDbType.Int, 10, "Qt_Documento")
        dcl.Parameters.Add("@Qt_PesoCarga", SqlDbType.Decimal, 15, "Qt_PesoCarga")
        dcl.Parameters.Add("@Vl_TotalCarga", SqlDbType.Decimal, 15, "Vl_TotalCarga")
        ' A size of Integer.MaxValue lets the XML bytes go as varbinary(max), with no length cap.
        dcl.Parameters.Add("@Ds_XML", SqlDbType.VarBinary, Integer.MaxValue, "Ds_XML")
        dcl.Parameters.Add("@Ds_MotivoRejeicao", SqlDbType.VarChar, 500, "Ds_MotivoRejeicao")
        dcl.Parameters.Add("@Cd_PessoaContratante", SqlDbType.Int, 10, "Cd_PessoaContratante")
        dcl.Parameters.Add("@Cd_PessoaSeguradora", SqlDbType.Int, 10, "Cd_PessoaSeguradora")
        dcl.Parameters.Add("@Cd_ProdutoTransportador", SqlDbType.Int, 10, "Cd_ProdutoTransportador")
        dcl.Parameters.Add("@No_ResponsavelSeguro", SqlDbType.Int, 10, "No_ResponsavelSeguro")
        dcl.Parameters.Add("@Ds_Apolice", SqlDbType.VarChar, 20, "Ds_Apolice")
        dcl.Parameters.Add("@Ds_Averbacao", SqlDbType.VarChar, 40, "Ds_Averbacao")
        dcl.Parameters.Add("@No_UnidadeDeMedidaDoPeso", SqlDbType.Int, 10, "No_UnidadeDeMedidaDoPeso")
        ' @Ds_ProtocoloEncerramento is declared last here but among the protocol fields in the
        ' update builder. Binding is by name, so both orders work as long as the names match the
        ' SQL text.
        dcl.Parameters.Add("@Ds_ProtocoloEncerramento", SqlDbType.VarChar, 30, "Ds_ProtocoloEncerramento")

        Return dcl
    End Function

    ''' <summary>
    ''' Consultar comando para atualizar um MDFe.
    ''' </summary>
    ''' <param name="conexao">Conexão a ser utilizada.</param>
    ''' <returns>Retorna comando.</returns>
    Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
        ' This builder declares the same parameter set as the insert builder and is used by
        ' _alterar. A new column needs a declaration here and in _consultarComandoIncluir, a fill
        ' step in both _incluir and _alterar, and a matching placeholder in the SQL text.
        Dim sql As String = MDFeDALSQL._consultarSQLUpdate()
        Dim dcl As SqlClient.SqlCommand
        dcl = New SqlClient.SqlCommand(sql, conexao)

        dcl.Parameters.Add("@Cd_CidadeOrigem", SqlDbType.Int, 10, "Cd_CidadeOrigem")
        dcl.Parameters.Add("@Cd_Motorista", SqlDbType.Int, 10, "Cd_Motorista")
        dcl.Parameters.Add("@Cd_Transportador", SqlDbType.Int, 10, "Cd_Transportador")
        dcl.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        dcl.Parameters.Add("@Cd_UfFim", SqlDbType.Int, 10, "Cd_UfFim")
        dcl.Parameters.Add("@Cd_VeiculoReboque1", SqlDbType.Int, 10, "Cd_VeiculoReboque1")
        dcl.Parameters.Add("@Cd_VeiculoReboque2", SqlDbType.Int, 10, "Cd_VeiculoReboque2")
        dcl.Parameters.Add("@Cd_VeiculoReboque3", SqlDbType.Int, 10, "Cd_VeiculoReboque3")
        dcl.Parameters.Add("@Cd_VeiculoTracao", SqlDbType.Int, 10, "Cd_VeiculoTracao")
        dcl.Parameters.Add("@Ds_Chave", SqlDbType.VarChar, 44, "Ds_Chave")
        dcl.Parameters.Add("@Ds_LoteAbertura", SqlDbType.VarChar, 30, "Ds_LoteAbertura")
        dcl.Parameters.Add("@Ds_LoteFechamento", SqlDbType.VarChar, 30, "Ds_LoteFechamento")
        dcl.Parameters.Add("@Ds_Observacao", SqlDbType.VarChar, 500, "Ds_Observacao")
        dcl.Parameters.Add("@Ds_ProtocoloAbertura", SqlDbType.VarChar, 30, "Ds_ProtocoloAbertura")
        dcl.Parameters.Add("@Ds_ProtocoloCancelamento", SqlDbType.VarChar, 30, "Ds_ProtocoloCancelamento")
        dcl.Parameters.Add("@Ds_ProtocoloFechamento", SqlDbType.VarChar, 30, "Ds_ProtocoloFechamento")
        dcl.Parameters.Add("@Ds_ProtocoloEncerramento", SqlDbType.VarChar, 30, "Ds_ProtocoloEncerramento")
        dcl.Parameters.Add("@Dt_Saida", SqlDbType.DateTime, 10, "Dt_Saida")
        dcl.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        dcl.Parameters.Add("@No_MDFe", SqlDbType.Int, 10, "No_MDFe")
        dcl.Parameters.Add("@No_Modal", SqlDbType.Int, 10, "No_Modal")
        dcl.Parameters.Add("@No_StatusMDFe", SqlDbType.Int, 10, "No_StatusMDFe")
        dcl.Parameters.Add("@No_TipoEmissao", SqlDbType.Int, 10, "No_TipoEmissao")
        dcl.Parameters.Add("@No_TipoEmitente", SqlDbType.Int, 10, "No_TipoEmitente")
        dcl.Parameters.Add("@No_TipoTransportador", SqlDbType.Int, 10, "No_TipoTransportador")
        dcl.Parameters.Add("@Qt_Documento", SqlDbType.Int, 10, "Qt_Documento")
        dcl.Parameters.Add("@Qt_PesoCarga", SqlDbType.Decimal, 15, "Qt_PesoCarga")
        dcl.Parameters.Add("@Vl_TotalCarga", SqlDbType.Decimal, 15, "Vl_TotalCarga")
        dcl.Parameters.Add("@Ds_XML", SqlDbType.VarBinary, Integer.MaxValue, "Ds_XML")
        dcl.Parameters.Add("@Ds_MotivoRejeicao", SqlDbType.VarChar, 500, "Ds_MotivoRejeicao")
        dcl.Parameters.Add("@Cd_PessoaContratante", SqlDbType.Int, 10, "Cd_PessoaContratante")
        dcl.Parameters.Add("@Cd_PessoaSeguradora", SqlDbType.Int, 10, "Cd_PessoaSeguradora")
        dcl.Parameters.Add("@Cd_ProdutoTransportador", SqlDbType.Int, 10, "Cd_ProdutoTransportador")
        dcl.Parameters.Add("@No_ResponsavelSeguro", SqlDbType.Int, 10, "No_ResponsavelSeguro")
        dcl.Parameters.Add("@Ds_Apolice", SqlDbType.VarChar, 20, "Ds_Apolice")
        dcl.Parameters.Add("@Ds_Averbacao", SqlDbType.VarChar, 40, "Ds_Averbacao")
        dcl.Parameters.Add("@No_UnidadeDeMedidaDoPeso", SqlDbType.Int, 10, "No_UnidadeDeMedidaDoPeso")

        Return dcl
    End Function

    ''' <summary>
    ''' Consultar comando para excluir um MDFe.
    ''' </summary>
    ''' <param name="conexao">Conexão a ser utilizada.</param>
    ''' <returns>Retorna comando.</returns>
    Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef NoMDFe As Integer) As Common.DbCommand
        ' Only the two key parameters are declared, and _excluir sets their values from its own
        ' arguments.
        Dim sql As String = MDFeDALSQL._consultarSQLDelete()
        Dim dcl As SqlClient.SqlCommand
        dcl = New SqlClient.SqlCommand(sql, conexao)

        ' Both parameters are Int, so the keys are sent as whole numbers. As with the other
        ' builders, only a DataAdapter uses the source-column names.
        dcl.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        dcl.Parameters.Add("@No_MDFe", SqlDbType.Int, 10, "No_MDFe")

        Return dcl

    End Function

End Class
