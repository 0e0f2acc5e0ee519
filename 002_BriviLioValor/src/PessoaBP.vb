' Gives callers a business-level entry point to person records. Each public method opens the
' BancoDeDados connection held by the instance, checks the requested operation through
' _acessoPermitido, does its work and closes the connection in a Finally block. Reads call an
' IPessoaDAL from FabricaDeDados and turn each reader row into a PessoaBO bound to the same
' BancoDeDados, replacing DBNull with 0, String.Empty, False or Nothing. Writes hand each PessoaBO
' the shared BancoDeDados through DefinirBDados and call its own _salvar, _incluir, _alterar or
' _excluir; the Salvar and Excluir overloads wrap that work in a new TransactionScope. The Friend
' _consultar, _obter and _obterCnpjOuCPF variants never open or close the connection, so the
' caller that shares the BancoDeDados controls it.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class PessoaBP
    ''' <summary>
    ''' Used here only to build the message of the exception thrown by the parameterless
    ''' constructor.
    ''' </summary>
    Const NOME_MODULO As String = "PessoaBP"


    ''' <summary>
    ''' Connection wrapper used by every operation and handed to every PessoaBO this class creates
    ''' or binds; only the constructors assign it, so it is never replaced afterwards.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity that _acessoPermitido passes to Contexto._obterUsuario on each permission
    ''' check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

#Region "Declaração dos Eventos"

    Public Event AndamentoPessoa(ByVal DsAndamento As String)

