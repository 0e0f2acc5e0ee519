' Loads, permission-checks and persists Funcionario records, working between callers and the
' IFuncionarioDAL supplied by FabricaDeDados. Each public query or update opens the shared
' BancoDeDados connection, asks _acessoPermitido about the operation name, and closes the
' connection again in a Finally block. Queries copy DbDataReader rows column by column into
' FuncionarioBO objects, replacing DBNull with 0, String.Empty, Nothing or False. Updates hand the
' object this class's BancoDeDados through DefinirBDados and call the object's own _salvar,
' _incluir, _alterar or _excluir; Salvar and Excluir do this inside a new TransactionScope. The
' Friend _consultar and _obter leave the connection alone, so their caller must already have it
' open.
Imports System.Data.Common
Imports System.Transactions

''' <summary>
''' Classe responsável por encapsular as regras de negócio da Classe  ITEM DO FUNCIONARIO.
''' </summary>
''' <remarks>
''' Objetos dessa Classe serão criados por outros objetos de negócio.
''' Será responsável por implementar a funcionalidades e regras referentes ao FuncionarioBO.
''' </remarks>
Public Class FuncionarioBP


#Region " Atributos "

    ''' <summary>
    ''' Connection wrapper used by everything this class does. It is passed to every DAL call, to
    ''' Contexto._obterUsuario for the permission lookup, and to every FuncionarioBO built or saved
    ''' here. The public methods open and close it around their own work. It stays Nothing when the
    ''' module constructor receives a module value that its Select does not list.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Identifies the caller. _acessoPermitido passes it to Contexto._obterUsuario to load the
    ''' UsuarioBO whose FlCFuncionarioE flag decides whether deletion is allowed.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

#End Region

#Region " Construtores "

    ''' <summary>
    ''' Building the class without arguments always throws ContrutorBPSemModuloException. Callers
    ''' must use one of the two constructors that supply both a connection source and a user, so no
    ''' instance can exist without them.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe FuncionarioBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Public entry point. It creates a fresh BancoDeDados bound to the given module and keeps the
    ''' user for later permission checks. No connection is opened here: each method opens and closes
    ''' it around its own work, so an instance can be kept and reused across calls.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed case passes its own enum value straight through, so the Select acts only as
        ' a filter on which modules are accepted. For example, ModuloSistema.Estoque yields a
        ' BancoDeDados built with ModuloSistema.Estoque. A module value with no matching Case
        ' skips every branch and leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.ContasAPagar
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ContasAPagar, "")
            Case Comum.Enumerador.ModuloSistema.ContasAReceber
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ContasAReceber, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.NotasFiscais
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NotasFiscais, "")
            Case Comum.Enumerador.ModuloSistema.Estoque
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Estoque, "")
            Case Comum.Enumerador.ModuloSistema.Patrimonio
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Patrimonio, "")
            Case Comum.Enumerador.ModuloSistema.Producao
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Producao, "")
            Case Comum.Enumerador.ModuloSistema.RecursosHumanos
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.RecursosHumanos, "")
            Case Comum.Enumerador.ModuloSistema.SMS
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SMS, "")
            Case Comum.Enumerador.ModuloSistema.BPE
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BPE, "")
            Case Comum.Enumerador.ModuloSistema.Sintegra
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Sintegra, "")
        End Select
        ' The user is stored whichever module branch ran, including when no branch matched.
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Friend constructor that reuses a BancoDeDados owned by another object in the same assembly
    ''' instead of creating one. With it, the Friend _consultar and _obter can run on a connection
    ''' the caller has already opened. The public methods still call AbrirConexao and FecharConexao
    ''' themselves. Because the wrapper is the same instance, they also open and close the caller's
    ''' shared connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#End Region


#Region " Propriedades "

    ''' <summary>
    ''' Read-only access to the connection wrapper. The methods below go through this property
    ''' rather than the field, and each FuncionarioBO they create receives this same instance.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    ''' <summary>
    ''' Read-only access to the stored user. _acessoPermitido reads it when it asks Contexto for the
    ''' matching UsuarioBO.
    ''' </summary>
    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property


#End Region

#Region " Andamento "

    Public Delegate Sub AndamentoFuncionarioEventHandler(DsAndamento As String)
    Public Event AndamentoFuncionario As AndamentoFuncionarioEventHandler


#End Region

