' Reads and writes card administrator records. Each public method opens the shared BancoDeDados
' connection, checks the operation name with _acessoPermitido, and then does one of two things: it
' asks a DAL built by FabricaDeDados for a data reader, or it hands an AdministradoraCartaoBO to
' its own _salvar, _incluir, _alterar or _excluir. The connection is closed again in a Finally
' block. Reader rows become BO objects column by column, with NULL mapped to 0, False or an empty
' string. Both Salvar overloads and both Excluir overloads run inside a new TransactionScope that
' commits only after every item has been handled. The Friend _consultar and _obter leave the
' connection to their caller.
Imports System.Transactions
Imports BriviLio.Valor.Comum

''' <summary>
''' Holds one BancoDeDados and the caller's UsuarioVO for its whole life. Every query, permission
''' check and BO it creates goes through that single BancoDeDados, so calls on one instance share
''' one connection object.
''' </summary>
Public Class AdministradoraCartaoBP
    ''' <summary>
    ''' Set once by a constructor and never reassigned afterwards. Every method reaches it through
    ''' the BDados property.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario on every permission check, so it must describe the user on
    ''' whose behalf the calls are made.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Throws on purpose, so no instance can exist without a module and therefore without a
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe AdministradoraCartaoBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each Case builds a BancoDeDados for the same module it matched, always with an empty string
    ''' as the second argument. A module value not listed here leaves _BDados as Nothing, and every
    ''' later call that touches BDados then raises a NullReferenceException.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Cadastro : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Cadastro, "")
            Case Enumerador.ModuloSistema.Fiscal : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal, "")
            Case Enumerador.ModuloSistema.Financeiro : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.Estoque : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Estoque, "")
            Case Enumerador.ModuloSistema.Faturamento : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Faturamento, "")
            Case Enumerador.ModuloSistema.ContasReceber : _BDados = New BancoDeDados(Enumerador.ModuloSistema.ContasReceber, "")
            Case Enumerador.ModuloSistema.ContasPagar : _BDados = New BancoDeDados(Enumerador.ModuloSistema.ContasPagar, "")
            Case Enumerador.ModuloSistema.CTe : _BDados = New BancoDeDados(Enumerador.ModuloSistema.CTe, "")
            Case Enumerador.ModuloSistema.NFe : _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFe, "")
            Case Enumerador.ModuloSistema.SPED : _BDados = New BancoDeDados(Enumerador.ModuloSistema.SPED, "")
            Case Enumerador.ModuloSistema.MDFe : _BDados = New BancoDeDados(Enumerador.ModuloSistema.MDFe, "")
        End Select
        ' The user is stored whatever the module turned out to be. It is only read later, inside
        ' _acessoPermitido.
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Lets code in the same assembly hand in an existing BancoDeDados, so this object works on the
    ''' caller's connection instead of creating its own. The Friend _consultar and _obter depend on
    ''' that connection already being open.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Exposes the same BancoDeDados instance the class uses. A caller that opens or closes it
    ''' affects every method here.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoAdministradoraCartao(ByVal DsAndamento As String)

    ''' <summary>
    ''' Returns every row the DAL yields for the given filters, as a new list, which is empty rather
    ''' than Nothing when no row matches. The defaults 0 and "" are forwarded unchanged to the DAL,
    ''' which decides how they filter.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdAdministradoraCartao As Int32 = 0, Optional ByVal NmAdministradoraCartao As String = "", Optional ByVal CdCgcCpf As String = "", Optional ByVal CdIEstRg As String = "") As List(Of AdministradoraCartaoBO)
        ' A new DAL object is requested from the factory on each call, and no DAL state is kept
        ' between calls.
        Dim AdministradoraCartaoDAL As IAdministradoraCartaoDAL = FabricaDeDados.FabricarAdministradoraCartaoDAL()
        ' Starts as Nothing so the Finally block can tell whether a reader was ever obtained
        ' before trying to close it.
        Dim _dr As Common.DbDataReader = Nothing
        Dim AdministradoraCartao As New List(Of AdministradoraCartaoBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido looks
            ' the user up through BDados.
            BDados.AbrirConexao()
            ' The check raises its own ErroGenericoException for an unknown operation name. This
            ' branch only matters when the check returns False.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The DAL receives the open BancoDeDados together with all four filters and returns a
            ' forward-only reader.
            _dr = AdministradoraCartaoDAL._consultar(BDados, CdAdministradoraCartao, NmAdministradoraCartao, CdCgcCpf, CdIEstRg)
            ' Each iteration creates one BO, so the list order is exactly the row order the reader
            ' delivers.
            Do While _dr.Read()
                ' Each BO is built around the same BancoDeDados, so later _salvar or _excluir
                ' calls on it use this connection object.
                Dim OAdministradoraCartaoBO As New AdministradoraCartaoBO(BDados)
                With OAdministradoraCartaoBO
                    ' Every column follows the same rule: a value other than DBNull is converted,
                    ' and DBNull becomes the type's neutral value. For example, a row with
                    ' Cd_Agencia NULL and Cd_Banco 341 yields CdAgencia = 0 and CdBanco = 341. A
                    ' column missing from the reader raises an exception here rather than
                    ' defaulting.
                    If Not _dr("Cd_AdministradoraCartao") Is DBNull.Value Then .CdAdministradoraCartao = CInt(_dr("Cd_AdministradoraCartao")) Else .CdAdministradoraCartao = 0
                    If Not _dr("Cd_Pessoa") Is DBNull.Value Then .CdPessoa = CStr(_dr("Cd_Pessoa")) Else .CdPessoa = String.Empty
                    If Not _dr("Cd_Agencia") Is DBNull.Value Then .CdAgencia = CInt(_dr("Cd_Agencia")) Else .CdAgencia = 0
                    If Not _dr("Cd_Banco") Is DBNull.Value Then .CdBanco = CInt(_dr("Cd_Banco")) Else .CdBanco = 0
                    If Not _dr("Cd_Conta") Is DBNull.Value Then .CdConta = CInt(_dr("Cd_Conta")) Else .CdConta = 0
                    ' A NULL Ic_Sincronizado is read as False. A non-NULL value goes through
                    ' CBool, so a numeric 0 is False and any other number is True.
                    If Not _dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(_dr("Ic_Sincronizado")) Else .IcSincronizado = False
                    If Not _dr("Nm_Observacao") Is DBNull.Value Then .NmObservacao = CStr(_dr("Nm_Observacao")) Else .NmObservacao = String.Empty
                    If Not _dr("Nm_AdministradoraCartao") Is DBNull.Value Then .NmAdministradoraCartao = CStr(_dr("Nm_AdministradoraCartao")) Else .NmAdministradoraCartao = String.Empty
                    If Not _dr("Nm_Fantasia") Is DBNull.Value Then .NmFantasia = CStr(_dr("Nm_Fantasia")) Else .NmFantasia = String.Empty
                    If Not _dr("Nm_Filiacao") Is DBNull.Value Then .NmFiliacao = CStr(_dr("Nm_Filiacao")) Else .NmFiliacao = String.Empty
                    If Not _dr("Cd_CgcCpf") Is DBNull.Value Then .CdCgcCpf = CStr(_dr("Cd_CgcCpf")) Else .CdCgcCpf = String.Empty
                    If Not _dr("Cd_Ep") Is DBNull.Value Then .CdEp = CStr(_dr("Cd_Ep")) Else .CdEp = String.Empty
                    If Not _dr("Cd_IEstRg") Is DBNull.Value Then .CdIEstRg = CStr(_dr("Cd_IEstRg")) Else .CdIEstRg = String.Empty
                    If Not _dr("Cd_Telefone") Is DBNull.Value Then .CdTelefone = CStr(_dr("Cd_Telefone")) Else .CdTelefone = String.Empty
                    If Not _dr("No_TipoPessoa") Is DBNull.Value Then .NoTipoPessoa = CStr(_dr("No_TipoPessoa")) Else .NoTipoPessoa = String.Empty
                    ' Dates are copied as text with CStr, so the BO's string holds whatever text
                    ' format the conversion of the provider's value produces.
                    If Not _dr("Dt_FundNasc") Is DBNull.Value Then .DtFundNasc = CStr(_dr("Dt_FundNasc")) Else .DtFundNasc = String.Empty
                    If Not _dr("No_Imovel") Is DBNull.Value Then .NoImovel = CStr(_dr("No_Imovel")) Else .NoImovel = String.Empty
                    If Not _dr("Cd_Bairro") Is DBNull.Value Then .CdBairro = CStr(_dr("Cd_Bairro")) Else .CdBairro = String.Empty
                    If Not _dr("Nm_Logradouro") Is DBNull.Value Then .NmLogradouro = CStr(_dr("Nm_Logradouro")) Else .NmLogradouro = String.Empty
                    If Not _dr("Cd_UF") Is DBNull.Value Then .CdUF = CStr(_dr("Cd_UF")) Else .CdUF = String.Empty
                    If Not _dr("Cd_Cidade") Is DBNull.Value Then .CdCidade = CStr(_dr("Cd_Cidade")) Else .CdCidade = String.Empty
                    If Not _dr("Dt_Inclusao") Is DBNull.Value Then .DtInclusao = CStr(_dr("Dt_Inclusao")) Else .DtInclusao = String.Empty
                    If Not _dr("Cd_IMunicipal") Is DBNull.Value Then .CdIMunicipal = CStr(_dr("Cd_IMunicipal")) Else .CdIMunicipal = String.Empty
                    If Not _dr("Ds_Complemento") Is DBNull.Value Then .DsComplemento = CStr(_dr("Ds_Complemento")) Else .DsComplemento = String.Empty
                    ' No_ChecksumPAF is kept as a string, while No_CheckSum below goes through
                    ' CInt. A NULL therefore becomes "" for the first and 0 for the second.
                    If Not _dr("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = CStr(_dr("No_ChecksumPAF")) Else .NoChecksumPAF = String.Empty
                    If Not _dr("Ds_AbreviadoTipoLogradouro") Is DBNull.Value Then .DsAbreviadoTipoLogradouro = CStr(_dr("Ds_AbreviadoTipoLogradouro")) Else .DsAbreviadoTipoLogradouro = String.Empty
                    If Not _dr("Nm_TipoLogradouro") Is DBNull.Value Then .NmTipoLogradouro = CStr(_dr("Nm_TipoLogradouro")) Else .NmTipoLogradouro = String.Empty
                    If Not _dr("Cd_TipoLogradouro") Is DBNull.Value Then .CdTipoLogradouro = CStr(_dr("Cd_TipoLogradouro")) Else .CdTipoLogradouro = String.Empty
                    If Not _dr("Nm_Cidade") Is DBNull.Value Then .NmCidade = CStr(_dr("Nm_Cidade")) Else .NmCidade = String.Empty
                    If Not _dr("Nm_UF") Is DBNull.Value Then .NmUF = CStr(_dr("Nm_UF")) Else .NmUF = String.Empty
                    If Not _dr("Ds_SiglaUF") Is DBNull.Value Then .DsSiglaUF = CStr(_dr("Ds_SiglaUF")) Else .DsSiglaUF = String.Empty
                    ' CInt rounds numeric values and throws an OverflowException for a value
                    ' outside the Int32 range. A NULL still becomes 0.
                    If Not _dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(_dr("No_CheckSum")) Else .NoCheckSum = 0
                    If Not _dr("Cd_AdministradoraCartaoEDI") Is DBNull.Value Then .CdAdministradoraCartaoEDI = CInt(_dr("Cd_AdministradoraCartaoEDI")) Else .CdAdministradoraCartaoEDI = 0
                End With
                ' A BO is added only after all its columns have been mapped. A conversion error
                ' part-way through a row stops the loop and no list is returned.
                AdministradoraCartao.Add(OAdministradoraCartaoBO)
            Loop
        Catch ex As Exception
            ' Any failure, including the permission exception, passes to the caller after the
            ' Finally block has run.
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection opened at the top is always closed
            ' before the method returns or throws.
            BDados.FecharConexao()
            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try
        ' Reached only when no exception occurred. The list then holds one BO per row read.
        Return AdministradoraCartao
    End Function

    ''' <summary>
    ''' Looks up a single administrator by code. It returns Nothing, rather than throwing, when the
    ''' reader yields no row.
    ''' </summary>
    Public Function Obter(ByRef CdAdministradoraCartao As Int32) As AdministradoraCartaoBO
        ' A code of 0 is refused before any connection is opened or any DAL is created.
        If CdAdministradoraCartao = 0 Then
            Throw New Exception("Erro na consulta da AdministradoraCartao, não foi informado o código para pesquisa")
        End If
        Dim DAL As IAdministradoraCartaoDAL = FabricaDeDados.FabricarAdministradoraCartaoDAL()
        Dim _dr As Common.DbDataReader
        Dim AdministradoraCartao As AdministradoraCartaoBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Only the first row of this reader is used. Any further rows are ignored.
            _dr = DAL._obter(BDados, CdAdministradoraCartao)
            ' When Read returns False, AdministradoraCartao keeps its initial Nothing and that is
            ' what gets returned.
            If _dr.Read() Then
                Dim OAdministradoraCartaoBO As New AdministradoraCartaoBO(BDados)
                With OAdministradoraCartaoBO
                    ' Uses the same NULL-to-default mapping as Consultar, so a BO from Obter and a
                    ' BO from Consultar for the same row carry the same values.
                    If Not _dr("Cd_AdministradoraCartao") Is DBNull.Value Then .CdAdministradoraCartao = CInt(_dr("Cd_AdministradoraCartao")) Else .CdAdministradoraCartao = 0
                    If Not _dr("Cd_Pessoa") Is DBNull.Value Then .CdPessoa = CStr(_dr("Cd_Pessoa")) Else .CdPessoa = String.Empty
                    If Not _dr("Cd_Agencia") Is DBNull.Value Then .CdAgencia = CInt(_dr("Cd_Agencia")) Else .CdAgencia = 0
                    If Not _dr("Cd_Banco") Is DBNull.Value Then .CdBanco = CInt(_dr("Cd_Banco")) Else .CdBanco = 0
                    If Not _dr("Cd_Conta") Is DBNull.Value Then .CdConta = CInt(_dr("Cd_Conta")) Else .CdConta = 0
                    If Not _dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(_dr("Ic_Sincronizado")) Else .IcSincronizado = False
                    If Not _dr("Nm_Observacao") Is DBNull.Value Then .NmObservacao = CStr(_dr("Nm_Observacao")) Else .NmObservacao = String.Empty
                    If Not _dr("Nm_AdministradoraCartao") Is DBNull.Value Then .NmAdministradoraCartao = CStr(_dr("Nm_AdministradoraCartao")) Else .NmAdministradoraCartao = String.Empty
                    If Not _dr("Nm_Fantasia") Is DBNull.Value Then .NmFantasia = CStr(_dr("Nm_Fantasia")) Else .NmFantasia = String.Empty
                    If Not _dr("Nm_Filiacao") Is DBNull.Value Then .NmFiliacao = CStr(_dr("Nm_Filiacao")) Else .NmFiliacao = String.Empty
                    If Not _dr("Cd_CgcCpf") Is DBNull.Value Then .CdCgcCpf = CStr(_dr("Cd_CgcCpf")) Else .CdCgcCpf = String.Empty
                    If Not _dr("Cd_Ep") Is DBNull.Value Then .CdEp = CStr(_dr("Cd_Ep")) Else .CdEp = String.Empty
                    If Not _dr("Cd_IEstRg") Is DBNull.Value Then .CdIEstRg = CStr(_dr("Cd_IEstRg")) Else .CdIEstRg = String.Empty
                    If Not _dr("Cd_Telefone") Is DBNull.Value Then .CdTelefone = CStr(_dr("Cd_Telefone")) Else .CdTelefone = String.Empty
                    If Not _dr("No_TipoPessoa") Is DBNull.Value Then .NoTipoPessoa = CStr(_dr("No_TipoPessoa")) Else .NoTipoPessoa = String.Empty
                    If Not _dr("Dt_FundNasc") Is DBNull.Value Then .DtFundNasc = CStr(_dr("Dt_FundNasc")) Else .DtFundNasc = String.Empty
                    If Not _dr("No_Imovel") Is DBNull.Value Then .NoImovel = CStr(_dr("No_Imovel")) Else .NoImovel = String.Empty
                    If Not _dr("Cd_Bairro") Is DBNull.Value Then .CdBairro = CStr(_dr("Cd_Bairro")) Else .CdBairro = String.Empty
                    If Not _dr("Nm_Logradouro") Is DBNull.Value Then .NmLogradouro = CStr(_dr("Nm_Logradouro")) Else .NmLogradouro = String.Empty
                    If Not _dr("Cd_UF") Is DBNull.Value Then .CdUF = CStr(_dr("Cd_UF")) Else .CdUF = String.Empty
                    If Not _dr("Cd_Cidade") Is DBNull.Value Then .CdCidade = CStr(_dr("Cd_Cidade")) Else .CdCidade = String.Empty
                    If Not _dr("Dt_Inclusao") Is DBNull.Value Then .DtInclusao = CStr(_dr("Dt_Inclusao")) Else .DtInclusao = String.Empty
                    If Not _dr("Cd_IMunicipal") Is DBNull.Value Then .CdIMunicipal = CStr(_dr("Cd_IMunicipal")) Else .CdIMunicipal = String.Empty
                    If Not _dr("Ds_Complemento") Is DBNull.Value Then .DsComplemento = CStr(_dr("Ds_Complemento")) Else .DsComplemento = String.Empty
                    If Not _dr("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = CStr(_dr("No_ChecksumPAF")) Else .NoChecksumPAF = String.Empty
                    If Not _dr("Ds_AbreviadoTipoLogradouro") Is DBNull.Value Then .DsAbreviadoTipoLogradouro = CStr(_dr("Ds_AbreviadoTipoLogradouro")) Else .DsAbreviadoTipoLogradouro = String.Empty
                    If Not _dr("Nm_TipoLogradouro") Is DBNull.Value Then .NmTipoLogradouro = CStr(_dr("Nm_TipoLogradouro")) Else .NmTipoLogradouro = String.Empty
                    If Not _dr("Cd_TipoLogradouro") Is DBNull.Value Then .CdTipoLogradouro = CStr(_dr("Cd_TipoLogradouro")) Else .CdTipoLogradouro = String.Empty
                    If Not _dr("Nm_Cidade") Is DBNull.Value Then .NmCidade = CStr(_dr("Nm_Cidade")) Else .NmCidade = String.Empty
                    If Not _dr("Nm_UF") Is DBNull.Value Then .NmUF = CStr(_dr("Nm_UF")) Else .NmUF = String.Empty
                    If Not _dr("Ds_SiglaUF") Is DBNull.Value Then .DsSiglaUF = CStr(_dr("Ds_SiglaUF")) Else .DsSiglaUF = String.Empty
                    If Not _dr("Cd_AdministradoraCartaoEDI") Is DBNull.Value Then .CdAdministradoraCartaoEDI = CInt(_dr("Cd_AdministradoraCartaoEDI")) Else .CdAdministradoraCartaoEDI = 0
                    If Not _dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(_dr("No_CheckSum")) Else .NoCheckSum = 0
                End With
                AdministradoraCartao = OAdministradoraCartaoBO
            End If
            ' The return value is fixed here, but the Finally block still runs first, closing the
            ' connection and the reader before the caller receives the BO.
            Return AdministradoraCartao
        Catch ex As Exception
            Throw ex
        Finally
            ' This runs even when the code check has not thrown and the DAL call failed. The
            ' connection is therefore closed on every path that reached the Try block.
            BDados.FecharConexao()
            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same query and mapping as Consultar, but it neither opens nor closes BDados. The caller must
    ''' already hold an open connection on the shared BancoDeDados and closes it itself.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdAdministradoraCartao As Int32 = 0, Optional ByVal NmAdministradoraCartao As String = "", Optional ByVal CdCgcCpf As String = "", Optional ByVal CdIEstRg As String = "") As List(Of AdministradoraCartaoBO)
        Dim AdministradoraCartaoDAL As IAdministradoraCartaoDAL = FabricaDeDados.FabricarAdministradoraCartaoDAL()
        Dim _dr As Common.DbDataReader = Nothing
        Dim AdministradoraCartao As New List(Of AdministradoraCartaoBO)
        Try
            ' The permission check runs on the caller's connection, because this method does not
            ' open one.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Gets its reader from the same DAL call that Consultar uses, so both methods return
            ' the same rows for the same filters.
            _dr = AdministradoraCartaoDAL._consultar(BDados, CdAdministradoraCartao, NmAdministradoraCartao, CdCgcCpf, CdIEstRg)
            Do While _dr.Read()
                Dim OAdministradoraCartaoBO As New AdministradoraCartaoBO(BDados)
                With OAdministradoraCartaoBO
                    If Not _dr("Cd_AdministradoraCartao") Is DBNull.Value Then .CdAdministradoraCartao = CInt(_dr("Cd_AdministradoraCartao")) Else .CdAdministradoraCartao = 0
                    If Not _dr("Cd_Pessoa") Is DBNull.Value Then .CdPessoa = CStr(_dr("Cd_Pessoa")) Else .CdPessoa = String.Empty
                    If Not _dr("Cd_Agencia") Is DBNull.Value Then .CdAgencia = CInt(_dr("Cd_Agencia")) Else .CdAgencia = 0
                    If Not _dr("Cd_Banco") Is DBNull.Value Then .CdBanco = CInt(_dr("Cd_Banco")) Else .CdBanco = 0
                    If Not _dr("Cd_Conta") Is DBNull.Value Then .CdConta = CInt(_dr("Cd_Conta")) Else .CdConta = 0
                    If Not _dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(_dr("Ic_Sincronizado")) Else .IcSincronizado = False
                    If Not _dr("Nm_Observacao") Is DBNull.Value Then .NmObservacao = CStr(_dr("Nm_Observacao")) Else .NmObservacao = String.Empty
                    If Not _dr("Nm_AdministradoraCartao") Is DBNull.Value Then .NmAdministradoraCartao = CStr(_dr("Nm_AdministradoraCartao")) Else .NmAdministradoraCartao = String.Empty
                    If Not _dr("Nm_Fantasia") Is DBNull.Value Then .NmFantasia = CStr(_dr("Nm_Fantasia")) Else .NmFantasia = String.Empty
                    If Not _dr("Nm_Filiacao") Is DBNull.Value Then .NmFiliacao = CStr(_dr("Nm_Filiacao")) Else .NmFiliacao = String.Empty
                    If Not _dr("Cd_CgcCpf") Is DBNull.Value Then .CdCgcCpf = CStr(_dr("Cd_CgcCpf")) Else .CdCgcCpf = String.Empty
                    If Not _dr("Cd_Ep") Is DBNull.Value Then .CdEp = CStr(_dr("Cd_Ep")) Else .CdEp = String.Empty
                    If Not _dr("Cd_IEstRg") Is DBNull.Value Then .CdIEstRg = CStr(_dr("Cd_IEstRg")) Else .CdIEstRg = String.Empty
                    If Not _dr("Cd_Telefone") Is DBNull.Value Then .CdTelefone = CStr(_dr("Cd_Telefone")) Else .CdTelefone = String.Empty
                    If Not _dr("No_TipoPessoa") Is DBNull.Value Then .NoTipoPessoa = CStr(_dr("No_TipoPessoa")) Else .NoTipoPessoa = String.Empty
                    If Not _dr("Dt_FundNasc") Is DBNull.Value Then .DtFundNasc = CStr(_dr("Dt_FundNasc")) Else .DtFundNasc = String.Empty
                    If Not _dr("No_Imovel") Is DBNull.Value Then .NoImovel = CStr(_dr("No_Imovel")) Else .NoImovel = String.Empty
                    If Not _dr("Cd_Bairro") Is DBNull.Value Then .CdBairro = CStr(_dr("Cd_Bairro")) Else .CdBairro = String.Empty
                    If Not _dr("Nm_Logradouro") Is DBNull.Value Then .NmLogradouro = CStr(_dr("Nm_Logradouro")) Else .NmLogradouro = String.Empty
                    If Not _dr("Cd_UF") Is DBNull.Value Then .CdUF = CStr(_dr("Cd_UF")) Else .CdUF = String.Empty
                    If Not _dr("Cd_Cidade") Is DBNull.Value Then .CdCidade = CStr(_dr("Cd_Cidade")) Else .CdCidade = String.Empty
                    If Not _dr("Dt_Inclusao") Is DBNull.Value Then .DtInclusao = CStr(_dr("Dt_Inclusao")) Else .DtInclusao = String.Empty
                    If Not _dr("Cd_IMunicipal") Is DBNull.Value Then .CdIMunicipal = CStr(_dr("Cd_IMunicipal")) Else .CdIMunicipal = String.Empty
                    If Not _dr("Ds_Complemento") Is DBNull.Value Then .DsComplemento = CStr(_dr("Ds_Complemento")) Else .DsComplemento = String.Empty
                    If Not _dr("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = CStr(_dr("No_ChecksumPAF")) Else .NoChecksumPAF = String.Empty
                    If Not _dr("Ds_AbreviadoTipoLogradouro") Is DBNull.Value Then .DsAbreviadoTipoLogradouro = CStr(_dr("Ds_AbreviadoTipoLogradouro")) Else .DsAbreviadoTipoLogradouro = String.Empty
                    If Not _dr("Nm_TipoLogradouro") Is DBNull.Value Then .NmTipoLogradouro = CStr(_dr("Nm_TipoLogradouro")) Else .NmTipoLogradouro = String.Empty
                    If Not _dr("Cd_TipoLogradouro") Is DBNull.Value Then .CdTipoLogradouro = CStr(_dr("Cd_TipoLogradouro")) Else .CdTipoLogradouro = String.Empty
                    If Not _dr("Nm_Cidade") Is DBNull.Value Then .NmCidade = CStr(_dr("Nm_Cidade")) Else .NmCidade = String.Empty
                    If Not _dr("Nm_UF") Is DBNull.Value Then .NmUF = CStr(_dr("Nm_UF")) Else .NmUF = String.Empty
                    If Not _dr("Ds_SiglaUF") Is DBNull.Value Then .DsSiglaUF = CStr(_dr("Ds_SiglaUF")) Else .DsSiglaUF = String.Empty
                    If Not _dr("Cd_AdministradoraCartaoEDI") Is DBNull.Value Then .CdAdministradoraCartaoEDI = CInt(_dr("Cd_AdministradoraCartaoEDI")) Else .CdAdministradoraCartaoEDI = 0
                    If Not _dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(_dr("No_CheckSum")) Else .NoCheckSum = 0
                End With
                AdministradoraCartao.Add(OAdministradoraCartaoBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here. The connection stays in whatever state the caller
            ' left it.
            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try
        ' An empty list comes back when the reader had no rows.
        Return AdministradoraCartao
    End Function

    ''' <summary>
    ''' Connection-less counterpart of Obter: it rejects code 0, reads at most one row, and returns
    ''' Nothing when the row is absent.
    ''' </summary>
    Friend Function _obter(ByRef CdAdministradoraCartao As Int32) As AdministradoraCartaoBO
        If CdAdministradoraCartao = 0 Then
            Throw New Exception("Erro na consulta da AdministradoraCartao, não foi informado o código para pesquisa")
        End If
        Dim DAL As IAdministradoraCartaoDAL = FabricaDeDados.FabricarAdministradoraCartaoDAL()
        Dim _dr As Common.DbDataReader
        Dim AdministradoraCartao As AdministradoraCartaoBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The DAL works on the caller's open BancoDeDados, so this call can run alongside
            ' other work the caller has started on that connection.
            _dr = DAL._obter(BDados, CdAdministradoraCartao)
            ' Only the first row is mapped, exactly as in Obter.
            If _dr.Read() Then
                Dim OAdministradoraCartaoBO As New AdministradoraCartaoBO(BDados)
                With OAdministradoraCartaoBO
                    If Not _dr("Cd_AdministradoraCartao") Is DBNull.Value Then .CdAdministradoraCartao = CInt(_dr("Cd_AdministradoraCartao")) Else .CdAdministradoraCartao = 0
                    If Not _dr("Cd_Pessoa") Is DBNull.Value Then .CdPessoa = CStr(_dr("Cd_Pessoa")) Else .CdPessoa = String.Empty
                    If Not _dr("Cd_Agencia") Is DBNull.Value Then .CdAgencia = CInt(_dr("Cd_Agencia")) Else .CdAgencia = 0
                    If Not _dr("Cd_Banco") Is DBNull.Value Then .CdBanco = CInt(_dr("Cd_Banco")) Else .CdBanco = 0
                    If Not _dr("Cd_Conta") Is DBNull.Value Then .CdConta = CInt(_dr("Cd_Conta")) Else .CdConta = 0
                    If Not _dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(_dr("Ic_Sincronizado")) Else .IcSincronizado = False
                    If Not _dr("Nm_Observacao") Is DBNull.Value Then .NmObservacao = CStr(_dr("Nm_Observacao")) Else .NmObservacao = String.Empty
                    If Not _dr("Nm_AdministradoraCartao") Is DBNull.Value Then .NmAdministradoraCartao = CStr(_dr("Nm_AdministradoraCartao")) Else .NmAdministradoraCartao = String.Empty
                    If Not _dr("Nm_Fantasia") Is DBNull.Value Then .NmFantasia = CStr(_dr("Nm_Fantasia")) Else .NmFantasia = String.Empty
                    If Not _dr("Nm_Filiacao") Is DBNull.Value Then .NmFiliacao = CStr(_dr("Nm_Filiacao")) Else .NmFiliacao = String.Empty
                    If Not _dr("Cd_CgcCpf") Is DBNull.Value Then .CdCgcCpf = CStr(_dr("Cd_CgcCpf")) Else .CdCgcCpf = String.Empty
                    If Not _dr("Cd_Ep") Is DBNull.Value Then .CdEp = CStr(_dr("Cd_Ep")) Else .CdEp = String.Empty
                    If Not _dr("Cd_IEstRg") Is DBNull.Value Then .CdIEstRg = CStr(_dr("Cd_IEstRg")) Else .CdIEstRg = String.Empty
                    If Not _dr("Cd_Telefone") Is DBNull.Value Then .CdTelefone = CStr(_dr("Cd_Telefone")) Else .CdTelefone = String.Empty
                    If Not _dr("No_TipoPessoa") Is DBNull.Value Then .NoTipoPessoa = CStr(_dr("No_TipoPessoa")) Else .NoTipoPessoa = String.Empty
                    If Not _dr("Dt_FundNasc") Is DBNull.Value Then .DtFundNasc = CStr(_dr("Dt_FundNasc")) Else .DtFundNasc = String.Empty
                    If Not _dr("No_Imovel") Is DBNull.Value Then .NoImovel = CStr(_dr("No_Imovel")) Else .NoImovel = String.Empty
                    If Not _dr("Cd_Bairro") Is DBNull.Value Then .CdBairro = CStr(_dr("Cd_Bairro")) Else .CdBairro = String.Empty
                    If Not _dr("Nm_Logradouro") Is DBNull.Value Then .NmLogradouro = CStr(_dr("Nm_Logradouro")) Else .NmLogradouro = String.Empty
                    If Not _dr("Cd_UF") Is DBNull.Value Then .CdUF = CStr(_dr("Cd_UF")) Else .CdUF = String.Empty
                    If Not _dr("Cd_Cidade") Is DBNull.Value Then .CdCidade = CStr(_dr("Cd_Cidade")) Else .CdCidade = String.Empty
                    If Not _dr("Dt_Inclusao") Is DBNull.Value Then .DtInclusao = CStr(_dr("Dt_Inclusao")) Else .DtInclusao = String.Empty
                    If Not _dr("Cd_IMunicipal") Is DBNull.Value Then .CdIMunicipal = CStr(_dr("Cd_IMunicipal")) Else .CdIMunicipal = String.Empty
                    If Not _dr("Ds_Complemento") Is DBNull.Value Then .DsComplemento = CStr(_dr("Ds_Complemento")) Else .DsComplemento = String.Empty
                    If Not _dr("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = CStr(_dr("No_ChecksumPAF")) Else .NoChecksumPAF = String.Empty
                    If Not _dr("Ds_AbreviadoTipoLogradouro") Is DBNull.Value Then .DsAbreviadoTipoLogradouro = CStr(_dr("Ds_AbreviadoTipoLogradouro")) Else .DsAbreviadoTipoLogradouro = String.Empty
                    If Not _dr("Nm_TipoLogradouro") Is DBNull.Value Then .NmTipoLogradouro = CStr(_dr("Nm_TipoLogradouro")) Else .NmTipoLogradouro = String.Empty
                    If Not _dr("Cd_TipoLogradouro") Is DBNull.Value Then .CdTipoLogradouro = CStr(_dr("Cd_TipoLogradouro")) Else .CdTipoLogradouro = String.Empty
                    If Not _dr("Nm_Cidade") Is DBNull.Value Then .NmCidade = CStr(_dr("Nm_Cidade")) Else .NmCidade = String.Empty
                    If Not _dr("Nm_UF") Is DBNull.Value Then .NmUF = CStr(_dr("Nm_UF")) Else .NmUF = String.Empty
                    If Not _dr("Ds_SiglaUF") Is DBNull.Value Then .DsSiglaUF = CStr(_dr("Ds_SiglaUF")) Else .DsSiglaUF = String.Empty
                    If Not _dr("Cd_AdministradoraCartaoEDI") Is DBNull.Value Then .CdAdministradoraCartaoEDI = CInt(_dr("Cd_AdministradoraCartaoEDI")) Else .CdAdministradoraCartaoEDI = 0
                    If Not _dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(_dr("No_CheckSum")) Else .NoCheckSum = 0
                End With
                AdministradoraCartao = OAdministradoraCartaoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try
        ' The result is returned after the Finally block has closed the reader. Nothing comes back
        ' when no row matched.
        Return AdministradoraCartao
    End Function

    ''' <summary>
    ''' Persists the changed items of the list in one transaction. Items whose FoiAtualizado is
    ''' False are skipped and not written.
    ''' </summary>
    Public Sub Salvar(ByRef AdministradoraCartaoBO As List(Of AdministradoraCartaoBO))
        Try
            ' Opened only for the permission lookup, then closed on the next lines before the
            ' transaction scope exists.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closing before the scope and reopening inside it means the connection is opened
            ' while the new transaction scope is ambient.
            BDados.FecharConexao()
            ' RequiresNew always starts its own transaction, separate from any transaction the
            ' caller may already have.
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Every BO is re-bound to this instance's BancoDeDados first, so each _salvar uses
                ' the connection opened inside the scope.
                For Each _AdministradoraCartaoBO As AdministradoraCartaoBO In AdministradoraCartaoBO
                    ' Only items flagged as updated are written. For example, a list of three BOs
                    ' with one changed leads to exactly one _salvar call.
                    If _AdministradoraCartaoBO.FoiAtualizado Then
                        _AdministradoraCartaoBO.DefinirBDados(BDados)
                        _AdministradoraCartaoBO._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned normally. An exception skips Complete,
                ' and disposing the scope at End Using then rolls back all the writes done so far.
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection reopened inside the scope, or the first one if the permission
            ' check threw.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item form of Salvar. It always calls _salvar, without looking at FoiAtualizado,
    ''' inside its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef AdministradoraCartaoBO As AdministradoraCartaoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Re-binding attaches the BO to the connection opened within the scope, whichever
                ' BancoDeDados it was created with.
                AdministradoraCartaoBO.DefinirBDados(BDados)
                AdministradoraCartaoBO._salvar()
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty BO bound to this BancoDeDados once the Incluir permission passes. The
    ''' connection is already closed again when the caller receives it.
    ''' </summary>
    Public Function Novo() As AdministradoraCartaoBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' No database read happens here. The BO only carries the BancoDeDados for later calls.
            Dim AdministradoraCartao As New AdministradoraCartaoBO(BDados)
            Return AdministradoraCartao
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Return, so creating the BO never leaves the connection open.
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Inserts one BO and returns the Int32 produced by its _incluir. Unlike Salvar, no
    ''' TransactionScope is opened here.
    ''' </summary>
    Public Function Incluir(ByRef AdministradoraCartao As AdministradoraCartaoBO) As Int32
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' The BO is bound to this instance's connection before inserting, whatever
            ' BancoDeDados it was created with.
            AdministradoraCartao.DefinirBDados(BDados)
            ' The value from _incluir is passed through unchanged. The Finally block closes the
            ' connection before the caller sees it.
            Return AdministradoraCartao._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one BO over this instance's connection with no TransactionScope of its own. Any
    ''' transaction applies only if the caller has one ambient.
    ''' </summary>
    Public Sub Alterar(ByRef AdministradoraCartao As AdministradoraCartaoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Re-binding first means _alterar uses the connection opened on this call.
            AdministradoraCartao.DefinirBDados(BDados)
            AdministradoraCartao._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item of the list in one new transaction. Unlike the list form of Salvar,
    ''' FoiAtualizado is not consulted, so each item is deleted.
    ''' </summary>
    Public Sub Excluir(ByRef AdministradoraCartaoBO As List(Of AdministradoraCartaoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Each BO is re-bound and deleted in list order. A failure on any item stops the
                ' loop before the remaining items are processed.
                For Each _AdministradoraCartaoBO As AdministradoraCartaoBO In AdministradoraCartaoBO
                    _AdministradoraCartaoBO.DefinirBDados(BDados)
                    _AdministradoraCartaoBO._excluir()
                Next
                ' Without this call, leaving the Using block rolls back every deletion already
                ' made in this loop.
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item delete with the same order of steps as the list form: permission check, close,
    ''' new scope, reopen, re-bind, _excluir, then Complete.
    ''' </summary>
    Public Sub Excluir(ByRef AdministradoraCartaoBO As AdministradoraCartaoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                AdministradoraCartaoBO.DefinirBDados(BDados)
                AdministradoraCartaoBO._excluir()
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the current user through Contexto with this instance's UsuarioVO and BancoDeDados,
    ''' so a connection must be open when it is called. It then decides by operation name alone.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False
        ' Any failure of this lookup propagates out of the calling method before any data is read
        ' or written.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        ' The name must match one of these literals as spelled, including "Impremir". Each
        ' recognised name yields True.
        Select Case dsMetodo
            Case "Consultar"
                acessoPermitido = True
            Case "Incluir"
                acessoPermitido = True
            Case "Alterar"
                acessoPermitido = True
            Case "Excluir"
                acessoPermitido = True
            Case "Impremir"
                acessoPermitido = True
            ' An unknown name does not return False but throws, with the name followed by a
            ' request to contact technical support inside the message.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        ' Reached only for a recognised name, so the value returned here is True.
        Return acessoPermitido
    End Function
End Class
