' Reads and writes daily card-receivable movement records, identified by card administrator code,
' card brand code, user person code and movement date. It sits between callers and a data-access
' object from FabricaDeDados. Public methods open the shared BancoDeDados connection, run the
' permission check in _acessoPermitido, call the data-access layer or the record object's own
' _salvar, _incluir, _alterar or _excluir, and close the connection in Finally. The Friend
' _consultar and _obter do the same reads without opening or closing the connection, for code that
' already holds it open. Saves and deletes run inside a new TransactionScope, so one failing item
' leaves none of that call's work committed.
Option Strict On

Imports BriviLio.Valor.Comum.Enumerador
Imports System.Transactions

''' <summary>
''' Holds no record data of its own: an instance carries only the connection wrapper and the user,
''' both assigned only in the constructors. The same instance can therefore serve any number of
''' queries, saves and deletes in sequence.
''' </summary>
Public Class MovimentoDiarioRecebivelCartaoBP

#Region " Construtores "

    ''' <summary>
    ''' Construtor da Classe MovimentoDiarioRecebivelCartaoBP
    ''' </summary>
    Public Sub New()
        ' Construction always needs a module or an existing connection. The parameterless form
        ' therefore fails at once with ContrutorBPSemModuloException instead of producing an
        ' object whose _BDados was never assigned.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe MovimentoDiarioRecebivelCartaoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a fresh BancoDeDados for the chosen module, and each listed case passes its own enum
    ''' value straight through. A ModuloSistema value outside these ten cases matches nothing, so
    ''' _BDados stays Nothing and the first AbrirConexao on it throws. Both ByRef parameters are
    ''' only read here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case ModuloSistema.Financeiro
                _BDados = New BancoDeDados(ModuloSistema.Financeiro)
            Case ModuloSistema.NotaFiscal
                _BDados = New BancoDeDados(ModuloSistema.NotaFiscal)
            Case ModuloSistema.Contabilidade
                _BDados = New BancoDeDados(ModuloSistema.Contabilidade)
            Case ModuloSistema.Cadastro
                _BDados = New BancoDeDados(ModuloSistema.Cadastro)
            Case ModuloSistema.Cobranca
                _BDados = New BancoDeDados(ModuloSistema.Cobranca)
            Case ModuloSistema.Fiscal
                _BDados = New BancoDeDados(ModuloSistema.Fiscal)
            Case ModuloSistema.Frota
                _BDados = New BancoDeDados(ModuloSistema.Frota)
            Case ModuloSistema.Site
                _BDados = New BancoDeDados(ModuloSistema.Site)
            Case ModuloSistema.Internet
                _BDados = New BancoDeDados(ModuloSistema.Internet)
            Case ModuloSistema.ChavesAcesso
                _BDados = New BancoDeDados(ModuloSistema.ChavesAcesso)
        End Select

        ' Kept for _acessoPermitido, which passes it to Contexto._obterUsuario on every permission
        ' check.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Lets code in the same assembly reuse a caller's BancoDeDados. The Friend _consultar and
    ''' _obter neither open nor close the connection, so they can run on one the caller already
    ''' manages.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO

    End Sub

#End Region

#Region " Declarações privadas "

    ''' <summary>
    ''' Connection wrapper used by every method of this instance. It is handed to each BO built here
    ''' through the BO constructor and to each BO saved or deleted here through DefinirBDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity supplied at construction and only read afterwards, by the permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

#End Region

#Region " Propriedades "

    ''' <summary>
    ''' Propriedade que expoe o objeto BDados
    ''' </summary>
    ''' <returns>Retorna o objeto BDados</returns>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Propriedade que expoe o objeto UsuarioVO
    ''' </summary>
    ''' <returns>Retorna o objeto UsuarioVO</returns>
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region " Eventos "

    'Estrutura de evento do tipo Andamento 
    Public Event AndamentoMovimentoDiarioRecebivelCartao(ByVal DsAndamento As String)

#End Region


#Region "Métodos públicos Consulta"