#End Region

    ''' <summary>
    ''' Always throws, so a usable instance can only come from one of the two constructors that
    ''' supply a BancoDeDados source.
    ''' </summary>
    Public Sub New() 'Construtor para Desktop

        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe " + NOME_MODULO + " sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a new BancoDeDados dedicated to this instance, passing the received module value
    ''' unchanged to the BancoDeDados constructor.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO) 'Construtor para WEB

        ' There is no Case Else: a module value not listed below leaves _BDados as Nothing, and
        ' any later method that reaches BDados then raises a NullReferenceException.
        Select Case NoModuloSistema

            Case comum.Enumerador.ModuloSistema.ValorPosSitef
                _BDados = New BancoDeDados(comum.Enumerador.ModuloSistema.ValorPosSitef, "")
            Case comum.Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(comum.Enumerador.ModuloSistema.Fiscal, "")

            Case comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(comum.Enumerador.ModuloSistema.Financeiro, "")

            Case comum.Enumerador.ModuloSistema.Gerencial
                _BDados = New BancoDeDados(comum.Enumerador.ModuloSistema.Gerencial, "")

            Case comum.Enumerador.ModuloSistema.Contabil
                _BDados = New BancoDeDados(comum.Enumerador.ModuloSistema.Contabil, "")

            Case comum.Enumerador.ModuloSistema.Cadastros
                _BDados = New BancoDeDados(comum.Enumerador.ModuloSistema.Cadastros, "")

            Case comum.Enumerador.ModuloSistema.SAT
                _BDados = New BancoDeDados(comum.Enumerador.ModuloSistema.SAT, "")

            Case comum.Enumerador.ModuloSistema.Spool
                _BDados = New BancoDeDados(comum.Enumerador.ModuloSistema.Spool, "")

            Case comum.Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(comum.Enumerador.ModuloSistema.CTe, "")

            Case comum.Enumerador.ModuloSistema.NFSe
                _BDados = New BancoDeDados(comum.Enumerador.ModuloSistema.NFSe, "")

            Case comum.Enumerador.ModuloSistema.OrdemServico
                _BDados = New BancoDeDados(comum.Enumerador.ModuloSistema.OrdemServico, "")

            Case comum.Enumerador.ModuloSistema.Licitacao
                _BDados = New BancoDeDados(comum.Enumerador.ModuloSistema.Licitacao, "")
        End Select

        ' The user is stored whichever branch ran, so permission checks have it available even
        ' when the module selected no BancoDeDados.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados owned by the caller instead of creating one, so this instance opens,
    ''' closes and transacts on that same object; being Friend, this constructor can only be called
    ''' from inside the assembly.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Every method below reaches the connection through this property rather than the field, so
    ''' both always refer to the object set by the constructor.
    ''' </summary>
    ReadOnly Property BDados() As BancoDeDados

        Get
            Return _BDados
        End Get

    End Property

    ''' <summary>
    ''' Read by _acessoPermitido to resolve the current user before each operation.
    ''' </summary>
    ReadOnly Property usuarioVO() As UsuarioVO

        Get
            Return _usuarioVO
        End Get

    End Property

    ''' <summary>
    ''' Returns every person the DAL query matches for the given filters. The default arguments are
    ''' passed unchanged to DAO._consultar, which decides how they filter. A query with no matches
    ''' yields an empty list, not Nothing, because the list is created before the Try block.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoa As Integer = 0,
                              Optional ByVal CdCgcCpf As String = "",
                              Optional ByVal CdIEstRg As String = "",
                              Optional ByVal NmLogradouro As String = "",
                              Optional ByVal NmLogradouroCob As String = "",
                              Optional ByVal NmPessoa As String = "",
                              Optional ByVal CdTelefone As String = "") As List(Of PessoaBO)

        ' A fresh DAL object is obtained from the factory on each call; nothing in this class
        ' caches it.
        Dim DAO As IPessoaDAL = FabricaDeDados.FabricarPessoaDAL()
        Dim drPessoa As System.Data.Common.DbDataReader = Nothing
        Dim dbPessoa As PessoaBO
        Dim lsPessoaBO As List(Of PessoaBO) = New List(Of PessoaBO) 'Para Retorno							

        Try
            ' _acessoPermitido passes BDados to Contexto._obterUsuario, so the connection is
            ' opened before the permission check and not after it.
            BDados.AbrirConexao()

            ' Only the five operation names handled in _acessoPermitido return True; any other
            ' name throws inside that function, so this Throw covers only a False result.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL receives the shared BDados, so the query runs on the connection opened at
            ' the top of the method.
            drPessoa = DAO._consultar(BDados, CdPessoa, CdCgcCpf, CdIEstRg, NmLogradouro, NmLogradouroCob, NmPessoa, CdTelefone)

            ' One PessoaBO is built for each row, and rows are added to the list in the order the
            ' reader returns them.
            While drPessoa.Read()

                'Montando um VO com dados da Pessoa lida do banco para adicionar	no Retorno
                dbPessoa = New PessoaBO(BDados)
                ' A column is copied only when it is not DBNull; otherwise the property receives a
                ' neutral default: 0 for codes and numbers, String.Empty for text, False for flags
                ' and Nothing for dates. The assignments rely on implicit conversion from the
                ' reader's Object, so a column that cannot convert aborts the whole query with an
                ' exception. Example: a row with Cd_Bairro NULL and Nm_Bairro 'Centro' gives
                ' CdBairro = 0 and NmBairro = 'Centro'.
                With dbPessoa
                    If Not drPessoa.Item("Cd_Bairro") Is DBNull.Value Then .CdBairro = drPessoa.Item("Cd_Bairro") Else .CdBairro = 0
                    If Not drPessoa.Item("Cd_BairroCob") Is DBNull.Value Then .CdBairroCob = drPessoa.Item("Cd_BairroCob") Else .CdBairroCob = 0
                    If Not drPessoa.Item("Cd_CgcCpf") Is DBNull.Value Then .CdCgcCpf = drPessoa.Item("Cd_CgcCpf") Else .CdCgcCpf = String.Empty
                    If Not drPessoa.Item("Cd_Cidade") Is DBNull.Value Then .CdCidade = drPessoa.Item("Cd_Cidade") Else .CdCidade = 0
                    If Not drPessoa.Item("Cd_CidadeCob") Is DBNull.Value Then .CdCidadeCob = drPessoa.Item("Cd_CidadeCob") Else .CdCidadeCob = 0
                    If Not drPessoa.Item("Cd_Ep") Is DBNull.Value Then .CdEp = drPessoa.Item("Cd_Ep") Else .CdEp = String.Empty
                    If Not drPessoa.Item("Cd_EpCob") Is DBNull.Value Then .CdEpCob = drPessoa.Item("Cd_EpCob") Else .CdEpCob = String.Empty
                    If Not drPessoa.Item("Cd_IEstRg") Is DBNull.Value Then .CdIEstRg = drPessoa.Item("Cd_IEstRg") Else .CdIEstRg = String.Empty
                    If Not drPessoa.Item("Cd_IMunicipal") Is DBNull.Value Then .CdIMunicipal = drPessoa.Item("Cd_IMunicipal") Else .CdIMunicipal = String.Empty
                    If Not drPessoa.Item("Cd_Pessoa") Is DBNull.Value Then .CdPessoa = drPessoa.Item("Cd_Pessoa") Else .CdPessoa = 0
                    If Not drPessoa.Item("Cd_Telefone") Is DBNull.Value Then .CdTelefone = drPessoa.Item("Cd_Telefone") Else .CdTelefone = String.Empty
                    If Not drPessoa.Item("Cd_TipoLogradouro") Is DBNull.Value Then .CdTipoLogradouro = drPessoa.Item("Cd_TipoLogradouro") Else .CdTipoLogradouro = 0
                    If Not drPessoa.Item("Nm_TipoLogradouro") Is DBNull.Value Then .NmTipoLogradouro = drPessoa.Item("Nm_TipoLogradouro") Else .NmTipoLogradouro = String.Empty
                    If Not drPessoa.Item("Cd_TipoLogradouroCob") Is DBNull.Value Then .CdTipoLogradouroCob = drPessoa.Item("Cd_TipoLogradouroCob") Else .CdTipoLogradouroCob = 0
                    If Not drPessoa.Item("Nm_TipoLogradouroCob") Is DBNull.Value Then .NmTipoLogradouroCob = drPessoa.Item("Nm_TipoLogradouroCob") Else .NmTipoLogradouroCob = String.Empty
                    If Not drPessoa.Item("Cd_UF") Is DBNull.Value Then .CdUF = drPessoa.Item("Cd_UF") Else .CdUF = 0
                    If Not drPessoa.Item("Cd_UfCob") Is DBNull.Value Then .CdUfCob = drPessoa.Item("Cd_UfCob") Else .CdUfCob = 0
                    If Not drPessoa.Item("Ds_Complemento") Is DBNull.Value Then .DsComplemento = drPessoa.Item("Ds_Complemento") Else .DsComplemento = String.Empty
                    If Not drPessoa.Item("Ds_ComplementoCob") Is DBNull.Value Then .DsComplementoCob = drPessoa.Item("Ds_ComplementoCob") Else .DsComplementoCob = String.Empty
                    If Not drPessoa.Item("Dt_FundNasc") Is DBNull.Value Then .DtFundNasc = drPessoa.Item("Dt_FundNasc") Else .DtFundNasc = Nothing
                    If Not drPessoa.Item("Dt_Inclusao") Is DBNull.Value Then .DtInclusao = drPessoa.Item("Dt_Inclusao") Else .DtInclusao = Nothing
                    If Not drPessoa.Item("Fl_IssRetido") Is DBNull.Value Then .FlIssRetido = drPessoa.Item("Fl_IssRetido") Else .FlIssRetido = False
                    If Not drPessoa.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = drPessoa.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not drPessoa.Item("Nm_Fantasia") Is DBNull.Value Then .NmFantasia = drPessoa.Item("Nm_Fantasia") Else .NmFantasia = String.Empty
                    If Not drPessoa.Item("Nm_Filiacao") Is DBNull.Value Then .NmFiliacao = drPessoa.Item("Nm_Filiacao") Else .NmFiliacao = String.Empty
                    If Not drPessoa.Item("Nm_Logradouro") Is DBNull.Value Then .NmLogradouro = drPessoa.Item("Nm_Logradouro") Else .NmLogradouro = String.Empty
                    If Not drPessoa.Item("Nm_LogradouroCob") Is DBNull.Value Then .NmLogradouroCob = drPessoa.Item("Nm_LogradouroCob") Else .NmLogradouroCob = String.Empty
                    If Not drPessoa.Item("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = drPessoa.Item("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If Not drPessoa.Item("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = drPessoa.Item("No_ChecksumPAF") Else .NoChecksumPAF = 0
                    If Not drPessoa.Item("No_Imovel") Is DBNull.Value Then .NoImovel = drPessoa.Item("No_Imovel") Else .NoImovel = 0
                    If Not drPessoa.Item("No_ImovelCob") Is DBNull.Value Then .NoImovelCob = drPessoa.Item("No_ImovelCob") Else .NoImovelCob = 0
                    If Not drPessoa.Item("No_TipoPessoa") Is DBNull.Value Then .NoTipoPessoa = drPessoa.Item("No_TipoPessoa") Else .NoTipoPessoa = 0
                    If Not drPessoa.Item("Ds_TipoPessoa") Is DBNull.Value Then .DsTipoPessoa = drPessoa.Item("Ds_TipoPessoa") Else .DsTipoPessoa = String.Empty
                    If Not drPessoa.Item("Ds_SiglaUF") Is DBNull.Value Then .DsSiglaUF = drPessoa.Item("Ds_SiglaUF") Else .DsSiglaUF = String.Empty
                    If Not drPessoa.Item("Ds_SiglaUFCob") Is DBNull.Value Then .DsSiglaUFCob = drPessoa.Item("Ds_SiglaUFCob") Else .DsSiglaUFCob = String.Empty
                    If Not drPessoa.Item("Nm_Cidade") Is DBNull.Value Then .NmCidade = drPessoa.Item("Nm_Cidade") Else .NmCidade = String.Empty
                    If Not drPessoa.Item("Nm_CidadeCob") Is DBNull.Value Then .NmCidadeCob = drPessoa.Item("Nm_CidadeCob") Else .NmCidadeCob = String.Empty
                    If Not drPessoa.Item("Nm_Bairro") Is DBNull.Value Then .NmBairro = drPessoa.Item("Nm_Bairro") Else .NmBairro = String.Empty
                    If Not drPessoa.Item("Nm_BairroCob") Is DBNull.Value Then .NmBairroCob = drPessoa.Item("Nm_BairroCob") Else .NmBairroCob = String.Empty
                    If Not drPessoa.Item("Ds_EMailCliente") Is DBNull.Value Then .DsEMailCliente = drPessoa.Item("Ds_EMailCliente") Else .DsEMailCliente = String.Empty
                    If Not drPessoa.Item("Ds_EMailFornecedor") Is DBNull.Value Then .DsEmailFornecedor = drPessoa.Item("Ds_EMailFornecedor") Else .DsEmailFornecedor = String.Empty
                    If Not drPessoa.Item("Ds_PontoDeReferencia") Is DBNull.Value Then .DsPontoDeReferencia = drPessoa.Item("Ds_PontoDeReferencia") Else .DsPontoDeReferencia = String.Empty
                    If Not drPessoa.Item("Nm_EMail") Is DBNull.Value Then .NmEMail = drPessoa.Item("Nm_EMail") Else .NmEMail = String.Empty
                    ' The image column is cast straight to a byte array, so a non-binary value in
                    ' it raises an InvalidCastException here.
                    If Not drPessoa.Item("Im_Pessoa") Is DBNull.Value Then
                        .ImPessoa = CType(drPessoa.Item("Im_Pessoa"), Byte())
                    Else
                        .ImPessoa = Nothing
                    End If
                    ' No_CheckSum is a separate column from No_ChecksumPAF read above; each of the
                    ' two falls back to 0 independently when it is NULL.
                    If Not drPessoa.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drPessoa.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                'Adicionando no Retorno
                lsPessoaBO.Add(dbPessoa)
            End While
        Catch ex As Exception
            ' The Finally block still runs before the exception reaches the caller.
            Throw ex
        Finally
            ' Runs on success, on failure and on a denied permission alike, releasing the
            ' connection opened at the start of the method and then the reader.
            BDados.FecharConexao()
            ' drPessoa is still Nothing when the permission check or the DAL call throws, which is
            ' why the reader is closed only under this test.
            If drPessoa IsNot Nothing Then
                drPessoa.Close()
            End If
        End Try

        Return lsPessoaBO
    End Function

    ''' <summary>
    ''' Loads one person by code. A code of 0 is rejected with an exception before any connection is
    ''' opened. CdPessoa is declared ByRef but is only read, and only the first row of the reader is
    ''' used.
    ''' </summary>
    Public Function Obter(ByRef CdPessoa As Integer) As PessoaBO

        'Validando o ID (PrimaryKey)
        If CdPessoa = 0 Then Throw New Exception("Erro na consulta da Pessoa, não foi informado o código para pesquisa")

        Dim DAO As IPessoaDAL = FabricaDeDados.FabricarPessoaDAL()
        Dim drPessoa As System.Data.Common.DbDataReader = Nothing
        Dim dbPessoa As PessoaBO = Nothing

        Try
            ' Opened first for the same reason as in Consultar: the permission check reaches the
            ' database through BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The code passed to the DAL is the one already checked for zero above.
            drPessoa = DAO._obter(BDados, CdPessoa)


            ' If no row comes back, Obter is never assigned, so the function returns Nothing and
            ' callers must test the result before using it.
            If drPessoa.Read() Then
                dbPessoa = New PessoaBO(BDados)

                ' Same DBNull-to-default mapping as in Consultar; a column added or renamed in one
                ' of the four copies in this class must be changed in the other three as well.
                With dbPessoa
                    If Not drPessoa.Item("Cd_Bairro") Is DBNull.Value Then .CdBairro = drPessoa.Item("Cd_Bairro") Else .CdBairro = 0
                    If Not drPessoa.Item("Cd_BairroCob") Is DBNull.Value Then .CdBairroCob = drPessoa.Item("Cd_BairroCob") Else .CdBairroCob = 0
                    If Not drPessoa.Item("Cd_CgcCpf") Is DBNull.Value Then .CdCgcCpf = drPessoa.Item("Cd_CgcCpf") Else .CdCgcCpf = String.Empty
                    If Not drPessoa.Item("Cd_Cidade") Is DBNull.Value Then .CdCidade = drPessoa.Item("Cd_Cidade") Else .CdCidade = 0
                    If Not drPessoa.Item("Cd_CidadeCob") Is DBNull.Value Then .CdCidadeCob = drPessoa.Item("Cd_CidadeCob") Else .CdCidadeCob = 0
                    If Not drPessoa.Item("Cd_Ep") Is DBNull.Value Then .CdEp = drPessoa.Item("Cd_Ep") Else .CdEp = String.Empty
                    If Not drPessoa.Item("Cd_EpCob") Is DBNull.Value Then .CdEpCob = drPessoa.Item("Cd_EpCob") Else .CdEpCob = String.Empty
                    If Not drPessoa.Item("Cd_IEstRg") Is DBNull.Value Then .CdIEstRg = drPessoa.Item("Cd_IEstRg") Else .CdIEstRg = String.Empty
                    If Not drPessoa.Item("Cd_IMunicipal") Is DBNull.Value Then .CdIMunicipal = drPessoa.Item("Cd_IMunicipal") Else .CdIMunicipal = String.Empty
                    If Not drPessoa.Item("Cd_Pessoa") Is DBNull.Value Then .CdPessoa = drPessoa.Item("Cd_Pessoa") Else .CdPessoa = 0
                    If Not drPessoa.Item("Cd_Telefone") Is DBNull.Value Then .CdTelefone = drPessoa.Item("Cd_Telefone") Else .CdTelefone = String.Empty
                    If Not drPessoa.Item("Cd_TipoLogradouro") Is DBNull.Value Then .CdTipoLogradouro = drPessoa.Item("Cd_TipoLogradouro") Else .CdTipoLogradouro = 0
                    If Not drPessoa.Item("Nm_TipoLogradouro") Is DBNull.Value Then .NmTipoLogradouro = drPessoa.Item("Nm_TipoLogradouro") Else .NmTipoLogradouro = String.Empty
                    If Not drPessoa.Item("Cd_TipoLogradouroCob") Is DBNull.Value Then .CdTipoLogradouroCob = drPessoa.Item("Cd_TipoLogradouroCob") Else .CdTipoLogradouroCob = 0
                    If Not drPessoa.Item("Nm_TipoLogradouroCob") Is DBNull.Value Then .NmTipoLogradouroCob = drPessoa.Item("Nm_TipoLogradouroCob") Else .NmTipoLogradouroCob = String.Empty
                    If Not drPessoa.Item("Cd_UF") Is DBNull.Value Then .CdUF = drPessoa.Item("Cd_UF") Else .CdUF = 0
                    If Not drPessoa.Item("Cd_UfCob") Is DBNull.Value Then .CdUfCob = drPessoa.Item("Cd_UfCob") Else .CdUfCob = 0
                    If Not drPessoa.Item("Ds_Complemento") Is DBNull.Value Then .DsComplemento = drPessoa.Item("Ds_Complemento") Else .DsComplemento = String.Empty
                    If Not drPessoa.Item("Ds_ComplementoCob") Is DBNull.Value Then .DsComplementoCob = drPessoa.Item("Ds_ComplementoCob") Else .DsComplementoCob = String.Empty
                    If Not drPessoa.Item("Dt_FundNasc") Is DBNull.Value Then .DtFundNasc = drPessoa.Item("Dt_FundNasc") Else .DtFundNasc = Nothing
                    If Not drPessoa.Item("Dt_Inclusao") Is DBNull.Value Then .DtInclusao = drPessoa.Item("Dt_Inclusao") Else .DtInclusao = Nothing
                    If Not drPessoa.Item("Fl_IssRetido") Is DBNull.Value Then .FlIssRetido = drPessoa.Item("Fl_IssRetido") Else .FlIssRetido = False
                    If Not drPessoa.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = drPessoa.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not drPessoa.Item("Nm_Fantasia") Is DBNull.Value Then .NmFantasia = drPessoa.Item("Nm_Fantasia") Else .NmFantasia = String.Empty
                    If Not drPessoa.Item("Nm_Filiacao") Is DBNull.Value Then .NmFiliacao = drPessoa.Item("Nm_Filiacao") Else .NmFiliacao = String.Empty
                    If Not drPessoa.Item("Nm_Logradouro") Is DBNull.Value Then .NmLogradouro = drPessoa.Item("Nm_Logradouro") Else .NmLogradouro = String.Empty
                    If Not drPessoa.Item("Nm_LogradouroCob") Is DBNull.Value Then .NmLogradouroCob = drPessoa.Item("Nm_LogradouroCob") Else .NmLogradouroCob = String.Empty
                    If Not drPessoa.Item("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = drPessoa.Item("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If Not drPessoa.Item("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = drPessoa.Item("No_ChecksumPAF") Else .NoChecksumPAF = 0
                    If Not drPessoa.Item("No_Imovel") Is DBNull.Value Then .NoImovel = drPessoa.Item("No_Imovel") Else .NoImovel = 0
                    If Not drPessoa.Item("No_ImovelCob") Is DBNull.Value Then .NoImovelCob = drPessoa.Item("No_ImovelCob") Else .NoImovelCob = 0
                    If Not drPessoa.Item("No_TipoPessoa") Is DBNull.Value Then .NoTipoPessoa = drPessoa.Item("No_TipoPessoa") Else .NoTipoPessoa = 0
                    If Not drPessoa.Item("Ds_TipoPessoa") Is DBNull.Value Then .DsTipoPessoa = drPessoa.Item("Ds_TipoPessoa") Else .DsTipoPessoa = String.Empty
                    If Not drPessoa.Item("Ds_SiglaUF") Is DBNull.Value Then .DsSiglaUF = drPessoa.Item("Ds_SiglaUF") Else .DsSiglaUF = String.Empty
                    If Not drPessoa.Item("Ds_SiglaUFCob") Is DBNull.Value Then .DsSiglaUFCob = drPessoa.Item("Ds_SiglaUFCob") Else .DsSiglaUFCob = String.Empty
                    If Not drPessoa.Item("Nm_Cidade") Is DBNull.Value Then .NmCidade = drPessoa.Item("Nm_Cidade") Else .NmCidade = String.Empty
                    If Not drPessoa.Item("Nm_CidadeCob") Is DBNull.Value Then .NmCidadeCob = drPessoa.Item("Nm_CidadeCob") Else .NmCidadeCob = String.Empty
                    If Not drPessoa.Item("Nm_Bairro") Is DBNull.Value Then .NmBairro = drPessoa.Item("Nm_Bairro") Else .NmBairro = String.Empty
                    If Not drPessoa.Item("Nm_BairroCob") Is DBNull.Value Then .NmBairroCob = drPessoa.Item("Nm_BairroCob") Else .NmBairroCob = String.Empty
                    If Not drPessoa.Item("Ds_EMailCliente") Is DBNull.Value Then .DsEMailCliente = drPessoa.Item("Ds_EMailCliente") Else .DsEMailCliente = String.Empty
                    If Not drPessoa.Item("Ds_EMailFornecedor") Is DBNull.Value Then .DsEmailFornecedor = drPessoa.Item("Ds_EMailFornecedor") Else .DsEmailFornecedor = String.Empty
                    If Not drPessoa.Item("Ds_PontoDeReferencia") Is DBNull.Value Then .DsPontoDeReferencia = drPessoa.Item("Ds_PontoDeReferencia") Else .DsPontoDeReferencia = String.Empty
                    If Not drPessoa.Item("Nm_EMail") Is DBNull.Value Then .NmEMail = drPessoa.Item("Nm_EMail") Else .NmEMail = String.Empty
                    If Not drPessoa.Item("Im_Pessoa") Is DBNull.Value Then
                        .ImPessoa = CType(drPessoa.Item("Im_Pessoa"), Byte())
                    Else
                        .ImPessoa = Nothing
                    End If
                    If Not drPessoa.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drPessoa.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ' The result is set through the function name, so execution continues through
                ' Finally and the assigned object is returned once the connection and reader are
                ' closed.
                Obter = dbPessoa
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed before the reader, in the same order as in Consultar.
            BDados.FecharConexao()
            If drPessoa IsNot Nothing Then
                drPessoa.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same query and row mapping as Consultar but without AbrirConexao or FecharConexao. This lets
    ''' it run on a connection another object already opened on the shared BancoDeDados, for
    ''' instance an instance built with the Friend constructor.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoa As Integer = 0,
                               Optional ByVal CdCgcCpf As String = "",
                               Optional ByVal CdIEstRg As String = "",
                               Optional ByVal NmLogradouro As String = "",
                               Optional ByVal NmLogradouroCob As String = "",
                               Optional ByVal NmPessoa As String = "",
                               Optional ByVal CdTelefone As String = "") As List(Of PessoaBO)

        ' The DAL is again taken from the factory on each call, exactly as in the public version.
        Dim DAO As IPessoaDAL = FabricaDeDados.FabricarPessoaDAL()
        Dim drPessoa As System.Data.Common.DbDataReader = Nothing
        Dim dbPessoa As PessoaBO
        Dim lsPessoaBO As List(Of PessoaBO) = New List(Of PessoaBO) 'Para Retorno			

        Try
            ' The permission check still calls Contexto._obterUsuario with BDados, so it depends
            ' on whatever connection state the caller left.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Receives the same filter arguments as the public Consultar and forwards them
            ' unchanged.
            drPessoa = DAO._consultar(BDados, CdPessoa, CdCgcCpf, CdIEstRg, NmLogradouro, NmLogradouroCob, NmPessoa, CdTelefone)


            ' Rows are turned into PessoaBO objects exactly as in Consultar, one per row, with the
            ' same defaults for NULL columns.
            While drPessoa.Read()

                'Montando um VO com dados da Pessoa lida do banco para adicionar	no Retorno
                dbPessoa = New PessoaBO(BDados)
                With dbPessoa
                    If Not drPessoa.Item("Cd_Bairro") Is DBNull.Value Then .CdBairro = drPessoa.Item("Cd_Bairro") Else .CdBairro = 0
                    If Not drPessoa.Item("Cd_BairroCob") Is DBNull.Value Then .CdBairroCob = drPessoa.Item("Cd_BairroCob") Else .CdBairroCob = 0
                    If Not drPessoa.Item("Cd_CgcCpf") Is DBNull.Value Then .CdCgcCpf = drPessoa.Item("Cd_CgcCpf") Else .CdCgcCpf = String.Empty
                    If Not drPessoa.Item("Cd_Cidade") Is DBNull.Value Then .CdCidade = drPessoa.Item("Cd_Cidade") Else .CdCidade = 0
                    If Not drPessoa.Item("Cd_CidadeCob") Is DBNull.Value Then .CdCidadeCob = drPessoa.Item("Cd_CidadeCob") Else .CdCidadeCob = 0
                    If Not drPessoa.Item("Cd_Ep") Is DBNull.Value Then .CdEp = drPessoa.Item("Cd_Ep") Else .CdEp = String.Empty
                    If Not drPessoa.Item("Cd_EpCob") Is DBNull.Value Then .CdEpCob = drPessoa.Item("Cd_EpCob") Else .CdEpCob = String.Empty
                    If Not drPessoa.Item("Cd_IEstRg") Is DBNull.Value Then .CdIEstRg = drPessoa.Item("Cd_IEstRg") Else .CdIEstRg = String.Empty
                    If Not drPessoa.Item("Cd_IMunicipal") Is DBNull.Value Then .CdIMunicipal = drPessoa.Item("Cd_IMunicipal") Else .CdIMunicipal = String.Empty
                    If Not drPessoa.Item("Cd_Pessoa") Is DBNull.Value Then .CdPessoa = drPessoa.Item("Cd_Pessoa") Else .CdPessoa = 0
                    If Not drPessoa.Item("Cd_Telefone") Is DBNull.Value Then .CdTelefone = drPessoa.Item("Cd_Telefone") Else .CdTelefone = String.Empty
                    If Not drPessoa.Item("Cd_TipoLogradouro") Is DBNull.Value Then .CdTipoLogradouro = drPessoa.Item("Cd_TipoLogradouro") Else .CdTipoLogradouro = 0
                    If Not drPessoa.Item("Nm_TipoLogradouro") Is DBNull.Value Then .NmTipoLogradouro = drPessoa.Item("Nm_TipoLogradouro") Else .NmTipoLogradouro = String.Empty
                    If Not drPessoa.Item("Cd_TipoLogradouroCob") Is DBNull.Value Then .CdTipoLogradouroCob = drPessoa.Item("Cd_TipoLogradouroCob") Else .CdTipoLogradouroCob = 0
                    If Not drPessoa.Item("Nm_TipoLogradouroCob") Is DBNull.Value Then .NmTipoLogradouroCob = drPessoa.Item("Nm_TipoLogradouroCob") Else .NmTipoLogradouroCob = String.Empty
                    If Not drPessoa.Item("Cd_UF") Is DBNull.Value Then .CdUF = drPessoa.Item("Cd_UF") Else .CdUF = 0
                    If Not drPessoa.Item("Cd_UfCob") Is DBNull.Value Then .CdUfCob = drPessoa.Item("Cd_UfCob") Else .CdUfCob = 0
                    If Not drPessoa.Item("Ds_Complemento") Is DBNull.Value Then .DsComplemento = drPessoa.Item("Ds_Complemento") Else .DsComplemento = String.Empty
                    If Not drPessoa.Item("Ds_ComplementoCob") Is DBNull.Value Then .DsComplementoCob = drPessoa.Item("Ds_ComplementoCob") Else .DsComplementoCob = String.Empty
                    If Not drPessoa.Item("Dt_FundNasc") Is DBNull.Value Then .DtFundNasc = drPessoa.Item("Dt_FundNasc") Else .DtFundNasc = Nothing
                    If Not drPessoa.Item("Dt_Inclusao") Is DBNull.Value Then .DtInclusao = drPessoa.Item("Dt_Inclusao") Else .DtInclusao = Nothing
                    If Not drPessoa.Item("Fl_IssRetido") Is DBNull.Value Then .FlIssRetido = drPessoa.Item("Fl_IssRetido") Else .FlIssRetido = False
                    If Not drPessoa.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = drPessoa.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not drPessoa.Item("Nm_Fantasia") Is DBNull.Value Then .NmFantasia = drPessoa.Item("Nm_Fantasia") Else .NmFantasia = String.Empty
                    If Not drPessoa.Item("Nm_Filiacao") Is DBNull.Value Then .NmFiliacao = drPessoa.Item("Nm_Filiacao") Else .NmFiliacao = String.Empty
                    If Not drPessoa.Item("Nm_Logradouro") Is DBNull.Value Then .NmLogradouro = drPessoa.Item("Nm_Logradouro") Else .NmLogradouro = String.Empty
                    If Not drPessoa.Item("Nm_LogradouroCob") Is DBNull.Value Then .NmLogradouroCob = drPessoa.Item("Nm_LogradouroCob") Else .NmLogradouroCob = String.Empty
                    If Not drPessoa.Item("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = drPessoa.Item("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If Not drPessoa.Item("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = drPessoa.Item("No_ChecksumPAF") Else .NoChecksumPAF = 0
                    If Not drPessoa.Item("No_Imovel") Is DBNull.Value Then .NoImovel = drPessoa.Item("No_Imovel") Else .NoImovel = 0
                    If Not drPessoa.Item("No_ImovelCob") Is DBNull.Value Then .NoImovelCob = drPessoa.Item("No_ImovelCob") Else .NoImovelCob = 0
                    If Not drPessoa.Item("No_TipoPessoa") Is DBNull.Value Then .NoTipoPessoa = drPessoa.Item("No_TipoPessoa") Else .NoTipoPessoa = 0
                    If Not drPessoa.Item("Ds_TipoPessoa") Is DBNull.Value Then .DsTipoPessoa = drPessoa.Item("Ds_TipoPessoa") Else .DsTipoPessoa = String.Empty
                    If Not drPessoa.Item("Ds_SiglaUF") Is DBNull.Value Then .DsSiglaUF = drPessoa.Item("Ds_SiglaUF") Else .DsSiglaUF = String.Empty
                    If Not drPessoa.Item("Ds_SiglaUFCob") Is DBNull.Value Then .DsSiglaUFCob = drPessoa.Item("Ds_SiglaUFCob") Else .DsSiglaUFCob = String.Empty
                    If Not drPessoa.Item("Nm_Cidade") Is DBNull.Value Then .NmCidade = drPessoa.Item("Nm_Cidade") Else .NmCidade = String.Empty
                    If Not drPessoa.Item("Nm_CidadeCob") Is DBNull.Value Then .NmCidadeCob = drPessoa.Item("Nm_CidadeCob") Else .NmCidadeCob = String.Empty
                    If Not drPessoa.Item("Nm_Bairro") Is DBNull.Value Then .NmBairro = drPessoa.Item("Nm_Bairro") Else .NmBairro = String.Empty
                    If Not drPessoa.Item("Nm_BairroCob") Is DBNull.Value Then .NmBairroCob = drPessoa.Item("Nm_BairroCob") Else .NmBairroCob = String.Empty
                    If Not drPessoa.Item("Ds_EMailCliente") Is DBNull.Value Then .DsEMailCliente = drPessoa.Item("Ds_EMailCliente") Else .DsEMailCliente = String.Empty
                    If Not drPessoa.Item("Ds_EMailFornecedor") Is DBNull.Value Then .DsEmailFornecedor = drPessoa.Item("Ds_EMailFornecedor") Else .DsEmailFornecedor = String.Empty
                    If Not drPessoa.Item("Ds_PontoDeReferencia") Is DBNull.Value Then .DsPontoDeReferencia = drPessoa.Item("Ds_PontoDeReferencia") Else .DsPontoDeReferencia = String.Empty
                    If Not drPessoa.Item("Nm_EMail") Is DBNull.Value Then .NmEMail = drPessoa.Item("Nm_EMail") Else .NmEMail = String.Empty
                    If Not drPessoa.Item("Im_Pessoa") Is DBNull.Value Then
                        .ImPessoa = CType(drPessoa.Item("Im_Pessoa"), Byte())
                    Else
                        .ImPessoa = Nothing
                    End If
                    If Not drPessoa.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drPessoa.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                'Adicionando no Retorno
                lsPessoaBO.Add(dbPessoa)
            End While
        Catch ex As Exception
            ' Only the reader cleanup in Finally runs before the exception propagates; the
            ' connection is not touched.
            Throw ex
        Finally
            ' Only the reader is closed; the connection is left open or closed exactly as the
            ' caller had it.
            If drPessoa IsNot Nothing Then
                drPessoa.Close()
            End If
        End Try

        Return lsPessoaBO
    End Function


    ''' <summary>
    ''' Single-row counterpart of _consultar, with the same zero-code rejection and the same Nothing
    ''' result when no row matches; opening and closing the connection is left to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoa As Integer) As PessoaBO

        'Validando o ID (PrimaryKey)
        If CdPessoa = 0 Then Throw New Exception("Erro na consulta da Pessoa, não foi informado o código para pesquisa")

        Dim DAO As IPessoaDAL = FabricaDeDados.FabricarPessoaDAL()
        Dim drPessoa As System.Data.Common.DbDataReader = Nothing
        Dim dbPessoa As PessoaBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Runs on the caller's connection through BDados, with the code already checked for
            ' zero.
            drPessoa = DAO._obter(BDados, CdPessoa)


            ' Only the first row is read; any further rows the DAL returns are ignored.
            If drPessoa.Read() Then
                dbPessoa = New PessoaBO(BDados)

                ' Same columns as the other mappings, though Nm_Logradouro and Nm_LogradouroCob
                ' are read later in the list; each assignment stands alone, so the order has no
                ' effect on the result.
                With dbPessoa
                    If Not drPessoa.Item("Cd_Bairro") Is DBNull.Value Then .CdBairro = drPessoa.Item("Cd_Bairro") Else .CdBairro = 0
                    If Not drPessoa.Item("Cd_BairroCob") Is DBNull.Value Then .CdBairroCob = drPessoa.Item("Cd_BairroCob") Else .CdBairroCob = 0
                    If Not drPessoa.Item("Cd_CgcCpf") Is DBNull.Value Then .CdCgcCpf = drPessoa.Item("Cd_CgcCpf") Else .CdCgcCpf = String.Empty
                    If Not drPessoa.Item("Cd_Cidade") Is DBNull.Value Then .CdCidade = drPessoa.Item("Cd_Cidade") Else .CdCidade = 0
                    If Not drPessoa.Item("Cd_CidadeCob") Is DBNull.Value Then .CdCidadeCob = drPessoa.Item("Cd_CidadeCob") Else .CdCidadeCob = 0
                    If Not drPessoa.Item("Cd_Ep") Is DBNull.Value Then .CdEp = drPessoa.Item("Cd_Ep") Else .CdEp = String.Empty
                    If Not drPessoa.Item("Cd_EpCob") Is DBNull.Value Then .CdEpCob = drPessoa.Item("Cd_EpCob") Else .CdEpCob = String.Empty
                    If Not drPessoa.Item("Cd_IEstRg") Is DBNull.Value Then .CdIEstRg = drPessoa.Item("Cd_IEstRg") Else .CdIEstRg = String.Empty
                    If Not drPessoa.Item("Cd_IMunicipal") Is DBNull.Value Then .CdIMunicipal = drPessoa.Item("Cd_IMunicipal") Else .CdIMunicipal = String.Empty
                    If Not drPessoa.Item("Cd_Pessoa") Is DBNull.Value Then .CdPessoa = drPessoa.Item("Cd_Pessoa") Else .CdPessoa = 0
                    If Not drPessoa.Item("Cd_Telefone") Is DBNull.Value Then .CdTelefone = drPessoa.Item("Cd_Telefone") Else .CdTelefone = String.Empty
                    If Not drPessoa.Item("Cd_TipoLogradouro") Is DBNull.Value Then .CdTipoLogradouro = drPessoa.Item("Cd_TipoLogradouro") Else .CdTipoLogradouro = 0
                    If Not drPessoa.Item("Nm_TipoLogradouro") Is DBNull.Value Then .NmTipoLogradouro = drPessoa.Item("Nm_TipoLogradouro") Else .NmTipoLogradouro = String.Empty
                    If Not drPessoa.Item("Cd_TipoLogradouroCob") Is DBNull.Value Then .CdTipoLogradouroCob = drPessoa.Item("Cd_TipoLogradouroCob") Else .CdTipoLogradouroCob = 0
                    If Not drPessoa.Item("Nm_TipoLogradouroCob") Is DBNull.Value Then .NmTipoLogradouroCob = drPessoa.Item("Nm_TipoLogradouroCob") Else .NmTipoLogradouroCob = String.Empty
                    If Not drPessoa.Item("Cd_UF") Is DBNull.Value Then .CdUF = drPessoa.Item("Cd_UF") Else .CdUF = 0
                    If Not drPessoa.Item("Cd_UfCob") Is DBNull.Value Then .CdUfCob = drPessoa.Item("Cd_UfCob") Else .CdUfCob = 0
                    If Not drPessoa.Item("Ds_Complemento") Is DBNull.Value Then .DsComplemento = drPessoa.Item("Ds_Complemento") Else .DsComplemento = String.Empty
                    If Not drPessoa.Item("Ds_ComplementoCob") Is DBNull.Value Then .DsComplementoCob = drPessoa.Item("Ds_ComplementoCob") Else .DsComplementoCob = String.Empty
                    If Not drPessoa.Item("Dt_FundNasc") Is DBNull.Value Then .DtFundNasc = drPessoa.Item("Dt_FundNasc") Else .DtFundNasc = Nothing
                    If Not drPessoa.Item("Dt_Inclusao") Is DBNull.Value Then .DtInclusao = drPessoa.Item("Dt_Inclusao") Else .DtInclusao = Nothing
                    If Not drPessoa.Item("Fl_IssRetido") Is DBNull.Value Then .FlIssRetido = drPessoa.Item("Fl_IssRetido") Else .FlIssRetido = False
                    If Not drPessoa.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = drPessoa.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not drPessoa.Item("Nm_Fantasia") Is DBNull.Value Then .NmFantasia = drPessoa.Item("Nm_Fantasia") Else .NmFantasia = String.Empty
                    If Not drPessoa.Item("Nm_Filiacao") Is DBNull.Value Then .NmFiliacao = drPessoa.Item("Nm_Filiacao") Else .NmFiliacao = String.Empty
                    If Not drPessoa.Item("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = drPessoa.Item("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If Not drPessoa.Item("No_ChecksumPAF") Is DBNull.Value Then .NoChecksumPAF = drPessoa.Item("No_ChecksumPAF") Else .NoChecksumPAF = 0
                    If Not drPessoa.Item("No_Imovel") Is DBNull.Value Then .NoImovel = drPessoa.Item("No_Imovel") Else .NoImovel = 0
                    If Not drPessoa.Item("No_ImovelCob") Is DBNull.Value Then .NoImovelCob = drPessoa.Item("No_ImovelCob") Else .NoImovelCob = 0
                    If Not drPessoa.Item("No_TipoPessoa") Is DBNull.Value Then .NoTipoPessoa = drPessoa.Item("No_TipoPessoa") Else .NoTipoPessoa = 0
                    If Not drPessoa.Item("Ds_TipoPessoa") Is DBNull.Value Then .DsTipoPessoa = drPessoa.Item("Ds_TipoPessoa") Else .DsTipoPessoa = String.Empty
                    If Not drPessoa.Item("Ds_SiglaUF") Is DBNull.Value Then .DsSiglaUF = drPessoa.Item("Ds_SiglaUF") Else .DsSiglaUF = String.Empty
                    If Not drPessoa.Item("Ds_SiglaUFCob") Is DBNull.Value Then .DsSiglaUFCob = drPessoa.Item("Ds_SiglaUFCob") Else .DsSiglaUFCob = String.Empty
                    If Not drPessoa.Item("Nm_Cidade") Is DBNull.Value Then .NmCidade = drPessoa.Item("Nm_Cidade") Else .NmCidade = String.Empty
                    If Not drPessoa.Item("Nm_CidadeCob") Is DBNull.Value Then .NmCidadeCob = drPessoa.Item("Nm_CidadeCob") Else .NmCidadeCob = String.Empty
                    If Not drPessoa.Item("Nm_Bairro") Is DBNull.Value Then .NmBairro = drPessoa.Item("Nm_Bairro") Else .NmBairro = String.Empty
                    If Not drPessoa.Item("Nm_BairroCob") Is DBNull.Value Then .NmBairroCob = drPessoa.Item("Nm_BairroCob") Else .NmBairroCob = String.Empty
                    If Not drPessoa.Item("Ds_EMailCliente") Is DBNull.Value Then .DsEMailCliente = drPessoa.Item("Ds_EMailCliente") Else .DsEMailCliente = String.Empty
                    If Not drPessoa.Item("Ds_EMailFornecedor") Is DBNull.Value Then .DsEmailFornecedor = drPessoa.Item("Ds_EMailFornecedor") Else .DsEmailFornecedor = String.Empty
                    If Not drPessoa.Item("Nm_Logradouro") Is DBNull.Value Then .NmLogradouro = drPessoa.Item("Nm_Logradouro") Else .NmLogradouro = String.Empty
                    If Not drPessoa.Item("Nm_LogradouroCob") Is DBNull.Value Then .NmLogradouroCob = drPessoa.Item("Nm_LogradouroCob") Else .NmLogradouroCob = String.Empty
                    If Not drPessoa.Item("Ds_PontoDeReferencia") Is DBNull.Value Then .DsPontoDeReferencia = drPessoa.Item("Ds_PontoDeReferencia") Else .DsPontoDeReferencia = String.Empty
                    If Not drPessoa.Item("Nm_EMail") Is DBNull.Value Then .NmEMail = drPessoa.Item("Nm_EMail") Else .NmEMail = String.Empty
                    If Not drPessoa.Item("Im_Pessoa") Is DBNull.Value Then
                        .ImPessoa = CType(drPessoa.Item("Im_Pessoa"), Byte())
                    Else
                        .ImPessoa = Nothing
                    End If
                    If Not drPessoa.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = drPessoa.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ' Left unassigned when the reader has no row, which makes _obter return Nothing.
                _obter = dbPessoa
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed even when the mapping throws partway through a row.
            If drPessoa IsNot Nothing Then
                drPessoa.Close()
            End If

        End Try
    End Function

    ''' <summary>
    ''' Saves every changed person in the list as one unit: either all _salvar calls commit together
    ''' or, if any of them throws, Complete is skipped and disposing the scope rolls the work back.
    ''' </summary>
    Public Sub Salvar(ByRef PessoaBO As List(Of PessoaBO))
        Try
            ' Opened only so the permission check can load the user; it is closed again right
            ' after the check.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection is closed before the scope exists and reopened inside it; a
            ' connection opened inside a TransactionScope enlists in that transaction (for
            ' providers that support automatic enlistment), which one left open from before the
            ' scope would not.
            BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even when the caller already has an
            ' ambient one, so this commit or rollback does not follow the caller's transaction.
            Using scopoDeEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each db As PessoaBO In PessoaBO

                    ' Only items flagged FoiAtualizado are written and unchanged ones are skipped;
                    ' a list with no flagged items, or an empty list, completes an empty
                    ' transaction.
                    If db.FoiAtualizado Then
                        ' Binding each item to this class's BancoDeDados makes _salvar use the
                        ' connection opened inside the scope, whatever BancoDeDados the item held
                        ' before.
                        db.DefinirBDados(BDados)
                        db._salvar()
                    End If
                Next

                ' Reached only when every flagged item saved without an exception; without this
                ' call the transaction is rolled back when the scope is disposed.
                scopoDeEscopo.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection reopened inside the scope or, when the permission check
            ' failed, the one opened at the top.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object form of Salvar: unlike the list overload it does not consult FoiAtualizado, so
    ''' the object is passed to _salvar whatever its state.
    ''' </summary>
    Public Sub Salvar(ByRef PessoaBO As PessoaBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Same close-then-reopen sequence as the list overload, so the write happens on a
            ' connection enlisted in the new scope.
            BDados.FecharConexao()
            Using scopoDeEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                With PessoaBO
                    ' Binds the object to this instance's BancoDeDados before saving, exactly as
                    ' each list item is bound in the other overload.
                    .DefinirBDados(BDados)
                    ._salvar()
                End With

                ' Commits only if _salvar returned without throwing.
                scopoDeEscopo.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Creates an empty PessoaBO bound to BDados after an Alterar permission check, not an Incluir
    ''' one; nothing is written to the database. Finally closes the connection before the caller
    ''' receives the object.
    ''' </summary>
    Public Function Novo() As PessoaBO
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The new object is built while the connection is open, but the connection is closed
            ' by the time it reaches the caller.
            Return New PessoaBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one person with no TransactionScope; the Integer returned is whatever
    ''' PessoaBO._incluir returns, passed through unchanged.
    ''' </summary>
    Public Function Incluir(ByRef Pessoa As PessoaBO) As Integer
        Try
            BDados.AbrirConexao()

            ' This is the only method that checks the Incluir operation name.
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            With Pessoa
                .DefinirBDados(BDados)
                ' Returning from inside the With block still runs Finally, so the connection
                ' closes after _incluir has finished.
                Return ._incluir()
            End With

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one person through _alterar on the connection opened above, without the
    ''' TransactionScope that Salvar uses.
    ''' </summary>
    Public Sub Alterar(ByRef Pessoa As PessoaBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            With Pessoa
                ' The object is rebound to this BancoDeDados first, so _alterar uses the
                ' connection this method opened.
                .DefinirBDados(BDados)
                ._alterar()
            End With

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every person in the list inside one RequiresNew transaction; there is no
    ''' FoiAtualizado filter here, so each item in the list is removed.
    ''' </summary>
    Public Sub Excluir(ByRef PessoaBO As List(Of PessoaBO),
                       Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed and then reopened inside the scope below so that the deletes run on a
            ' connection enlisted in the new transaction.
            BDados.FecharConexao()
            Using scopoDeEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' If an item's _excluir throws, the loop stops, Complete is not called and the
                ' deletions already made in this call are rolled back when the scope is disposed.
                For Each db As PessoaBO In PessoaBO
                    ' Each item is rebound to this instance's BancoDeDados so that every delete
                    ' shares the one connection opened inside the scope.
                    db.DefinirBDados(BDados)
                    db._excluir()
                Next db

                ' Reached only after every item in the list was deleted without an exception.
                scopoDeEscopo.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes whichever connection is still open, whether the scope committed, rolled back
            ' or was never entered.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object delete with the same open, check, close, scope and reopen sequence as the list
    ''' form.
    ''' </summary>
    Public Sub Excluir(ByRef PessoaBO As PessoaBO,
                      Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using scopoDeEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                With PessoaBO
                    .DefinirBDados(BDados)
                    ' Runs on the connection reopened inside the scope, after the object has been
                    ' rebound to this BancoDeDados.
                    ._excluir()
                End With

                ' Without this call, disposing the scope rolls back the deletion.
                scopoDeEscopo.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Turns an operation name into a permission result: Consultar, Incluir, Alterar, Excluir and
    ''' Impremir give True, while any other name throws ErroGenericoException instead of returning
    ''' False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        ' Starts as False; every branch of the Select below either sets it to True or throws.
        _acessoPermitido = False

        ' The user is loaded through Contexto._obterUsuario with usuarioVO and BDados before the
        ' name is examined, so BDados must be usable here and any exception from that lookup
        ' reaches the caller first.
        Dim Usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' The comparison is an exact string match, so the name passed by each method must match
        ' one of these cases in both spelling and case.
        Select Case dsMetodo
            Case "Consultar"
                _acessoPermitido = True
            Case "Incluir"
                _acessoPermitido = True
            Case "Alterar"
                _acessoPermitido = True
            Case "Excluir"
                _acessoPermitido = True
            Case "Impremir"
                _acessoPermitido = True

            Case Else
                ' The rejected operation name is included in the message text.
                Throw New ErroGenericoException("O usuário não tem permissão para modulo  : " + dsMetodo + " procure o suporte técnico")
        End Select

        Return _acessoPermitido

    End Function

    ''' <summary>
    ''' Opens the connection around _obterCnpjOuCPF and closes it afterwards; the string returned is
    ''' whatever the DAL gives for this person code.
    ''' </summary>
    Public Function ObterCnpjOuCPF(ByVal CdPessoa As Integer) As String
        Dim DAO As IPessoaDAL = FabricaDeDados.FabricarPessoaDAL()
        Try
            BDados.AbrirConexao()
            ' Delegates to the Friend version, which performs the DAL call on the connection
            ' opened just above.
            ObterCnpjOuCPF = _obterCnpjOuCPF(CdPessoa)
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs even when the DAL call throws, so this method releases the connection it
            ' opened.
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Calls the DAL directly on BDados without a Try block, leaving opening, closing and error
    ''' handling to the caller.
    ''' </summary>
    Friend Function _obterCnpjOuCPF(ByVal CdPessoa As Integer) As String

        Dim DAO As IPessoaDAL = FabricaDeDados.FabricarPessoaDAL()
        ' The DAL result becomes the function value unchanged.
        _obterCnpjOuCPF = DAO._obterCnpjOuCPF(BDados, CdPessoa)

    End Function

End Class