#Region " Métodos "

    ''' <summary>
    ''' Consulta dados da classe FuncionarioBO
    ''' </summary>
    ''' <param name="CdFuncionario">Armazena o parametro cdFuncionario.</param>
    ''' <param name="CdPessoaUsuaria">Armazena o parametro cdpessoausuaria.</param>
    ''' <param name="NmFuncionario">Armazena o parametro nmfuncionario.</param>
    ''' <param name="CdCgcCpf">Armazena o parametro cdcgccpf.</param>
    ''' <param name="CdIEstRg">Armazena o parametro cdiestrg.</param>
    ''' <returns>Retorna(m) um ArrayList(List) do(s) objeto(s) FuncionarioBO encontrado(s).</returns>
    Public Function Consultar(Optional CdFuncionario As Integer = Nothing, Optional CdPessoaUsuaria As Integer = Nothing, Optional NmFuncionario As String = "", Optional CdCgcCpf As String = "", Optional CdIEstRg As String = "") As List(Of FuncionarioBO)

        ' A fresh DAL instance is obtained from the factory on every call; no DAL object is kept
        ' between calls or shared with other methods.
        Dim dFuncionario As IFuncionarioDAL = FabricaDeDados.FabricarFuncionarioDAL
        ' Starts as Nothing so the Finally block can tell whether a reader was ever created. For
        ' example, it stays Nothing when the permission lookup throws before the query runs, and
        ' then there is nothing to close.
        Dim drFuncionario As DbDataReader = Nothing
        Dim FuncionarioBO As FuncionarioBO
        ' Created before the Try, so a query that matches no rows returns an empty list and never
        ' Nothing. Callers can iterate the result without a null test.
        Dim FuncionarioBOs As New List(Of FuncionarioBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido passes
            ' this same BancoDeDados to Contexto._obterUsuario when it loads the user.
            Me.BDados.AbrirConexao()

            ' The operation name must match a Case label in _acessoPermitido exactly. Any other
            ' text makes that method throw its own ErroGenericoException instead of returning
            ' False, so this message would not be the one the caller sees.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela Funcionário")
            End If

            ' All five filters go to the DAL unchanged. Omitted codes arrive as 0, because Integer
            ' Nothing converts to 0, and omitted texts arrive as empty strings. How the DAL treats
            ' those values decides which rows come back; this class adds no filtering of its own.
            drFuncionario = dFuncionario._consultar(Me.BDados, CdFuncionario, CdPessoaUsuaria, NmFuncionario, CdCgcCpf, CdIEstRg)

            ' Each Read advances one row, and the loop ends when the reader runs out. This
            ' produces one FuncionarioBO per row, in the order the DAL returned them, with no
            ' de-duplication.
            While drFuncionario.Read
                ' Each object is constructed with this class's BancoDeDados. Later calls on it
                ' that reach the database, such as saving, therefore work against the same
                ' connection wrapper.
                FuncionarioBO = New FuncionarioBO(Me.BDados)
                With FuncionarioBO
                    ' Every column follows the same rule: a non-null value is assigned as read,
                    ' and DBNull is replaced by a fixed fallback. For example, a row with
                    ' Cd_Funcionario 42 sets CdFuncionario to 42, while DBNull there sets 0. Each
                    ' column name must be returned by the DAL query, because the reader's indexer
                    ' throws for a name it does not have.
                    If drFuncionario("Cd_Funcionario") IsNot DBNull.Value Then .CdFuncionario = drFuncionario("Cd_Funcionario") Else .CdFuncionario = 0
                    ' A null Cd_PessoaUsuaria comes back as 0, the same value the filters and the
                    ' guard in Obter treat as "not given". If such an object also has
                    ' CdFuncionario 0, passing both codes to Obter throws instead of finding it
                    ' again.
                    If drFuncionario("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = drFuncionario("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If drFuncionario("Cd_Banco") IsNot DBNull.Value Then .CdBanco = drFuncionario("Cd_Banco") Else .CdBanco = 0
                    ' Agency and account numbers fall back to empty text, while their Dv_ check
                    ' columns fall back to 0. The two halves of each pair therefore use different
                    ' empty values.
                    If drFuncionario("Cd_Agencia") IsNot DBNull.Value Then .CdAgencia = drFuncionario("Cd_Agencia") Else .CdAgencia = String.Empty
                    If drFuncionario("Dv_Agencia") IsNot DBNull.Value Then .DvAgencia = drFuncionario("Dv_Agencia") Else .DvAgencia = 0
                    If drFuncionario("Cd_Conta") IsNot DBNull.Value Then .CdConta = drFuncionario("Cd_Conta") Else .CdConta = String.Empty
                    If drFuncionario("Dv_Conta") IsNot DBNull.Value Then .DvConta = drFuncionario("Dv_Conta") Else .DvConta = 0
                    If drFuncionario("Cd_CidadeNaturalidade") IsNot DBNull.Value Then .CdCidadeNaturalidade = drFuncionario("Cd_CidadeNaturalidade") Else .CdCidadeNaturalidade = 0
                    If drFuncionario("Cd_Funcao") IsNot DBNull.Value Then .CdFuncao = drFuncionario("Cd_Funcao") Else .CdFuncao = 0
                    If drFuncionario("Cd_HorarioTrabalho") IsNot DBNull.Value Then .CdHorarioTrabalho = drFuncionario("Cd_HorarioTrabalho") Else .CdHorarioTrabalho = 0
                    If drFuncionario("Cd_TipoEstadoCivil") IsNot DBNull.Value Then .CdTipoEstadoCivil = drFuncionario("Cd_TipoEstadoCivil") Else .CdTipoEstadoCivil = 0
                    If drFuncionario("Cd_UFNaturalidade") IsNot DBNull.Value Then .CdUFNaturalidade = drFuncionario("Cd_UFNaturalidade") Else .CdUFNaturalidade = String.Empty
                    ' Both dates fall back to Nothing, which becomes the default value of the
                    ' property's type. A null Dt_Demissao in the row and a property that simply
                    ' holds that default look the same to callers.
                    If drFuncionario("Dt_Admissao") IsNot DBNull.Value Then .DtAdmissao = drFuncionario("Dt_Admissao") Else .DtAdmissao = Nothing
                    If drFuncionario("Dt_Demissao") IsNot DBNull.Value Then .DtDemissao = drFuncionario("Dt_Demissao") Else .DtDemissao = Nothing
                    ' This flag falls back to 0 rather than False, so it is compared numerically
                    ' by anything that reads it.
                    If drFuncionario("Fl_PermitirDigNumCracha") IsNot DBNull.Value Then .FlPermitirDigNumCracha = drFuncionario("Fl_PermitirDigNumCracha") Else .FlPermitirDigNumCracha = 0
                    ' The only Boolean fallback in the mapping: a null Ic_Sincronizado reads as
                    ' False.
                    If drFuncionario("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = drFuncionario("Ic_Sincronizado") Else .IcSincronizado = False
                    If drFuncionario("Nm_CatCNH") IsNot DBNull.Value Then .NmCatCNH = drFuncionario("Nm_CatCNH") Else .NmCatCNH = String.Empty
                    If drFuncionario("Nm_CategoriaCertAlistamento") IsNot DBNull.Value Then .NmCategoriaCertAlistamento = drFuncionario("Nm_CategoriaCertAlistamento") Else .NmCategoriaCertAlistamento = String.Empty
                    If drFuncionario("Nm_CertAlistamento") IsNot DBNull.Value Then .NmCertAlistamento = drFuncionario("Nm_CertAlistamento") Else .NmCertAlistamento = String.Empty
                    If drFuncionario("Nm_CNH") IsNot DBNull.Value Then .NmCNH = drFuncionario("Nm_CNH") Else .NmCNH = String.Empty
                    If drFuncionario("Nm_Conjuge") IsNot DBNull.Value Then .NmConjuge = drFuncionario("Nm_Conjuge") Else .NmConjuge = String.Empty
                    If drFuncionario("Nm_CTPS") IsNot DBNull.Value Then .NmCTPS = drFuncionario("Nm_CTPS") Else .NmCTPS = String.Empty
                    If drFuncionario("Nm_SerieCertAlistamento") IsNot DBNull.Value Then .NmSerieCertAlistamento = drFuncionario("Nm_SerieCertAlistamento") Else .NmSerieCertAlistamento = String.Empty
                    If drFuncionario("Nm_SerieCTPS") IsNot DBNull.Value Then .NmSerieCTPS = drFuncionario("Nm_SerieCTPS") Else .NmSerieCTPS = String.Empty
                    If drFuncionario("No_PisPasep") IsNot DBNull.Value Then .NoPisPasep = drFuncionario("No_PisPasep") Else .NoPisPasep = String.Empty
                    If drFuncionario("No_SecaoEleitoral") IsNot DBNull.Value Then .NoSecaoEleitoral = drFuncionario("No_SecaoEleitoral") Else .NoSecaoEleitoral = String.Empty
                    If drFuncionario("No_TituloEleitor") IsNot DBNull.Value Then .NoTituloEleitor = drFuncionario("No_TituloEleitor") Else .NoTituloEleitor = String.Empty
                    If drFuncionario("No_ZonaEleitoral") IsNot DBNull.Value Then .NoZonaEleitoral = drFuncionario("No_ZonaEleitoral") Else .NoZonaEleitoral = String.Empty
                    ' Counts and type codes fall back to 0, so a null quantity and a stored zero
                    ' cannot be told apart after loading.
                    If drFuncionario("Qt_DepMenor14Anos") IsNot DBNull.Value Then .QtDepMenor14Anos = drFuncionario("Qt_DepMenor14Anos") Else .QtDepMenor14Anos = 0
                    If drFuncionario("Qt_HorasBancoHoras") IsNot DBNull.Value Then .QtHorasBancoHoras = drFuncionario("Qt_HorasBancoHoras") Else .QtHorasBancoHoras = 0
                    If drFuncionario("Tp_GrauInstrucao") IsNot DBNull.Value Then .TpGrauInstrucao = drFuncionario("Tp_GrauInstrucao") Else .TpGrauInstrucao = 0
                    If drFuncionario("Tp_Nacionalidade") IsNot DBNull.Value Then .TpNacionalidade = drFuncionario("Tp_Nacionalidade") Else .TpNacionalidade = 0
                    If drFuncionario("Tp_OptanteValeTransporte") IsNot DBNull.Value Then .TpOptanteValeTransporte = drFuncionario("Tp_OptanteValeTransporte") Else .TpOptanteValeTransporte = 0
                    If drFuncionario("Tp_Sexo") IsNot DBNull.Value Then .TpSexo = drFuncionario("Tp_Sexo") Else .TpSexo = 0
                    If drFuncionario("Nm_Funcao") IsNot DBNull.Value Then .NmFuncao = drFuncionario("Nm_Funcao") Else .NmFuncao = String.Empty
                    If drFuncionario("Nm_Funcionario") IsNot DBNull.Value Then .NmFuncionario = drFuncionario("Nm_Funcionario") Else .NmFuncionario = String.Empty
                    If drFuncionario("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = drFuncionario("Nm_Pessoa") Else .NmPessoa = String.Empty
                    ' From here on, most codes, including Cd_Pessoa, Cd_CgcCpf, Cd_Cidade and
                    ' Cd_UF, fall back to String.Empty rather than 0, even where earlier codes
                    ' used 0.
                    If drFuncionario("Cd_Pessoa") IsNot DBNull.Value Then .CdPessoa = drFuncionario("Cd_Pessoa") Else .CdPessoa = String.Empty
                    If drFuncionario("Cd_CgcCpf") IsNot DBNull.Value Then .CdCgcCpf = drFuncionario("Cd_CgcCpf") Else .CdCgcCpf = String.Empty
                    If drFuncionario("Cd_EpCob") IsNot DBNull.Value Then .CdEpCob = drFuncionario("Cd_EpCob") Else .CdEpCob = String.Empty
                    If drFuncionario("Cd_Ep") IsNot DBNull.Value Then .CdEp = drFuncionario("Cd_Ep") Else .CdEp = String.Empty
                    If drFuncionario("Cd_IEstRg") IsNot DBNull.Value Then .CdIEstRg = drFuncionario("Cd_IEstRg") Else .CdIEstRg = String.Empty
                    If drFuncionario("Cd_Telefone") IsNot DBNull.Value Then .CdTelefone = drFuncionario("Cd_Telefone") Else .CdTelefone = String.Empty
                    If drFuncionario("No_TipoPessoa") IsNot DBNull.Value Then .NoTipoPessoa = drFuncionario("No_TipoPessoa") Else .NoTipoPessoa = String.Empty
                    ' No_Cor is the one column in this part of the list that falls back to Nothing
                    ' instead of String.Empty.
                    If drFuncionario("No_Cor") IsNot DBNull.Value Then .NoCor = drFuncionario("No_Cor") Else .NoCor = Nothing
                    ' Dt_FundNasc, and further down Dt_Inclusao, fall back to String.Empty. This
                    ' differs from Dt_Admissao and Dt_Demissao, which fall back to Nothing.
                    If drFuncionario("Dt_FundNasc") IsNot DBNull.Value Then .DtFundNasc = drFuncionario("Dt_FundNasc") Else .DtFundNasc = String.Empty
                    If drFuncionario("Nm_Fantasia") IsNot DBNull.Value Then .NmFantasia = drFuncionario("Nm_Fantasia") Else .NmFantasia = String.Empty
                    If drFuncionario("Nm_Filiacao") IsNot DBNull.Value Then .NmFiliacao = drFuncionario("Nm_Filiacao") Else .NmFiliacao = String.Empty
                    ' This Fl_ column falls back to String.Empty, while FlPermitirDigNumCracha
                    ' above falls back to 0, so the two flags use different empty values.
                    If drFuncionario("Fl_IssRetido") IsNot DBNull.Value Then .FlIssRetido = drFuncionario("Fl_IssRetido") Else .FlIssRetido = String.Empty
                    If drFuncionario("No_Imovel") IsNot DBNull.Value Then .NoImovel = drFuncionario("No_Imovel") Else .NoImovel = String.Empty
                    If drFuncionario("Ds_ComplementoCob") IsNot DBNull.Value Then .DsComplementoCob = drFuncionario("Ds_ComplementoCob") Else .DsComplementoCob = String.Empty
                    If drFuncionario("No_ImovelCob") IsNot DBNull.Value Then .NoImovelCob = drFuncionario("No_ImovelCob") Else .NoImovelCob = String.Empty
                    If drFuncionario("Cd_Bairro") IsNot DBNull.Value Then .CdBairro = drFuncionario("Cd_Bairro") Else .CdBairro = String.Empty
                    If drFuncionario("Cd_TipoLogradouroCob") IsNot DBNull.Value Then .CdTipoLogradouroCob = drFuncionario("Cd_TipoLogradouroCob") Else .CdTipoLogradouroCob = String.Empty
                    If drFuncionario("Cd_TipoLogradouro") IsNot DBNull.Value Then .CdTipoLogradouro = drFuncionario("Cd_TipoLogradouro") Else .CdTipoLogradouro = String.Empty
                    If drFuncionario("Cd_BairroCob") IsNot DBNull.Value Then .CdBairroCob = drFuncionario("Cd_BairroCob") Else .CdBairroCob = String.Empty
                    If drFuncionario("Cd_CidadeCob") IsNot DBNull.Value Then .CdCidadeCob = drFuncionario("Cd_CidadeCob") Else .CdCidadeCob = String.Empty
                    If drFuncionario("Cd_UfCob") IsNot DBNull.Value Then .CdUfCob = drFuncionario("Cd_UfCob") Else .CdUfCob = String.Empty
                    If drFuncionario("Cd_UF") IsNot DBNull.Value Then .CdUF = drFuncionario("Cd_UF") Else .CdUF = String.Empty
                    If drFuncionario("Cd_Cidade") IsNot DBNull.Value Then .CdCidade = drFuncionario("Cd_Cidade") Else .CdCidade = String.Empty
                    If drFuncionario("Dt_Inclusao") IsNot DBNull.Value Then .DtInclusao = drFuncionario("Dt_Inclusao") Else .DtInclusao = String.Empty
                    If drFuncionario("Cd_IMunicipal") IsNot DBNull.Value Then .CdIMunicipal = drFuncionario("Cd_IMunicipal") Else .CdIMunicipal = String.Empty
                    If drFuncionario("Ds_Complemento") IsNot DBNull.Value Then .DsComplemento = drFuncionario("Ds_Complemento") Else .DsComplemento = String.Empty
                    ' Both checksum columns, this one and No_CheckSum at the end, fall back to
                    ' empty text. A row without stored checksums therefore yields empty strings.
                    If drFuncionario("No_ChecksumPAF") IsNot DBNull.Value Then .NoChecksumPAF = drFuncionario("No_ChecksumPAF") Else .NoChecksumPAF = String.Empty
                    If drFuncionario("Ds_SiglaUF") IsNot DBNull.Value Then .DsSiglaUF = drFuncionario("Ds_SiglaUF") Else .DsSiglaUF = String.Empty
                    If drFuncionario("Ds_SiglaUFCob") IsNot DBNull.Value Then .DsSiglaUFCob = drFuncionario("Ds_SiglaUFCob") Else .DsSiglaUFCob = String.Empty
                    If drFuncionario("Nm_Cidade") IsNot DBNull.Value Then .NmCidade = drFuncionario("Nm_Cidade") Else .NmCidade = String.Empty
                    If drFuncionario("Nm_CidadeCob") IsNot DBNull.Value Then .NmCidadeCob = drFuncionario("Nm_CidadeCob") Else .NmCidadeCob = String.Empty
                    If drFuncionario("Nm_Logradouro") IsNot DBNull.Value Then .NmLogradouro = drFuncionario("Nm_Logradouro") Else .NmLogradouro = String.Empty
                    If drFuncionario("Nm_LogradouroCob") IsNot DBNull.Value Then .NmLogradouroCob = drFuncionario("Nm_LogradouroCob") Else .NmLogradouroCob = String.Empty
                    If drFuncionario("Nm_Bairro") IsNot DBNull.Value Then .NmBairro = drFuncionario("Nm_Bairro") Else .NmBairro = String.Empty
                    If drFuncionario("Nm_BairroCob") IsNot DBNull.Value Then .NmBairroCob = drFuncionario("Nm_BairroCob") Else .NmBairroCob = String.Empty
                    If drFuncionario("Ds_PontoDeReferencia") IsNot DBNull.Value Then .DsPontoDeReferencia = drFuncionario("Ds_PontoDeReferencia") Else .DsPontoDeReferencia = String.Empty
                    ' The column list ends here. The same list is repeated in Obter, _consultar
                    ' and _obter, and in shortened form in ObtePessoa and
                    ' ObteFuncionarioPeloCdCgcCpf. Loading a new property means adding a line to
                    ' each copy and making the DAL queries return the column.
                    If drFuncionario("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = drFuncionario("No_CheckSum") Else .NoCheckSum = String.Empty
                End With
                ' An object is added only after all of its columns have been copied. An exception
                ' on any column aborts the whole call, so callers never receive a partly filled
                ' list.
                FuncionarioBOs.Add(FuncionarioBO)
            End While

        Catch ex As Exception
            ' Any failure, including the permission refusal or a bad column, is passed on to the
            ' caller, and nothing is returned.
            Throw ex
        Finally
            ' Runs on success and failure alike. The connection is closed first, then the reader,
            ' if one was created.
            Me.BDados.FecharConexao()
            If drFuncionario IsNot Nothing Then
                drFuncionario.Close()
            End If
        End Try
        ' Reached only when no exception escaped. It returns the filled list, or an empty one when
        ' nothing matched.
        Return FuncionarioBOs

    End Function

    ''' <summary>
    ''' recupera um objeto da classe
    ''' </summary>
    ''' <param name="CdFuncionario">Armazena o parametro cdFuncionario.</param>
    ''' <param name="CdPessoaUsuaria">Armazena o parametro cdpessoausuaria.</param>
    ''' <returns>Retorna o objeto encontrado.</returns>
    Public Function Obter(ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As FuncionarioBO

        ' Integer Nothing equals 0, so the guard throws only when both codes are 0. For example,
        ' Obter(7, 0) and Obter(0, 3) proceed, while Obter(0, 0) throws before any connection is
        ' opened. And evaluates both sides, which has no side effects for these comparisons.
        If CdFuncionario = Nothing And CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da Funcionario, não foi informado o código para pesquisa")
        End If

        Dim dFuncionario As IFuncionarioDAL = FabricaDeDados.FabricarFuncionarioDAL
        ' Declared without an initializer, but VB locals start as Nothing. The Finally check
        ' therefore still works if the permission lookup throws before the reader exists.
        Dim drFuncionario As DbDataReader
        Dim FuncionarioBO As FuncionarioBO = Nothing

        Try
            ' Opened only after argument validation, so a pair of zero codes never touches the
            ' connection.
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela Funcionário")
            End If

            ' Both codes go to the DAL. Which one it filters on when only one is non-zero is
            ' decided there, not in this class.
            drFuncionario = dFuncionario._obter(Me.BDados, CdFuncionario, CdPessoaUsuaria)

            ' Only the first row is read and any further rows are ignored. When there are no rows,
            ' the method returns Nothing rather than throwing.
            If drFuncionario.Read Then
                FuncionarioBO = New FuncionarioBO(Me.BDados)
                With FuncionarioBO
                    ' The same column list and DBNull fallbacks as Consultar, filling a single
                    ' object instead of a list.
                    If drFuncionario("Cd_Funcionario") IsNot DBNull.Value Then .CdFuncionario = drFuncionario("Cd_Funcionario") Else .CdFuncionario = 0
                    If drFuncionario("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = drFuncionario("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If drFuncionario("Cd_Banco") IsNot DBNull.Value Then .CdBanco = drFuncionario("Cd_Banco") Else .CdBanco = 0
                    If drFuncionario("Cd_Agencia") IsNot DBNull.Value Then .CdAgencia = drFuncionario("Cd_Agencia") Else .CdAgencia = String.Empty
                    If drFuncionario("Dv_Agencia") IsNot DBNull.Value Then .DvAgencia = drFuncionario("Dv_Agencia") Else .DvAgencia = 0
                    If drFuncionario("Cd_Conta") IsNot DBNull.Value Then .CdConta = drFuncionario("Cd_Conta") Else .CdConta = String.Empty
                    If drFuncionario("Dv_Conta") IsNot DBNull.Value Then .DvConta = drFuncionario("Dv_Conta") Else .DvConta = 0
                    If drFuncionario("Cd_CidadeNaturalidade") IsNot DBNull.Value Then .CdCidadeNaturalidade = drFuncionario("Cd_CidadeNaturalidade") Else .CdCidadeNaturalidade = 0
                    If drFuncionario("Cd_Funcao") IsNot DBNull.Value Then .CdFuncao = drFuncionario("Cd_Funcao") Else .CdFuncao = 0
                    If drFuncionario("Cd_HorarioTrabalho") IsNot DBNull.Value Then .CdHorarioTrabalho = drFuncionario("Cd_HorarioTrabalho") Else .CdHorarioTrabalho = 0
                    If drFuncionario("Cd_TipoEstadoCivil") IsNot DBNull.Value Then .CdTipoEstadoCivil = drFuncionario("Cd_TipoEstadoCivil") Else .CdTipoEstadoCivil = 0
                    If drFuncionario("Cd_UFNaturalidade") IsNot DBNull.Value Then .CdUFNaturalidade = drFuncionario("Cd_UFNaturalidade") Else .CdUFNaturalidade = String.Empty
                    If drFuncionario("Dt_Admissao") IsNot DBNull.Value Then .DtAdmissao = drFuncionario("Dt_Admissao") Else .DtAdmissao = Nothing
                    If drFuncionario("Dt_Demissao") IsNot DBNull.Value Then .DtDemissao = drFuncionario("Dt_Demissao") Else .DtDemissao = Nothing
                    If drFuncionario("Fl_PermitirDigNumCracha") IsNot DBNull.Value Then .FlPermitirDigNumCracha = drFuncionario("Fl_PermitirDigNumCracha") Else .FlPermitirDigNumCracha = 0
                    If drFuncionario("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = drFuncionario("Ic_Sincronizado") Else .IcSincronizado = False
                    If drFuncionario("Nm_CatCNH") IsNot DBNull.Value Then .NmCatCNH = drFuncionario("Nm_CatCNH") Else .NmCatCNH = String.Empty
                    If drFuncionario("Nm_CategoriaCertAlistamento") IsNot DBNull.Value Then .NmCategoriaCertAlistamento = drFuncionario("Nm_CategoriaCertAlistamento") Else .NmCategoriaCertAlistamento = String.Empty
                    If drFuncionario("Nm_CertAlistamento") IsNot DBNull.Value Then .NmCertAlistamento = drFuncionario("Nm_CertAlistamento") Else .NmCertAlistamento = String.Empty
                    If drFuncionario("Nm_CNH") IsNot DBNull.Value Then .NmCNH = drFuncionario("Nm_CNH") Else .NmCNH = String.Empty
                    If drFuncionario("Nm_Conjuge") IsNot DBNull.Value Then .NmConjuge = drFuncionario("Nm_Conjuge") Else .NmConjuge = String.Empty
                    If drFuncionario("Nm_CTPS") IsNot DBNull.Value Then .NmCTPS = drFuncionario("Nm_CTPS") Else .NmCTPS = String.Empty
                    If drFuncionario("Nm_SerieCertAlistamento") IsNot DBNull.Value Then .NmSerieCertAlistamento = drFuncionario("Nm_SerieCertAlistamento") Else .NmSerieCertAlistamento = String.Empty
                    If drFuncionario("Nm_SerieCTPS") IsNot DBNull.Value Then .NmSerieCTPS = drFuncionario("Nm_SerieCTPS") Else .NmSerieCTPS = String.Empty
                    If drFuncionario("No_PisPasep") IsNot DBNull.Value Then .NoPisPasep = drFuncionario("No_PisPasep") Else .NoPisPasep = String.Empty
                    If drFuncionario("No_SecaoEleitoral") IsNot DBNull.Value Then .NoSecaoEleitoral = drFuncionario("No_SecaoEleitoral") Else .NoSecaoEleitoral = String.Empty
                    If drFuncionario("No_TituloEleitor") IsNot DBNull.Value Then .NoTituloEleitor = drFuncionario("No_TituloEleitor") Else .NoTituloEleitor = String.Empty
                    If drFuncionario("No_ZonaEleitoral") IsNot DBNull.Value Then .NoZonaEleitoral = drFuncionario("No_ZonaEleitoral") Else .NoZonaEleitoral = String.Empty
                    If drFuncionario("Qt_DepMenor14Anos") IsNot DBNull.Value Then .QtDepMenor14Anos = drFuncionario("Qt_DepMenor14Anos") Else .QtDepMenor14Anos = 0
                    If drFuncionario("Qt_HorasBancoHoras") IsNot DBNull.Value Then .QtHorasBancoHoras = drFuncionario("Qt_HorasBancoHoras") Else .QtHorasBancoHoras = 0
                    If drFuncionario("Tp_GrauInstrucao") IsNot DBNull.Value Then .TpGrauInstrucao = drFuncionario("Tp_GrauInstrucao") Else .TpGrauInstrucao = 0
                    If drFuncionario("Tp_Nacionalidade") IsNot DBNull.Value Then .TpNacionalidade = drFuncionario("Tp_Nacionalidade") Else .TpNacionalidade = 0
                    If drFuncionario("Tp_OptanteValeTransporte") IsNot DBNull.Value Then .TpOptanteValeTransporte = drFuncionario("Tp_OptanteValeTransporte") Else .TpOptanteValeTransporte = 0
                    If drFuncionario("Tp_Sexo") IsNot DBNull.Value Then .TpSexo = drFuncionario("Tp_Sexo") Else .TpSexo = 0
                    If drFuncionario("Nm_Funcao") IsNot DBNull.Value Then .NmFuncao = drFuncionario("Nm_Funcao") Else .NmFuncao = String.Empty
                    If drFuncionario("Nm_Funcionario") IsNot DBNull.Value Then .NmFuncionario = drFuncionario("Nm_Funcionario") Else .NmFuncionario = String.Empty
                    If drFuncionario("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = drFuncionario("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If drFuncionario("Cd_Pessoa") IsNot DBNull.Value Then .CdPessoa = drFuncionario("Cd_Pessoa") Else .CdPessoa = String.Empty
                    If drFuncionario("Cd_CgcCpf") IsNot DBNull.Value Then .CdCgcCpf = drFuncionario("Cd_CgcCpf") Else .CdCgcCpf = String.Empty
                    If drFuncionario("Cd_EpCob") IsNot DBNull.Value Then .CdEpCob = drFuncionario("Cd_EpCob") Else .CdEpCob = String.Empty
                    If drFuncionario("Cd_Ep") IsNot DBNull.Value Then .CdEp = drFuncionario("Cd_Ep") Else .CdEp = String.Empty
                    If drFuncionario("Cd_IEstRg") IsNot DBNull.Value Then .CdIEstRg = drFuncionario("Cd_IEstRg") Else .CdIEstRg = String.Empty
                    If drFuncionario("Cd_Telefone") IsNot DBNull.Value Then .CdTelefone = drFuncionario("Cd_Telefone") Else .CdTelefone = String.Empty
                    If drFuncionario("No_TipoPessoa") IsNot DBNull.Value Then .NoTipoPessoa = drFuncionario("No_TipoPessoa") Else .NoTipoPessoa = String.Empty
                    If drFuncionario("No_Cor") IsNot DBNull.Value Then .NoCor = drFuncionario("No_Cor") Else .NoCor = Nothing
                    If drFuncionario("Dt_FundNasc") IsNot DBNull.Value Then .DtFundNasc = drFuncionario("Dt_FundNasc") Else .DtFundNasc = String.Empty
                    If drFuncionario("Nm_Fantasia") IsNot DBNull.Value Then .NmFantasia = drFuncionario("Nm_Fantasia") Else .NmFantasia = String.Empty
                    If drFuncionario("Nm_Filiacao") IsNot DBNull.Value Then .NmFiliacao = drFuncionario("Nm_Filiacao") Else .NmFiliacao = String.Empty
                    If drFuncionario("Fl_IssRetido") IsNot DBNull.Value Then .FlIssRetido = drFuncionario("Fl_IssRetido") Else .FlIssRetido = String.Empty
                    If drFuncionario("No_Imovel") IsNot DBNull.Value Then .NoImovel = drFuncionario("No_Imovel") Else .NoImovel = String.Empty
                    If drFuncionario("Ds_ComplementoCob") IsNot DBNull.Value Then .DsComplementoCob = drFuncionario("Ds_ComplementoCob") Else .DsComplementoCob = String.Empty
                    If drFuncionario("No_ImovelCob") IsNot DBNull.Value Then .NoImovelCob = drFuncionario("No_ImovelCob") Else .NoImovelCob = String.Empty
                    If drFuncionario("Cd_Bairro") IsNot DBNull.Value Then .CdBairro = drFuncionario("Cd_Bairro") Else .CdBairro = String.Empty
                    If drFuncionario("Cd_TipoLogradouroCob") IsNot DBNull.Value Then .CdTipoLogradouroCob = drFuncionario("Cd_TipoLogradouroCob") Else .CdTipoLogradouroCob = String.Empty
                    If drFuncionario("Cd_TipoLogradouro") IsNot DBNull.Value Then .CdTipoLogradouro = drFuncionario("Cd_TipoLogradouro") Else .CdTipoLogradouro = String.Empty
                    If drFuncionario("Cd_BairroCob") IsNot DBNull.Value Then .CdBairroCob = drFuncionario("Cd_BairroCob") Else .CdBairroCob = String.Empty
                    If drFuncionario("Cd_CidadeCob") IsNot DBNull.Value Then .CdCidadeCob = drFuncionario("Cd_CidadeCob") Else .CdCidadeCob = String.Empty
                    If drFuncionario("Cd_UfCob") IsNot DBNull.Value Then .CdUfCob = drFuncionario("Cd_UfCob") Else .CdUfCob = String.Empty
                    If drFuncionario("Cd_UF") IsNot DBNull.Value Then .CdUF = drFuncionario("Cd_UF") Else .CdUF = String.Empty
                    If drFuncionario("Cd_Cidade") IsNot DBNull.Value Then .CdCidade = drFuncionario("Cd_Cidade") Else .CdCidade = String.Empty
                    If drFuncionario("Dt_Inclusao") IsNot DBNull.Value Then .DtInclusao = drFuncionario("Dt_Inclusao") Else .DtInclusao = String.Empty
                    If drFuncionario("Cd_IMunicipal") IsNot DBNull.Value Then .CdIMunicipal = drFuncionario("Cd_IMunicipal") Else .CdIMunicipal = String.Empty
                    If drFuncionario("Ds_Complemento") IsNot DBNull.Value Then .DsComplemento = drFuncionario("Ds_Complemento") Else .DsComplemento = String.Empty
                    If drFuncionario("No_ChecksumPAF") IsNot DBNull.Value Then .NoChecksumPAF = drFuncionario("No_ChecksumPAF") Else .NoChecksumPAF = String.Empty
                    If drFuncionario("Ds_SiglaUF") IsNot DBNull.Value Then .DsSiglaUF = drFuncionario("Ds_SiglaUF") Else .DsSiglaUF = String.Empty
                    If drFuncionario("Ds_SiglaUFCob") IsNot DBNull.Value Then .DsSiglaUFCob = drFuncionario("Ds_SiglaUFCob") Else .DsSiglaUFCob = String.Empty
                    If drFuncionario("Nm_Cidade") IsNot DBNull.Value Then .NmCidade = drFuncionario("Nm_Cidade") Else .NmCidade = String.Empty
                    If drFuncionario("Nm_CidadeCob") IsNot DBNull.Value Then .NmCidadeCob = drFuncionario("Nm_CidadeCob") Else .NmCidadeCob = String.Empty
                    If drFuncionario("Nm_Logradouro") IsNot DBNull.Value Then .NmLogradouro = drFuncionario("Nm_Logradouro") Else .NmLogradouro = String.Empty
                    If drFuncionario("Nm_LogradouroCob") IsNot DBNull.Value Then .NmLogradouroCob = drFuncionario("Nm_LogradouroCob") Else .NmLogradouroCob = String.Empty
                    If drFuncionario("Nm_Bairro") IsNot DBNull.Value Then .NmBairro = drFuncionario("Nm_Bairro") Else .NmBairro = String.Empty
                    If drFuncionario("Nm_BairroCob") IsNot DBNull.Value Then .NmBairroCob = drFuncionario("Nm_BairroCob") Else .NmBairroCob = String.Empty
                    If drFuncionario("Ds_PontoDeReferencia") IsNot DBNull.Value Then .DsPontoDeReferencia = drFuncionario("Ds_PontoDeReferencia") Else .DsPontoDeReferencia = String.Empty
                    If drFuncionario("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = drFuncionario("No_CheckSum") Else .NoCheckSum = String.Empty
                End With
            End If

        Catch ex As Exception
            ' The exception propagates, and the object built so far is discarded.
            Throw ex
        Finally
            ' Same cleanup order as Consultar: the connection first, then the reader.
            Me.BDados.FecharConexao()
            If drFuncionario IsNot Nothing Then
                drFuncionario.Close()
            End If
        End Try
        ' Nothing when no row matched, so callers must test for that before using the result.
        Return FuncionarioBO

    End Function

    ''' <summary>
    ''' Friend counterpart of Consultar for callers in the same assembly that already hold the
    ''' connection open, for example through the Friend constructor. It runs the same permission
    ''' check, query and mapping, but never calls AbrirConexao or FecharConexao. The caller must
    ''' open the connection beforehand and close it afterwards, and can run this query alongside its
    ''' own work on the same connection.
    ''' </summary>
    Friend Function _consultar(Optional CdFuncionario As Integer = Nothing, Optional CdPessoaUsuaria As Integer = Nothing, Optional NmFuncionario As String = "", Optional CdCgcCpf As String = "", Optional CdIEstRg As String = "") As List(Of FuncionarioBO)

        Dim dFuncionario As IFuncionarioDAL = FabricaDeDados.FabricarFuncionarioDAL
        Dim drFuncionario As DbDataReader = Nothing
        Dim FuncionarioBO As FuncionarioBO
        Dim FuncionarioBOs As New List(Of FuncionarioBO)

        Try
            ' Runs on the caller's open connection, since _acessoPermitido passes the same
            ' BancoDeDados to Contexto._obterUsuario.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela Funcionário")
            End If

            ' Same DAL call and filters as Consultar, so omitted codes again arrive as 0 and
            ' omitted texts as empty strings.
            drFuncionario = dFuncionario._consultar(Me.BDados, CdFuncionario, CdPessoaUsuaria, NmFuncionario, CdCgcCpf, CdIEstRg)

            ' Same one-object-per-row loop and DBNull fallbacks as Consultar; each object is built
            ' with the shared BancoDeDados.
            While drFuncionario.Read
                FuncionarioBO = New FuncionarioBO(Me.BDados)
                With FuncionarioBO
                    If drFuncionario("Cd_Funcionario") IsNot DBNull.Value Then .CdFuncionario = drFuncionario("Cd_Funcionario") Else .CdFuncionario = 0
                    If drFuncionario("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = drFuncionario("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If drFuncionario("Cd_Banco") IsNot DBNull.Value Then .CdBanco = drFuncionario("Cd_Banco") Else .CdBanco = 0
                    If drFuncionario("Cd_Agencia") IsNot DBNull.Value Then .CdAgencia = drFuncionario("Cd_Agencia") Else .CdAgencia = String.Empty
                    If drFuncionario("Dv_Agencia") IsNot DBNull.Value Then .DvAgencia = drFuncionario("Dv_Agencia") Else .DvAgencia = 0
                    If drFuncionario("Cd_Conta") IsNot DBNull.Value Then .CdConta = drFuncionario("Cd_Conta") Else .CdConta = String.Empty
                    If drFuncionario("Dv_Conta") IsNot DBNull.Value Then .DvConta = drFuncionario("Dv_Conta") Else .DvConta = 0
                    If drFuncionario("Cd_CidadeNaturalidade") IsNot DBNull.Value Then .CdCidadeNaturalidade = drFuncionario("Cd_CidadeNaturalidade") Else .CdCidadeNaturalidade = 0
                    If drFuncionario("Cd_Funcao") IsNot DBNull.Value Then .CdFuncao = drFuncionario("Cd_Funcao") Else .CdFuncao = 0
                    If drFuncionario("Cd_HorarioTrabalho") IsNot DBNull.Value Then .CdHorarioTrabalho = drFuncionario("Cd_HorarioTrabalho") Else .CdHorarioTrabalho = 0
                    If drFuncionario("Cd_TipoEstadoCivil") IsNot DBNull.Value Then .CdTipoEstadoCivil = drFuncionario("Cd_TipoEstadoCivil") Else .CdTipoEstadoCivil = 0
                    If drFuncionario("Cd_UFNaturalidade") IsNot DBNull.Value Then .CdUFNaturalidade = drFuncionario("Cd_UFNaturalidade") Else .CdUFNaturalidade = String.Empty
                    If drFuncionario("Dt_Admissao") IsNot DBNull.Value Then .DtAdmissao = drFuncionario("Dt_Admissao") Else .DtAdmissao = Nothing
                    If drFuncionario("Dt_Demissao") IsNot DBNull.Value Then .DtDemissao = drFuncionario("Dt_Demissao") Else .DtDemissao = Nothing
                    If drFuncionario("Fl_PermitirDigNumCracha") IsNot DBNull.Value Then .FlPermitirDigNumCracha = drFuncionario("Fl_PermitirDigNumCracha") Else .FlPermitirDigNumCracha = 0
                    If drFuncionario("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = drFuncionario("Ic_Sincronizado") Else .IcSincronizado = False
                    If drFuncionario("Nm_CatCNH") IsNot DBNull.Value Then .NmCatCNH = drFuncionario("Nm_CatCNH") Else .NmCatCNH = String.Empty
                    If drFuncionario("Nm_CategoriaCertAlistamento") IsNot DBNull.Value Then .NmCategoriaCertAlistamento = drFuncionario("Nm_CategoriaCertAlistamento") Else .NmCategoriaCertAlistamento = String.Empty
                    If drFuncionario("Nm_CertAlistamento") IsNot DBNull.Value Then .NmCertAlistamento = drFuncionario("Nm_CertAlistamento") Else .NmCertAlistamento = String.Empty
                    If drFuncionario("Nm_CNH") IsNot DBNull.Value Then .NmCNH = drFuncionario("Nm_CNH") Else .NmCNH = String.Empty
                    If drFuncionario("Nm_Conjuge") IsNot DBNull.Value Then .NmConjuge = drFuncionario("Nm_Conjuge") Else .NmConjuge = String.Empty
                    If drFuncionario("Nm_CTPS") IsNot DBNull.Value Then .NmCTPS = drFuncionario("Nm_CTPS") Else .NmCTPS = String.Empty
                    If drFuncionario("Nm_SerieCertAlistamento") IsNot DBNull.Value Then .NmSerieCertAlistamento = drFuncionario("Nm_SerieCertAlistamento") Else .NmSerieCertAlistamento = String.Empty
                    If drFuncionario("Nm_SerieCTPS") IsNot DBNull.Value Then .NmSerieCTPS = drFuncionario("Nm_SerieCTPS") Else .NmSerieCTPS = String.Empty
                    If drFuncionario("No_PisPasep") IsNot DBNull.Value Then .NoPisPasep = drFuncionario("No_PisPasep") Else .NoPisPasep = String.Empty
                    If drFuncionario("No_SecaoEleitoral") IsNot DBNull.Value Then .NoSecaoEleitoral = drFuncionario("No_SecaoEleitoral") Else .NoSecaoEleitoral = String.Empty
                    If drFuncionario("No_TituloEleitor") IsNot DBNull.Value Then .NoTituloEleitor = drFuncionario("No_TituloEleitor") Else .NoTituloEleitor = String.Empty
                    If drFuncionario("No_ZonaEleitoral") IsNot DBNull.Value Then .NoZonaEleitoral = drFuncionario("No_ZonaEleitoral") Else .NoZonaEleitoral = String.Empty
                    If drFuncionario("Qt_DepMenor14Anos") IsNot DBNull.Value Then .QtDepMenor14Anos = drFuncionario("Qt_DepMenor14Anos") Else .QtDepMenor14Anos = 0
                    If drFuncionario("Qt_HorasBancoHoras") IsNot DBNull.Value Then .QtHorasBancoHoras = drFuncionario("Qt_HorasBancoHoras") Else .QtHorasBancoHoras = 0
                    If drFuncionario("Tp_GrauInstrucao") IsNot DBNull.Value Then .TpGrauInstrucao = drFuncionario("Tp_GrauInstrucao") Else .TpGrauInstrucao = 0
                    If drFuncionario("Tp_Nacionalidade") IsNot DBNull.Value Then .TpNacionalidade = drFuncionario("Tp_Nacionalidade") Else .TpNacionalidade = 0
                    If drFuncionario("Tp_OptanteValeTransporte") IsNot DBNull.Value Then .TpOptanteValeTransporte = drFuncionario("Tp_OptanteValeTransporte") Else .TpOptanteValeTransporte = 0
                    If drFuncionario("Tp_Sexo") IsNot DBNull.Value Then .TpSexo = drFuncionario("Tp_Sexo") Else .TpSexo = 0
                    If drFuncionario("Nm_Funcao") IsNot DBNull.Value Then .NmFuncao = drFuncionario("Nm_Funcao") Else .NmFuncao = String.Empty
                    If drFuncionario("Nm_Funcionario") IsNot DBNull.Value Then .NmFuncionario = drFuncionario("Nm_Funcionario") Else .NmFuncionario = String.Empty
                    If drFuncionario("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = drFuncionario("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If drFuncionario("Cd_Pessoa") IsNot DBNull.Value Then .CdPessoa = drFuncionario("Cd_Pessoa") Else .CdPessoa = String.Empty
                    If drFuncionario("Cd_CgcCpf") IsNot DBNull.Value Then .CdCgcCpf = drFuncionario("Cd_CgcCpf") Else .CdCgcCpf = String.Empty
                    If drFuncionario("Cd_EpCob") IsNot DBNull.Value Then .CdEpCob = drFuncionario("Cd_EpCob") Else .CdEpCob = String.Empty
                    If drFuncionario("Cd_Ep") IsNot DBNull.Value Then .CdEp = drFuncionario("Cd_Ep") Else .CdEp = String.Empty
                    If drFuncionario("Cd_IEstRg") IsNot DBNull.Value Then .CdIEstRg = drFuncionario("Cd_IEstRg") Else .CdIEstRg = String.Empty
                    If drFuncionario("Cd_Telefone") IsNot DBNull.Value Then .CdTelefone = drFuncionario("Cd_Telefone") Else .CdTelefone = String.Empty
                    If drFuncionario("No_TipoPessoa") IsNot DBNull.Value Then .NoTipoPessoa = drFuncionario("No_TipoPessoa") Else .NoTipoPessoa = String.Empty
                    If drFuncionario("No_Cor") IsNot DBNull.Value Then .NoCor = drFuncionario("No_Cor") Else .NoCor = Nothing
                    If drFuncionario("Dt_FundNasc") IsNot DBNull.Value Then .DtFundNasc = drFuncionario("Dt_FundNasc") Else .DtFundNasc = String.Empty
                    If drFuncionario("Nm_Fantasia") IsNot DBNull.Value Then .NmFantasia = drFuncionario("Nm_Fantasia") Else .NmFantasia = String.Empty
                    If drFuncionario("Nm_Filiacao") IsNot DBNull.Value Then .NmFiliacao = drFuncionario("Nm_Filiacao") Else .NmFiliacao = String.Empty
                    If drFuncionario("Fl_IssRetido") IsNot DBNull.Value Then .FlIssRetido = drFuncionario("Fl_IssRetido") Else .FlIssRetido = String.Empty
                    If drFuncionario("No_Imovel") IsNot DBNull.Value Then .NoImovel = drFuncionario("No_Imovel") Else .NoImovel = String.Empty
                    If drFuncionario("Ds_ComplementoCob") IsNot DBNull.Value Then .DsComplementoCob = drFuncionario("Ds_ComplementoCob") Else .DsComplementoCob = String.Empty
                    If drFuncionario("No_ImovelCob") IsNot DBNull.Value Then .NoImovelCob = drFuncionario("No_ImovelCob") Else .NoImovelCob = String.Empty
                    If drFuncionario("Cd_Bairro") IsNot DBNull.Value Then .CdBairro = drFuncionario("Cd_Bairro") Else .CdBairro = String.Empty
                    If drFuncionario("Cd_TipoLogradouroCob") IsNot DBNull.Value Then .CdTipoLogradouroCob = drFuncionario("Cd_TipoLogradouroCob") Else .CdTipoLogradouroCob = String.Empty
                    If drFuncionario("Cd_TipoLogradouro") IsNot DBNull.Value Then .CdTipoLogradouro = drFuncionario("Cd_TipoLogradouro") Else .CdTipoLogradouro = String.Empty
                    If drFuncionario("Cd_BairroCob") IsNot DBNull.Value Then .CdBairroCob = drFuncionario("Cd_BairroCob") Else .CdBairroCob = String.Empty
                    If drFuncionario("Cd_CidadeCob") IsNot DBNull.Value Then .CdCidadeCob = drFuncionario("Cd_CidadeCob") Else .CdCidadeCob = String.Empty
                    If drFuncionario("Cd_UfCob") IsNot DBNull.Value Then .CdUfCob = drFuncionario("Cd_UfCob") Else .CdUfCob = String.Empty
                    If drFuncionario("Cd_UF") IsNot DBNull.Value Then .CdUF = drFuncionario("Cd_UF") Else .CdUF = String.Empty
                    If drFuncionario("Cd_Cidade") IsNot DBNull.Value Then .CdCidade = drFuncionario("Cd_Cidade") Else .CdCidade = String.Empty
                    If drFuncionario("Dt_Inclusao") IsNot DBNull.Value Then .DtInclusao = drFuncionario("Dt_Inclusao") Else .DtInclusao = String.Empty
                    If drFuncionario("Cd_IMunicipal") IsNot DBNull.Value Then .CdIMunicipal = drFuncionario("Cd_IMunicipal") Else .CdIMunicipal = String.Empty
                    If drFuncionario("Ds_Complemento") IsNot DBNull.Value Then .DsComplemento = drFuncionario("Ds_Complemento") Else .DsComplemento = String.Empty
                    If drFuncionario("No_ChecksumPAF") IsNot DBNull.Value Then .NoChecksumPAF = drFuncionario("No_ChecksumPAF") Else .NoChecksumPAF = String.Empty
                    If drFuncionario("Ds_SiglaUF") IsNot DBNull.Value Then .DsSiglaUF = drFuncionario("Ds_SiglaUF") Else .DsSiglaUF = String.Empty
                    If drFuncionario("Ds_SiglaUFCob") IsNot DBNull.Value Then .DsSiglaUFCob = drFuncionario("Ds_SiglaUFCob") Else .DsSiglaUFCob = String.Empty
                    If drFuncionario("Nm_Cidade") IsNot DBNull.Value Then .NmCidade = drFuncionario("Nm_Cidade") Else .NmCidade = String.Empty
                    If drFuncionario("Nm_CidadeCob") IsNot DBNull.Value Then .NmCidadeCob = drFuncionario("Nm_CidadeCob") Else .NmCidadeCob = String.Empty
                    If drFuncionario("Nm_Logradouro") IsNot DBNull.Value Then .NmLogradouro = drFuncionario("Nm_Logradouro") Else .NmLogradouro = String.Empty
                    If drFuncionario("Nm_LogradouroCob") IsNot DBNull.Value Then .NmLogradouroCob = drFuncionario("Nm_LogradouroCob") Else .NmLogradouroCob = String.Empty
                    If drFuncionario("Nm_Bairro") IsNot DBNull.Value Then .NmBairro = drFuncionario("Nm_Bairro") Else .NmBairro = String.Empty
                    If drFuncionario("Nm_BairroCob") IsNot DBNull.Value Then .NmBairroCob = drFuncionario("Nm_BairroCob") Else .NmBairroCob = String.Empty
                    If drFuncionario("Ds_PontoDeReferencia") IsNot DBNull.Value Then .DsPontoDeReferencia = drFuncionario("Ds_PontoDeReferencia") Else .DsPontoDeReferencia = String.Empty
                    If drFuncionario("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = drFuncionario("No_CheckSum") Else .NoCheckSum = String.Empty
                End With
                FuncionarioBOs.Add(FuncionarioBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here. The connection is left as the caller had it, so the
            ' caller's further work on that connection can continue.
            If drFuncionario IsNot Nothing Then
                drFuncionario.Close()
            End If
        End Try
        ' An empty list when no rows matched, never Nothing.
        Return FuncionarioBOs

    End Function

    ''' <summary>
    ''' Friend counterpart of Obter that relies on the caller's already-open connection. It uses the
    ''' same both-zero guard, permission check and first-row-only mapping, with no AbrirConexao or
    ''' FecharConexao calls.
    ''' </summary>
    Friend Function _obter(ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As FuncionarioBO

        ' Throws for the pair (0, 0) exactly as Obter does, before the DAL object is even created.
        If CdFuncionario = Nothing And CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da Funcionario, não foi informado o código para pesquisa")
        End If

        Dim dFuncionario As IFuncionarioDAL = FabricaDeDados.FabricarFuncionarioDAL
        Dim drFuncionario As DbDataReader
        Dim FuncionarioBO As FuncionarioBO = Nothing

        Try
            ' Needs the caller's connection to be usable, because the user lookup inside
            ' _acessoPermitido receives this BancoDeDados.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela Funcionário")
            End If

            drFuncionario = dFuncionario._obter(Me.BDados, CdFuncionario, CdPessoaUsuaria)

            ' A missing row yields Nothing, and only the first row is mapped.
            If drFuncionario.Read Then
                FuncionarioBO = New FuncionarioBO(Me.BDados)
                With FuncionarioBO
                    If drFuncionario("Cd_Funcionario") IsNot DBNull.Value Then .CdFuncionario = drFuncionario("Cd_Funcionario") Else .CdFuncionario = 0
                    If drFuncionario("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = drFuncionario("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If drFuncionario("Cd_Banco") IsNot DBNull.Value Then .CdBanco = drFuncionario("Cd_Banco") Else .CdBanco = 0
                    If drFuncionario("Cd_Agencia") IsNot DBNull.Value Then .CdAgencia = drFuncionario("Cd_Agencia") Else .CdAgencia = String.Empty
                    If drFuncionario("Dv_Agencia") IsNot DBNull.Value Then .DvAgencia = drFuncionario("Dv_Agencia") Else .DvAgencia = 0
                    If drFuncionario("Cd_Conta") IsNot DBNull.Value Then .CdConta = drFuncionario("Cd_Conta") Else .CdConta = String.Empty
                    If drFuncionario("Dv_Conta") IsNot DBNull.Value Then .DvConta = drFuncionario("Dv_Conta") Else .DvConta = 0
                    If drFuncionario("Cd_CidadeNaturalidade") IsNot DBNull.Value Then .CdCidadeNaturalidade = drFuncionario("Cd_CidadeNaturalidade") Else .CdCidadeNaturalidade = 0
                    If drFuncionario("Cd_Funcao") IsNot DBNull.Value Then .CdFuncao = drFuncionario("Cd_Funcao") Else .CdFuncao = 0
                    If drFuncionario("Cd_HorarioTrabalho") IsNot DBNull.Value Then .CdHorarioTrabalho = drFuncionario("Cd_HorarioTrabalho") Else .CdHorarioTrabalho = 0
                    If drFuncionario("Cd_TipoEstadoCivil") IsNot DBNull.Value Then .CdTipoEstadoCivil = drFuncionario("Cd_TipoEstadoCivil") Else .CdTipoEstadoCivil = 0
                    If drFuncionario("Cd_UFNaturalidade") IsNot DBNull.Value Then .CdUFNaturalidade = drFuncionario("Cd_UFNaturalidade") Else .CdUFNaturalidade = String.Empty
                    If drFuncionario("Dt_Admissao") IsNot DBNull.Value Then .DtAdmissao = drFuncionario("Dt_Admissao") Else .DtAdmissao = Nothing
                    If drFuncionario("Dt_Demissao") IsNot DBNull.Value Then .DtDemissao = drFuncionario("Dt_Demissao") Else .DtDemissao = Nothing
                    If drFuncionario("Fl_PermitirDigNumCracha") IsNot DBNull.Value Then .FlPermitirDigNumCracha = drFuncionario("Fl_PermitirDigNumCracha") Else .FlPermitirDigNumCracha = 0
                    If drFuncionario("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = drFuncionario("Ic_Sincronizado") Else .IcSincronizado = False
                    If drFuncionario("Nm_CatCNH") IsNot DBNull.Value Then .NmCatCNH = drFuncionario("Nm_CatCNH") Else .NmCatCNH = String.Empty
                    If drFuncionario("Nm_CategoriaCertAlistamento") IsNot DBNull.Value Then .NmCategoriaCertAlistamento = drFuncionario("Nm_CategoriaCertAlistamento") Else .NmCategoriaCertAlistamento = String.Empty
                    If drFuncionario("Nm_CertAlistamento") IsNot DBNull.Value Then .NmCertAlistamento = drFuncionario("Nm_CertAlistamento") Else .NmCertAlistamento = String.Empty
                    If drFuncionario("Nm_CNH") IsNot DBNull.Value Then .NmCNH = drFuncionario("Nm_CNH") Else .NmCNH = String.Empty
                    If drFuncionario("Nm_Conjuge") IsNot DBNull.Value Then .NmConjuge = drFuncionario("Nm_Conjuge") Else .NmConjuge = String.Empty
                    If drFuncionario("Nm_CTPS") IsNot DBNull.Value Then .NmCTPS = drFuncionario("Nm_CTPS") Else .NmCTPS = String.Empty
                    If drFuncionario("Nm_SerieCertAlistamento") IsNot DBNull.Value Then .NmSerieCertAlistamento = drFuncionario("Nm_SerieCertAlistamento") Else .NmSerieCertAlistamento = String.Empty
                    If drFuncionario("Nm_SerieCTPS") IsNot DBNull.Value Then .NmSerieCTPS = drFuncionario("Nm_SerieCTPS") Else .NmSerieCTPS = String.Empty
                    If drFuncionario("No_PisPasep") IsNot DBNull.Value Then .NoPisPasep = drFuncionario("No_PisPasep") Else .NoPisPasep = String.Empty
                    If drFuncionario("No_SecaoEleitoral") IsNot DBNull.Value Then .NoSecaoEleitoral = drFuncionario("No_SecaoEleitoral") Else .NoSecaoEleitoral = String.Empty
                    If drFuncionario("No_TituloEleitor") IsNot DBNull.Value Then .NoTituloEleitor = drFuncionario("No_TituloEleitor") Else .NoTituloEleitor = String.Empty
                    If drFuncionario("No_ZonaEleitoral") IsNot DBNull.Value Then .NoZonaEleitoral = drFuncionario("No_ZonaEleitoral") Else .NoZonaEleitoral = String.Empty
                    If drFuncionario("Qt_DepMenor14Anos") IsNot DBNull.Value Then .QtDepMenor14Anos = drFuncionario("Qt_DepMenor14Anos") Else .QtDepMenor14Anos = 0
                    If drFuncionario("Qt_HorasBancoHoras") IsNot DBNull.Value Then .QtHorasBancoHoras = drFuncionario("Qt_HorasBancoHoras") Else .QtHorasBancoHoras = 0
                    If drFuncionario("Tp_GrauInstrucao") IsNot DBNull.Value Then .TpGrauInstrucao = drFuncionario("Tp_GrauInstrucao") Else .TpGrauInstrucao = 0
                    If drFuncionario("Tp_Nacionalidade") IsNot DBNull.Value Then .TpNacionalidade = drFuncionario("Tp_Nacionalidade") Else .TpNacionalidade = 0
                    If drFuncionario("Tp_OptanteValeTransporte") IsNot DBNull.Value Then .TpOptanteValeTransporte = drFuncionario("Tp_OptanteValeTransporte") Else .TpOptanteValeTransporte = 0
                    If drFuncionario("Tp_Sexo") IsNot DBNull.Value Then .TpSexo = drFuncionario("Tp_Sexo") Else .TpSexo = 0
                    If drFuncionario("Nm_Funcao") IsNot DBNull.Value Then .NmFuncao = drFuncionario("Nm_Funcao") Else .NmFuncao = String.Empty
                    If drFuncionario("Nm_Funcionario") IsNot DBNull.Value Then .NmFuncionario = drFuncionario("Nm_Funcionario") Else .NmFuncionario = String.Empty
                    If drFuncionario("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = drFuncionario("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If drFuncionario("Cd_Pessoa") IsNot DBNull.Value Then .CdPessoa = drFuncionario("Cd_Pessoa") Else .CdPessoa = String.Empty
                    If drFuncionario("Cd_CgcCpf") IsNot DBNull.Value Then .CdCgcCpf = drFuncionario("Cd_CgcCpf") Else .CdCgcCpf = String.Empty
                    If drFuncionario("Cd_EpCob") IsNot DBNull.Value Then .CdEpCob = drFuncionario("Cd_EpCob") Else .CdEpCob = String.Empty
                    If drFuncionario("Cd_Ep") IsNot DBNull.Value Then .CdEp = drFuncionario("Cd_Ep") Else .CdEp = String.Empty
                    If drFuncionario("Cd_IEstRg") IsNot DBNull.Value Then .CdIEstRg = drFuncionario("Cd_IEstRg") Else .CdIEstRg = String.Empty
                    If drFuncionario("Cd_Telefone") IsNot DBNull.Value Then .CdTelefone = drFuncionario("Cd_Telefone") Else .CdTelefone = String.Empty
                    If drFuncionario("No_TipoPessoa") IsNot DBNull.Value Then .NoTipoPessoa = drFuncionario("No_TipoPessoa") Else .NoTipoPessoa = String.Empty
                    If drFuncionario("No_Cor") IsNot DBNull.Value Then .NoCor = drFuncionario("No_Cor") Else .NoCor = Nothing
                    If drFuncionario("Dt_FundNasc") IsNot DBNull.Value Then .DtFundNasc = drFuncionario("Dt_FundNasc") Else .DtFundNasc = String.Empty
                    If drFuncionario("Nm_Fantasia") IsNot DBNull.Value Then .NmFantasia = drFuncionario("Nm_Fantasia") Else .NmFantasia = String.Empty
                    If drFuncionario("Nm_Filiacao") IsNot DBNull.Value Then .NmFiliacao = drFuncionario("Nm_Filiacao") Else .NmFiliacao = String.Empty
                    If drFuncionario("Fl_IssRetido") IsNot DBNull.Value Then .FlIssRetido = drFuncionario("Fl_IssRetido") Else .FlIssRetido = String.Empty
                    If drFuncionario("No_Imovel") IsNot DBNull.Value Then .NoImovel = drFuncionario("No_Imovel") Else .NoImovel = String.Empty
                    If drFuncionario("Ds_ComplementoCob") IsNot DBNull.Value Then .DsComplementoCob = drFuncionario("Ds_ComplementoCob") Else .DsComplementoCob = String.Empty
                    If drFuncionario("No_ImovelCob") IsNot DBNull.Value Then .NoImovelCob = drFuncionario("No_ImovelCob") Else .NoImovelCob = String.Empty
                    If drFuncionario("Cd_Bairro") IsNot DBNull.Value Then .CdBairro = drFuncionario("Cd_Bairro") Else .CdBairro = String.Empty
                    If drFuncionario("Cd_TipoLogradouroCob") IsNot DBNull.Value Then .CdTipoLogradouroCob = drFuncionario("Cd_TipoLogradouroCob") Else .CdTipoLogradouroCob = String.Empty
                    If drFuncionario("Cd_TipoLogradouro") IsNot DBNull.Value Then .CdTipoLogradouro = drFuncionario("Cd_TipoLogradouro") Else .CdTipoLogradouro = String.Empty
                    If drFuncionario("Cd_BairroCob") IsNot DBNull.Value Then .CdBairroCob = drFuncionario("Cd_BairroCob") Else .CdBairroCob = String.Empty
                    If drFuncionario("Cd_CidadeCob") IsNot DBNull.Value Then .CdCidadeCob = drFuncionario("Cd_CidadeCob") Else .CdCidadeCob = String.Empty
                    If drFuncionario("Cd_UfCob") IsNot DBNull.Value Then .CdUfCob = drFuncionario("Cd_UfCob") Else .CdUfCob = String.Empty
                    If drFuncionario("Cd_UF") IsNot DBNull.Value Then .CdUF = drFuncionario("Cd_UF") Else .CdUF = String.Empty
                    If drFuncionario("Cd_Cidade") IsNot DBNull.Value Then .CdCidade = drFuncionario("Cd_Cidade") Else .CdCidade = String.Empty
                    If drFuncionario("Dt_Inclusao") IsNot DBNull.Value Then .DtInclusao = drFuncionario("Dt_Inclusao") Else .DtInclusao = String.Empty
                    If drFuncionario("Cd_IMunicipal") IsNot DBNull.Value Then .CdIMunicipal = drFuncionario("Cd_IMunicipal") Else .CdIMunicipal = String.Empty
                    If drFuncionario("Ds_Complemento") IsNot DBNull.Value Then .DsComplemento = drFuncionario("Ds_Complemento") Else .DsComplemento = String.Empty
                    If drFuncionario("No_ChecksumPAF") IsNot DBNull.Value Then .NoChecksumPAF = drFuncionario("No_ChecksumPAF") Else .NoChecksumPAF = String.Empty
                    If drFuncionario("Ds_SiglaUF") IsNot DBNull.Value Then .DsSiglaUF = drFuncionario("Ds_SiglaUF") Else .DsSiglaUF = String.Empty
                    If drFuncionario("Ds_SiglaUFCob") IsNot DBNull.Value Then .DsSiglaUFCob = drFuncionario("Ds_SiglaUFCob") Else .DsSiglaUFCob = String.Empty
                    If drFuncionario("Nm_Cidade") IsNot DBNull.Value Then .NmCidade = drFuncionario("Nm_Cidade") Else .NmCidade = String.Empty
                    If drFuncionario("Nm_CidadeCob") IsNot DBNull.Value Then .NmCidadeCob = drFuncionario("Nm_CidadeCob") Else .NmCidadeCob = String.Empty
                    If drFuncionario("Nm_Logradouro") IsNot DBNull.Value Then .NmLogradouro = drFuncionario("Nm_Logradouro") Else .NmLogradouro = String.Empty
                    If drFuncionario("Nm_LogradouroCob") IsNot DBNull.Value Then .NmLogradouroCob = drFuncionario("Nm_LogradouroCob") Else .NmLogradouroCob = String.Empty
                    If drFuncionario("Nm_Bairro") IsNot DBNull.Value Then .NmBairro = drFuncionario("Nm_Bairro") Else .NmBairro = String.Empty
                    If drFuncionario("Nm_BairroCob") IsNot DBNull.Value Then .NmBairroCob = drFuncionario("Nm_BairroCob") Else .NmBairroCob = String.Empty
                    If drFuncionario("Ds_PontoDeReferencia") IsNot DBNull.Value Then .DsPontoDeReferencia = drFuncionario("Ds_PontoDeReferencia") Else .DsPontoDeReferencia = String.Empty
                    If drFuncionario("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = drFuncionario("No_CheckSum") Else .NoCheckSum = String.Empty
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes only the reader, leaving the caller's connection open.
            If drFuncionario IsNot Nothing Then
                drFuncionario.Close()
            End If
        End Try
        ' Nothing, or a single fully mapped object.
        Return FuncionarioBO

    End Function

    ''' <summary>
    ''' 'Salvar a lista
    ''' </summary>
    ''' <param name="FuncionarioBO"> Objeto da Classe FuncionarioBO a ser persistida</param>
    Public Sub Salvar(ByRef FuncionarioBO As List(Of FuncionarioBO))

        Try
            ' Opened only for the permission check; it is closed again before the transaction
            ' starts.
            Me.BDados.AbrirConexao()

            ' A batch save is checked under the "Alterar" name only, whatever each object's
            ' _salvar then does.
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar na Tabela Funcionário")
            End If

            ' Closing here lets the connection be reopened inside the TransactionScope below. A
            ' connection opened while a scope is active can enlist in that scope's transaction,
            ' whereas one that was already open before the scope began does not join it
            ' automatically.
            Me.BDados.FecharConexao()

            ' RequiresNew always starts a separate transaction, even when the caller is inside its
            ' own TransactionScope. These writes therefore commit or roll back independently of
            ' any outer transaction; an outer rollback does not undo them.
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope so that every _salvar below runs on a connection that
                ' can take part in this transaction.
                Me.BDados.AbrirConexao()

                ' An empty list performs no writes and still completes the scope normally.
                For Each oFuncionario As FuncionarioBO In FuncionarioBO
                    ' Objects whose FoiAtualizado is False are skipped entirely, so only flagged
                    ' items reach _salvar. For a list of five objects with two flagged, exactly
                    ' two saves run.
                    If oFuncionario.FoiAtualizado Then
                        ' Each object is handed this class's BancoDeDados before saving. It
                        ' therefore writes through the connection opened inside the scope, not
                        ' through whatever connection wrapper it held before.
                        oFuncionario.DefinirBDados(Me.BDados)
                        oFuncionario._salvar()
                    End If
                Next

                ' Complete is reached only if every _salvar returned normally. If any one throws,
                ' the Using block disposes the scope without Complete and the transaction rolls
                ' back. Earlier items from the same batch are then not kept either.
                transacao.Complete()

            End Using

        Catch ex As Exception
            ' Rethrown after the Using block has already disposed the scope.
            Throw ex
        Finally
            ' Closes the connection whether the batch committed, rolled back or failed the
            ' permission check. The Using block has already ended by this point.
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' 'Salvar objeto da classe FuncionarioBO criado por um objeto cliente
    ''' </summary>
    ''' <param name="FuncionarioBO"> Objeto da Classe FuncionarioBO a ser persistido</param>
    Public Sub Salvar(ByRef FuncionarioBO As FuncionarioBO)

        Try
            ' The same open, check and close sequence as the list overload, under the "Alterar"
            ' name.
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar na Tabela Funcionário")
            End If

            Me.BDados.FecharConexao()

            ' The same RequiresNew scope as the list overload, so this single save commits or
            ' rolls back on its own.
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ' Unlike the list overload, there is no FoiAtualizado test: _salvar is always
                ' called for the object passed in, after it receives the connection opened inside
                ' the scope.
                FuncionarioBO.DefinirBDados(Me.BDados)
                FuncionarioBO._salvar()

                ' Skipped if _salvar throws, and disposing the scope without it rolls the write
                ' back.
                transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed on every path, including a refused permission.
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Cria um novo objeto FuncionarioBO
    ''' </summary>
    ''' <returns>Retorna um objeto da Classe FuncionarioBO</returns>
    Public Function Novo() As FuncionarioBO

        Try
            ' The connection is opened for the permission lookup and closed again in Finally.
            Me.BDados.AbrirConexao()

            ' Creating a blank object is checked under "Alterar", not "Incluir".
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar na Tabela Funcionário")
            End If

            ' Finally still runs after this Return. The object therefore comes back built with
            ' this BancoDeDados after its connection has been closed again. Incluir, Alterar and
            ' Salvar reopen the connection when the object is stored.
            Return New FuncionarioBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Incluir um objeto FuncionarioBO
    ''' </summary>
    ''' <param name="Funcionario">Objeto da Classe FuncionarioBO.</param>
    ''' <returns> Retorna o último valor do indice incrementado na Inclusão do Registro </returns>
    Public Function Incluir(ByRef Funcionario As FuncionarioBO) As Integer

        Try
            ' Opened before the permission check and kept open for the insert that follows. Unlike
            ' Salvar, the connection is not closed and reopened inside a transaction.
            Me.BDados.AbrirConexao()

            ' Checked under "Incluir", which _acessoPermitido grants once the user lookup
            ' succeeds.
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir na Tabela Funcionário")
            End If

            ' Points the object at this BancoDeDados, whose connection is open at this moment.
            Funcionario.DefinirBDados(Me.BDados)
            ' Returns whatever integer _incluir produces. There is no TransactionScope here, so
            ' any transactional behaviour is left to _incluir and the connection. Finally closes
            ' the connection after the value has been computed.
            Return Funcionario._incluir

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function


    ''' <summary>
    ''' Alterar um objeto FuncionarioBO
    ''' </summary>
    ''' <param name="Funcionario"> Objeto da Classe FuncionarioBO a ser Alterado</param>
    Public Sub Alterar(ByRef Funcionario As FuncionarioBO)

        Try
            ' The same open, check, write and close sequence as Incluir, with no TransactionScope
            ' around the write.
            Me.BDados.AbrirConexao()

            ' Checked under "Alterar", which _acessoPermitido grants once the user lookup
            ' succeeds.
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar na Tabela Funcionário")
            End If

            Funcionario.DefinirBDados(Me.BDados)
            ' The object applies its own update through the connection opened above.
            Funcionario._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed even when _alterar throws.
            Me.BDados.FecharConexao()
        End Try

    End Sub


    ''' <summary>
    ''' 'Excluir uma lista; pode ser um item
    ''' </summary>
    ''' <param name="FuncionarioBO">Objeto da Classe FuncionarioBO a ser excluído</param>
    Public Sub Excluir(ByRef FuncionarioBO As List(Of FuncionarioBO), Optional ByVal IcSincronizando As Boolean = Nothing)

        Try
            ' Opened for the permission lookup, then closed before the transaction starts, as in
            ' Salvar.
            Me.BDados.AbrirConexao()

            ' Deletion is the only operation whose permission depends on the user.
            ' _acessoPermitido grants "Excluir" only when the loaded UsuarioBO has FlCFuncionarioE
            ' equal to 1; otherwise this throws before anything is deleted.
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir na Tabela Funcionário")
            End If

            Me.BDados.FecharConexao()

            ' A separate RequiresNew transaction, so the whole list is deleted or none of it is.
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ' Every object in the list is deleted; unlike Salvar, there is no FoiAtualizado
                ' filter. Each object first receives the connection reopened inside the scope. An
                ' empty list deletes nothing and still completes.
                For Each oFuncionario As FuncionarioBO In FuncionarioBO
                    oFuncionario.DefinirBDados(Me.BDados)
                    oFuncionario._excluir()
                Next

                ' Reached only if every _excluir returned normally. For example, a failure on the
                ' third of five items rolls back the first two as well.
                transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed whether the deletes committed or rolled back.
            Me.BDados.FecharConexao()
        End Try

    End Sub


    ''' <summary>
    ''' 'Excluir um objeto
    ''' </summary>
    ''' <param name="FuncionarioBO">Objeto da Classe FuncionarioBO a ser excluído</param>
    Public Sub Excluir(ByRef FuncionarioBO As FuncionarioBO, Optional ByVal IcSincronizando As Boolean = Nothing)

        Try
            ' The same sequence as the list overload, for one object: a permission check on
            ' "Excluir", then a RequiresNew scope around a single _excluir.
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir na Tabela Funcionário")
            End If

            Me.BDados.FecharConexao()

            ' Opened inside this scope so the delete can enlist in its transaction.
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ' The object receives this class's BancoDeDados, reopened inside the scope, before
                ' it deletes itself.
                FuncionarioBO.DefinirBDados(Me.BDados)
                FuncionarioBO._excluir()

                ' Without this call, the delete is rolled back when the scope is disposed.
                transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Maps an operation name to an allow-or-deny answer for the current user. The name must match
    ''' a Case label exactly. The result is True for every listed name except "Excluir", which
    ''' depends on the user's FlCFuncionarioE value.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        ' Starts as deny. Every Case assigns it, so this starting value matters only for a Case
        ' that does not.
        Dim boolAuth As Boolean = False
        ' The user is loaded before the name is examined. Every check, even one that ends up True,
        ' therefore depends on Contexto._obterUsuario completing with this usuarioVO and
        ' BancoDeDados. This is why each public caller opens the connection before asking.
        Dim oUsuarioBO As BriviLio.Valor.UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' A plain text match. A caller passing a name not listed below gets an exception from this
        ' method rather than False.
        Select Case dsMetodo

            ' Reading is granted to any user that loads.
            Case "Consultar"
                boolAuth = True
            ' Inserting is granted without looking at the user's flags.
            Case "Incluir"
                boolAuth = True
            ' Updating, which also covers Novo and both Salvar overloads, is granted without
            ' looking at the user's flags.
            Case "Alterar"
                boolAuth = True
            Case "Excluir"
                ' The only check that reads the user. FlCFuncionarioE equal to 1 gives True; any
                ' other value, such as 0, gives False, which makes both Excluir overloads throw
                ' ErroGenericoException before deleting.
                boolAuth = oUsuarioBO.FlCFuncionarioE = 1
            ' Granted as long as the requested name matches this label exactly as spelled.
            Case "Impremir"
                boolAuth = True
            Case Else
                ' An unknown name is not treated as a refusal. It throws, with the requested name
                ' placed in the message.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        ' Callers treat False as a refusal and throw their own ErroGenericoException with an
        ' operation-specific message.
        Return boolAuth

    End Function

    ''' <summary>
    ''' recupera um objeto da classe
    ''' </summary>
    ''' <param name="CdPessoa">Armazena o parametro cdpessoa.</param>
    ''' <returns>Retorna o objeto encontrado.</returns>
    Public Function ObtePessoa(CdPessoa As Integer) As FuncionarioBO

        ' Integer Nothing is 0, so ObtePessoa(0) throws before the connection is opened. Any
        ' non-zero code, including a negative one, goes on to the query.
        If CdPessoa = Nothing Then
            Throw New Exception("Erro na consulta da Funcionario, não foi informado o código para pesquisa")
        End If

        Dim dFuncionario As IFuncionarioDAL = FabricaDeDados.FabricarFuncionarioDAL
        Dim drFuncionario As DbDataReader
        Dim FuncionarioBO As FuncionarioBO = Nothing

        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela Funcionário")
            End If

            ' Searches by the Pessoa code through the DAL's _obterPessoa, instead of by the
            ' Funcionario code used in Obter.
            drFuncionario = dFuncionario._obterPessoa(Me.BDados, CdPessoa)

            ' Only the first row is mapped; no match returns Nothing.
            If drFuncionario.Read Then
                FuncionarioBO = New FuncionarioBO(Me.BDados)
                With FuncionarioBO
                    ' Mostly the same mapping as Obter, but Dv_Agencia, Dv_Conta, No_Cor and
                    ' Ds_PontoDeReferencia are not read. DvAgencia, DvConta, NoCor and
                    ' DsPontoDeReferencia are therefore never assigned by this method, and the
                    ' query behind it need not return those columns.
                    If drFuncionario("Cd_Funcionario") IsNot DBNull.Value Then .CdFuncionario = drFuncionario("Cd_Funcionario") Else .CdFuncionario = 0
                    If drFuncionario("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = drFuncionario("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If drFuncionario("Cd_Agencia") IsNot DBNull.Value Then .CdAgencia = drFuncionario("Cd_Agencia") Else .CdAgencia = String.Empty
                    If drFuncionario("Cd_Banco") IsNot DBNull.Value Then .CdBanco = drFuncionario("Cd_Banco") Else .CdBanco = 0
                    If drFuncionario("Cd_CidadeNaturalidade") IsNot DBNull.Value Then .CdCidadeNaturalidade = drFuncionario("Cd_CidadeNaturalidade") Else .CdCidadeNaturalidade = 0
                    If drFuncionario("Cd_Conta") IsNot DBNull.Value Then .CdConta = drFuncionario("Cd_Conta") Else .CdConta = String.Empty
                    If drFuncionario("Cd_Funcao") IsNot DBNull.Value Then .CdFuncao = drFuncionario("Cd_Funcao") Else .CdFuncao = 0
                    If drFuncionario("Cd_HorarioTrabalho") IsNot DBNull.Value Then .CdHorarioTrabalho = drFuncionario("Cd_HorarioTrabalho") Else .CdHorarioTrabalho = 0
                    If drFuncionario("Cd_TipoEstadoCivil") IsNot DBNull.Value Then .CdTipoEstadoCivil = drFuncionario("Cd_TipoEstadoCivil") Else .CdTipoEstadoCivil = 0
                    If drFuncionario("Cd_UFNaturalidade") IsNot DBNull.Value Then .CdUFNaturalidade = drFuncionario("Cd_UFNaturalidade") Else .CdUFNaturalidade = String.Empty
                    If drFuncionario("Dt_Admissao") IsNot DBNull.Value Then .DtAdmissao = drFuncionario("Dt_Admissao") Else .DtAdmissao = Nothing
                    If drFuncionario("Dt_Demissao") IsNot DBNull.Value Then .DtDemissao = drFuncionario("Dt_Demissao") Else .DtDemissao = Nothing
                    If drFuncionario("Fl_PermitirDigNumCracha") IsNot DBNull.Value Then .FlPermitirDigNumCracha = drFuncionario("Fl_PermitirDigNumCracha") Else .FlPermitirDigNumCracha = 0
                    If drFuncionario("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = drFuncionario("Ic_Sincronizado") Else .IcSincronizado = False
                    If drFuncionario("Nm_CatCNH") IsNot DBNull.Value Then .NmCatCNH = drFuncionario("Nm_CatCNH") Else .NmCatCNH = String.Empty
                    If drFuncionario("Nm_CategoriaCertAlistamento") IsNot DBNull.Value Then .NmCategoriaCertAlistamento = drFuncionario("Nm_CategoriaCertAlistamento") Else .NmCategoriaCertAlistamento = String.Empty
                    If drFuncionario("Nm_CertAlistamento") IsNot DBNull.Value Then .NmCertAlistamento = drFuncionario("Nm_CertAlistamento") Else .NmCertAlistamento = String.Empty
                    If drFuncionario("Nm_CNH") IsNot DBNull.Value Then .NmCNH = drFuncionario("Nm_CNH") Else .NmCNH = String.Empty
                    If drFuncionario("Nm_Conjuge") IsNot DBNull.Value Then .NmConjuge = drFuncionario("Nm_Conjuge") Else .NmConjuge = String.Empty
                    If drFuncionario("Nm_CTPS") IsNot DBNull.Value Then .NmCTPS = drFuncionario("Nm_CTPS") Else .NmCTPS = String.Empty
                    If drFuncionario("Nm_SerieCertAlistamento") IsNot DBNull.Value Then .NmSerieCertAlistamento = drFuncionario("Nm_SerieCertAlistamento") Else .NmSerieCertAlistamento = String.Empty
                    If drFuncionario("Nm_SerieCTPS") IsNot DBNull.Value Then .NmSerieCTPS = drFuncionario("Nm_SerieCTPS") Else .NmSerieCTPS = String.Empty
                    If drFuncionario("No_PisPasep") IsNot DBNull.Value Then .NoPisPasep = drFuncionario("No_PisPasep") Else .NoPisPasep = String.Empty
                    If drFuncionario("No_SecaoEleitoral") IsNot DBNull.Value Then .NoSecaoEleitoral = drFuncionario("No_SecaoEleitoral") Else .NoSecaoEleitoral = String.Empty
                    If drFuncionario("No_TituloEleitor") IsNot DBNull.Value Then .NoTituloEleitor = drFuncionario("No_TituloEleitor") Else .NoTituloEleitor = String.Empty
                    If drFuncionario("No_ZonaEleitoral") IsNot DBNull.Value Then .NoZonaEleitoral = drFuncionario("No_ZonaEleitoral") Else .NoZonaEleitoral = String.Empty
                    If drFuncionario("Qt_DepMenor14Anos") IsNot DBNull.Value Then .QtDepMenor14Anos = drFuncionario("Qt_DepMenor14Anos") Else .QtDepMenor14Anos = 0
                    If drFuncionario("Qt_HorasBancoHoras") IsNot DBNull.Value Then .QtHorasBancoHoras = drFuncionario("Qt_HorasBancoHoras") Else .QtHorasBancoHoras = 0
                    If drFuncionario("Tp_GrauInstrucao") IsNot DBNull.Value Then .TpGrauInstrucao = drFuncionario("Tp_GrauInstrucao") Else .TpGrauInstrucao = 0
                    If drFuncionario("Tp_Nacionalidade") IsNot DBNull.Value Then .TpNacionalidade = drFuncionario("Tp_Nacionalidade") Else .TpNacionalidade = 0
                    If drFuncionario("Tp_OptanteValeTransporte") IsNot DBNull.Value Then .TpOptanteValeTransporte = drFuncionario("Tp_OptanteValeTransporte") Else .TpOptanteValeTransporte = 0
                    If drFuncionario("Tp_Sexo") IsNot DBNull.Value Then .TpSexo = drFuncionario("Tp_Sexo") Else .TpSexo = 0
                    If drFuncionario("Nm_Funcao") IsNot DBNull.Value Then .NmFuncao = drFuncionario("Nm_Funcao") Else .NmFuncao = String.Empty
                    If drFuncionario("Nm_Funcionario") IsNot DBNull.Value Then .NmFuncionario = drFuncionario("Nm_Funcionario") Else .NmFuncionario = String.Empty
                    If drFuncionario("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = drFuncionario("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If drFuncionario("Cd_Pessoa") IsNot DBNull.Value Then .CdPessoa = drFuncionario("Cd_Pessoa") Else .CdPessoa = String.Empty
                    If drFuncionario("Cd_CgcCpf") IsNot DBNull.Value Then .CdCgcCpf = drFuncionario("Cd_CgcCpf") Else .CdCgcCpf = String.Empty
                    If drFuncionario("Cd_EpCob") IsNot DBNull.Value Then .CdEpCob = drFuncionario("Cd_EpCob") Else .CdEpCob = String.Empty
                    If drFuncionario("Cd_Ep") IsNot DBNull.Value Then .CdEp = drFuncionario("Cd_Ep") Else .CdEp = String.Empty
                    If drFuncionario("Cd_IEstRg") IsNot DBNull.Value Then .CdIEstRg = drFuncionario("Cd_IEstRg") Else .CdIEstRg = String.Empty
                    If drFuncionario("Cd_Telefone") IsNot DBNull.Value Then .CdTelefone = drFuncionario("Cd_Telefone") Else .CdTelefone = String.Empty
                    If drFuncionario("No_TipoPessoa") IsNot DBNull.Value Then .NoTipoPessoa = drFuncionario("No_TipoPessoa") Else .NoTipoPessoa = String.Empty
                    If drFuncionario("Dt_FundNasc") IsNot DBNull.Value Then .DtFundNasc = drFuncionario("Dt_FundNasc") Else .DtFundNasc = String.Empty
                    If drFuncionario("Nm_Fantasia") IsNot DBNull.Value Then .NmFantasia = drFuncionario("Nm_Fantasia") Else .NmFantasia = String.Empty
                    If drFuncionario("Nm_Filiacao") IsNot DBNull.Value Then .NmFiliacao = drFuncionario("Nm_Filiacao") Else .NmFiliacao = String.Empty
                    If drFuncionario("Fl_IssRetido") IsNot DBNull.Value Then .FlIssRetido = drFuncionario("Fl_IssRetido") Else .FlIssRetido = String.Empty
                    If drFuncionario("No_Imovel") IsNot DBNull.Value Then .NoImovel = drFuncionario("No_Imovel") Else .NoImovel = String.Empty
                    If drFuncionario("Ds_ComplementoCob") IsNot DBNull.Value Then .DsComplementoCob = drFuncionario("Ds_ComplementoCob") Else .DsComplementoCob = String.Empty
                    If drFuncionario("No_ImovelCob") IsNot DBNull.Value Then .NoImovelCob = drFuncionario("No_ImovelCob") Else .NoImovelCob = String.Empty
                    If drFuncionario("Cd_Bairro") IsNot DBNull.Value Then .CdBairro = drFuncionario("Cd_Bairro") Else .CdBairro = String.Empty
                    If drFuncionario("Cd_TipoLogradouroCob") IsNot DBNull.Value Then .CdTipoLogradouroCob = drFuncionario("Cd_TipoLogradouroCob") Else .CdTipoLogradouroCob = String.Empty
                    If drFuncionario("Cd_TipoLogradouro") IsNot DBNull.Value Then .CdTipoLogradouro = drFuncionario("Cd_TipoLogradouro") Else .CdTipoLogradouro = String.Empty
                    If drFuncionario("Cd_BairroCob") IsNot DBNull.Value Then .CdBairroCob = drFuncionario("Cd_BairroCob") Else .CdBairroCob = String.Empty
                    If drFuncionario("Cd_CidadeCob") IsNot DBNull.Value Then .CdCidadeCob = drFuncionario("Cd_CidadeCob") Else .CdCidadeCob = String.Empty
                    If drFuncionario("Cd_UfCob") IsNot DBNull.Value Then .CdUfCob = drFuncionario("Cd_UfCob") Else .CdUfCob = String.Empty
                    If drFuncionario("Cd_UF") IsNot DBNull.Value Then .CdUF = drFuncionario("Cd_UF") Else .CdUF = String.Empty
                    If drFuncionario("Cd_Cidade") IsNot DBNull.Value Then .CdCidade = drFuncionario("Cd_Cidade") Else .CdCidade = String.Empty
                    If drFuncionario("Dt_Inclusao") IsNot DBNull.Value Then .DtInclusao = drFuncionario("Dt_Inclusao") Else .DtInclusao = String.Empty
                    If drFuncionario("Cd_IMunicipal") IsNot DBNull.Value Then .CdIMunicipal = drFuncionario("Cd_IMunicipal") Else .CdIMunicipal = String.Empty
                    If drFuncionario("Ds_Complemento") IsNot DBNull.Value Then .DsComplemento = drFuncionario("Ds_Complemento") Else .DsComplemento = String.Empty
                    If drFuncionario("No_ChecksumPAF") IsNot DBNull.Value Then .NoChecksumPAF = drFuncionario("No_ChecksumPAF") Else .NoChecksumPAF = String.Empty
                    If drFuncionario("Ds_SiglaUF") IsNot DBNull.Value Then .DsSiglaUF = drFuncionario("Ds_SiglaUF") Else .DsSiglaUF = String.Empty
                    If drFuncionario("Ds_SiglaUFCob") IsNot DBNull.Value Then .DsSiglaUFCob = drFuncionario("Ds_SiglaUFCob") Else .DsSiglaUFCob = String.Empty
                    If drFuncionario("Nm_Cidade") IsNot DBNull.Value Then .NmCidade = drFuncionario("Nm_Cidade") Else .NmCidade = String.Empty
                    If drFuncionario("Nm_CidadeCob") IsNot DBNull.Value Then .NmCidadeCob = drFuncionario("Nm_CidadeCob") Else .NmCidadeCob = String.Empty
                    If drFuncionario("Nm_Logradouro") IsNot DBNull.Value Then .NmLogradouro = drFuncionario("Nm_Logradouro") Else .NmLogradouro = String.Empty
                    If drFuncionario("Nm_LogradouroCob") IsNot DBNull.Value Then .NmLogradouroCob = drFuncionario("Nm_LogradouroCob") Else .NmLogradouroCob = String.Empty
                    If drFuncionario("Nm_Bairro") IsNot DBNull.Value Then .NmBairro = drFuncionario("Nm_Bairro") Else .NmBairro = String.Empty
                    If drFuncionario("Nm_BairroCob") IsNot DBNull.Value Then .NmBairroCob = drFuncionario("Nm_BairroCob") Else .NmBairroCob = String.Empty
                    ' The list ends at No_CheckSum, without Ds_PontoDeReferencia. Adding a column
                    ' here also requires the DAL's _obterPessoa query to return it.
                    If drFuncionario("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = drFuncionario("No_CheckSum") Else .NoCheckSum = String.Empty
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection, then the reader, are closed, as in Obter.
            Me.BDados.FecharConexao()
            If drFuncionario IsNot Nothing Then
                drFuncionario.Close()
            End If
        End Try
        ' Nothing when no Funcionario row has this Pessoa code.
        Return FuncionarioBO
    End Function

    ''' <summary>
    ''' recupera um objeto da classe
    ''' </summary>
    ''' <param name="CdCgcCpf">Armazena o parametro cdCgcCpf.</param>
    ''' <returns>Retorna o objeto encontrado.</returns>
    Public Function ObteFuncionarioPeloCdCgcCpf(CdCgcCpf As String) As FuncionarioBO

        ' In VB, comparing a string with = treats Nothing and empty text alike, so both throw here
        ' before the connection opens. Text made only of spaces is not empty and is passed on to
        ' the query.
        If CdCgcCpf = String.Empty Then
            Throw New Exception("Erro na consulta da Funcionario, não foi informado o código para pesquisa")
        End If

        Dim dFuncionario As IFuncionarioDAL = FabricaDeDados.FabricarFuncionarioDAL
        Dim drFuncionario As DbDataReader
        Dim FuncionarioBO As FuncionarioBO = Nothing

        Try
            ' Opened only after the text check, so empty input never reaches the database.
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela Funcionário")
            End If

            ' The text goes to the DAL unchanged; this class does no trimming or formatting of
            ' CdCgcCpf.
            drFuncionario = dFuncionario._obteFuncionarioPeloCdCgcCpf(Me.BDados, CdCgcCpf)

            ' Only the first matching row is used. If several Funcionario rows share the value,
            ' the rest are ignored.
            If drFuncionario.Read Then
                FuncionarioBO = New FuncionarioBO(Me.BDados)
                With FuncionarioBO
                    ' The same reduced column list as ObtePessoa: DvAgencia, DvConta, NoCor and
                    ' DsPontoDeReferencia are not assigned here.
                    If drFuncionario("Cd_Funcionario") IsNot DBNull.Value Then .CdFuncionario = drFuncionario("Cd_Funcionario") Else .CdFuncionario = 0
                    If drFuncionario("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = drFuncionario("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If drFuncionario("Cd_Agencia") IsNot DBNull.Value Then .CdAgencia = drFuncionario("Cd_Agencia") Else .CdAgencia = String.Empty
                    If drFuncionario("Cd_Banco") IsNot DBNull.Value Then .CdBanco = drFuncionario("Cd_Banco") Else .CdBanco = 0
                    If drFuncionario("Cd_CidadeNaturalidade") IsNot DBNull.Value Then .CdCidadeNaturalidade = drFuncionario("Cd_CidadeNaturalidade") Else .CdCidadeNaturalidade = 0
                    If drFuncionario("Cd_Conta") IsNot DBNull.Value Then .CdConta = drFuncionario("Cd_Conta") Else .CdConta = String.Empty
                    If drFuncionario("Cd_Funcao") IsNot DBNull.Value Then .CdFuncao = drFuncionario("Cd_Funcao") Else .CdFuncao = 0
                    If drFuncionario("Cd_HorarioTrabalho") IsNot DBNull.Value Then .CdHorarioTrabalho = drFuncionario("Cd_HorarioTrabalho") Else .CdHorarioTrabalho = 0
                    If drFuncionario("Cd_TipoEstadoCivil") IsNot DBNull.Value Then .CdTipoEstadoCivil = drFuncionario("Cd_TipoEstadoCivil") Else .CdTipoEstadoCivil = 0
                    If drFuncionario("Cd_UFNaturalidade") IsNot DBNull.Value Then .CdUFNaturalidade = drFuncionario("Cd_UFNaturalidade") Else .CdUFNaturalidade = String.Empty
                    If drFuncionario("Dt_Admissao") IsNot DBNull.Value Then .DtAdmissao = drFuncionario("Dt_Admissao") Else .DtAdmissao = Nothing
                    If drFuncionario("Dt_Demissao") IsNot DBNull.Value Then .DtDemissao = drFuncionario("Dt_Demissao") Else .DtDemissao = Nothing
                    If drFuncionario("Fl_PermitirDigNumCracha") IsNot DBNull.Value Then .FlPermitirDigNumCracha = drFuncionario("Fl_PermitirDigNumCracha") Else .FlPermitirDigNumCracha = 0
                    If drFuncionario("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = drFuncionario("Ic_Sincronizado") Else .IcSincronizado = False
                    If drFuncionario("Nm_CatCNH") IsNot DBNull.Value Then .NmCatCNH = drFuncionario("Nm_CatCNH") Else .NmCatCNH = String.Empty
                    If drFuncionario("Nm_CategoriaCertAlistamento") IsNot DBNull.Value Then .NmCategoriaCertAlistamento = drFuncionario("Nm_CategoriaCertAlistamento") Else .NmCategoriaCertAlistamento = String.Empty
                    If drFuncionario("Nm_CertAlistamento") IsNot DBNull.Value Then .NmCertAlistamento = drFuncionario("Nm_CertAlistamento") Else .NmCertAlistamento = String.Empty
                    If drFuncionario("Nm_CNH") IsNot DBNull.Value Then .NmCNH = drFuncionario("Nm_CNH") Else .NmCNH = String.Empty
                    If drFuncionario("Nm_Conjuge") IsNot DBNull.Value Then .NmConjuge = drFuncionario("Nm_Conjuge") Else .NmConjuge = String.Empty
                    If drFuncionario("Nm_CTPS") IsNot DBNull.Value Then .NmCTPS = drFuncionario("Nm_CTPS") Else .NmCTPS = String.Empty
                    If drFuncionario("Nm_SerieCertAlistamento") IsNot DBNull.Value Then .NmSerieCertAlistamento = drFuncionario("Nm_SerieCertAlistamento") Else .NmSerieCertAlistamento = String.Empty
                    If drFuncionario("Nm_SerieCTPS") IsNot DBNull.Value Then .NmSerieCTPS = drFuncionario("Nm_SerieCTPS") Else .NmSerieCTPS = String.Empty
                    If drFuncionario("No_PisPasep") IsNot DBNull.Value Then .NoPisPasep = drFuncionario("No_PisPasep") Else .NoPisPasep = String.Empty
                    If drFuncionario("No_SecaoEleitoral") IsNot DBNull.Value Then .NoSecaoEleitoral = drFuncionario("No_SecaoEleitoral") Else .NoSecaoEleitoral = String.Empty
                    If drFuncionario("No_TituloEleitor") IsNot DBNull.Value Then .NoTituloEleitor = drFuncionario("No_TituloEleitor") Else .NoTituloEleitor = String.Empty
                    If drFuncionario("No_ZonaEleitoral") IsNot DBNull.Value Then .NoZonaEleitoral = drFuncionario("No_ZonaEleitoral") Else .NoZonaEleitoral = String.Empty
                    If drFuncionario("Qt_DepMenor14Anos") IsNot DBNull.Value Then .QtDepMenor14Anos = drFuncionario("Qt_DepMenor14Anos") Else .QtDepMenor14Anos = 0
                    If drFuncionario("Qt_HorasBancoHoras") IsNot DBNull.Value Then .QtHorasBancoHoras = drFuncionario("Qt_HorasBancoHoras") Else .QtHorasBancoHoras = 0
                    If drFuncionario("Tp_GrauInstrucao") IsNot DBNull.Value Then .TpGrauInstrucao = drFuncionario("Tp_GrauInstrucao") Else .TpGrauInstrucao = 0
                    If drFuncionario("Tp_Nacionalidade") IsNot DBNull.Value Then .TpNacionalidade = drFuncionario("Tp_Nacionalidade") Else .TpNacionalidade = 0
                    If drFuncionario("Tp_OptanteValeTransporte") IsNot DBNull.Value Then .TpOptanteValeTransporte = drFuncionario("Tp_OptanteValeTransporte") Else .TpOptanteValeTransporte = 0
                    If drFuncionario("Tp_Sexo") IsNot DBNull.Value Then .TpSexo = drFuncionario("Tp_Sexo") Else .TpSexo = 0
                    If drFuncionario("Nm_Funcao") IsNot DBNull.Value Then .NmFuncao = drFuncionario("Nm_Funcao") Else .NmFuncao = String.Empty
                    If drFuncionario("Nm_Funcionario") IsNot DBNull.Value Then .NmFuncionario = drFuncionario("Nm_Funcionario") Else .NmFuncionario = String.Empty
                    If drFuncionario("Nm_Pessoa") IsNot DBNull.Value Then .NmPessoa = drFuncionario("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If drFuncionario("Cd_Pessoa") IsNot DBNull.Value Then .CdPessoa = drFuncionario("Cd_Pessoa") Else .CdPessoa = String.Empty
                    If drFuncionario("Cd_CgcCpf") IsNot DBNull.Value Then .CdCgcCpf = drFuncionario("Cd_CgcCpf") Else .CdCgcCpf = String.Empty
                    If drFuncionario("Cd_EpCob") IsNot DBNull.Value Then .CdEpCob = drFuncionario("Cd_EpCob") Else .CdEpCob = String.Empty
                    If drFuncionario("Cd_Ep") IsNot DBNull.Value Then .CdEp = drFuncionario("Cd_Ep") Else .CdEp = String.Empty
                    If drFuncionario("Cd_IEstRg") IsNot DBNull.Value Then .CdIEstRg = drFuncionario("Cd_IEstRg") Else .CdIEstRg = String.Empty
                    If drFuncionario("Cd_Telefone") IsNot DBNull.Value Then .CdTelefone = drFuncionario("Cd_Telefone") Else .CdTelefone = String.Empty
                    If drFuncionario("No_TipoPessoa") IsNot DBNull.Value Then .NoTipoPessoa = drFuncionario("No_TipoPessoa") Else .NoTipoPessoa = String.Empty
                    If drFuncionario("Dt_FundNasc") IsNot DBNull.Value Then .DtFundNasc = drFuncionario("Dt_FundNasc") Else .DtFundNasc = String.Empty
                    If drFuncionario("Nm_Fantasia") IsNot DBNull.Value Then .NmFantasia = drFuncionario("Nm_Fantasia") Else .NmFantasia = String.Empty
                    If drFuncionario("Nm_Filiacao") IsNot DBNull.Value Then .NmFiliacao = drFuncionario("Nm_Filiacao") Else .NmFiliacao = String.Empty
                    If drFuncionario("Fl_IssRetido") IsNot DBNull.Value Then .FlIssRetido = drFuncionario("Fl_IssRetido") Else .FlIssRetido = String.Empty
                    If drFuncionario("No_Imovel") IsNot DBNull.Value Then .NoImovel = drFuncionario("No_Imovel") Else .NoImovel = String.Empty
                    If drFuncionario("Ds_ComplementoCob") IsNot DBNull.Value Then .DsComplementoCob = drFuncionario("Ds_ComplementoCob") Else .DsComplementoCob = String.Empty
                    If drFuncionario("No_ImovelCob") IsNot DBNull.Value Then .NoImovelCob = drFuncionario("No_ImovelCob") Else .NoImovelCob = String.Empty
                    If drFuncionario("Cd_Bairro") IsNot DBNull.Value Then .CdBairro = drFuncionario("Cd_Bairro") Else .CdBairro = String.Empty
                    If drFuncionario("Cd_TipoLogradouroCob") IsNot DBNull.Value Then .CdTipoLogradouroCob = drFuncionario("Cd_TipoLogradouroCob") Else .CdTipoLogradouroCob = String.Empty
                    If drFuncionario("Cd_TipoLogradouro") IsNot DBNull.Value Then .CdTipoLogradouro = drFuncionario("Cd_TipoLogradouro") Else .CdTipoLogradouro = String.Empty
                    If drFuncionario("Cd_BairroCob") IsNot DBNull.Value Then .CdBairroCob = drFuncionario("Cd_BairroCob") Else .CdBairroCob = String.Empty
                    If drFuncionario("Cd_CidadeCob") IsNot DBNull.Value Then .CdCidadeCob = drFuncionario("Cd_CidadeCob") Else .CdCidadeCob = String.Empty
                    If drFuncionario("Cd_UfCob") IsNot DBNull.Value Then .CdUfCob = drFuncionario("Cd_UfCob") Else .CdUfCob = String.Empty
                    If drFuncionario("Cd_UF") IsNot DBNull.Value Then .CdUF = drFuncionario("Cd_UF") Else .CdUF = String.Empty
                    If drFuncionario("Cd_Cidade") IsNot DBNull.Value Then .CdCidade = drFuncionario("Cd_Cidade") Else .CdCidade = String.Empty
                    If drFuncionario("Dt_Inclusao") IsNot DBNull.Value Then .DtInclusao = drFuncionario("Dt_Inclusao") Else .DtInclusao = String.Empty
                    If drFuncionario("Cd_IMunicipal") IsNot DBNull.Value Then .CdIMunicipal = drFuncionario("Cd_IMunicipal") Else .CdIMunicipal = String.Empty
                    If drFuncionario("Ds_Complemento") IsNot DBNull.Value Then .DsComplemento = drFuncionario("Ds_Complemento") Else .DsComplemento = String.Empty
                    If drFuncionario("No_ChecksumPAF") IsNot DBNull.Value Then .NoChecksumPAF = drFuncionario("No_ChecksumPAF") Else .NoChecksumPAF = String.Empty
                    If drFuncionario("Ds_SiglaUF") IsNot DBNull.Value Then .DsSiglaUF = drFuncionario("Ds_SiglaUF") Else .DsSiglaUF = String.Empty
                    If drFuncionario("Ds_SiglaUFCob") IsNot DBNull.Value Then .DsSiglaUFCob = drFuncionario("Ds_SiglaUFCob") Else .DsSiglaUFCob = String.Empty
                    If drFuncionario("Nm_Cidade") IsNot DBNull.Value Then .NmCidade = drFuncionario("Nm_Cidade") Else .NmCidade = String.Empty
                    If drFuncionario("Nm_CidadeCob") IsNot DBNull.Value Then .NmCidadeCob = drFuncionario("Nm_CidadeCob") Else .NmCidadeCob = String.Empty
                    If drFuncionario("Nm_Logradouro") IsNot DBNull.Value Then .NmLogradouro = drFuncionario("Nm_Logradouro") Else .NmLogradouro = String.Empty
                    If drFuncionario("Nm_LogradouroCob") IsNot DBNull.Value Then .NmLogradouroCob = drFuncionario("Nm_LogradouroCob") Else .NmLogradouroCob = String.Empty
                    If drFuncionario("Nm_Bairro") IsNot DBNull.Value Then .NmBairro = drFuncionario("Nm_Bairro") Else .NmBairro = String.Empty
                    If drFuncionario("Nm_BairroCob") IsNot DBNull.Value Then .NmBairroCob = drFuncionario("Nm_BairroCob") Else .NmBairroCob = String.Empty
                    If drFuncionario("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = drFuncionario("No_CheckSum") Else .NoCheckSum = String.Empty
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The same cleanup order as the other queries, run on success and failure.
            Me.BDados.FecharConexao()
            If drFuncionario IsNot Nothing Then
                drFuncionario.Close()
            End If
        End Try
        ' Nothing when no row matched.
        Return FuncionarioBO
    End Function

    ''' <summary>
    ''' Consulta dados do funcionario para o documento de abastecimento
    ''' </summary>
    ''' <returns> Retorna uma lista do(s) objeto(s) FuncionarioBO encontrado(s).</returns>
    Public Function ConsultarFuncionarioAbastecimento() As List(Of FuncionarioBO)

        ' Takes no filter. Which rows are returned is decided entirely by the DAL's
        ' _consultarFuncionarioAbastecimento.
        Dim dFuncionario As IFuncionarioDAL = FabricaDeDados.FabricarFuncionarioDAL
        Dim drFuncionario As DbDataReader = Nothing
        Dim FuncionarioBO As FuncionarioBO
        ' Initialised up front, so an empty result is an empty list rather than Nothing.
        Dim FuncionarioBOs As New List(Of FuncionarioBO)

        Try
            ' Opened before the "Consultar" permission check, as in the other queries.
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela Funcionário")
            End If

            ' The query runs on the connection opened above, and the reader is closed in Finally.
            drFuncionario = dFuncionario._consultarFuncionarioAbastecimento(Me.BDados)

            ' One FuncionarioBO per row, built with this class's BancoDeDados.
            While drFuncionario.Read
                FuncionarioBO = New FuncionarioBO(Me.BDados)
                With FuncionarioBO
                    ' Only Cd_Funcionario and Nm_Funcionario are read. The query needs to return
                    ' just these two columns, and every other property is left unassigned by this
                    ' method. A caller that needs a full record can pass the returned code to
                    ' Obter.
                    If drFuncionario("Cd_Funcionario") IsNot DBNull.Value Then .CdFuncionario = drFuncionario("Cd_Funcionario") Else .CdFuncionario = 0
                    ' A null name becomes String.Empty, matching the fallback used in the full
                    ' mappings.
                    If drFuncionario("Nm_Funcionario") IsNot DBNull.Value Then .NmFuncionario = drFuncionario("Nm_Funcionario") Else .NmFuncionario = String.Empty
                End With
                FuncionarioBOs.Add(FuncionarioBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed before the reader, as in the other queries.
            Me.BDados.FecharConexao()
            If drFuncionario IsNot Nothing Then
                drFuncionario.Close()
            End If
        End Try

        ' Returns the filled or empty list; when an exception escapes, this line is never reached.
        Return FuncionarioBOs

    End Function

#End Region


End Class