#Region "Método Consultar Lista de Retorno"

    ''' <summary>
    ''' Returns one new BO per row that the data-access layer yields for the filters, in reader
    ''' order. No rows gives an empty list, not Nothing. Omitted filters arrive as Nothing, which is
    ''' 0 for Integer and Date.MinValue for Date, and are passed on unchanged. Whether 0 or MinValue
    ''' means "no filter" is decided by the data-access layer's _consultar.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdAdministradoraCartao As Integer = Nothing, Optional ByVal CdBandeiraCartao As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal DtMovimento As Date = Nothing) As List(Of MovimentoDiarioRecebivelCartaoBO)

        ' Built before the Try, so a failure creating the data-access object escapes before any
        ' connection is opened.
        Dim MovimentoDiarioRecebivelCartaoDALI As IMovimentoDiarioRecebivelCartaoDAL = FabricaDeDados.FabricarMovimentoDiarioRecebivelCartaoDAL
        ' Initialised to Nothing so the Finally block can tell whether a reader was ever obtained
        ' when the permission check or the query throws first.
        Dim MovimentoDiarioRecebivelCartaoDR As Data.Common.DbDataReader = Nothing
        Dim MovimentoDiarioRecebivelCartaoCO As New List(Of MovimentoDiarioRecebivelCartaoBO)
        Try

            ' _acessoPermitido passes this same BDados to Contexto._obterUsuario, so the
            ' connection is opened before the check rather than after it.
            Me.BDados.AbrirConexao()
            ' Checked before the query, so a refused caller causes no reader to be opened; the
            ' Finally block still closes the connection.
            If Me._acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            MovimentoDiarioRecebivelCartaoDR = MovimentoDiarioRecebivelCartaoDALI._consultar(Me.BDados, CdAdministradoraCartao, CdBandeiraCartao, CdPessoaUsuaria, DtMovimento)
            While MovimentoDiarioRecebivelCartaoDR.Read()
                ' Each row gets its own BO bound to this instance's BDados.
                Dim varMovimentoDiarioRecebivelCartaoBO As New MovimentoDiarioRecebivelCartaoBO(Me.BDados)
                With varMovimentoDiarioRecebivelCartaoBO
                    ' Every column follows the same pattern: a database NULL becomes Nothing. For
                    ' a plain value-type property that is the type's default (0, 0D, False or
                    ' Date.MinValue), so a NULL and a stored zero or false read back alike.
                    ' Columns are looked up by name, and a name missing from the reader's result
                    ' makes the indexer throw.
                    If MovimentoDiarioRecebivelCartaoDR("Cd_AdministradoraCartao") IsNot DBNull.Value Then
                        .CdAdministradoraCartao = CInt(MovimentoDiarioRecebivelCartaoDR("Cd_AdministradoraCartao"))
                    Else
                        .CdAdministradoraCartao = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Cd_BandeiraCartao") IsNot DBNull.Value Then
                        .CdBandeiraCartao = CInt(MovimentoDiarioRecebivelCartaoDR("Cd_BandeiraCartao"))
                    Else
                        .CdBandeiraCartao = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(MovimentoDiarioRecebivelCartaoDR("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Dt_Movimento") IsNot DBNull.Value Then
                        ' The reader's indexer returns Object, so Option Strict requires this
                        ' explicit conversion to Date.
                        .DtMovimento = CType(MovimentoDiarioRecebivelCartaoDR("Dt_Movimento"), Date)
                    Else
                        .DtMovimento = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Ic_Atualizar") IsNot DBNull.Value Then
                        ' CBool turns a numeric value of zero into False and any other number into
                        ' True; a boolean column passes through as is.
                        .IcAtualizar = CBool(MovimentoDiarioRecebivelCartaoDR("Ic_Atualizar"))
                    Else
                        .IcAtualizar = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(MovimentoDiarioRecebivelCartaoDR("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_AjusteRecebimento") IsNot DBNull.Value Then
                        .VlAjusteRecebimento = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_AjusteRecebimento"))
                    Else
                        .VlAjusteRecebimento = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_AjusteVenda") IsNot DBNull.Value Then
                        .VlAjusteVenda = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_AjusteVenda"))
                    Else
                        .VlAjusteVenda = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_DescontoRecebimento") IsNot DBNull.Value Then
                        .VlDescontoRecebimento = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_DescontoRecebimento"))
                    Else
                        .VlDescontoRecebimento = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_DescontoVenda") IsNot DBNull.Value Then
                        .VlDescontoVenda = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_DescontoVenda"))
                    Else
                        .VlDescontoVenda = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_JurosAntecipacaoRecebimento") IsNot DBNull.Value Then
                        .VlJurosAntecipacaoRecebimento = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_JurosAntecipacaoRecebimento"))
                    Else
                        .VlJurosAntecipacaoRecebimento = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_JurosAntecipacaoVenda") IsNot DBNull.Value Then
                        .VlJurosAntecipacaoVenda = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_JurosAntecipacaoVenda"))
                    Else
                        .VlJurosAntecipacaoVenda = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_RecebidoSemVenda") IsNot DBNull.Value Then
                        .VlRecebidoSemVenda = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_RecebidoSemVenda"))
                    Else
                        .VlRecebidoSemVenda = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_SaldoFinal") IsNot DBNull.Value Then
                        .VlSaldoFinal = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_SaldoFinal"))
                    Else
                        .VlSaldoFinal = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_SaldoInicial") IsNot DBNull.Value Then
                        .VlSaldoInicial = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_SaldoInicial"))
                    Else
                        .VlSaldoInicial = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_TotalRecebidoAntecipado") IsNot DBNull.Value Then
                        .VlTotalRecebidoAntecipado = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_TotalRecebidoAntecipado"))
                    Else
                        .VlTotalRecebidoAntecipado = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_TotalRecebidoNaData") IsNot DBNull.Value Then
                        .VlTotalRecebidoNaData = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_TotalRecebidoNaData"))
                    Else
                        .VlTotalRecebidoNaData = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_Venda") IsNot DBNull.Value Then
                        .VlVenda = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_Venda"))
                    Else
                        .VlVenda = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(MovimentoDiarioRecebivelCartaoDR("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                ' Rows are appended in the order the reader returns them; this method applies no
                ' sorting of its own.
                MovimentoDiarioRecebivelCartaoCO.Add(varMovimentoDiarioRecebivelCartaoBO)
            End While

        Catch ex As Exception
            ' Any failure, including a refused permission, reaches the caller after the Finally
            ' block has run, and no partial list is returned.
            Throw ex
        Finally
            ' Runs on success and failure alike, so the connection opened at the start is
            ' released. The reader is closed afterwards if one was ever created.
            Me.BDados.FecharConexao()
            If Not MovimentoDiarioRecebivelCartaoDR Is Nothing Then MovimentoDiarioRecebivelCartaoDR.Close()
        End Try

        Consultar = MovimentoDiarioRecebivelCartaoCO

    End Function

#End Region

#Region "Método Obter"

    ''' <summary>
    ''' Looks up a single record by its four key parts and maps only the first row the reader
    ''' returns. If no row comes back the result is Nothing, not an exception.
    ''' </summary>
    Public Function Obter(ByRef CdAdministradoraCartao As Integer, ByRef CdBandeiraCartao As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date) As MovimentoDiarioRecebivelCartaoBO

        ' Integer and Date cannot be null, so "not informed" means equal to Nothing, that is 0 or
        ' Date.MinValue. The guard fires only when all four are in that state: (0, 0, 0,
        ' Date.MinValue) throws, while (5, 0, 0, Date.MinValue) goes ahead with only the
        ' administrator code set. It sits outside the Try, so no connection is opened. It throws a
        ' plain Exception, not an ErroGenericoException, so handlers that catch only the latter
        ' miss it.
        If CdAdministradoraCartao = Nothing And CdBandeiraCartao = Nothing And CdPessoaUsuaria = Nothing And DtMovimento = Nothing Then Throw New Exception("Erro na consulta da MovimentoDiarioRecebivelCartao, não foi informado o código para pesquisa")
        Dim MovimentoDiarioRecebivelCartaoDALI As IMovimentoDiarioRecebivelCartaoDAL = FabricaDeDados.FabricarMovimentoDiarioRecebivelCartaoDAL
        ' No initializer, but VB starts the local as Nothing, so the Finally check still works
        ' when the permission check throws before any query.
        Dim MovimentoDiarioRecebivelCartaoDR As Data.Common.DbDataReader
        Dim MovimentoDiarioRecebivelCartaoBOI As MovimentoDiarioRecebivelCartaoBO = Nothing

        Try

            ' Opened inside the Try so the Finally block closes it even when the permission check
            ' throws.
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            MovimentoDiarioRecebivelCartaoDR = MovimentoDiarioRecebivelCartaoDALI._obter(Me.BDados, CdAdministradoraCartao, CdBandeiraCartao, CdPessoaUsuaria, DtMovimento)
            ' Only one Read is made. With a partial key, several rows may match, and the record
            ' returned is whichever row the query yields first.
            If MovimentoDiarioRecebivelCartaoDR.Read() Then

                Dim varMovimentoDiarioRecebivelCartaoBO As New MovimentoDiarioRecebivelCartaoBO(Me.BDados)
                With varMovimentoDiarioRecebivelCartaoBO
                    ' Same NULL-to-Nothing mapping as Consultar. A change to the column list must
                    ' be repeated in all four mapping blocks of this class to keep Consultar,
                    ' Obter, _consultar and _obter returning identical BOs.
                    If MovimentoDiarioRecebivelCartaoDR("Cd_AdministradoraCartao") IsNot DBNull.Value Then
                        .CdAdministradoraCartao = CInt(MovimentoDiarioRecebivelCartaoDR("Cd_AdministradoraCartao"))
                    Else
                        .CdAdministradoraCartao = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Cd_BandeiraCartao") IsNot DBNull.Value Then
                        .CdBandeiraCartao = CInt(MovimentoDiarioRecebivelCartaoDR("Cd_BandeiraCartao"))
                    Else
                        .CdBandeiraCartao = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(MovimentoDiarioRecebivelCartaoDR("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Dt_Movimento") IsNot DBNull.Value Then
                        .DtMovimento = CType(MovimentoDiarioRecebivelCartaoDR("Dt_Movimento"), Date)
                    Else
                        .DtMovimento = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Ic_Atualizar") IsNot DBNull.Value Then
                        .IcAtualizar = CBool(MovimentoDiarioRecebivelCartaoDR("Ic_Atualizar"))
                    Else
                        .IcAtualizar = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(MovimentoDiarioRecebivelCartaoDR("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_AjusteRecebimento") IsNot DBNull.Value Then
                        .VlAjusteRecebimento = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_AjusteRecebimento"))
                    Else
                        .VlAjusteRecebimento = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_AjusteVenda") IsNot DBNull.Value Then
                        .VlAjusteVenda = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_AjusteVenda"))
                    Else
                        .VlAjusteVenda = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_DescontoRecebimento") IsNot DBNull.Value Then
                        .VlDescontoRecebimento = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_DescontoRecebimento"))
                    Else
                        .VlDescontoRecebimento = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_DescontoVenda") IsNot DBNull.Value Then
                        .VlDescontoVenda = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_DescontoVenda"))
                    Else
                        .VlDescontoVenda = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_JurosAntecipacaoRecebimento") IsNot DBNull.Value Then
                        .VlJurosAntecipacaoRecebimento = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_JurosAntecipacaoRecebimento"))
                    Else
                        .VlJurosAntecipacaoRecebimento = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_JurosAntecipacaoVenda") IsNot DBNull.Value Then
                        .VlJurosAntecipacaoVenda = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_JurosAntecipacaoVenda"))
                    Else
                        .VlJurosAntecipacaoVenda = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_RecebidoSemVenda") IsNot DBNull.Value Then
                        .VlRecebidoSemVenda = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_RecebidoSemVenda"))
                    Else
                        .VlRecebidoSemVenda = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_SaldoFinal") IsNot DBNull.Value Then
                        .VlSaldoFinal = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_SaldoFinal"))
                    Else
                        .VlSaldoFinal = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_SaldoInicial") IsNot DBNull.Value Then
                        .VlSaldoInicial = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_SaldoInicial"))
                    Else
                        .VlSaldoInicial = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_TotalRecebidoAntecipado") IsNot DBNull.Value Then
                        .VlTotalRecebidoAntecipado = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_TotalRecebidoAntecipado"))
                    Else
                        .VlTotalRecebidoAntecipado = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_TotalRecebidoNaData") IsNot DBNull.Value Then
                        .VlTotalRecebidoNaData = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_TotalRecebidoNaData"))
                    Else
                        .VlTotalRecebidoNaData = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_Venda") IsNot DBNull.Value Then
                        .VlVenda = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_Venda"))
                    Else
                        .VlVenda = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(MovimentoDiarioRecebivelCartaoDR("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                ' Assigned only when a row was read, so the result stays Nothing when nothing
                ' matched.
                MovimentoDiarioRecebivelCartaoBOI = varMovimentoDiarioRecebivelCartaoBO

            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection on every path after the guard, including when the permission
            ' check or the query throws.
            Me.BDados.FecharConexao()
            If Not MovimentoDiarioRecebivelCartaoDR Is Nothing Then MovimentoDiarioRecebivelCartaoDR.Close()
        End Try

        Obter = MovimentoDiarioRecebivelCartaoBOI

    End Function

#End Region

#End Region


#Region "Métodos de Responsabilidade Friend "


#Region "Método Consultar Lista de Retorno"

    ''' <summary>
    ''' Same row-to-BO mapping as Consultar but without opening or closing the connection. The
    ''' caller must have BDados open, usually one shared through the Friend constructor, and it is
    ''' still open on return. The permission check still runs and uses that open connection.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdAdministradoraCartao As Integer = Nothing, Optional ByVal CdBandeiraCartao As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal DtMovimento As Date = Nothing) As List(Of MovimentoDiarioRecebivelCartaoBO)

        Dim MovimentoDiarioRecebivelCartaoDALI As IMovimentoDiarioRecebivelCartaoDAL = FabricaDeDados.FabricarMovimentoDiarioRecebivelCartaoDAL
        Dim MovimentoDiarioRecebivelCartaoDR As Data.Common.DbDataReader = Nothing
        Dim MovimentoDiarioRecebivelCartaoCO As New List(Of MovimentoDiarioRecebivelCartaoBO)
        Try

            ' Runs before the query, so a refused caller gets no reader opened on the caller's
            ' connection.
            If Me._acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' Empty filters are forwarded as 0 or Date.MinValue exactly as in Consultar.
            MovimentoDiarioRecebivelCartaoDR = MovimentoDiarioRecebivelCartaoDALI._consultar(Me.BDados, CdAdministradoraCartao, CdBandeiraCartao, CdPessoaUsuaria, DtMovimento)
            While MovimentoDiarioRecebivelCartaoDR.Read()
                Dim varMovimentoDiarioRecebivelCartaoBO As New MovimentoDiarioRecebivelCartaoBO(Me.BDados)
                With varMovimentoDiarioRecebivelCartaoBO
                    If MovimentoDiarioRecebivelCartaoDR("Cd_AdministradoraCartao") IsNot DBNull.Value Then
                        .CdAdministradoraCartao = CInt(MovimentoDiarioRecebivelCartaoDR("Cd_AdministradoraCartao"))
                    Else
                        .CdAdministradoraCartao = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Cd_BandeiraCartao") IsNot DBNull.Value Then
                        .CdBandeiraCartao = CInt(MovimentoDiarioRecebivelCartaoDR("Cd_BandeiraCartao"))
                    Else
                        .CdBandeiraCartao = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(MovimentoDiarioRecebivelCartaoDR("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Dt_Movimento") IsNot DBNull.Value Then
                        .DtMovimento = CType(MovimentoDiarioRecebivelCartaoDR("Dt_Movimento"), Date)
                    Else
                        .DtMovimento = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Ic_Atualizar") IsNot DBNull.Value Then
                        .IcAtualizar = CBool(MovimentoDiarioRecebivelCartaoDR("Ic_Atualizar"))
                    Else
                        .IcAtualizar = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(MovimentoDiarioRecebivelCartaoDR("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_AjusteRecebimento") IsNot DBNull.Value Then
                        .VlAjusteRecebimento = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_AjusteRecebimento"))
                    Else
                        .VlAjusteRecebimento = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_AjusteVenda") IsNot DBNull.Value Then
                        .VlAjusteVenda = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_AjusteVenda"))
                    Else
                        .VlAjusteVenda = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_DescontoRecebimento") IsNot DBNull.Value Then
                        .VlDescontoRecebimento = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_DescontoRecebimento"))
                    Else
                        .VlDescontoRecebimento = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_DescontoVenda") IsNot DBNull.Value Then
                        .VlDescontoVenda = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_DescontoVenda"))
                    Else
                        .VlDescontoVenda = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_JurosAntecipacaoRecebimento") IsNot DBNull.Value Then
                        .VlJurosAntecipacaoRecebimento = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_JurosAntecipacaoRecebimento"))
                    Else
                        .VlJurosAntecipacaoRecebimento = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_JurosAntecipacaoVenda") IsNot DBNull.Value Then
                        .VlJurosAntecipacaoVenda = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_JurosAntecipacaoVenda"))
                    Else
                        .VlJurosAntecipacaoVenda = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_RecebidoSemVenda") IsNot DBNull.Value Then
                        .VlRecebidoSemVenda = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_RecebidoSemVenda"))
                    Else
                        .VlRecebidoSemVenda = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_SaldoFinal") IsNot DBNull.Value Then
                        .VlSaldoFinal = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_SaldoFinal"))
                    Else
                        .VlSaldoFinal = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_SaldoInicial") IsNot DBNull.Value Then
                        .VlSaldoInicial = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_SaldoInicial"))
                    Else
                        .VlSaldoInicial = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_TotalRecebidoAntecipado") IsNot DBNull.Value Then
                        .VlTotalRecebidoAntecipado = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_TotalRecebidoAntecipado"))
                    Else
                        .VlTotalRecebidoAntecipado = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_TotalRecebidoNaData") IsNot DBNull.Value Then
                        .VlTotalRecebidoNaData = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_TotalRecebidoNaData"))
                    Else
                        .VlTotalRecebidoNaData = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_Venda") IsNot DBNull.Value Then
                        .VlVenda = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_Venda"))
                    Else
                        .VlVenda = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(MovimentoDiarioRecebivelCartaoDR("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                MovimentoDiarioRecebivelCartaoCO.Add(varMovimentoDiarioRecebivelCartaoBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection belongs to the caller and is left as
            ' found.
            If Not MovimentoDiarioRecebivelCartaoDR Is Nothing Then MovimentoDiarioRecebivelCartaoDR.Close()
        End Try

        _consultar = MovimentoDiarioRecebivelCartaoCO

    End Function

#End Region

#Region "Método Obter"

    ''' <summary>
    ''' Connection-neutral counterpart of Obter. It has the same all-empty key guard, the same
    ''' first-row-only mapping and returns Nothing on no match, while the caller keeps BDados open.
    ''' </summary>
    Friend Function _obter(ByRef CdAdministradoraCartao As Integer, ByRef CdBandeiraCartao As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date) As MovimentoDiarioRecebivelCartaoBO

        If CdAdministradoraCartao = Nothing And CdBandeiraCartao = Nothing And CdPessoaUsuaria = Nothing And DtMovimento = Nothing Then Throw New Exception("Erro na consulta da MovimentoDiarioRecebivelCartao, não foi informado o código para pesquisa")
        Dim MovimentoDiarioRecebivelCartaoDALI As IMovimentoDiarioRecebivelCartaoDAL = FabricaDeDados.FabricarMovimentoDiarioRecebivelCartaoDAL
        Dim MovimentoDiarioRecebivelCartaoDR As Data.Common.DbDataReader
        Dim MovimentoDiarioRecebivelCartaoBOI As MovimentoDiarioRecebivelCartaoBO = Nothing

        Try

            If Me._acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            MovimentoDiarioRecebivelCartaoDR = MovimentoDiarioRecebivelCartaoDALI._obter(Me.BDados, CdAdministradoraCartao, CdBandeiraCartao, CdPessoaUsuaria, DtMovimento)
            ' A single Read, as in Obter; any further matching rows are ignored.
            If MovimentoDiarioRecebivelCartaoDR.Read() Then

                Dim varMovimentoDiarioRecebivelCartaoBO As New MovimentoDiarioRecebivelCartaoBO(Me.BDados)
                With varMovimentoDiarioRecebivelCartaoBO
                    If MovimentoDiarioRecebivelCartaoDR("Cd_AdministradoraCartao") IsNot DBNull.Value Then
                        .CdAdministradoraCartao = CInt(MovimentoDiarioRecebivelCartaoDR("Cd_AdministradoraCartao"))
                    Else
                        .CdAdministradoraCartao = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Cd_BandeiraCartao") IsNot DBNull.Value Then
                        .CdBandeiraCartao = CInt(MovimentoDiarioRecebivelCartaoDR("Cd_BandeiraCartao"))
                    Else
                        .CdBandeiraCartao = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(MovimentoDiarioRecebivelCartaoDR("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Dt_Movimento") IsNot DBNull.Value Then
                        .DtMovimento = CType(MovimentoDiarioRecebivelCartaoDR("Dt_Movimento"), Date)
                    Else
                        .DtMovimento = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Ic_Atualizar") IsNot DBNull.Value Then
                        .IcAtualizar = CBool(MovimentoDiarioRecebivelCartaoDR("Ic_Atualizar"))
                    Else
                        .IcAtualizar = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(MovimentoDiarioRecebivelCartaoDR("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_AjusteRecebimento") IsNot DBNull.Value Then
                        .VlAjusteRecebimento = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_AjusteRecebimento"))
                    Else
                        .VlAjusteRecebimento = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_AjusteVenda") IsNot DBNull.Value Then
                        .VlAjusteVenda = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_AjusteVenda"))
                    Else
                        .VlAjusteVenda = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_DescontoRecebimento") IsNot DBNull.Value Then
                        .VlDescontoRecebimento = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_DescontoRecebimento"))
                    Else
                        .VlDescontoRecebimento = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_DescontoVenda") IsNot DBNull.Value Then
                        .VlDescontoVenda = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_DescontoVenda"))
                    Else
                        .VlDescontoVenda = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_JurosAntecipacaoRecebimento") IsNot DBNull.Value Then
                        .VlJurosAntecipacaoRecebimento = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_JurosAntecipacaoRecebimento"))
                    Else
                        .VlJurosAntecipacaoRecebimento = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_JurosAntecipacaoVenda") IsNot DBNull.Value Then
                        .VlJurosAntecipacaoVenda = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_JurosAntecipacaoVenda"))
                    Else
                        .VlJurosAntecipacaoVenda = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_RecebidoSemVenda") IsNot DBNull.Value Then
                        .VlRecebidoSemVenda = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_RecebidoSemVenda"))
                    Else
                        .VlRecebidoSemVenda = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_SaldoFinal") IsNot DBNull.Value Then
                        .VlSaldoFinal = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_SaldoFinal"))
                    Else
                        .VlSaldoFinal = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_SaldoInicial") IsNot DBNull.Value Then
                        .VlSaldoInicial = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_SaldoInicial"))
                    Else
                        .VlSaldoInicial = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_TotalRecebidoAntecipado") IsNot DBNull.Value Then
                        .VlTotalRecebidoAntecipado = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_TotalRecebidoAntecipado"))
                    Else
                        .VlTotalRecebidoAntecipado = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_TotalRecebidoNaData") IsNot DBNull.Value Then
                        .VlTotalRecebidoNaData = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_TotalRecebidoNaData"))
                    Else
                        .VlTotalRecebidoNaData = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("Vl_Venda") IsNot DBNull.Value Then
                        .VlVenda = CDec(MovimentoDiarioRecebivelCartaoDR("Vl_Venda"))
                    Else
                        .VlVenda = Nothing
                    End If
                    If MovimentoDiarioRecebivelCartaoDR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(MovimentoDiarioRecebivelCartaoDR("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                MovimentoDiarioRecebivelCartaoBOI = varMovimentoDiarioRecebivelCartaoBO

            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes only the reader, leaving the caller's connection open for its next step.
            If Not MovimentoDiarioRecebivelCartaoDR Is Nothing Then MovimentoDiarioRecebivelCartaoDR.Close()
        End Try

        _obter = MovimentoDiarioRecebivelCartaoBOI

    End Function

#End Region

#End Region


#Region " Métodos públicos Negócio "

#Region "Salvar"

    ''' <summary>
    ''' Saves the changed records of a list as one unit. Only items whose FoiAtualizado is True
    ''' reach _salvar, and either all of those saves commit or, if any throws, the scope is disposed
    ''' without Complete and none do. An empty list, or one with no changed items, completes a
    ''' transaction with no work.
    ''' </summary>
    Public Sub Salvar(ByRef MovimentoDiarioRecebivelCartaoBO As List(Of MovimentoDiarioRecebivelCartaoBO))
        Try

            Me.BDados.AbrirConexao()
            ' The check runs on its own short-lived connection. It is closed before the scope
            ' begins so the next AbrirConexao happens inside the TransactionScope, where
            ' connections from providers that support System.Transactions enlist in the ambient
            ' transaction.
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            Me.BDados.FecharConexao()

            ' RequiresNew starts an independent transaction even when the caller is already inside
            ' one. These saves therefore commit or roll back regardless of any outer transaction's
            ' outcome.
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                For Each varMovimentoDiarioRecebivelCartaoBO As MovimentoDiarioRecebivelCartaoBO In MovimentoDiarioRecebivelCartaoBO

                    If varMovimentoDiarioRecebivelCartaoBO.FoiAtualizado Then

                        ' Rebinding each item to this instance's BDados makes every _salvar use
                        ' the connection opened inside the scope, even for a BO created by another
                        ' instance.
                        varMovimentoDiarioRecebivelCartaoBO.DefinirBDados(Me.BDados)
                        varMovimentoDiarioRecebivelCartaoBO._salvar()
                    End If

                Next
                ' Reached only when every _salvar returned normally. Skipping it, because an
                ' exception left the loop, makes disposal of the scope roll the work back.
                Transacao.Complete()

            End Using


        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope is disposed. If the permission check threw, this closes the
            ' connection it left open; otherwise it closes the one opened inside the scope.
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-record version in its own new transaction. _salvar is called unconditionally, without
    ''' the FoiAtualizado filter the list overload applies.
    ''' </summary>
    Public Sub Salvar(ByRef MovimentoDiarioRecebivelCartaoBO As MovimentoDiarioRecebivelCartaoBO)
        Try

            Me.BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            Me.BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope for the same reason as in the list overload: the
                ' earlier connection was closed so this one can join the new transaction.
                Me.BDados.AbrirConexao()
                MovimentoDiarioRecebivelCartaoBO.DefinirBDados(Me.BDados)
                MovimentoDiarioRecebivelCartaoBO._salvar()
                Transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Incluir"

	''' <summary>
	''' Hands out an empty BO bound to this instance's BDados. It checks the "Alterar" permission,
	''' not "Incluir", and the connection opened for that check is closed again before the BO is
	''' returned.
	''' </summary>
	Public Function Novo() As MovimentoDiarioRecebivelCartaoBO

		Try
			Me.BDados.AbrirConexao()
			If Me._acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			Novo = New MovimentoDiarioRecebivelCartaoBO(Me.BDados)

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Inserts one record and returns the Integer produced by the BO's _incluir. Unlike Salvar and
	''' Excluir it opens no TransactionScope of its own.
	''' </summary>
	Public Function Incluir(ByRef MovimentoDiarioRecebivelCartao As MovimentoDiarioRecebivelCartaoBO) As Integer
		Try
			Me.BDados.AbrirConexao()
			If Me._acessoPermitido("Incluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			' Rebinding before the insert makes the BO use the connection just opened here rather
			' than whichever BDados it was created with.
			MovimentoDiarioRecebivelCartao.DefinirBDados(Me.BDados)
			Incluir = MovimentoDiarioRecebivelCartao._incluir()
		Catch ex As Exception
			Throw ex
		Finally
			' Runs on both paths, so the connection is closed whether _incluir succeeds or throws.
			Me.BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Updates one record through _alterar after the "Alterar" check. It follows Incluir's sequence
	''' of open, check, rebind, call and close, with no transaction of its own.
	''' </summary>
	Public Sub Alterar(ByRef MovimentoDiarioRecebivelCartao As MovimentoDiarioRecebivelCartaoBO)
		Try
			Me.BDados.AbrirConexao()
			If Me._acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			MovimentoDiarioRecebivelCartao.DefinirBDados(Me.BDados)
			MovimentoDiarioRecebivelCartao._alterar()
		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Deletes every item of the list, changed or not, in one new transaction. If any _excluir
    ''' throws, Complete is skipped and no deletion from this call is committed.
    ''' </summary>
    Public Sub Excluir(ByRef MovimentoDiarioRecebivelCartaoBO As List(Of MovimentoDiarioRecebivelCartaoBO), Optional ByVal  IcSincronizando As Boolean = False)

        Try
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            ' Closed so the AbrirConexao inside the scope opens a connection that can enlist in
            ' the new transaction, as in Salvar.
            Me.BDados.FecharConexao()
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each varMovimentoDiarioRecebivelCartaoBO As MovimentoDiarioRecebivelCartaoBO In MovimentoDiarioRecebivelCartaoBO
                    ' Each item is rebound to the connection opened inside the scope before its
                    ' delete runs.
                    varMovimentoDiarioRecebivelCartaoBO.DefinirBDados(Me.BDados)
                    varMovimentoDiarioRecebivelCartaoBO._excluir()
                Next
                ' Reached only after every item's _excluir returned normally.
                Transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-record delete using the list overload's sequence: permission check, connection closed
    ''' and reopened inside a RequiresNew scope, then Complete.
    ''' </summary>
    Public Sub Excluir(ByRef MovimentoDiarioRecebivelCartaoBO As MovimentoDiarioRecebivelCartaoBO, Optional ByVal  IcSincronizando As Boolean = False)

        Try
            Me.BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            Me.BDados.FecharConexao()
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                MovimentoDiarioRecebivelCartaoBO.DefinirBDados(Me.BDados)
                MovimentoDiarioRecebivelCartaoBO._excluir()
                Transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes whichever connection is still open: the one from the permission check if it
            ' threw, otherwise the one opened inside the scope.
            Me.BDados.FecharConexao()
        End Try

    End Sub

#End Region

#End Region

#Region " Métodos privados "

    ''' <summary>
    ''' Maps an operation name to a permission answer. It first loads the user through
    ''' Contexto._obterUsuario with this instance's user and BDados, so a failure there reaches the
    ''' caller of the public method. The five recognised names return True; any other name throws
    ''' ErroGenericoException instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        ' Starts False, but every branch below either sets it to True or throws.
        Dim _retorno As Boolean = False

        Dim UsuarioBOI As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                _retorno = True
            Case "Incluir"
                _retorno = True
            Case "Alterar"
                _retorno = True
            Case "Excluir"
                _retorno = True
            Case "Imprimir"
                _retorno = True
            Case Else
                ' The message appends the requested name and a support hint. For example,
                ' "Imprimir2" produces a message ending in "Imprimir2 procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return _retorno

    End Function

#End Region

End Class
