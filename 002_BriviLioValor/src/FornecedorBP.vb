''' <summary>
''' Checks permissions and moves supplier data between the IFornecedorDAL made by FabricaDeDados and
''' FornecedorBO objects, all through one BancoDeDados chosen at construction. Public methods open
''' that connection, ask _acessoPermitido whether the current user may run the operation, do the
''' work, and close the connection again in a Finally block. Lookups copy each reader row into a new
''' FornecedorBO, putting 0, empty text or False in place of database nulls. Writes bind the
''' FornecedorBO to the shared connection and then call that object's own internal save, insert,
''' update or delete method; the batch and delete paths wrap those calls in a new TransactionScope.
''' </summary>
Public Class FornecedorBP
    ''' <summary>
    ''' The one connection object used by every operation of this instance and handed to each
    ''' FornecedorBO created or bound here. It is set in a constructor and never reassigned
    ''' afterwards, so every read, permission check and write of one FornecedorBP goes through this
    ''' same BancoDeDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User given at construction. It is not checked here; _acessoPermitido resolves it into a
    ''' UsuarioBO on every permission check, so it must describe the logged-in user before any
    ''' public method is called, or each call fails inside that lookup.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Construtor padrão da Classe, 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Always throws, so a FornecedorBP can only exist when built with a system module or, from
        ' inside the assembly, with an existing BancoDeDados; no instance is ever created without
        ' a connection source.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe FornecedorBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Construtor da classe, instancia uma conexao, e o usuário da conexão
    ''' </summary>
    ''' <param name="NoModuloSistema">Módulo do Sistema</param>
    ''' <param name="UsuarioVO">Vo do usuario logado</param>
    ''' <remarks></remarks>
    Public Sub New(
            ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema,
            ByRef UsuarioVO As Comum.UsuarioVO)

        ' Each listed module creates a new BancoDeDados for that same module with the same second
        ' argument, so the branches differ only in the enum value they forward. A module value not
        ' named in any Case matches nothing and leaves _BDados as Nothing; BDados then returns
        ' Nothing and the first AbrirConexao call raises a NullReferenceException.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Cobranca
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Cobranca, "")
            Case Comum.Enumerador.ModuloSistema.ContasAPagar
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ContasAPagar, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.GestorAdministrativo
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.GestorAdministrativo, "")
            Case Comum.Enumerador.ModuloSistema.Patrimonio
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Patrimonio, "")
            Case Comum.Enumerador.ModuloSistema.Fiscal
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal, "")
            Case Comum.Enumerador.ModuloSistema.Endereco
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Endereco, "")
            Case Comum.Enumerador.ModuloSistema.Geral
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Geral, "")
            Case Comum.Enumerador.ModuloSistema.GestorAdministrativoWeb
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.GestorAdministrativoWeb, "")
            Case Comum.Enumerador.ModuloSistema.ValorWeb
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorWeb, "")
            Case Comum.Enumerador.ModuloSistema.Contabilidade
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contabilidade, "")
        End Select

        ' Stored only after the connection is chosen. The ByRef parameter is read but never
        ' assigned here, so the caller's variable keeps the same reference.
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Friend constructor that reuses a BancoDeDados the caller already holds instead of creating
    ''' one. Combined with _consultar and _obter, which neither open nor close the connection, it
    ''' lets other code in the assembly run supplier lookups on a connection whose open state it
    ''' controls itself.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Retorna a Conexao com o Banco de Dados
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            ' Returns the object stored in _BDados, the same one every FornecedorBO built or
            ' rebound by this class receives; opening or closing it through this property changes
            ' the state every one of those users sees.
            Return Me._BDados
        End Get
    End Property

    ''' <summary>
    ''' Retorna o usuario da Conexao
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            ' Read by _acessoPermitido, which passes it together with BDados to
            ' Contexto._obterUsuario on every permission check.
            Return Me._usuarioVO
        End Get
    End Property

    Public Event AndamentoFornecedor(ByVal DsAndamento As String)

    ''' <summary>
    ''' Metódo de Consulta, retorna um ou mais Fornecedors conforme o filtro passado
    ''' </summary>    
    ''' <param name="CdFornecedor">Código do Fornecedor</param>
    ''' <param name="CdPessoaUsuaria">Código da pessoa usuaria</param>
    ''' <param name="CdCgcCpf">CPF ou CNPJ do Fornecedor</param>
    ''' <param name="NmPessoa">Nome da Pessoa</param>
    ''' <remarks></remarks>
    Public Function Consultar(Optional ByVal CdFornecedor As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdCgcCpf As String = "", Optional ByVal NmPessoa As String = "") As List(Of FornecedorBO)

        ' The DAL is fetched from FabricaDeDados on each call. The list starts empty, so a query
        ' with no matching rows returns an empty list, never Nothing; Reader starts as Nothing so
        ' the Finally block can tell whether the query ran.
        Dim FornecedorDAL As IFornecedorDAL = FabricaDeDados.FabricarFornecedorDAL
        Dim Reader As Common.DbDataReader = Nothing
        Dim ListaDeFornecedorVO As New List(Of FornecedorBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto._obterUsuario on this same BancoDeDados; swapping the two
            ' steps would hand that lookup an unopened connection.
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido(NameOf(Consultar)) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela Fornecedor")
            End If

            ' All four filters are passed to the DAL unchanged, including the defaults 0 and empty
            ' text; whether a default means no filter is decided inside the DAL's _consultar, not
            ' here.
            Reader = FornecedorDAL._consultar(Me.BDados, CdFornecedor, CdPessoaUsuaria, CdCgcCpf, NmPessoa)

            ' Each row becomes its own FornecedorBO bound to the same BDados. Every column is read
            ' by name, so the DAL query must return all of these columns: DbDataReader raises
            ' IndexOutOfRangeException for a name missing from the result set, even where the
            ' value would have been null.
            Do While Reader.Read
                Dim Fornecedor As New FornecedorBO(Me.BDados)
                With Fornecedor
                    ' Every field follows one pattern: a DBNull column gets a neutral default
                    ' instead of letting CType raise an InvalidCastException. Integer columns such
                    ' as Cd_Fornecedor, Cd_PessoaUsuaria, Cd_Agencia, Cd_Banco and Cd_Conta fall
                    ' back to 0, so a supplier with no bank data reads back with code 0, not as a
                    ' missing value.
                    If Not Reader("Cd_Fornecedor") Is DBNull.Value Then
                        .CdFornecedor = CType(Reader("Cd_Fornecedor"), Integer)
                    Else
                        .CdFornecedor = 0
                    End If
                    If Not Reader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(Reader("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not Reader("Cd_Agencia") Is DBNull.Value Then
                        .CdAgencia = CType(Reader("Cd_Agencia"), Integer)
                    Else
                        .CdAgencia = 0
                    End If
                    If Not Reader("Cd_Banco") Is DBNull.Value Then
                        .CdBanco = CType(Reader("Cd_Banco"), Integer)
                    Else
                        .CdBanco = 0
                    End If
                    If Not Reader("Cd_Conta") Is DBNull.Value Then
                        .CdConta = CType(Reader("Cd_Conta"), Integer)
                    Else
                        .CdConta = 0
                    End If
                    If Not Reader("Ds_EMail") Is DBNull.Value Then
                        .DsEMail = CType(Reader("Ds_EMail"), String)
                    Else
                        .DsEMail = String.Empty
                    End If
                    ' CType to Boolean accepts a bit or numeric column: 1 or any other nonzero
                    ' number becomes True and 0 becomes False. A null also becomes False, so
                    ' callers cannot tell an unknown sync state from one stored as false.
                    If Not Reader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(Reader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Reader("Nm_Observacao") Is DBNull.Value Then
                        .NmObservacao = CType(Reader("Nm_Observacao"), String)
                    Else
                        .NmObservacao = String.Empty
                    End If
                    If Not Reader("Nm_Fornecedor") Is DBNull.Value Then
                        .NmFornecedor = CType(Reader("Nm_Fornecedor"), String)
                    Else
                        .NmFornecedor = String.Empty
                    End If
                    If Not Reader("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = CType(Reader("Nm_Pessoa"), String)
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If Not Reader("Cd_CgcCpf") Is DBNull.Value Then
                        .CdCgcCpf = CType(Reader("Cd_CgcCpf"), String)
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If Not Reader("Cd_EpCob") Is DBNull.Value Then
                        .CdEpCob = CType(Reader("Cd_EpCob"), String)
                    Else
                        .CdEpCob = String.Empty
                    End If
                    If Not Reader("Cd_Ep") Is DBNull.Value Then
                        .CdEp = CType(Reader("Cd_Ep"), String)
                    Else
                        .CdEp = String.Empty
                    End If
                    If Not Reader("Cd_IEstRg") Is DBNull.Value Then
                        .CdIEstRg = CType(Reader("Cd_IEstRg"), String)
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If Not Reader("Cd_Telefone") Is DBNull.Value Then
                        .CdTelefone = CType(Reader("Cd_Telefone"), String)
                    Else
                        .CdTelefone = String.Empty
                    End If
                    ' Cd_Pessoa is converted to String first although its null fallback is the
                    ' number 0. If the property is numeric, VB converts that text again on
                    ' assignment, and text that is not a number raises InvalidCastException. The
                    ' same two-step path applies to No_TipoPessoa, No_Imovel, No_ImovelCob and the
                    ' Cd_Bairro, Cd_Cidade, Cd_UF and Cd_TipoLogradouro columns and their
                    ' Cob-suffixed twins below.
                    If Not Reader("Cd_Pessoa") Is DBNull.Value Then
                        .CdPessoa = CType(Reader("Cd_Pessoa"), String)
                    Else
                        .CdPessoa = 0
                    End If

                    If Not Reader("No_TipoPessoa") Is DBNull.Value Then
                        .NoTipoPessoa = CType(Reader("No_TipoPessoa"), String)
                    Else
                        .NoTipoPessoa = 0
                    End If

                    ' Dt_FundNasc is turned into text. If the column holds a date, CType to String
                    ' formats it with the current culture, so the same stored date can produce
                    ' different text on machines with different regional settings; Dt_Inclusao
                    ' below follows the same route.
                    If Not Reader("Dt_FundNasc") Is DBNull.Value Then
                        .DtFundNasc = CType(Reader("Dt_FundNasc"), String)
                    Else
                        .DtFundNasc = String.Empty
                    End If
                    If Not Reader("Nm_Fantasia") Is DBNull.Value Then
                        .NmFantasia = CType(Reader("Nm_Fantasia"), String)
                    Else
                        .NmFantasia = String.Empty
                    End If
                    If Not Reader("Nm_Filiacao") Is DBNull.Value Then
                        .NmFiliacao = CType(Reader("Nm_Filiacao"), String)
                    Else
                        .NmFiliacao = String.Empty
                    End If
                    If Not Reader("Fl_IssRetido") Is DBNull.Value Then
                        .FlIssRetido = CType(Reader("Fl_IssRetido"), String)
                    Else
                        .FlIssRetido = String.Empty
                    End If

                    If Not Reader("No_Imovel") Is DBNull.Value Then
                        .NoImovel = CType(Reader("No_Imovel"), String)
                    Else
                        .NoImovel = 0
                    End If
                    If Not Reader("Ds_ComplementoCob") Is DBNull.Value Then
                        .DsComplementoCob = CType(Reader("Ds_ComplementoCob"), String)
                    Else
                        .DsComplementoCob = String.Empty
                    End If
                    If Not Reader("No_ImovelCob") Is DBNull.Value Then
                        .NoImovelCob = CType(Reader("No_ImovelCob"), String)
                    Else
                        .NoImovelCob = 0
                    End If
                    If Not Reader("Cd_Bairro") Is DBNull.Value Then
                        .CdBairro = CType(Reader("Cd_Bairro"), String)
                    Else
                        .CdBairro = 0
                    End If
                    If Not Reader("Cd_TipoLogradouroCob") Is DBNull.Value Then
                        .CdTipoLogradouroCob = CType(Reader("Cd_TipoLogradouroCob"), String)
                    Else
                        .CdTipoLogradouroCob = 0
                    End If
                    If Not Reader("Cd_TipoLogradouro") Is DBNull.Value Then
                        .CdTipoLogradouro = CType(Reader("Cd_TipoLogradouro"), String)
                    Else
                        .CdTipoLogradouro = 0
                    End If
                    If Not Reader("Cd_BairroCob") Is DBNull.Value Then
                        .CdBairroCob = CType(Reader("Cd_BairroCob"), String)
                    Else
                        .CdBairroCob = 0
                    End If
                    If Not Reader("Cd_CidadeCob") Is DBNull.Value Then
                        .CdCidadeCob = CType(Reader("Cd_CidadeCob"), String)
                    Else
                        .CdCidadeCob = 0
                    End If
                    If Not Reader("Cd_UfCob") Is DBNull.Value Then
                        .CdUfCob = CType(Reader("Cd_UfCob"), String)
                    Else
                        .CdUfCob = 0
                    End If
                    If Not Reader("Cd_UF") Is DBNull.Value Then
                        .CdUF = CType(Reader("Cd_UF"), String)
                    Else
                        .CdUF = 0
                    End If
                    If Not Reader("Cd_Cidade") Is DBNull.Value Then
                        .CdCidade = CType(Reader("Cd_Cidade"), String)
                    Else
                        .CdCidade = 0
                    End If
                    If Not Reader("Dt_Inclusao") Is DBNull.Value Then
                        .DtInclusao = CType(Reader("Dt_Inclusao"), String)
                    Else
                        .DtInclusao = String.Empty
                    End If
                    If Not Reader("Cd_IMunicipal") Is DBNull.Value Then
                        .CdIMunicipal = CType(Reader("Cd_IMunicipal"), String)
                    Else
                        .CdIMunicipal = String.Empty
                    End If
                    If Not Reader("Ds_Complemento") Is DBNull.Value Then
                        .DsComplemento = CType(Reader("Ds_Complemento"), String)
                    Else
                        .DsComplemento = String.Empty
                    End If
                    If Not Reader("No_ChecksumPAF") Is DBNull.Value Then
                        .NoChecksumPAF = CType(Reader("No_ChecksumPAF"), String)
                    Else
                        .NoChecksumPAF = String.Empty
                    End If
                    If Not Reader("Nm_Logradouro") Is DBNull.Value Then
                        .NmLogradouro = CType(Reader("Nm_Logradouro"), String)
                    Else
                        .NmLogradouro = String.Empty
                    End If
                    If Not Reader("Nm_LogradouroCob") Is DBNull.Value Then
                        .NmLogradouroCob = CType(Reader("Nm_LogradouroCob"), String)
                    Else
                        .NmLogradouroCob = String.Empty
                    End If
                    If Not Reader("Ds_PontoDeReferencia") Is DBNull.Value Then
                        .DsPontoDeReferencia = CType(Reader("Ds_PontoDeReferencia"), String)
                    Else
                        .DsPontoDeReferencia = String.Empty
                    End If
                    ' No_CheckSum is read as Integer, while No_ChecksumPAF above is read as text.
                    ' A stored value outside the Integer range makes CType raise
                    ' OverflowException, which ends the whole query rather than just this row.
                    If Not Reader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(Reader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' The object is added only after every column has been mapped, so an error in any
                ' field aborts the loop and the whole call; callers never receive a partially
                ' filled list.
                ListaDeFornecedorVO.Add(Fornecedor)
            Loop

        Catch ex As Exception
            ' Hands the caught exception to the caller; control passes through the Finally block
            ' first, so the cleanup there runs on failure as well as on success.
            Throw ex
        Finally
            ' The connection is closed before the reader is released. Reader is tested for Nothing
            ' because a failure in AbrirConexao, in the permission check or in the DAL call leaves
            ' it unset.
            Me.BDados.FecharConexao()
            If Not Reader Is Nothing Then
                Reader.Close()
            End If
        End Try

        Return ListaDeFornecedorVO
    End Function


    ''' <summary>
    ''' Metódo de Consulta, traz apenas 1 registro de acordo com os filtros passado
    ''' </summary>    
    ''' <param name="CdFornecedor">Código do Fornecedor</param>
    ''' <param name="CdPessoaUsuaria">Código da pessoa usuaria</param>
    ''' <remarks></remarks>
    Public Function Obter(ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer) As FornecedorBO

        ' At least one code must be nonzero. Example: CdFornecedor 0 and CdPessoaUsuaria 7 passes;
        ' both 0 throws here, before any connection is opened or any permission is checked.
        If CdFornecedor = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da Fornecedor, não foi informado o código para pesquisa")
        End If
        ''------------------------------------------------------------
        'Instancia o objeto de acesso a dados 
        ''------------------------------------------------------------
        Dim FornecedorDAL As IFornecedorDAL = FabricaDeDados.FabricarFornecedorDAL
        ' Declared without an initial value, but a VB local reference starts as Nothing, so the
        ' Finally test still works when the DAL is never reached.
        Dim Reader As Common.DbDataReader
        Dim FornecedorVO As FornecedorBO = Nothing

        Try
            Me.BDados.AbrirConexao()

            ' Obter uses the Consultar permission key through NameOf, so single lookups follow the
            ' same rule as list queries. It has no key of its own in _acessoPermitido; passing
            ' NameOf(Obter) there would land in Case Else and throw.
            If Not Me._acessoPermitido(NameOf(Consultar)) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela Fornecedor")
            End If

            ' Both codes are handed to the DAL's _obter exactly as received; which of them it
            ' actually filters on, and how a 0 in one of them is treated, is decided there.
            Reader = FornecedorDAL._obter(Me.BDados, CdFornecedor, CdPessoaUsuaria)

            ' Only the first row is mapped; any further rows the DAL returns are ignored. With no
            ' row at all the method returns Nothing instead of throwing, so callers must test the
            ' result before using it.
            If Reader.Read Then
                Dim Fornecedor As New FornecedorBO(Me.BDados)
                With Fornecedor
                    If Not Reader("Cd_Fornecedor") Is DBNull.Value Then
                        .CdFornecedor = CType(Reader("Cd_Fornecedor"), Integer)
                    Else
                        .CdFornecedor = 0
                    End If
                    If Not Reader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(Reader("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not Reader("Cd_Agencia") Is DBNull.Value Then
                        .CdAgencia = CType(Reader("Cd_Agencia"), Integer)
                    Else
                        .CdAgencia = 0
                    End If
                    If Not Reader("Cd_Banco") Is DBNull.Value Then
                        .CdBanco = CType(Reader("Cd_Banco"), Integer)
                    Else
                        .CdBanco = 0
                    End If
                    If Not Reader("Cd_Conta") Is DBNull.Value Then
                        .CdConta = CType(Reader("Cd_Conta"), Integer)
                    Else
                        .CdConta = 0
                    End If
                    ' Text columns such as Ds_EMail fall back to String.Empty rather than Nothing,
                    ' so callers can use string members on these fields without a null test, but a
                    ' null column and a stored empty value look the same.
                    If Not Reader("Ds_EMail") Is DBNull.Value Then
                        .DsEMail = CType(Reader("Ds_EMail"), String)
                    Else
                        .DsEMail = String.Empty
                    End If
                    If Not Reader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(Reader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Reader("Nm_Observacao") Is DBNull.Value Then
                        .NmObservacao = CType(Reader("Nm_Observacao"), String)
                    Else
                        .NmObservacao = String.Empty
                    End If
                    If Not Reader("Nm_Fornecedor") Is DBNull.Value Then
                        .NmFornecedor = CType(Reader("Nm_Fornecedor"), String)
                    Else
                        .NmFornecedor = String.Empty
                    End If
                    If Not Reader("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = CType(Reader("Nm_Pessoa"), String)
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If Not Reader("Cd_CgcCpf") Is DBNull.Value Then
                        .CdCgcCpf = CType(Reader("Cd_CgcCpf"), String)
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If Not Reader("Cd_EpCob") Is DBNull.Value Then
                        .CdEpCob = CType(Reader("Cd_EpCob"), String)
                    Else
                        .CdEpCob = String.Empty
                    End If
                    If Not Reader("Cd_Ep") Is DBNull.Value Then
                        .CdEp = CType(Reader("Cd_Ep"), String)
                    Else
                        .CdEp = String.Empty
                    End If
                    If Not Reader("Cd_IEstRg") Is DBNull.Value Then
                        .CdIEstRg = CType(Reader("Cd_IEstRg"), String)
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If Not Reader("Cd_Telefone") Is DBNull.Value Then
                        .CdTelefone = CType(Reader("Cd_Telefone"), String)
                    Else
                        .CdTelefone = String.Empty
                    End If
                    If Not Reader("Cd_Pessoa") Is DBNull.Value Then
                        .CdPessoa = CType(Reader("Cd_Pessoa"), String)
                    Else
                        .CdPessoa = 0
                    End If

                    If Not Reader("No_TipoPessoa") Is DBNull.Value Then
                        .NoTipoPessoa = CType(Reader("No_TipoPessoa"), String)
                    Else
                        .NoTipoPessoa = 0
                    End If

                    If Not Reader("Dt_FundNasc") Is DBNull.Value Then
                        .DtFundNasc = CType(Reader("Dt_FundNasc"), String)
                    Else
                        .DtFundNasc = String.Empty
                    End If
                    If Not Reader("Nm_Fantasia") Is DBNull.Value Then
                        .NmFantasia = CType(Reader("Nm_Fantasia"), String)
                    Else
                        .NmFantasia = String.Empty
                    End If
                    If Not Reader("Nm_Filiacao") Is DBNull.Value Then
                        .NmFiliacao = CType(Reader("Nm_Filiacao"), String)
                    Else
                        .NmFiliacao = String.Empty
                    End If
                    ' Fl_IssRetido is kept as text, with empty text for null, so any meaning of
                    ' the flag is interpreted by whoever reads FornecedorBO, not by this mapping.
                    If Not Reader("Fl_IssRetido") Is DBNull.Value Then
                        .FlIssRetido = CType(Reader("Fl_IssRetido"), String)
                    Else
                        .FlIssRetido = String.Empty
                    End If

                    If Not Reader("No_Imovel") Is DBNull.Value Then
                        .NoImovel = CType(Reader("No_Imovel"), String)
                    Else
                        .NoImovel = 0
                    End If
                    If Not Reader("Ds_ComplementoCob") Is DBNull.Value Then
                        .DsComplementoCob = CType(Reader("Ds_ComplementoCob"), String)
                    Else
                        .DsComplementoCob = String.Empty
                    End If
                    If Not Reader("No_ImovelCob") Is DBNull.Value Then
                        .NoImovelCob = CType(Reader("No_ImovelCob"), String)
                    Else
                        .NoImovelCob = 0
                    End If
                    If Not Reader("Cd_Bairro") Is DBNull.Value Then
                        .CdBairro = CType(Reader("Cd_Bairro"), String)
                    Else
                        .CdBairro = 0
                    End If
                    If Not Reader("Cd_TipoLogradouroCob") Is DBNull.Value Then
                        .CdTipoLogradouroCob = CType(Reader("Cd_TipoLogradouroCob"), String)
                    Else
                        .CdTipoLogradouroCob = 0
                    End If
                    If Not Reader("Cd_TipoLogradouro") Is DBNull.Value Then
                        .CdTipoLogradouro = CType(Reader("Cd_TipoLogradouro"), String)
                    Else
                        .CdTipoLogradouro = 0
                    End If
                    If Not Reader("Cd_BairroCob") Is DBNull.Value Then
                        .CdBairroCob = CType(Reader("Cd_BairroCob"), String)
                    Else
                        .CdBairroCob = 0
                    End If
                    If Not Reader("Cd_CidadeCob") Is DBNull.Value Then
                        .CdCidadeCob = CType(Reader("Cd_CidadeCob"), String)
                    Else
                        .CdCidadeCob = 0
                    End If
                    If Not Reader("Cd_UfCob") Is DBNull.Value Then
                        .CdUfCob = CType(Reader("Cd_UfCob"), String)
                    Else
                        .CdUfCob = 0
                    End If
                    If Not Reader("Cd_UF") Is DBNull.Value Then
                        .CdUF = CType(Reader("Cd_UF"), String)
                    Else
                        .CdUF = 0
                    End If
                    If Not Reader("Cd_Cidade") Is DBNull.Value Then
                        .CdCidade = CType(Reader("Cd_Cidade"), String)
                    Else
                        .CdCidade = 0
                    End If
                    If Not Reader("Dt_Inclusao") Is DBNull.Value Then
                        .DtInclusao = CType(Reader("Dt_Inclusao"), String)
                    Else
                        .DtInclusao = String.Empty
                    End If
                    If Not Reader("Cd_IMunicipal") Is DBNull.Value Then
                        .CdIMunicipal = CType(Reader("Cd_IMunicipal"), String)
                    Else
                        .CdIMunicipal = String.Empty
                    End If
                    If Not Reader("Ds_Complemento") Is DBNull.Value Then
                        .DsComplemento = CType(Reader("Ds_Complemento"), String)
                    Else
                        .DsComplemento = String.Empty
                    End If
                    If Not Reader("No_ChecksumPAF") Is DBNull.Value Then
                        .NoChecksumPAF = CType(Reader("No_ChecksumPAF"), String)
                    Else
                        .NoChecksumPAF = String.Empty
                    End If
                    If Not Reader("Nm_Logradouro") Is DBNull.Value Then
                        .NmLogradouro = CType(Reader("Nm_Logradouro"), String)
                    Else
                        .NmLogradouro = String.Empty
                    End If
                    If Not Reader("Nm_LogradouroCob") Is DBNull.Value Then
                        .NmLogradouroCob = CType(Reader("Nm_LogradouroCob"), String)
                    Else
                        .NmLogradouroCob = String.Empty
                    End If
                    If Not Reader("Ds_PontoDeReferencia") Is DBNull.Value Then
                        .DsPontoDeReferencia = CType(Reader("Ds_PontoDeReferencia"), String)
                    Else
                        .DsPontoDeReferencia = String.Empty
                    End If
                    If Not Reader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(Reader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' FornecedorVO is assigned only after every column has been copied, so a mapping
                ' error leaves it Nothing and the exception propagates instead of a half-filled
                ' object being returned.
                FornecedorVO = Fornecedor
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not Reader Is Nothing Then
                Reader.Close()
            End If
        End Try

        Return FornecedorVO
    End Function

    ''' <summary>
    '''  Metodo de Consulta interno, retorna um ou mais Fornecedors conforme o filtro passado
    ''' </summary>
    ''' <param name="CdFornecedor">Código do Fornecedor</param>
    ''' <param name="CdPessoaUsuaria">Código da pessoa usuaria</param>
    ''' <param name="CdCgcCpf">CPF ou CNPJ do Fornecedor</param>
    ''' <param name="NmPessoa">Nome da Pessoa</param>
    ''' <remarks></remarks>
    Friend Function _consultar(Optional ByVal CdFornecedor As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdCgcCpf As String = "", Optional ByVal NmPessoa As String = "") As List(Of FornecedorBO)

        ' Same query and column mapping as Consultar, but with no AbrirConexao or FecharConexao:
        ' the caller owns the connection and must have opened it before calling. The connection
        ' stays open afterwards, so the caller can go on using it for other work.
        Dim FornecedorDAL As IFornecedorDAL = FabricaDeDados.FabricarFornecedorDAL
        Dim Reader As Common.DbDataReader = Nothing
        Dim ListaDeFornecedorVO As New List(Of FornecedorBO)
        Try
            ' The permission check still runs and still loads the user through BDados, so it
            ' depends on that caller-opened connection too; called with a closed connection, the
            ' user lookup happens before any supplier data is touched.
            If Not Me._acessoPermitido(NameOf(Consultar)) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela Fornecedor")
            End If

            Reader = FornecedorDAL._consultar(Me.BDados, CdFornecedor, CdPessoaUsuaria, CdCgcCpf, NmPessoa)

            Do While Reader.Read
                Dim Fornecedor As New FornecedorBO(Me.BDados)
                With Fornecedor
                    If Not Reader("Cd_Fornecedor") Is DBNull.Value Then
                        .CdFornecedor = CType(Reader("Cd_Fornecedor"), Integer)
                    Else
                        .CdFornecedor = 0
                    End If
                    If Not Reader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(Reader("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not Reader("Cd_Agencia") Is DBNull.Value Then
                        .CdAgencia = CType(Reader("Cd_Agencia"), Integer)
                    Else
                        .CdAgencia = 0
                    End If
                    If Not Reader("Cd_Banco") Is DBNull.Value Then
                        .CdBanco = CType(Reader("Cd_Banco"), Integer)
                    Else
                        .CdBanco = 0
                    End If
                    If Not Reader("Cd_Conta") Is DBNull.Value Then
                        .CdConta = CType(Reader("Cd_Conta"), Integer)
                    Else
                        .CdConta = 0
                    End If
                    If Not Reader("Ds_EMail") Is DBNull.Value Then
                        .DsEMail = CType(Reader("Ds_EMail"), String)
                    Else
                        .DsEMail = String.Empty
                    End If
                    If Not Reader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(Reader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Reader("Nm_Observacao") Is DBNull.Value Then
                        .NmObservacao = CType(Reader("Nm_Observacao"), String)
                    Else
                        .NmObservacao = String.Empty
                    End If
                    If Not Reader("Nm_Fornecedor") Is DBNull.Value Then
                        .NmFornecedor = CType(Reader("Nm_Fornecedor"), String)
                    Else
                        .NmFornecedor = String.Empty
                    End If
                    If Not Reader("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = CType(Reader("Nm_Pessoa"), String)
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If Not Reader("Cd_CgcCpf") Is DBNull.Value Then
                        .CdCgcCpf = CType(Reader("Cd_CgcCpf"), String)
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If Not Reader("Cd_EpCob") Is DBNull.Value Then
                        .CdEpCob = CType(Reader("Cd_EpCob"), String)
                    Else
                        .CdEpCob = String.Empty
                    End If
                    If Not Reader("Cd_Ep") Is DBNull.Value Then
                        .CdEp = CType(Reader("Cd_Ep"), String)
                    Else
                        .CdEp = String.Empty
                    End If
                    If Not Reader("Cd_IEstRg") Is DBNull.Value Then
                        .CdIEstRg = CType(Reader("Cd_IEstRg"), String)
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If Not Reader("Cd_Telefone") Is DBNull.Value Then
                        .CdTelefone = CType(Reader("Cd_Telefone"), String)
                    Else
                        .CdTelefone = String.Empty
                    End If
                    If Not Reader("Cd_Pessoa") Is DBNull.Value Then
                        .CdPessoa = CType(Reader("Cd_Pessoa"), String)
                    Else
                        .CdPessoa = 0
                    End If
                    If Not Reader("No_TipoPessoa") Is DBNull.Value Then
                        .NoTipoPessoa = CType(Reader("No_TipoPessoa"), String)
                    Else
                        .NoTipoPessoa = 0
                    End If
                    If Not Reader("Dt_FundNasc") Is DBNull.Value Then
                        .DtFundNasc = CType(Reader("Dt_FundNasc"), String)
                    Else
                        .DtFundNasc = String.Empty
                    End If
                    If Not Reader("Nm_Fantasia") Is DBNull.Value Then
                        .NmFantasia = CType(Reader("Nm_Fantasia"), String)
                    Else
                        .NmFantasia = String.Empty
                    End If
                    If Not Reader("Nm_Filiacao") Is DBNull.Value Then
                        .NmFiliacao = CType(Reader("Nm_Filiacao"), String)
                    Else
                        .NmFiliacao = String.Empty
                    End If
                    If Not Reader("Fl_IssRetido") Is DBNull.Value Then
                        .FlIssRetido = CType(Reader("Fl_IssRetido"), String)
                    Else
                        .FlIssRetido = String.Empty
                    End If
                    ' No_Imovel goes through String yet falls back to 0 on null. The Cob-suffixed
                    ' columns (Ds_ComplementoCob, No_ImovelCob, Cd_BairroCob, Cd_CidadeCob,
                    ' Cd_UfCob, Cd_TipoLogradouroCob, Nm_LogradouroCob, Cd_EpCob) form a second
                    ' address set mapped with the same defaults as their plain counterparts.
                    If Not Reader("No_Imovel") Is DBNull.Value Then
                        .NoImovel = CType(Reader("No_Imovel"), String)
                    Else
                        .NoImovel = 0
                    End If
                    If Not Reader("Ds_ComplementoCob") Is DBNull.Value Then
                        .DsComplementoCob = CType(Reader("Ds_ComplementoCob"), String)
                    Else
                        .DsComplementoCob = String.Empty
                    End If
                    If Not Reader("No_ImovelCob") Is DBNull.Value Then
                        .NoImovelCob = CType(Reader("No_ImovelCob"), String)
                    Else
                        .NoImovelCob = 0
                    End If
                    If Not Reader("Cd_Bairro") Is DBNull.Value Then
                        .CdBairro = CType(Reader("Cd_Bairro"), String)
                    Else
                        .CdBairro = 0
                    End If
                    If Not Reader("Cd_TipoLogradouroCob") Is DBNull.Value Then
                        .CdTipoLogradouroCob = CType(Reader("Cd_TipoLogradouroCob"), String)
                    Else
                        .CdTipoLogradouroCob = 0
                    End If
                    If Not Reader("Cd_TipoLogradouro") Is DBNull.Value Then
                        .CdTipoLogradouro = CType(Reader("Cd_TipoLogradouro"), String)
                    Else
                        .CdTipoLogradouro = 0
                    End If
                    If Not Reader("Cd_BairroCob") Is DBNull.Value Then
                        .CdBairroCob = CType(Reader("Cd_BairroCob"), String)
                    Else
                        .CdBairroCob = 0
                    End If
                    If Not Reader("Cd_CidadeCob") Is DBNull.Value Then
                        .CdCidadeCob = CType(Reader("Cd_CidadeCob"), String)
                    Else
                        .CdCidadeCob = 0
                    End If
                    If Not Reader("Cd_UfCob") Is DBNull.Value Then
                        .CdUfCob = CType(Reader("Cd_UfCob"), String)
                    Else
                        .CdUfCob = 0
                    End If
                    If Not Reader("Cd_UF") Is DBNull.Value Then
                        .CdUF = CType(Reader("Cd_UF"), String)
                    Else
                        .CdUF = 0
                    End If
                    If Not Reader("Cd_Cidade") Is DBNull.Value Then
                        .CdCidade = CType(Reader("Cd_Cidade"), String)
                    Else
                        .CdCidade = 0
                    End If
                    If Not Reader("Dt_Inclusao") Is DBNull.Value Then
                        .DtInclusao = CType(Reader("Dt_Inclusao"), String)
                    Else
                        .DtInclusao = String.Empty
                    End If
                    If Not Reader("Cd_IMunicipal") Is DBNull.Value Then
                        .CdIMunicipal = CType(Reader("Cd_IMunicipal"), String)
                    Else
                        .CdIMunicipal = String.Empty
                    End If
                    If Not Reader("Ds_Complemento") Is DBNull.Value Then
                        .DsComplemento = CType(Reader("Ds_Complemento"), String)
                    Else
                        .DsComplemento = String.Empty
                    End If
                    If Not Reader("No_ChecksumPAF") Is DBNull.Value Then
                        .NoChecksumPAF = CType(Reader("No_ChecksumPAF"), String)
                    Else
                        .NoChecksumPAF = String.Empty
                    End If
                    If Not Reader("Nm_Logradouro") Is DBNull.Value Then
                        .NmLogradouro = CType(Reader("Nm_Logradouro"), String)
                    Else
                        .NmLogradouro = String.Empty
                    End If
                    If Not Reader("Nm_LogradouroCob") Is DBNull.Value Then
                        .NmLogradouroCob = CType(Reader("Nm_LogradouroCob"), String)
                    Else
                        .NmLogradouroCob = String.Empty
                    End If
                    If Not Reader("Ds_PontoDeReferencia") Is DBNull.Value Then
                        .DsPontoDeReferencia = CType(Reader("Ds_PontoDeReferencia"), String)
                    Else
                        .DsPontoDeReferencia = String.Empty
                    End If
                    If Not Reader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(Reader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ListaDeFornecedorVO.Add(Fornecedor)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is released here; the connection is left exactly as the caller
            ' opened it.
            If Not Reader Is Nothing Then
                Reader.Close()
            End If
        End Try

        Return ListaDeFornecedorVO
    End Function

    ''' <summary>
    ''' Metodo Interno de Consulta, traz apenas 1 registro de acordo com os filtros passado
    ''' </summary>
    ''' <param name="CdFornecedor">Código do Fornecedor</param>
    ''' <param name="CdPessoaUsuaria">Código da pessoa usuaria</param>
    ''' <remarks></remarks>
    Friend Function _obter(ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer) As FornecedorBO

        ' Same guard as Obter, checked before the permission test, so a call with both codes 0
        ' fails without touching the database or the caller's connection.
        If CdFornecedor = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da Fornecedor, não foi informado o código para pesquisa")
        End If
        ''------------------------------------------------------------
        'Instancia o objeto de acesso a dados 
        ''------------------------------------------------------------
        Dim FornecedorDAL As IFornecedorDAL = FabricaDeDados.FabricarFornecedorDAL
        Dim Reader As Common.DbDataReader

        Dim FornecedorVO As FornecedorBO = Nothing

        Try

            ' Uses the Consultar key as well; the user lookup inside the check runs on the
            ' connection the caller must already have opened.
            If Not Me._acessoPermitido(NameOf(Consultar)) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela Fornecedor")
            End If

            Reader = FornecedorDAL._obter(Me.BDados, CdFornecedor, CdPessoaUsuaria)

            ' At most one FornecedorBO is produced: none when the reader is empty, and only the
            ' first when several rows match.
            If Reader.Read Then
                Dim Fornecedor As New FornecedorBO(Me.BDados)
                With Fornecedor
                    If Not Reader("Cd_Fornecedor") Is DBNull.Value Then
                        .CdFornecedor = CType(Reader("Cd_Fornecedor"), Integer)
                    Else
                        .CdFornecedor = 0
                    End If
                    If Not Reader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(Reader("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not Reader("Cd_Agencia") Is DBNull.Value Then
                        .CdAgencia = CType(Reader("Cd_Agencia"), Integer)
                    Else
                        .CdAgencia = 0
                    End If
                    If Not Reader("Cd_Banco") Is DBNull.Value Then
                        .CdBanco = CType(Reader("Cd_Banco"), Integer)
                    Else
                        .CdBanco = 0
                    End If
                    If Not Reader("Cd_Conta") Is DBNull.Value Then
                        .CdConta = CType(Reader("Cd_Conta"), Integer)
                    Else
                        .CdConta = 0
                    End If
                    If Not Reader("Ds_EMail") Is DBNull.Value Then
                        .DsEMail = CType(Reader("Ds_EMail"), String)
                    Else
                        .DsEMail = String.Empty
                    End If
                    If Not Reader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(Reader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Reader("Nm_Observacao") Is DBNull.Value Then
                        .NmObservacao = CType(Reader("Nm_Observacao"), String)
                    Else
                        .NmObservacao = String.Empty
                    End If
                    If Not Reader("Nm_Fornecedor") Is DBNull.Value Then
                        .NmFornecedor = CType(Reader("Nm_Fornecedor"), String)
                    Else
                        .NmFornecedor = String.Empty
                    End If
                    If Not Reader("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = CType(Reader("Nm_Pessoa"), String)
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If Not Reader("Cd_CgcCpf") Is DBNull.Value Then
                        .CdCgcCpf = CType(Reader("Cd_CgcCpf"), String)
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If Not Reader("Cd_EpCob") Is DBNull.Value Then
                        .CdEpCob = CType(Reader("Cd_EpCob"), String)
                    Else
                        .CdEpCob = String.Empty
                    End If
                    If Not Reader("Cd_Ep") Is DBNull.Value Then
                        .CdEp = CType(Reader("Cd_Ep"), String)
                    Else
                        .CdEp = String.Empty
                    End If
                    If Not Reader("Cd_IEstRg") Is DBNull.Value Then
                        .CdIEstRg = CType(Reader("Cd_IEstRg"), String)
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If Not Reader("Cd_Telefone") Is DBNull.Value Then
                        .CdTelefone = CType(Reader("Cd_Telefone"), String)
                    Else
                        .CdTelefone = String.Empty
                    End If
                    If Not Reader("Cd_Pessoa") Is DBNull.Value Then
                        .CdPessoa = CType(Reader("Cd_Pessoa"), String)
                    Else
                        .CdPessoa = 0
                    End If
                    ' No_TipoPessoa becomes 0 when null, so a missing type and a stored 0 read
                    ' back the same.
                    If Not Reader("No_TipoPessoa") Is DBNull.Value Then
                        .NoTipoPessoa = CType(Reader("No_TipoPessoa"), String)
                    Else
                        .NoTipoPessoa = 0
                    End If
                    If Not Reader("Dt_FundNasc") Is DBNull.Value Then
                        .DtFundNasc = CType(Reader("Dt_FundNasc"), String)
                    Else
                        .DtFundNasc = String.Empty
                    End If
                    If Not Reader("Nm_Fantasia") Is DBNull.Value Then
                        .NmFantasia = CType(Reader("Nm_Fantasia"), String)
                    Else
                        .NmFantasia = String.Empty
                    End If
                    If Not Reader("Nm_Filiacao") Is DBNull.Value Then
                        .NmFiliacao = CType(Reader("Nm_Filiacao"), String)
                    Else
                        .NmFiliacao = String.Empty
                    End If
                    If Not Reader("Fl_IssRetido") Is DBNull.Value Then
                        .FlIssRetido = CType(Reader("Fl_IssRetido"), String)
                    Else
                        .FlIssRetido = String.Empty
                    End If
                    If Not Reader("No_Imovel") Is DBNull.Value Then
                        .NoImovel = CType(Reader("No_Imovel"), String)
                    Else
                        .NoImovel = 0
                    End If
                    If Not Reader("Ds_ComplementoCob") Is DBNull.Value Then
                        .DsComplementoCob = CType(Reader("Ds_ComplementoCob"), String)
                    Else
                        .DsComplementoCob = String.Empty
                    End If
                    If Not Reader("No_ImovelCob") Is DBNull.Value Then
                        .NoImovelCob = CType(Reader("No_ImovelCob"), String)
                    Else
                        .NoImovelCob = 0
                    End If
                    If Not Reader("Cd_Bairro") Is DBNull.Value Then
                        .CdBairro = CType(Reader("Cd_Bairro"), String)
                    Else
                        .CdBairro = 0
                    End If
                    If Not Reader("Cd_TipoLogradouroCob") Is DBNull.Value Then
                        .CdTipoLogradouroCob = CType(Reader("Cd_TipoLogradouroCob"), String)
                    Else
                        .CdTipoLogradouroCob = 0
                    End If
                    If Not Reader("Cd_TipoLogradouro") Is DBNull.Value Then
                        .CdTipoLogradouro = CType(Reader("Cd_TipoLogradouro"), String)
                    Else
                        .CdTipoLogradouro = 0
                    End If
                    If Not Reader("Cd_BairroCob") Is DBNull.Value Then
                        .CdBairroCob = CType(Reader("Cd_BairroCob"), String)
                    Else
                        .CdBairroCob = 0
                    End If
                    If Not Reader("Cd_CidadeCob") Is DBNull.Value Then
                        .CdCidadeCob = CType(Reader("Cd_CidadeCob"), String)
                    Else
                        .CdCidadeCob = 0
                    End If
                    If Not Reader("Cd_UfCob") Is DBNull.Value Then
                        .CdUfCob = CType(Reader("Cd_UfCob"), String)
                    Else
                        .CdUfCob = 0
                    End If
                    If Not Reader("Cd_UF") Is DBNull.Value Then
                        .CdUF = CType(Reader("Cd_UF"), String)
                    Else
                        .CdUF = 0
                    End If
                    If Not Reader("Cd_Cidade") Is DBNull.Value Then
                        .CdCidade = CType(Reader("Cd_Cidade"), String)
                    Else
                        .CdCidade = 0
                    End If
                    If Not Reader("Dt_Inclusao") Is DBNull.Value Then
                        .DtInclusao = CType(Reader("Dt_Inclusao"), String)
                    Else
                        .DtInclusao = String.Empty
                    End If
                    If Not Reader("Cd_IMunicipal") Is DBNull.Value Then
                        .CdIMunicipal = CType(Reader("Cd_IMunicipal"), String)
                    Else
                        .CdIMunicipal = String.Empty
                    End If
                    If Not Reader("Ds_Complemento") Is DBNull.Value Then
                        .DsComplemento = CType(Reader("Ds_Complemento"), String)
                    Else
                        .DsComplemento = String.Empty
                    End If
                    If Not Reader("No_ChecksumPAF") Is DBNull.Value Then
                        .NoChecksumPAF = CType(Reader("No_ChecksumPAF"), String)
                    Else
                        .NoChecksumPAF = String.Empty
                    End If
                    If Not Reader("Nm_Logradouro") Is DBNull.Value Then
                        .NmLogradouro = CType(Reader("Nm_Logradouro"), String)
                    Else
                        .NmLogradouro = String.Empty
                    End If
                    If Not Reader("Nm_LogradouroCob") Is DBNull.Value Then
                        .NmLogradouroCob = CType(Reader("Nm_LogradouroCob"), String)
                    Else
                        .NmLogradouroCob = String.Empty
                    End If
                    If Not Reader("Ds_PontoDeReferencia") Is DBNull.Value Then
                        .DsPontoDeReferencia = CType(Reader("Ds_PontoDeReferencia"), String)
                    Else
                        .DsPontoDeReferencia = String.Empty
                    End If
                    If Not Reader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(Reader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                FornecedorVO = Fornecedor
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Releases the reader but leaves the connection open for the caller, the same division
            ' of ownership as in _consultar.
            If Not Reader Is Nothing Then
                Reader.Close()
            End If

        End Try

        Return FornecedorVO

    End Function

    ''' <summary>
    ''' Método responsável por salvar um conjunto de Fornecedor
    ''' </summary>
    ''' <param name="FornecedorBO">Lista de Fornecedor a serem Salvas</param>
    ''' <remarks></remarks>
    Public Sub Salvar(
    ByRef FornecedorBO As List(Of FornecedorBO))

        ' Two phases: the permission check runs on a plain open connection, then the connection is
        ' closed and reopened inside a new TransactionScope so that the reopened connection
        ' enlists in that scope's transaction.
        Try
            Me.BDados.AbrirConexao()

            ' Saving uses the Alterar permission key; there is no Salvar entry in
            ' _acessoPermitido, and the Alterar entry grants access to every user.
            If Not Me._acessoPermitido(NameOf(Alterar)) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar na Tabela Fornecedor")
            End If
            ' Closing here is needed because an ADO.NET connection joins an ambient transaction
            ' when it is opened; a connection left open from before the scope existed would run
            ' the saves below outside it.
            Me.BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even when the caller is already inside
            ' a TransactionScope, so these saves commit or roll back on their own, apart from any
            ' outer transaction.
            Using tr As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each Fornecedor As FornecedorBO In FornecedorBO
                    ' Only objects whose FoiAtualizado is True are written; unchanged ones are
                    ' neither rebound nor saved. An empty list, or one with no changed items,
                    ' completes a transaction that wrote nothing.
                    If Fornecedor.FoiAtualizado Then
                        ' Rebinding right before _salvar makes the write go through the connection
                        ' opened inside the scope, whatever BancoDeDados the object held before,
                        ' so every save in the loop shares one transaction.
                        Fornecedor.DefinirBDados(Me.BDados)
                        Fornecedor._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned normally. An exception skips Complete,
                ' and disposing the scope at End Using rolls back every save already made in this
                ' loop; example: five changed items with the fourth failing leaves none of the
                ' five written.
                tr.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope has been disposed, so it closes the connection after both
            ' commit and rollback; on a permission failure it closes the connection opened for the
            ' check.
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Método responsável por salvar um Fornecedor
    ''' </summary>
    ''' <param name="FornecedorBO">Fornecedor a ser Salvo</param>
    ''' <remarks></remarks>
    Public Sub Salvar(
    ByRef FornecedorBO As FornecedorBO)

        ' Same two-phase pattern as the list overload, but the object is saved whatever its
        ' FoiAtualizado value, since no check is made on it here.
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido(NameOf(Alterar)) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar na Tabela Fornecedor")
            End If

            Me.BDados.FecharConexao()
            Using tr As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                FornecedorBO.DefinirBDados(Me.BDados)
                FornecedorBO._salvar()
                ' Even a single _salvar runs in its own RequiresNew transaction, so if it issues
                ' several statements and one fails, the earlier ones are rolled back with it.
                tr.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Cria e retorna um novo objeto Fornecedor
    ''' </summary>    
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Novo() As FornecedorBO
        ' Creating a blank supplier requires the Alterar permission. The connection is opened only
        ' for that check; the Finally closes it before the caller receives the object, so the
        ' returned FornecedorBO holds BDados with its connection already closed.
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido(NameOf(Alterar)) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar na Tabela Fornecedor")
            End If

            ' The new object is built first, then the Finally block closes the connection, and
            ' only then does control return to the caller with it.
            Return New FornecedorBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Método para Incluir um novo regsitro do tipo Vo especificado
    ''' </summary>
    ''' <param name="Fornecedor">Vo a ser incluido</param>
    ''' <remarks></remarks>
    Public Function Incluir(
    ByRef Fornecedor As FornecedorBO) As Integer

        ' Unlike Salvar and Excluir, no TransactionScope is created: _incluir runs directly on the
        ' connection opened here, so whether its statements commit together depends on _incluir
        ' itself.
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido(NameOf(Incluir)) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir na Tabela Fornecedor")
            End If
            Fornecedor.DefinirBDados(Me.BDados)
            ' The Integer from _incluir is returned unchanged; the Finally block still closes the
            ' connection after the value has been obtained.
            Return Fornecedor._incluir

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Método para alterar um Fornecedor
    ''' </summary>
    ''' <param name="Fornecedor">Vo a ser alterado</param>
    ''' <remarks></remarks>
    Public Sub Alterar(
    ByRef Fornecedor As FornecedorBO)

        ' A single update on the open connection with no TransactionScope. The object is rebound
        ' to this gateway's BDados first, so it writes through the connection opened here rather
        ' than the one it was created with.
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido(NameOf(Alterar)) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar na Tabela Fornecedor")
            End If

            Fornecedor.DefinirBDados(Me.BDados)
            Fornecedor._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()

        End Try

    End Sub


    ''' <summary>
    ''' Método para excluir um ou mais Fornecedor
    ''' </summary>    
    ''' <param name="FornecedorBO">FornecedorBO de Fornecedor a serem excluidos</param>
    ''' <remarks></remarks>
    Public Sub Excluir(
    ByRef FornecedorBO As List(Of FornecedorBO),
    Optional ByVal IcSincronizando As Boolean = False)

        ' Deleting is the one operation with a real rule in _acessoPermitido: the user's
        ' FlCFornecedorE must equal 1, otherwise this throws before any transaction starts and
        ' nothing is deleted.
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido(NameOf(Excluir)) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir na Tabela Fornecedor")
            End If

            Me.BDados.FecharConexao()

            Using tr As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Every object in the list is deleted, with no FoiAtualizado filter. All deletes
                ' share one RequiresNew scope: if the third of five fails, Complete is skipped and
                ' the first two deletions are rolled back as well.
                For Each Fornecedor As FornecedorBO In FornecedorBO
                    Fornecedor.DefinirBDados(Me.BDados)
                    Fornecedor._excluir()
                Next
                ' Marks the scope to commit only after the whole loop finished; the commit itself
                ' happens when the Using block disposes the scope.
                tr.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Método para excluir um Fornecedor
    ''' </summary>    
    ''' <param name="FornecedorBO">Fornecedor a ser excluido</param>
    ''' <remarks></remarks>
    Public Sub Excluir(
    ByRef FornecedorBO As FornecedorBO,
    Optional ByVal IcSincronizando As Boolean = False)

        ' Same flow as the list overload for one object: check on a plain connection, close it,
        ' then reopen inside a new scope so the delete commits only when _excluir returns
        ' normally.
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido(NameOf(Excluir)) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir na Tabela Fornecedor")
            End If

            Me.BDados.FecharConexao()

            Using tr As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                FornecedorBO.DefinirBDados(Me.BDados)
                FornecedorBO._excluir()
                tr.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Returns whether the named operation is allowed, keyed by the strings NameOf produces for
    ''' this class's methods, so the keys stay in step when Consultar, Incluir, Alterar or Excluir
    ''' are renamed.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False
        ' The user is loaded before the Select, for every key, so even checks that always return
        ' True need a working connection and a resolvable usuarioVO; a failure in this lookup
        ' reaches the caller as its own exception, not as a permission message.
        Dim Usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case NameOf(Consultar)
                acessoPermitido = True
            Case NameOf(Incluir)
                acessoPermitido = True
            Case NameOf(Alterar)
                acessoPermitido = True
            Case NameOf(Excluir)
                ' Example: FlCFornecedorE 1 gives True; 0 or any other value gives False, and the
                ' public Excluir methods then throw ErroGenericoException with their permission
                ' message.
                acessoPermitido = Usuario.FlCFornecedorE = 1
            ' A literal key rather than NameOf, so callers must pass exactly this spelling to be
            ' granted access.
            Case "Impremir"
                acessoPermitido = True
            Case Else
                ' A key not listed raises here instead of returning False, so a caller passing an
                ' unknown name gets this message rather than its own permission message.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return acessoPermitido
    End Function


    ''' <summary>
    ''' Metodo para obter o fornecedor do Banco De Dados
    ''' </summary>
    ''' <param name="CdPessoa">Codigo Da Pessoa</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ObterPessoa(ByRef CdPessoa As Integer) As FornecedorBO

        ' Looks a supplier up by person code through the DAL's _obterPessoa; example:
        ' ObterPessoa(0) throws at once, while a nonzero code opens the connection, checks the
        ' Consultar key, maps the first row and closes the connection.
        If CdPessoa = 0 Then
            Throw New Exception("Erro na consulta da Fornecedor, não foi informado o código para pesquisa")
        End If
        ''------------------------------------------------------------
        'Instancia o objeto de acesso a dados 
        ''------------------------------------------------------------
        Dim FornecedorDAL As IFornecedorDAL = FabricaDeDados.FabricarFornecedorDAL
        Dim Reader As Common.DbDataReader
        Dim FornecedorVO As FornecedorBO = Nothing

        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido(NameOf(Consultar)) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela Fornecedor")
            End If

            ' Only the first row is used; a person code with no matching supplier returns Nothing
            ' rather than raising an error.
            Reader = FornecedorDAL._obterPessoa(Me.BDados, CdPessoa)

            If Reader.Read Then
                Dim Fornecedor As New FornecedorBO(Me.BDados)
                With Fornecedor
                    ' The column-by-column copy is repeated in all six lookups of this class, so a
                    ' column added to the DAL queries must be added to each copy to reach
                    ' FornecedorBO through every lookup.
                    If Not Reader("Cd_Fornecedor") Is DBNull.Value Then
                        .CdFornecedor = CType(Reader("Cd_Fornecedor"), Integer)
                    Else
                        .CdFornecedor = 0
                    End If
                    If Not Reader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(Reader("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not Reader("Cd_Agencia") Is DBNull.Value Then
                        .CdAgencia = CType(Reader("Cd_Agencia"), Integer)
                    Else
                        .CdAgencia = 0
                    End If
                    If Not Reader("Cd_Banco") Is DBNull.Value Then
                        .CdBanco = CType(Reader("Cd_Banco"), Integer)
                    Else
                        .CdBanco = 0
                    End If
                    If Not Reader("Cd_Conta") Is DBNull.Value Then
                        .CdConta = CType(Reader("Cd_Conta"), Integer)
                    Else
                        .CdConta = 0
                    End If
                    If Not Reader("Ds_EMail") Is DBNull.Value Then
                        .DsEMail = CType(Reader("Ds_EMail"), String)
                    Else
                        .DsEMail = String.Empty
                    End If
                    If Not Reader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(Reader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Reader("Nm_Observacao") Is DBNull.Value Then
                        .NmObservacao = CType(Reader("Nm_Observacao"), String)
                    Else
                        .NmObservacao = String.Empty
                    End If
                    If Not Reader("Nm_Fornecedor") Is DBNull.Value Then
                        .NmFornecedor = CType(Reader("Nm_Fornecedor"), String)
                    Else
                        .NmFornecedor = String.Empty
                    End If
                    If Not Reader("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = CType(Reader("Nm_Pessoa"), String)
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If Not Reader("Cd_CgcCpf") Is DBNull.Value Then
                        .CdCgcCpf = CType(Reader("Cd_CgcCpf"), String)
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If Not Reader("Cd_EpCob") Is DBNull.Value Then
                        .CdEpCob = CType(Reader("Cd_EpCob"), String)
                    Else
                        .CdEpCob = String.Empty
                    End If
                    If Not Reader("Cd_Ep") Is DBNull.Value Then
                        .CdEp = CType(Reader("Cd_Ep"), String)
                    Else
                        .CdEp = String.Empty
                    End If
                    If Not Reader("Cd_IEstRg") Is DBNull.Value Then
                        .CdIEstRg = CType(Reader("Cd_IEstRg"), String)
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If Not Reader("Cd_Telefone") Is DBNull.Value Then
                        .CdTelefone = CType(Reader("Cd_Telefone"), String)
                    Else
                        .CdTelefone = String.Empty
                    End If
                    If Not Reader("Cd_Pessoa") Is DBNull.Value Then
                        .CdPessoa = CType(Reader("Cd_Pessoa"), String)
                    Else
                        .CdPessoa = 0
                    End If

                    If Not Reader("No_TipoPessoa") Is DBNull.Value Then
                        .NoTipoPessoa = CType(Reader("No_TipoPessoa"), String)
                    Else
                        .NoTipoPessoa = 0
                    End If

                    If Not Reader("Dt_FundNasc") Is DBNull.Value Then
                        .DtFundNasc = CType(Reader("Dt_FundNasc"), String)
                    Else
                        .DtFundNasc = String.Empty
                    End If
                    If Not Reader("Nm_Fantasia") Is DBNull.Value Then
                        .NmFantasia = CType(Reader("Nm_Fantasia"), String)
                    Else
                        .NmFantasia = String.Empty
                    End If
                    If Not Reader("Nm_Filiacao") Is DBNull.Value Then
                        .NmFiliacao = CType(Reader("Nm_Filiacao"), String)
                    Else
                        .NmFiliacao = String.Empty
                    End If
                    If Not Reader("Fl_IssRetido") Is DBNull.Value Then
                        .FlIssRetido = CType(Reader("Fl_IssRetido"), String)
                    Else
                        .FlIssRetido = String.Empty
                    End If

                    If Not Reader("No_Imovel") Is DBNull.Value Then
                        .NoImovel = CType(Reader("No_Imovel"), String)
                    Else
                        .NoImovel = 0
                    End If
                    If Not Reader("Ds_ComplementoCob") Is DBNull.Value Then
                        .DsComplementoCob = CType(Reader("Ds_ComplementoCob"), String)
                    Else
                        .DsComplementoCob = String.Empty
                    End If
                    If Not Reader("No_ImovelCob") Is DBNull.Value Then
                        .NoImovelCob = CType(Reader("No_ImovelCob"), String)
                    Else
                        .NoImovelCob = 0
                    End If
                    If Not Reader("Cd_Bairro") Is DBNull.Value Then
                        .CdBairro = CType(Reader("Cd_Bairro"), String)
                    Else
                        .CdBairro = 0
                    End If
                    If Not Reader("Cd_TipoLogradouroCob") Is DBNull.Value Then
                        .CdTipoLogradouroCob = CType(Reader("Cd_TipoLogradouroCob"), String)
                    Else
                        .CdTipoLogradouroCob = 0
                    End If
                    If Not Reader("Cd_TipoLogradouro") Is DBNull.Value Then
                        .CdTipoLogradouro = CType(Reader("Cd_TipoLogradouro"), String)
                    Else
                        .CdTipoLogradouro = 0
                    End If
                    If Not Reader("Cd_BairroCob") Is DBNull.Value Then
                        .CdBairroCob = CType(Reader("Cd_BairroCob"), String)
                    Else
                        .CdBairroCob = 0
                    End If
                    If Not Reader("Cd_CidadeCob") Is DBNull.Value Then
                        .CdCidadeCob = CType(Reader("Cd_CidadeCob"), String)
                    Else
                        .CdCidadeCob = 0
                    End If
                    If Not Reader("Cd_UfCob") Is DBNull.Value Then
                        .CdUfCob = CType(Reader("Cd_UfCob"), String)
                    Else
                        .CdUfCob = 0
                    End If
                    If Not Reader("Cd_UF") Is DBNull.Value Then
                        .CdUF = CType(Reader("Cd_UF"), String)
                    Else
                        .CdUF = 0
                    End If
                    If Not Reader("Cd_Cidade") Is DBNull.Value Then
                        .CdCidade = CType(Reader("Cd_Cidade"), String)
                    Else
                        .CdCidade = 0
                    End If
                    If Not Reader("Dt_Inclusao") Is DBNull.Value Then
                        .DtInclusao = CType(Reader("Dt_Inclusao"), String)
                    Else
                        .DtInclusao = String.Empty
                    End If
                    If Not Reader("Cd_IMunicipal") Is DBNull.Value Then
                        .CdIMunicipal = CType(Reader("Cd_IMunicipal"), String)
                    Else
                        .CdIMunicipal = String.Empty
                    End If
                    If Not Reader("Ds_Complemento") Is DBNull.Value Then
                        .DsComplemento = CType(Reader("Ds_Complemento"), String)
                    Else
                        .DsComplemento = String.Empty
                    End If
                    If Not Reader("No_ChecksumPAF") Is DBNull.Value Then
                        .NoChecksumPAF = CType(Reader("No_ChecksumPAF"), String)
                    Else
                        .NoChecksumPAF = String.Empty
                    End If
                    If Not Reader("Nm_Logradouro") Is DBNull.Value Then
                        .NmLogradouro = CType(Reader("Nm_Logradouro"), String)
                    Else
                        .NmLogradouro = String.Empty
                    End If
                    If Not Reader("Nm_LogradouroCob") Is DBNull.Value Then
                        .NmLogradouroCob = CType(Reader("Nm_LogradouroCob"), String)
                    Else
                        .NmLogradouroCob = String.Empty
                    End If
                    If Not Reader("Ds_PontoDeReferencia") Is DBNull.Value Then
                        .DsPontoDeReferencia = CType(Reader("Ds_PontoDeReferencia"), String)
                    Else
                        .DsPontoDeReferencia = String.Empty
                    End If
                    If Not Reader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(Reader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                FornecedorVO = Fornecedor
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not Reader Is Nothing Then
                Reader.Close()
            End If

        End Try

        Return FornecedorVO

    End Function



    ''' <summary>
    ''' Metodo Para Obter o Fornecedor Pelo CpfCnpj
    ''' </summary>
    ''' <param name="CdCgcCpf"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ObterFornecedorPeloCdCgcCpf(ByVal CdCgcCpf As String) As FornecedorBO

        ' VB's = treats Nothing as equal to empty text, so both Nothing and an empty string are
        ' rejected here; text made only of spaces passes and reaches the DAL.
        If CdCgcCpf = String.Empty Then
            Throw New Exception("Erro na consulta da Fornecedor, não foi informado o CdCgcCpf para pesquisa")
        End If
        ''------------------------------------------------------------
        'Instancia o objeto de acesso a dados 
        ''------------------------------------------------------------
        Dim FornecedorDAL As IFornecedorDAL = FabricaDeDados.FabricarFornecedorDAL
        Dim Reader As Common.DbDataReader
        Dim FornecedorVO As FornecedorBO = Nothing

        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido(NameOf(Consultar)) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela Fornecedor")
            End If

            ' The text is passed on as received, with no trimming and no removal of punctuation,
            ' so any format the match needs is decided by the DAL's _obterFornecedorPeloCdCgcCpf.
            Reader = FornecedorDAL._obterFornecedorPeloCdCgcCpf(Me.BDados, CdCgcCpf)

            ' When several suppliers share the value only the first row returned is kept, so the
            ' DAL's ordering decides which one the caller gets.
            If Reader.Read Then
                Dim Fornecedor As New FornecedorBO(Me.BDados)
                With Fornecedor
                    If Not Reader("Cd_Fornecedor") Is DBNull.Value Then
                        .CdFornecedor = CType(Reader("Cd_Fornecedor"), Integer)
                    Else
                        .CdFornecedor = 0
                    End If
                    If Not Reader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(Reader("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not Reader("Cd_Agencia") Is DBNull.Value Then
                        .CdAgencia = CType(Reader("Cd_Agencia"), Integer)
                    Else
                        .CdAgencia = 0
                    End If
                    If Not Reader("Cd_Banco") Is DBNull.Value Then
                        .CdBanco = CType(Reader("Cd_Banco"), Integer)
                    Else
                        .CdBanco = 0
                    End If
                    If Not Reader("Cd_Conta") Is DBNull.Value Then
                        .CdConta = CType(Reader("Cd_Conta"), Integer)
                    Else
                        .CdConta = 0
                    End If
                    If Not Reader("Ds_EMail") Is DBNull.Value Then
                        .DsEMail = CType(Reader("Ds_EMail"), String)
                    Else
                        .DsEMail = String.Empty
                    End If
                    If Not Reader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(Reader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Reader("Nm_Observacao") Is DBNull.Value Then
                        .NmObservacao = CType(Reader("Nm_Observacao"), String)
                    Else
                        .NmObservacao = String.Empty
                    End If
                    If Not Reader("Nm_Fornecedor") Is DBNull.Value Then
                        .NmFornecedor = CType(Reader("Nm_Fornecedor"), String)
                    Else
                        .NmFornecedor = String.Empty
                    End If
                    If Not Reader("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = CType(Reader("Nm_Pessoa"), String)
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If Not Reader("Cd_CgcCpf") Is DBNull.Value Then
                        .CdCgcCpf = CType(Reader("Cd_CgcCpf"), String)
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If Not Reader("Cd_EpCob") Is DBNull.Value Then
                        .CdEpCob = CType(Reader("Cd_EpCob"), String)
                    Else
                        .CdEpCob = String.Empty
                    End If
                    If Not Reader("Cd_Ep") Is DBNull.Value Then
                        .CdEp = CType(Reader("Cd_Ep"), String)
                    Else
                        .CdEp = String.Empty
                    End If
                    If Not Reader("Cd_IEstRg") Is DBNull.Value Then
                        .CdIEstRg = CType(Reader("Cd_IEstRg"), String)
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If Not Reader("Cd_Telefone") Is DBNull.Value Then
                        .CdTelefone = CType(Reader("Cd_Telefone"), String)
                    Else
                        .CdTelefone = String.Empty
                    End If
                    If Not Reader("Cd_Pessoa") Is DBNull.Value Then
                        .CdPessoa = CType(Reader("Cd_Pessoa"), String)
                    Else
                        .CdPessoa = 0
                    End If

                    If Not Reader("No_TipoPessoa") Is DBNull.Value Then
                        .NoTipoPessoa = CType(Reader("No_TipoPessoa"), String)
                    Else
                        .NoTipoPessoa = 0
                    End If

                    If Not Reader("Dt_FundNasc") Is DBNull.Value Then
                        .DtFundNasc = CType(Reader("Dt_FundNasc"), String)
                    Else
                        .DtFundNasc = String.Empty
                    End If
                    If Not Reader("Nm_Fantasia") Is DBNull.Value Then
                        .NmFantasia = CType(Reader("Nm_Fantasia"), String)
                    Else
                        .NmFantasia = String.Empty
                    End If
                    If Not Reader("Nm_Filiacao") Is DBNull.Value Then
                        .NmFiliacao = CType(Reader("Nm_Filiacao"), String)
                    Else
                        .NmFiliacao = String.Empty
                    End If
                    If Not Reader("Fl_IssRetido") Is DBNull.Value Then
                        .FlIssRetido = CType(Reader("Fl_IssRetido"), String)
                    Else
                        .FlIssRetido = String.Empty
                    End If

                    If Not Reader("No_Imovel") Is DBNull.Value Then
                        .NoImovel = CType(Reader("No_Imovel"), String)
                    Else
                        .NoImovel = 0
                    End If
                    If Not Reader("Ds_ComplementoCob") Is DBNull.Value Then
                        .DsComplementoCob = CType(Reader("Ds_ComplementoCob"), String)
                    Else
                        .DsComplementoCob = String.Empty
                    End If
                    If Not Reader("No_ImovelCob") Is DBNull.Value Then
                        .NoImovelCob = CType(Reader("No_ImovelCob"), String)
                    Else
                        .NoImovelCob = 0
                    End If
                    If Not Reader("Cd_Bairro") Is DBNull.Value Then
                        .CdBairro = CType(Reader("Cd_Bairro"), String)
                    Else
                        .CdBairro = 0
                    End If
                    If Not Reader("Cd_TipoLogradouroCob") Is DBNull.Value Then
                        .CdTipoLogradouroCob = CType(Reader("Cd_TipoLogradouroCob"), String)
                    Else
                        .CdTipoLogradouroCob = 0
                    End If
                    If Not Reader("Cd_TipoLogradouro") Is DBNull.Value Then
                        .CdTipoLogradouro = CType(Reader("Cd_TipoLogradouro"), String)
                    Else
                        .CdTipoLogradouro = 0
                    End If
                    If Not Reader("Cd_BairroCob") Is DBNull.Value Then
                        .CdBairroCob = CType(Reader("Cd_BairroCob"), String)
                    Else
                        .CdBairroCob = 0
                    End If
                    If Not Reader("Cd_CidadeCob") Is DBNull.Value Then
                        .CdCidadeCob = CType(Reader("Cd_CidadeCob"), String)
                    Else
                        .CdCidadeCob = 0
                    End If
                    If Not Reader("Cd_UfCob") Is DBNull.Value Then
                        .CdUfCob = CType(Reader("Cd_UfCob"), String)
                    Else
                        .CdUfCob = 0
                    End If
                    If Not Reader("Cd_UF") Is DBNull.Value Then
                        .CdUF = CType(Reader("Cd_UF"), String)
                    Else
                        .CdUF = 0
                    End If
                    If Not Reader("Cd_Cidade") Is DBNull.Value Then
                        .CdCidade = CType(Reader("Cd_Cidade"), String)
                    Else
                        .CdCidade = 0
                    End If
                    If Not Reader("Dt_Inclusao") Is DBNull.Value Then
                        .DtInclusao = CType(Reader("Dt_Inclusao"), String)
                    Else
                        .DtInclusao = String.Empty
                    End If
                    If Not Reader("Cd_IMunicipal") Is DBNull.Value Then
                        .CdIMunicipal = CType(Reader("Cd_IMunicipal"), String)
                    Else
                        .CdIMunicipal = String.Empty
                    End If
                    If Not Reader("Ds_Complemento") Is DBNull.Value Then
                        .DsComplemento = CType(Reader("Ds_Complemento"), String)
                    Else
                        .DsComplemento = String.Empty
                    End If
                    If Not Reader("No_ChecksumPAF") Is DBNull.Value Then
                        .NoChecksumPAF = CType(Reader("No_ChecksumPAF"), String)
                    Else
                        .NoChecksumPAF = String.Empty
                    End If
                    If Not Reader("Nm_Logradouro") Is DBNull.Value Then
                        .NmLogradouro = CType(Reader("Nm_Logradouro"), String)
                    Else
                        .NmLogradouro = String.Empty
                    End If
                    If Not Reader("Nm_LogradouroCob") Is DBNull.Value Then
                        .NmLogradouroCob = CType(Reader("Nm_LogradouroCob"), String)
                    Else
                        .NmLogradouroCob = String.Empty
                    End If
                    If Not Reader("Ds_PontoDeReferencia") Is DBNull.Value Then
                        .DsPontoDeReferencia = CType(Reader("Ds_PontoDeReferencia"), String)
                    Else
                        .DsPontoDeReferencia = String.Empty
                    End If
                    If Not Reader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(Reader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                FornecedorVO = Fornecedor
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection and then the reader on every exit, including when the
            ' empty-value guard has not thrown but the permission check or the DAL call has.
            Me.BDados.FecharConexao()
            If Not Reader Is Nothing Then
                Reader.Close()
            End If

        End Try

        Return FornecedorVO

    End Function

End Class
