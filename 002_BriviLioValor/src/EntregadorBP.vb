' Loads, creates, saves and deletes Entregador records for one user over one BancoDeDados. Each
' public method opens the connection and asks _acessoPermitido whether the user's flag for that
' operation is set. It then either gets a DbDataReader from the IEntregadorDAL built by
' FabricaDeDados and copies rows into EntregadorBO objects, or binds a caller's EntregadorBO to
' this BancoDeDados with DefinirBDados and calls that object's _salvar, _incluir, _alterar or
' _excluir. Batch saves and deletes close the connection after the permission check and reopen it
' inside a TransactionScope created with RequiresNew, so nothing is committed unless
' scope.Complete is reached. The Friend _consultar and _obter variants never open or close the
' connection, while every public method closes it in its Finally block.
Imports System.Transactions

''' <summary>
''' Holds two pieces of state for its whole lifetime, both fixed by a constructor: the BancoDeDados
''' and the UsuarioVO. Every query, permission check and object built here goes through that same
''' BancoDeDados, so two instances built with the Friend constructor over one BancoDeDados share its
''' connection state.
''' </summary>
Public Class EntregadorBP


#Region "Definição de variáveis de trabalho"

    ''' <summary>
    ''' Assigned only in the constructors. Each EntregadorBO built or saved here receives this same
    ''' reference, either through its constructor or through DefinirBDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Read back through the usuarioVO property by _acessoPermitido, which resolves it to a
    ''' UsuarioBO on every check instead of keeping the result in a field.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

#End Region

#Region "Contrutor de Classe"

    ''' <summary>
    ''' Exists so that New EntregadorBP() compiles but can never produce an instance. It always
    ''' throws, so callers must name a module or hand over an existing BancoDeDados.
    ''' </summary>
    Sub New()

        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe EntregadorBP sem informar o módulo do Sistema")

    End Sub

    ''' <summary>
    ''' Criação do objeto Negócio, instanciando já o objeto de acesso aos dados no banco
    ''' </summary>
    Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

        ' Each listed module builds a BancoDeDados for that same module, with the same second
        ' argument in every branch. A module value not listed falls through the Select Case and
        ' leaves _BDados as Nothing. The instance is still created, but its first call to
        ' BDados.AbrirConexao then throws a NullReferenceException.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Barramento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Barramento, "")
            Case Comum.Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal, "")
            Case Comum.Enumerador.ModuloSistema.Varejo
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Varejo, "")
            Case Comum.Enumerador.ModuloSistema.Maestro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Maestro, "")
            Case Comum.Enumerador.ModuloSistema.Nucleo
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Nucleo, "")
            Case Comum.Enumerador.ModuloSistema.Administrativo
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Administrativo, "")
            Case Comum.Enumerador.ModuloSistema.VerticalCampos
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VerticalCampos, "")
            Case Comum.Enumerador.ModuloSistema.VerticalObras
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VerticalObras, "")
            Case Comum.Enumerador.ModuloSistema.VerticalIndustria
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VerticalIndustria, "")
            Case Comum.Enumerador.ModuloSistema.MatrizEntregadores
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MatrizEntregadores, "")
        End Select

        ' Stored as received. Every later permission check resolves this user, so the flags that
        ' apply are always those of the user given here.
        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Criação do objeto Negócio, apenas salvando o referência do banco de dados instanciado anteriormente
    ''' e repassado por quem chama esta camada - Rotinas : Criar, Desfazer, Salvar, Incluir, Alterar, Excluir
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Reuses the caller's BancoDeDados instead of building one, so opening, closing and any
        ' session state of that object are shared with the caller. The public methods still call
        ' AbrirConexao and FecharConexao on it. A caller that needs its connection to stay open
        ' between calls should therefore use _consultar or _obter.
        _BDados = BDados
        _usuarioVO = UsuarioVO

    End Sub

#End Region

#Region "Definição de propriedades de acesso ao banco de dados e ao usuário"


    ''' <summary>
    ''' Read-only. This is the object passed into every DAL call and into each EntregadorBO, and it
    ''' is what Contexto._obterUsuario receives during permission checks.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region "Definição de eventos"

    Public Event AndamentoEntregador(ByVal DsAndamento As String)

#End Region

#Region "Métodos de consulta de objetos"

    ''' <summary>
    ''' Consultar
    ''' </summary>
    ''' <param name="CdEntregador">Código da Entregador</param>
    ''' <param name="CdPessoaUsuaria">Código do Usuário</param> 
    ''' <returns>Objeto EntregadorBO com as informações da Entregador</returns>
    Public Function Consultar(Optional ByVal CdEntregador As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdCgcCpf As String = "", Optional ByVal NmEntregador As String = "") As List(Of EntregadorBO)

        ' The DAL is requested on each call and gets the connection only as an argument. BDados is
        ' passed into every DAL method, so the query runs on whatever connection this object has
        ' just opened.
        Dim EntregadorDAL As IEntregadorDAL = FabricaDeDados.FabricarEntregadorDAL
        ' Set to Nothing so the Finally block can tell whether a reader was ever returned. When
        ' the permission check throws, there is no reader to close.
        Dim drEntregador As System.Data.Common.DbDataReader = Nothing
        ' Created before the Try, so a query with no matching rows returns an empty list and never
        ' Nothing.
        Dim listaEntregadorBO As New List(Of EntregadorBO)

        ' The order matters. The connection is opened before the permission check because
        ' _acessoPermitido passes BDados to Contexto._obterUsuario, and the query runs only after
        ' the check passes.
        Try
            '
            ' Abrindo conexão com o banco de dados
            '
            BDados.AbrirConexao()
            '
            ' Verificando premissão do usuário
            '
            If Not _acessoPermitido("Consultar") Then
                ' Caught by the Catch below and rethrown; the Finally still runs, so a denied user
                ' leaves no connection open.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            '
            ' Executando consulta
            '
            drEntregador = EntregadorDAL._consultar(Me.BDados, CdEntregador, CdPessoaUsuaria, CdCgcCpf, NmEntregador)


            ' Each Read moves to the next row, and each row becomes its own EntregadorBO, in the
            ' ORDER BY CD_ENTREGADOR order set by the DAL. For example, CdPessoaUsuaria = 3 with
            ' every other argument at its default adds only the CD_PESSOAUSUARIA filter, so every
            ' Entregador row for 3 comes back, lowest CD_ENTREGADOR first.
            While drEntregador.Read

                ' Built with Me.BDados, so a later _salvar, _alterar or _excluir on the returned
                ' object already points at the same BancoDeDados that loaded it.
                Dim NovoEntregadorBO As New EntregadorBO(Me.BDados)

                With NovoEntregadorBO

                    ' Every column name read in this block must match an alias in the
                    ' EntregadorDAL SELECT list. The same mapping appears six times in this class:
                    ' Consultar, Obter, _consultar, _obter, ObterPessoa and
                    ' ObteEntregadorPeloCdCgcCpf. A column added or renamed in one copy must be
                    ' changed in all six, because the reader's name indexer throws when a column
                    ' is not in the result.
                    If drEntregador("Cd_Entregador") IsNot DBNull.Value Then
                        .CdEntregador = drEntregador("Cd_Entregador")
                    Else
                        ' For DBNull the key-style fields receive Nothing, which VB converts to
                        ' the default value of the property's type. The text fields further down
                        ' receive String.Empty instead.
                        .CdEntregador = Nothing
                    End If

                    If drEntregador("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drEntregador("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    ' Ic_Sincronizado comes straight from ENTREGADOR. The DAL Inserir writes 0
                    ' into it for every new row, and the DAL Alterar writes back whatever this
                    ' property holds.
                    If drEntregador("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drEntregador("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If


                    ' Cd_Pessoa is the join key to VWPESSOA in the DAL query. When it is NULL it
                    ' becomes 0 here, and the join can find no person row, so every field from
                    ' VWPESSOA below comes back empty.
                    If drEntregador("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = drEntregador("Cd_Pessoa")
                    Else
                        .CdPessoa = 0
                    End If
                    ' The remaining text fields all come through the LEFT OUTER JOIN on VWPESSOA.
                    ' An Entregador whose person row is missing still yields an object, with
                    ' String.Empty in each of these properties instead of DBNull.
                    If drEntregador("Nm_Entregador") IsNot DBNull.Value Then
                        .NmEntregador = drEntregador("Nm_Entregador")
                    Else
                        .NmEntregador = String.Empty
                    End If
                    If drEntregador("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = drEntregador("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If drEntregador("Cd_EpCob") IsNot DBNull.Value Then
                        .CdEpCob = drEntregador("Cd_EpCob")
                    Else
                        .CdEpCob = String.Empty
                    End If
                    If drEntregador("Cd_Ep") IsNot DBNull.Value Then
                        .CdEp = drEntregador("Cd_Ep")
                    Else
                        .CdEp = String.Empty
                    End If
                    If drEntregador("Cd_IEstRg") IsNot DBNull.Value Then
                        .CdIEstRg = drEntregador("Cd_IEstRg")
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If drEntregador("Cd_Telefone") IsNot DBNull.Value Then
                        .CdTelefone = drEntregador("Cd_Telefone")
                    Else
                        .CdTelefone = String.Empty
                    End If
                    If drEntregador("No_TipoPessoa") IsNot DBNull.Value Then
                        .NoTipoPessoa = drEntregador("No_TipoPessoa")
                    Else
                        .NoTipoPessoa = String.Empty
                    End If
                    ' Dt_FundNasc and, further down, Dt_Inclusao take the same String.Empty
                    ' fallback as the text fields when the column is DBNull.
                    If drEntregador("Dt_FundNasc") IsNot DBNull.Value Then
                        .DtFundNasc = drEntregador("Dt_FundNasc")
                    Else
                        .DtFundNasc = String.Empty
                    End If
                    If drEntregador("Nm_Fantasia") IsNot DBNull.Value Then
                        .NmFantasia = drEntregador("Nm_Fantasia")
                    Else
                        .NmFantasia = String.Empty
                    End If
                    If drEntregador("Nm_Filiacao") IsNot DBNull.Value Then
                        .NmFiliacao = drEntregador("Nm_Filiacao")
                    Else
                        .NmFiliacao = String.Empty
                    End If
                    If drEntregador("Fl_IssRetido") IsNot DBNull.Value Then
                        .FlIssRetido = drEntregador("Fl_IssRetido")
                    Else
                        .FlIssRetido = String.Empty
                    End If
                    If drEntregador("No_Imovel") IsNot DBNull.Value Then
                        .NoImovel = drEntregador("No_Imovel")
                    Else
                        .NoImovel = String.Empty
                    End If
                    If drEntregador("Ds_ComplementoCob") IsNot DBNull.Value Then
                        .DsComplementoCob = drEntregador("Ds_ComplementoCob")
                    Else
                        .DsComplementoCob = String.Empty
                    End If
                    If drEntregador("No_ImovelCob") IsNot DBNull.Value Then
                        .NoImovelCob = drEntregador("No_ImovelCob")
                    Else
                        .NoImovelCob = String.Empty
                    End If
                    ' Cd_Bairro, Cd_BairroCob and Cd_EpCob are three aliases of the single
                    ' DS_ENDERECOBAIRRO column in the DAL query. For any row, these three
                    ' properties receive the same value.
                    If drEntregador("Cd_Bairro") IsNot DBNull.Value Then
                        .CdBairro = drEntregador("Cd_Bairro")
                    Else
                        .CdBairro = String.Empty
                    End If
                    If drEntregador("Nm_LogradouroCob") IsNot DBNull.Value Then
                        .NmLogradouroCob = drEntregador("Nm_LogradouroCob")
                    Else
                        .NmLogradouroCob = String.Empty
                    End If
                    If drEntregador("Nm_Logradouro") IsNot DBNull.Value Then
                        .NmLogradouro = drEntregador("Nm_Logradouro")
                    Else
                        .NmLogradouro = String.Empty
                    End If
                    If drEntregador("Cd_BairroCob") IsNot DBNull.Value Then
                        .CdBairroCob = drEntregador("Cd_BairroCob")
                    Else
                        .CdBairroCob = String.Empty
                    End If
                    ' Cd_CidadeCob, Cd_UfCob and Cd_Cidade likewise share one source column,
                    ' DS_ENDERECOMUNICIPIO, so the three are equal after loading.
                    If drEntregador("Cd_CidadeCob") IsNot DBNull.Value Then
                        .CdCidadeCob = drEntregador("Cd_CidadeCob")
                    Else
                        .CdCidadeCob = String.Empty
                    End If
                    If drEntregador("Cd_UfCob") IsNot DBNull.Value Then
                        .CdUfCob = drEntregador("Cd_UfCob")
                    Else
                        .CdUfCob = String.Empty
                    End If
                    If drEntregador("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = drEntregador("Cd_UF")
                    Else
                        .CdUF = String.Empty
                    End If
                    If drEntregador("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = drEntregador("Cd_Cidade")
                    Else
                        .CdCidade = String.Empty
                    End If
                    If drEntregador("Dt_Inclusao") IsNot DBNull.Value Then
                        .DtInclusao = drEntregador("Dt_Inclusao")
                    Else
                        .DtInclusao = String.Empty
                    End If
                    If drEntregador("Cd_IMunicipal") IsNot DBNull.Value Then
                        .CdIMunicipal = drEntregador("Cd_IMunicipal")
                    Else
                        .CdIMunicipal = String.Empty
                    End If
                    If drEntregador("Ds_Complemento") IsNot DBNull.Value Then
                        .DsComplemento = drEntregador("Ds_Complemento")
                    Else
                        .DsComplemento = String.Empty
                    End If
                    If drEntregador("No_ChecksumPAF") IsNot DBNull.Value Then
                        .NoChecksumPAF = drEntregador("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = String.Empty
                    End If
                    If drEntregador("Nm_GrupoCliente") IsNot DBNull.Value Then
                        .NmGrupoCliente = drEntregador("Nm_GrupoCliente")
                    Else
                        .NmGrupoCliente = String.Empty
                    End If
                    ' Ds_SiglaUF and Ds_SiglaUFCob both read DS_SIGLAUF, and Nm_Cidade and
                    ' Nm_CidadeCob below both read DS_CIDADECOB, so each pair loads one value
                    ' twice.
                    If drEntregador("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = drEntregador("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If
                    If drEntregador("Ds_SiglaUFCob") IsNot DBNull.Value Then
                        .DsSiglaUFCob = drEntregador("Ds_SiglaUFCob")
                    Else
                        .DsSiglaUFCob = String.Empty
                    End If
                    If drEntregador("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = drEntregador("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If
                    If drEntregador("Nm_CidadeCob") IsNot DBNull.Value Then
                        .NmCidadeCob = drEntregador("Nm_CidadeCob")
                    Else
                        .NmCidadeCob = String.Empty
                    End If
                    If drEntregador("Nm_Bairro") IsNot DBNull.Value Then
                        .NmBairro = drEntregador("Nm_Bairro")
                    Else
                        .NmBairro = String.Empty
                    End If
                    If drEntregador("Nm_BairroCob") IsNot DBNull.Value Then
                        .NmBairroCob = drEntregador("Nm_BairroCob")
                    Else
                        .NmBairroCob = String.Empty
                    End If
                    If drEntregador("Cd_TipoLogradouro") IsNot DBNull.Value Then
                        .CdTipoLogradouro = drEntregador("Cd_TipoLogradouro")
                    Else
                        .CdTipoLogradouro = String.Empty
                    End If
                    If drEntregador("Cd_TipoLogradouroCob") IsNot DBNull.Value Then
                        .CdTipoLogradouroCob = drEntregador("Cd_TipoLogradouroCob")
                    Else
                        .CdTipoLogradouroCob = String.Empty
                    End If

                    ' No_CheckSum is the only field after Cd_Pessoa that falls back to 0 rather
                    ' than String.Empty when it is DBNull.
                    If drEntregador("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drEntregador("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Added only after every property has been set. If a row throws partway through,
                ' the exception is caught below and rethrown, and the list built so far is never
                ' returned.
                listaEntregadorBO.Add(NovoEntregadorBO)
            End While

        Catch ex As Exception
            ' O erro de enviar um erro (exceção) e não um retorno de ErroGenericoException
            ' é que não permite fazer tratamento deste no web services, pois a exceção é 
            ' filtrada no métdo Invoke do Dispatcher do web server
            ' deste forma é impossível tratar o erro no web services uma vez que não é possível 
            ' definir uma classe de exceção no web services - Otimizar para um fim anterior

            Throw ex
        Finally
            ' Executando comando que fecha a conexão corrente
            BDados.FecharConexao()
            ' Fechando leitor para liberar a conexão para uso em outras telas
            If Not drEntregador Is Nothing Then
                ' Runs on every exit path. When the query was never reached, the reader is still
                ' Nothing and the test skips Close.
                drEntregador.Close()
            End If
        End Try

        ' Reached only when no exception escaped, so the caller gets either the complete list or
        ' an exception, never a partial list.
        Return listaEntregadorBO

    End Function

    ''' <summary>
    ''' Obter
    ''' </summary>
    ''' <param name="CdEntregador">Código da Entregador</param>
    ''' <param name="CdPessoaUsuaria">Código da PessoaUsuaria</param> 
    ''' <returns>Objeto EntregadorBO com as informações da Entregador</returns>
    Public Function Obter(ByRef CdEntregador As Integer, ByRef CdPessoaUsuaria As Integer) As EntregadorBO


        ' Rejects a lookup with no key before any connection is opened. CdEntregador = 0 with
        ' CdPessoaUsuaria = 0 throws; CdEntregador = 12 with CdPessoaUsuaria = 0 continues. VB's
        ' And evaluates both sides here, which has no effect because both are plain comparisons.
        If CdEntregador = 0 And CdPessoaUsuaria = 0 Then
            Throw New System.Exception("Erro na consulta da Entregador, não foi informado o código para pesquisa")
        End If

        ' As in Consultar, the DAL gets the connection only through the BDados argument of each
        ' call.
        Dim EntregadorDAL As IEntregadorDAL = FabricaDeDados.FabricarEntregadorDAL
        Dim drEntregador As System.Data.Common.DbDataReader
        ' Stays Nothing when the query returns no row, and that Nothing is what the caller
        ' receives, so callers must test the result before using it.
        Dim EntregadorBO As EntregadorBO = Nothing

        ' Same sequence as Consultar (open, check, query, close in Finally), but at most one
        ' object is built.
        Try
            '
            ' Abrindo conexão com o banco de dados
            '
            BDados.AbrirConexao()
            '
            ' Verificando premissão do usuário
            '
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            '
            ' Presume-se que o acesso a este método é para alteração
            ' de forma que deve ser colocado um lock ao carregar o 
            ' objeto
            ' / Parâmetro (chave) inexistente, não implementar lock
            '
            ' Executando consulta
            '
            drEntregador = EntregadorDAL._obter(Me.BDados, CdEntregador, CdPessoaUsuaria)
            '
            ' Verificando resultado da consulta
            '
            If drEntregador.Read Then

                ' Criando novo objeto
                '
                Dim NovoEntregadorBO As New EntregadorBO(Me.BDados)

                ' Reached only when Read found a first row. Any further rows in the reader are
                ' never read, so Obter returns at most one object.
                With NovoEntregadorBO

                    ' On a found row, this equals the CdEntregador argument, because the DAL query
                    ' filters on CD_ENTREGADOR.
                    If drEntregador("Cd_Entregador") IsNot DBNull.Value Then
                        .CdEntregador = drEntregador("Cd_Entregador")
                    Else
                        .CdEntregador = Nothing
                    End If

                    If drEntregador("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drEntregador("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If drEntregador("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drEntregador("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If


                    ' Loaded so the object keeps its person link when saved back. The DAL Alterar
                    ' writes Cd_Pessoa from this property.
                    If drEntregador("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = drEntregador("Cd_Pessoa")
                    Else
                        .CdPessoa = 0
                    End If
                    If drEntregador("Nm_Entregador") IsNot DBNull.Value Then
                        .NmEntregador = drEntregador("Nm_Entregador")
                    Else
                        .NmEntregador = String.Empty
                    End If
                    If drEntregador("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = drEntregador("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If drEntregador("Cd_EpCob") IsNot DBNull.Value Then
                        .CdEpCob = drEntregador("Cd_EpCob")
                    Else
                        .CdEpCob = String.Empty
                    End If
                    If drEntregador("Cd_Ep") IsNot DBNull.Value Then
                        .CdEp = drEntregador("Cd_Ep")
                    Else
                        .CdEp = String.Empty
                    End If
                    If drEntregador("Cd_IEstRg") IsNot DBNull.Value Then
                        .CdIEstRg = drEntregador("Cd_IEstRg")
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If drEntregador("Cd_Telefone") IsNot DBNull.Value Then
                        .CdTelefone = drEntregador("Cd_Telefone")
                    Else
                        .CdTelefone = String.Empty
                    End If
                    If drEntregador("No_TipoPessoa") IsNot DBNull.Value Then
                        .NoTipoPessoa = drEntregador("No_TipoPessoa")
                    Else
                        .NoTipoPessoa = String.Empty
                    End If
                    ' A DBNull date gets String.Empty here, as in Consultar.
                    If drEntregador("Dt_FundNasc") IsNot DBNull.Value Then
                        .DtFundNasc = drEntregador("Dt_FundNasc")
                    Else
                        .DtFundNasc = String.Empty
                    End If
                    If drEntregador("Nm_Fantasia") IsNot DBNull.Value Then
                        .NmFantasia = drEntregador("Nm_Fantasia")
                    Else
                        .NmFantasia = String.Empty
                    End If
                    If drEntregador("Nm_Filiacao") IsNot DBNull.Value Then
                        .NmFiliacao = drEntregador("Nm_Filiacao")
                    Else
                        .NmFiliacao = String.Empty
                    End If
                    If drEntregador("Fl_IssRetido") IsNot DBNull.Value Then
                        .FlIssRetido = drEntregador("Fl_IssRetido")
                    Else
                        .FlIssRetido = String.Empty
                    End If
                    If drEntregador("No_Imovel") IsNot DBNull.Value Then
                        .NoImovel = drEntregador("No_Imovel")
                    Else
                        .NoImovel = String.Empty
                    End If
                    If drEntregador("Ds_ComplementoCob") IsNot DBNull.Value Then
                        .DsComplementoCob = drEntregador("Ds_ComplementoCob")
                    Else
                        .DsComplementoCob = String.Empty
                    End If
                    If drEntregador("No_ImovelCob") IsNot DBNull.Value Then
                        .NoImovelCob = drEntregador("No_ImovelCob")
                    Else
                        .NoImovelCob = String.Empty
                    End If
                    ' Same shared-source rule as in Consultar: Cd_Bairro, Cd_BairroCob and
                    ' Cd_EpCob are loaded from one column.
                    If drEntregador("Cd_Bairro") IsNot DBNull.Value Then
                        .CdBairro = drEntregador("Cd_Bairro")
                    Else
                        .CdBairro = String.Empty
                    End If
                    If drEntregador("Nm_LogradouroCob") IsNot DBNull.Value Then
                        .NmLogradouroCob = drEntregador("Nm_LogradouroCob")
                    Else
                        .NmLogradouroCob = String.Empty
                    End If
                    If drEntregador("Nm_Logradouro") IsNot DBNull.Value Then
                        .NmLogradouro = drEntregador("Nm_Logradouro")
                    Else
                        .NmLogradouro = String.Empty
                    End If
                    If drEntregador("Cd_BairroCob") IsNot DBNull.Value Then
                        .CdBairroCob = drEntregador("Cd_BairroCob")
                    Else
                        .CdBairroCob = String.Empty
                    End If
                    If drEntregador("Cd_CidadeCob") IsNot DBNull.Value Then
                        .CdCidadeCob = drEntregador("Cd_CidadeCob")
                    Else
                        .CdCidadeCob = String.Empty
                    End If
                    If drEntregador("Cd_UfCob") IsNot DBNull.Value Then
                        .CdUfCob = drEntregador("Cd_UfCob")
                    Else
                        .CdUfCob = String.Empty
                    End If
                    If drEntregador("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = drEntregador("Cd_UF")
                    Else
                        .CdUF = String.Empty
                    End If
                    If drEntregador("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = drEntregador("Cd_Cidade")
                    Else
                        .CdCidade = String.Empty
                    End If
                    If drEntregador("Dt_Inclusao") IsNot DBNull.Value Then
                        .DtInclusao = drEntregador("Dt_Inclusao")
                    Else
                        .DtInclusao = String.Empty
                    End If
                    If drEntregador("Cd_IMunicipal") IsNot DBNull.Value Then
                        .CdIMunicipal = drEntregador("Cd_IMunicipal")
                    Else
                        .CdIMunicipal = String.Empty
                    End If
                    If drEntregador("Ds_Complemento") IsNot DBNull.Value Then
                        .DsComplemento = drEntregador("Ds_Complemento")
                    Else
                        .DsComplemento = String.Empty
                    End If
                    If drEntregador("No_ChecksumPAF") IsNot DBNull.Value Then
                        .NoChecksumPAF = drEntregador("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = String.Empty
                    End If
                    If drEntregador("Nm_GrupoCliente") IsNot DBNull.Value Then
                        .NmGrupoCliente = drEntregador("Nm_GrupoCliente")
                    Else
                        .NmGrupoCliente = String.Empty
                    End If
                    If drEntregador("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = drEntregador("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If
                    If drEntregador("Ds_SiglaUFCob") IsNot DBNull.Value Then
                        .DsSiglaUFCob = drEntregador("Ds_SiglaUFCob")
                    Else
                        .DsSiglaUFCob = String.Empty
                    End If
                    If drEntregador("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = drEntregador("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If
                    If drEntregador("Nm_CidadeCob") IsNot DBNull.Value Then
                        .NmCidadeCob = drEntregador("Nm_CidadeCob")
                    Else
                        .NmCidadeCob = String.Empty
                    End If
                    If drEntregador("Nm_Bairro") IsNot DBNull.Value Then
                        .NmBairro = drEntregador("Nm_Bairro")
                    Else
                        .NmBairro = String.Empty
                    End If
                    If drEntregador("Nm_BairroCob") IsNot DBNull.Value Then
                        .NmBairroCob = drEntregador("Nm_BairroCob")
                    Else
                        .NmBairroCob = String.Empty
                    End If
                    If drEntregador("Cd_TipoLogradouro") IsNot DBNull.Value Then
                        .CdTipoLogradouro = drEntregador("Cd_TipoLogradouro")
                    Else
                        .CdTipoLogradouro = String.Empty
                    End If
                    If drEntregador("Cd_TipoLogradouroCob") IsNot DBNull.Value Then
                        .CdTipoLogradouroCob = drEntregador("Cd_TipoLogradouroCob")
                    Else
                        .CdTipoLogradouroCob = String.Empty
                    End If

                    ' Same 0 fallback as in Consultar; it must stay in step with the other five
                    ' copies.
                    If drEntregador("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drEntregador("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Assigned only after the whole With block finishes, so the method returns either
                ' a fully loaded object or Nothing.
                EntregadorBO = NovoEntregadorBO

            End If

        Catch ex As Exception
            ' O erro de enviar um erro (exceção) e não um retorno de ErroGenericoException
            ' é que não permite fazer tratamento deste no web services, pois a exceção é 
            ' filtrada no métdo Invoke do Dispatcher do web server
            ' deste forma é impossível tratar o erro no web services uma vez que não é possível 
            ' definir uma classe de exceção no web services - Otimizar para um fim anterior

            Throw ex
        Finally
            ' Executando comando que fecha a conexão corrente
            BDados.FecharConexao()
            ' Fechando leitor para liberar a conexão para uso em outras telas
            If Not drEntregador Is Nothing Then
                ' Closes the reader whether a row was found, no row was found, or the mapping
                ' threw.
                drEntregador.Close()
            End If
        End Try

        ' Nothing when no row matched the key.
        Return EntregadorBO

    End Function

    ''' <summary>
    ''' Consultar
    ''' </summary>
    ''' <param name="CdEntregador">Código da Entregador</param>
    ''' <param name="CdPessoaUsuaria">Código do Usuário</param> 
    ''' <returns>Objeto EntregadorBO com as informações da Entregador</returns>
    Friend Function _consultar(Optional ByVal CdEntregador As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdCgcCpf As String = "", Optional ByVal NmEntregador As String = "") As List(Of EntregadorBO)

        ' Friend variant of Consultar with the same filters and mapping. It leaves connection
        ' handling entirely to its caller.
        Dim EntregadorDAL As IEntregadorDAL = FabricaDeDados.FabricarEntregadorDAL
        Dim drEntregador As System.Data.Common.DbDataReader = Nothing
        Dim listaEntregadorBO As New List(Of EntregadorBO)

        ' There is no AbrirConexao here. The query runs on BDados as the caller left it, and
        ' nothing in this method closes the connection, so a caller sharing a BancoDeDados through
        ' the Friend constructor can keep it open across several calls.
        Try

            '
            ' Verificando premissão do usuário
            '
            If Not _acessoPermitido("Consultar") Then
                ' The permission check still runs and still passes BDados to
                ' Contexto._obterUsuario, so the caller's BancoDeDados must already be usable at
                ' this point.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            '
            ' Executando consulta
            '
            drEntregador = EntregadorDAL._consultar(Me.BDados, CdEntregador, CdPessoaUsuaria, CdCgcCpf, NmEntregador)
            '
            ' Verificando resultado da consulta
            '
            While drEntregador.Read

                ' Bound to the caller's BancoDeDados, so each returned object uses the same
                ' database object the caller is working with.
                Dim NovoEntregadorBO As New EntregadorBO(Me.BDados)

                With NovoEntregadorBO

                    ' Same column mapping as Consultar. The six copies in this class must stay
                    ' identical.
                    If drEntregador("Cd_Entregador") IsNot DBNull.Value Then
                        .CdEntregador = drEntregador("Cd_Entregador")
                    Else
                        .CdEntregador = Nothing
                    End If

                    If drEntregador("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drEntregador("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If drEntregador("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drEntregador("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If


                    If drEntregador("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = drEntregador("Cd_Pessoa")
                    Else
                        .CdPessoa = 0
                    End If
                    If drEntregador("Nm_Entregador") IsNot DBNull.Value Then
                        .NmEntregador = drEntregador("Nm_Entregador")
                    Else
                        .NmEntregador = String.Empty
                    End If
                    If drEntregador("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = drEntregador("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If drEntregador("Cd_EpCob") IsNot DBNull.Value Then
                        .CdEpCob = drEntregador("Cd_EpCob")
                    Else
                        .CdEpCob = String.Empty
                    End If
                    If drEntregador("Cd_Ep") IsNot DBNull.Value Then
                        .CdEp = drEntregador("Cd_Ep")
                    Else
                        .CdEp = String.Empty
                    End If
                    If drEntregador("Cd_IEstRg") IsNot DBNull.Value Then
                        .CdIEstRg = drEntregador("Cd_IEstRg")
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If drEntregador("Cd_Telefone") IsNot DBNull.Value Then
                        .CdTelefone = drEntregador("Cd_Telefone")
                    Else
                        .CdTelefone = String.Empty
                    End If
                    If drEntregador("No_TipoPessoa") IsNot DBNull.Value Then
                        .NoTipoPessoa = drEntregador("No_TipoPessoa")
                    Else
                        .NoTipoPessoa = String.Empty
                    End If
                    ' Date columns fall back to String.Empty here too.
                    If drEntregador("Dt_FundNasc") IsNot DBNull.Value Then
                        .DtFundNasc = drEntregador("Dt_FundNasc")
                    Else
                        .DtFundNasc = String.Empty
                    End If
                    If drEntregador("Nm_Fantasia") IsNot DBNull.Value Then
                        .NmFantasia = drEntregador("Nm_Fantasia")
                    Else
                        .NmFantasia = String.Empty
                    End If
                    If drEntregador("Nm_Filiacao") IsNot DBNull.Value Then
                        .NmFiliacao = drEntregador("Nm_Filiacao")
                    Else
                        .NmFiliacao = String.Empty
                    End If
                    If drEntregador("Fl_IssRetido") IsNot DBNull.Value Then
                        .FlIssRetido = drEntregador("Fl_IssRetido")
                    Else
                        .FlIssRetido = String.Empty
                    End If
                    If drEntregador("No_Imovel") IsNot DBNull.Value Then
                        .NoImovel = drEntregador("No_Imovel")
                    Else
                        .NoImovel = String.Empty
                    End If
                    If drEntregador("Ds_ComplementoCob") IsNot DBNull.Value Then
                        .DsComplementoCob = drEntregador("Ds_ComplementoCob")
                    Else
                        .DsComplementoCob = String.Empty
                    End If
                    If drEntregador("No_ImovelCob") IsNot DBNull.Value Then
                        .NoImovelCob = drEntregador("No_ImovelCob")
                    Else
                        .NoImovelCob = String.Empty
                    End If
                    If drEntregador("Cd_Bairro") IsNot DBNull.Value Then
                        .CdBairro = drEntregador("Cd_Bairro")
                    Else
                        .CdBairro = String.Empty
                    End If
                    If drEntregador("Nm_LogradouroCob") IsNot DBNull.Value Then
                        .NmLogradouroCob = drEntregador("Nm_LogradouroCob")
                    Else
                        .NmLogradouroCob = String.Empty
                    End If
                    If drEntregador("Nm_Logradouro") IsNot DBNull.Value Then
                        .NmLogradouro = drEntregador("Nm_Logradouro")
                    Else
                        .NmLogradouro = String.Empty
                    End If
                    If drEntregador("Cd_BairroCob") IsNot DBNull.Value Then
                        .CdBairroCob = drEntregador("Cd_BairroCob")
                    Else
                        .CdBairroCob = String.Empty
                    End If
                    If drEntregador("Cd_CidadeCob") IsNot DBNull.Value Then
                        .CdCidadeCob = drEntregador("Cd_CidadeCob")
                    Else
                        .CdCidadeCob = String.Empty
                    End If
                    If drEntregador("Cd_UfCob") IsNot DBNull.Value Then
                        .CdUfCob = drEntregador("Cd_UfCob")
                    Else
                        .CdUfCob = String.Empty
                    End If
                    If drEntregador("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = drEntregador("Cd_UF")
                    Else
                        .CdUF = String.Empty
                    End If
                    If drEntregador("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = drEntregador("Cd_Cidade")
                    Else
                        .CdCidade = String.Empty
                    End If
                    If drEntregador("Dt_Inclusao") IsNot DBNull.Value Then
                        .DtInclusao = drEntregador("Dt_Inclusao")
                    Else
                        .DtInclusao = String.Empty
                    End If
                    If drEntregador("Cd_IMunicipal") IsNot DBNull.Value Then
                        .CdIMunicipal = drEntregador("Cd_IMunicipal")
                    Else
                        .CdIMunicipal = String.Empty
                    End If
                    If drEntregador("Ds_Complemento") IsNot DBNull.Value Then
                        .DsComplemento = drEntregador("Ds_Complemento")
                    Else
                        .DsComplemento = String.Empty
                    End If
                    If drEntregador("No_ChecksumPAF") IsNot DBNull.Value Then
                        .NoChecksumPAF = drEntregador("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = String.Empty
                    End If
                    If drEntregador("Nm_GrupoCliente") IsNot DBNull.Value Then
                        .NmGrupoCliente = drEntregador("Nm_GrupoCliente")
                    Else
                        .NmGrupoCliente = String.Empty
                    End If
                    If drEntregador("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = drEntregador("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If
                    If drEntregador("Ds_SiglaUFCob") IsNot DBNull.Value Then
                        .DsSiglaUFCob = drEntregador("Ds_SiglaUFCob")
                    Else
                        .DsSiglaUFCob = String.Empty
                    End If
                    If drEntregador("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = drEntregador("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If
                    If drEntregador("Nm_CidadeCob") IsNot DBNull.Value Then
                        .NmCidadeCob = drEntregador("Nm_CidadeCob")
                    Else
                        .NmCidadeCob = String.Empty
                    End If
                    If drEntregador("Nm_Bairro") IsNot DBNull.Value Then
                        .NmBairro = drEntregador("Nm_Bairro")
                    Else
                        .NmBairro = String.Empty
                    End If
                    If drEntregador("Nm_BairroCob") IsNot DBNull.Value Then
                        .NmBairroCob = drEntregador("Nm_BairroCob")
                    Else
                        .NmBairroCob = String.Empty
                    End If
                    If drEntregador("Cd_TipoLogradouro") IsNot DBNull.Value Then
                        .CdTipoLogradouro = drEntregador("Cd_TipoLogradouro")
                    Else
                        .CdTipoLogradouro = String.Empty
                    End If
                    If drEntregador("Cd_TipoLogradouroCob") IsNot DBNull.Value Then
                        .CdTipoLogradouroCob = drEntregador("Cd_TipoLogradouroCob")
                    Else
                        .CdTipoLogradouroCob = String.Empty
                    End If

                    ' Same 0 fallback for No_CheckSum as the other copies.
                    If drEntregador("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drEntregador("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' One object per row, in the DAL's CD_ENTREGADOR order, as in Consultar.
                listaEntregadorBO.Add(NovoEntregadorBO)

            End While

        Catch ex As Exception
            ' O erro de enviar um erro (exceção) e não um retorno de ErroGenericoException
            ' é que não permite fazer tratamento deste no web services, pois a exceção é 
            ' filtrada no métdo Invoke do Dispatcher do web server
            ' deste forma é impossível tratar o erro no web services uma vez que não é possível 
            ' definir uma classe de exceção no web services - Otimizar para um fim anterior

            Throw ex
        Finally
            ' Fechando leitor para liberar a conexão para uso em outras telas
            If Not drEntregador Is Nothing Then
                ' Only the reader is closed. Unlike Consultar there is no FecharConexao, because
                ' the connection is managed by the caller.
                drEntregador.Close()
            End If
        End Try

        ' An empty list when nothing matched, never Nothing.
        Return listaEntregadorBO

    End Function

    ''' <summary>
    ''' Obter
    ''' </summary>
    ''' <param name="CdEntregador">Código da Entregador</param>
    ''' <param name="CdPessoaUsuaria">Código da PessoaUsuaria</param> 
    ''' <returns>Objeto EntregadorBO com as informações da Entregador</returns>
    Friend Function _obter(ByRef CdEntregador As Integer, ByRef CdPessoaUsuaria As Integer) As EntregadorBO


        ' Same key guard as Obter, applied before the DAL is even requested.
        If CdEntregador = 0 And CdPessoaUsuaria = 0 Then
            Throw New System.Exception("Erro na consulta da Entregador, não foi informado o código para pesquisa")
        End If

        Dim EntregadorDAL As IEntregadorDAL = FabricaDeDados.FabricarEntregadorDAL
        Dim drEntregador As System.Data.Common.DbDataReader
        Dim EntregadorBO As EntregadorBO = Nothing

        ' No connection handling in this variant. As in _consultar, the caller must have BDados
        ' ready and closes it afterwards.
        Try
            '
            ' Verificando premissão do usuário
            '
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            '
            ' Presume-se que o acesso a este método é para alteração
            ' de forma que deve ser colocado um lock ao carregar o 
            ' objeto
            ' / Parâmetro (chave) inexistente, não implementar lock
            '
            ' Executando consulta
            '
            drEntregador = EntregadorDAL._obter(Me.BDados, CdEntregador, CdPessoaUsuaria)
            '
            ' Verificando resultado da consulta
            '
            If drEntregador.Read Then

                ' Criando novo objeto
                '
                Dim NovoEntregadorBO As New EntregadorBO(Me.BDados)

                ' First row only, as in Obter. Any further rows stay unread until the reader is
                ' closed below.
                With NovoEntregadorBO

                    ' Same mapping as the other copies; changes here must be repeated in all six.
                    If drEntregador("Cd_Entregador") IsNot DBNull.Value Then
                        .CdEntregador = drEntregador("Cd_Entregador")
                    Else
                        .CdEntregador = Nothing
                    End If

                    If drEntregador("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drEntregador("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If drEntregador("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drEntregador("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If


                    If drEntregador("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = drEntregador("Cd_Pessoa")
                    Else
                        .CdPessoa = 0
                    End If
                    If drEntregador("Nm_Entregador") IsNot DBNull.Value Then
                        .NmEntregador = drEntregador("Nm_Entregador")
                    Else
                        .NmEntregador = String.Empty
                    End If
                    If drEntregador("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = drEntregador("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If drEntregador("Cd_EpCob") IsNot DBNull.Value Then
                        .CdEpCob = drEntregador("Cd_EpCob")
                    Else
                        .CdEpCob = String.Empty
                    End If
                    If drEntregador("Cd_Ep") IsNot DBNull.Value Then
                        .CdEp = drEntregador("Cd_Ep")
                    Else
                        .CdEp = String.Empty
                    End If
                    If drEntregador("Cd_IEstRg") IsNot DBNull.Value Then
                        .CdIEstRg = drEntregador("Cd_IEstRg")
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If drEntregador("Cd_Telefone") IsNot DBNull.Value Then
                        .CdTelefone = drEntregador("Cd_Telefone")
                    Else
                        .CdTelefone = String.Empty
                    End If
                    If drEntregador("No_TipoPessoa") IsNot DBNull.Value Then
                        .NoTipoPessoa = drEntregador("No_TipoPessoa")
                    Else
                        .NoTipoPessoa = String.Empty
                    End If
                    If drEntregador("Dt_FundNasc") IsNot DBNull.Value Then
                        .DtFundNasc = drEntregador("Dt_FundNasc")
                    Else
                        .DtFundNasc = String.Empty
                    End If
                    If drEntregador("Nm_Fantasia") IsNot DBNull.Value Then
                        .NmFantasia = drEntregador("Nm_Fantasia")
                    Else
                        .NmFantasia = String.Empty
                    End If
                    If drEntregador("Nm_Filiacao") IsNot DBNull.Value Then
                        .NmFiliacao = drEntregador("Nm_Filiacao")
                    Else
                        .NmFiliacao = String.Empty
                    End If
                    If drEntregador("Fl_IssRetido") IsNot DBNull.Value Then
                        .FlIssRetido = drEntregador("Fl_IssRetido")
                    Else
                        .FlIssRetido = String.Empty
                    End If
                    If drEntregador("No_Imovel") IsNot DBNull.Value Then
                        .NoImovel = drEntregador("No_Imovel")
                    Else
                        .NoImovel = String.Empty
                    End If
                    If drEntregador("Ds_ComplementoCob") IsNot DBNull.Value Then
                        .DsComplementoCob = drEntregador("Ds_ComplementoCob")
                    Else
                        .DsComplementoCob = String.Empty
                    End If
                    If drEntregador("No_ImovelCob") IsNot DBNull.Value Then
                        .NoImovelCob = drEntregador("No_ImovelCob")
                    Else
                        .NoImovelCob = String.Empty
                    End If
                    If drEntregador("Cd_Bairro") IsNot DBNull.Value Then
                        .CdBairro = drEntregador("Cd_Bairro")
                    Else
                        .CdBairro = String.Empty
                    End If
                    If drEntregador("Nm_LogradouroCob") IsNot DBNull.Value Then
                        .NmLogradouroCob = drEntregador("Nm_LogradouroCob")
                    Else
                        .NmLogradouroCob = String.Empty
                    End If
                    If drEntregador("Nm_Logradouro") IsNot DBNull.Value Then
                        .NmLogradouro = drEntregador("Nm_Logradouro")
                    Else
                        .NmLogradouro = String.Empty
                    End If
                    If drEntregador("Cd_BairroCob") IsNot DBNull.Value Then
                        .CdBairroCob = drEntregador("Cd_BairroCob")
                    Else
                        .CdBairroCob = String.Empty
                    End If
                    If drEntregador("Cd_CidadeCob") IsNot DBNull.Value Then
                        .CdCidadeCob = drEntregador("Cd_CidadeCob")
                    Else
                        .CdCidadeCob = String.Empty
                    End If
                    If drEntregador("Cd_UfCob") IsNot DBNull.Value Then
                        .CdUfCob = drEntregador("Cd_UfCob")
                    Else
                        .CdUfCob = String.Empty
                    End If
                    If drEntregador("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = drEntregador("Cd_UF")
                    Else
                        .CdUF = String.Empty
                    End If
                    If drEntregador("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = drEntregador("Cd_Cidade")
                    Else
                        .CdCidade = String.Empty
                    End If
                    If drEntregador("Dt_Inclusao") IsNot DBNull.Value Then
                        .DtInclusao = drEntregador("Dt_Inclusao")
                    Else
                        .DtInclusao = String.Empty
                    End If
                    If drEntregador("Cd_IMunicipal") IsNot DBNull.Value Then
                        .CdIMunicipal = drEntregador("Cd_IMunicipal")
                    Else
                        .CdIMunicipal = String.Empty
                    End If
                    If drEntregador("Ds_Complemento") IsNot DBNull.Value Then
                        .DsComplemento = drEntregador("Ds_Complemento")
                    Else
                        .DsComplemento = String.Empty
                    End If
                    If drEntregador("No_ChecksumPAF") IsNot DBNull.Value Then
                        .NoChecksumPAF = drEntregador("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = String.Empty
                    End If
                    If drEntregador("Nm_GrupoCliente") IsNot DBNull.Value Then
                        .NmGrupoCliente = drEntregador("Nm_GrupoCliente")
                    Else
                        .NmGrupoCliente = String.Empty
                    End If
                    If drEntregador("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = drEntregador("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If
                    If drEntregador("Ds_SiglaUFCob") IsNot DBNull.Value Then
                        .DsSiglaUFCob = drEntregador("Ds_SiglaUFCob")
                    Else
                        .DsSiglaUFCob = String.Empty
                    End If
                    If drEntregador("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = drEntregador("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If
                    If drEntregador("Nm_CidadeCob") IsNot DBNull.Value Then
                        .NmCidadeCob = drEntregador("Nm_CidadeCob")
                    Else
                        .NmCidadeCob = String.Empty
                    End If
                    If drEntregador("Nm_Bairro") IsNot DBNull.Value Then
                        .NmBairro = drEntregador("Nm_Bairro")
                    Else
                        .NmBairro = String.Empty
                    End If
                    If drEntregador("Nm_BairroCob") IsNot DBNull.Value Then
                        .NmBairroCob = drEntregador("Nm_BairroCob")
                    Else
                        .NmBairroCob = String.Empty
                    End If
                    If drEntregador("Cd_TipoLogradouro") IsNot DBNull.Value Then
                        .CdTipoLogradouro = drEntregador("Cd_TipoLogradouro")
                    Else
                        .CdTipoLogradouro = String.Empty
                    End If
                    If drEntregador("Cd_TipoLogradouroCob") IsNot DBNull.Value Then
                        .CdTipoLogradouroCob = drEntregador("Cd_TipoLogradouroCob")
                    Else
                        .CdTipoLogradouroCob = String.Empty
                    End If

                    If drEntregador("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drEntregador("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Set only after all fields are loaded, so the caller gets a complete object or
                ' Nothing.
                EntregadorBO = NovoEntregadorBO

            End If

        Catch ex As Exception
            ' O erro de enviar um erro (exceção) e não um retorno de ErroGenericoException
            ' é que não permite fazer tratamento deste no web services, pois a exceção é 
            ' filtrada no métdo Invoke do Dispatcher do web server
            ' deste forma é impossível tratar o erro no web services uma vez que não é possível 
            ' definir uma classe de exceção no web services - Otimizar para um fim anterior

            Throw ex
        Finally
            ' Fechando leitor para liberar a conexão para uso em outras telas
            If Not drEntregador Is Nothing Then
                ' Leaves the connection open for the caller; only the reader is released.
                drEntregador.Close()
            End If
        End Try

        ' Nothing when the key matched no row.
        Return EntregadorBO

    End Function

#End Region


#Region "Métodos de alteração de objetos"

    ''' <summary>
    ''' Salva as alterações feitas dentro da transação através do gerenciador de transações distribuídas
    ''' </summary>
    Public Sub Salvar(ByRef EntregadorBO As List(Of EntregadorBO))

        ' The steps run in this order: open a connection only to check the Alterar flag, close it,
        ' start a TransactionScope with RequiresNew, open again inside the scope, save each
        ' changed object, call Complete, then close in Finally. Providers that support
        ' System.Transactions enlist a connection in the ambient transaction when it is opened,
        ' which is why the connection is reopened only after the scope exists. RequiresNew starts
        ' a new transaction even when the caller is already inside one, so this batch commits or
        ' rolls back on its own.
        Try
            '
            ' Abrindo conexão com o banco de dados
            '
            BDados.AbrirConexao()
            '
            ' Verificando premissão do usuário
            '
            If Not _acessoPermitido("Alterar") Then
                ' Saving is governed by the Alterar flag. _acessoPermitido has no case for a
                ' "Salvar" name and would throw if given one.
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            '
            ' Fechando conexão, uma vez que ela será gerenciada por uma transação distribuída
            '
            BDados.FecharConexao()
            '
            ' Iniciando transação distribuída
            '
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                '
                ' Abrindo conexão com banco de dados para registrar a sequência da transação
                '
                BDados.AbrirConexao()

                '
                ' Verificando quais objetos foram alterados
                '
                For Each EntregadorBOCorrente As EntregadorBO In EntregadorBO

                    ' Verificando se o objeto foi inserido ou atualizado
                    '
                    If EntregadorBOCorrente.FoiAtualizado Then
                        ' Aplicando alterações em banco de dados
                        '
                        EntregadorBOCorrente.DefinirBDados(Me.BDados)

                        ' Only objects whose FoiAtualizado is true reach this call, and each is
                        ' bound to this BancoDeDados first so its _salvar runs on the connection
                        ' opened inside the scope. If any _salvar throws, scope.Complete is
                        ' skipped and disposing the scope rolls the transaction back. So with
                        ' three changed objects and a failure on the second, the first one's save
                        ' is undone too. An empty list, or one with no changed objects, completes
                        ' the scope with no writes.
                        EntregadorBOCorrente._salvar()

                    End If
                Next

                '
                ' Transação pode ser finalizada
                '
                scope.Complete()
            End Using

        Catch ex As Exception
            ' O erro de enviar um erro (exceção) e não um retorno de ErroGenericoException
            ' é que não permite fazer tratamento deste no web services, pois a exceção é 
            ' filtrada no métdo Invoke do Dispatcher do web server
            ' deste forma é impossível tratar o erro no web services uma vez que não é possível 
            ' definir uma classe de exceção no web services - Otimizar para um fim anterior

            Throw ex
        Finally
            ' Fechando conexão, não será utilizada mais
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Salva as alterações feitas dentro da transação através do gerenciador de transações distribuídas
    ''' </summary>
    Public Sub Salvar(ByRef EntregadorBO As EntregadorBO)

        ' Single-object form of the list overload: the same open, check, close and
        ' reopen-inside-scope sequence, around one save.
        Try
            '
            ' Abrindo conexão com o banco de dados
            '
            BDados.AbrirConexao()
            '
            ' Verificando premissão do usuário
            '
            If Not _acessoPermitido("Alterar") Then
                ' As in the list overload, saving requires the Alterar flag.
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            '
            ' Fechando conexão, uma vez que ela será gerenciada por uma transação distribuída
            '
            BDados.FecharConexao()
            '
            ' Iniciando transação distribuída
            '
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                '
                ' Abrindo conexão com banco de dados para registrar a sequência da transação
                '
                BDados.AbrirConexao()

                ' Aplicando alterações em banco de dados
                '
                EntregadorBO.DefinirBDados(Me.BDados)

                ' Unlike the list overload, FoiAtualizado is not checked: _salvar is called on
                ' this object whatever its state. scope.Complete is reached only if _salvar
                ' returns without throwing.
                EntregadorBO._salvar()


                '
                ' Transação pode ser finalizada
                '
                scope.Complete()
            End Using

        Catch ex As Exception
            ' O erro de enviar um erro (exceção) e não um retorno de ErroGenericoException
            ' é que não permite fazer tratamento deste no web services, pois a exceção é 
            ' filtrada no métdo Invoke do Dispatcher do web server
            ' deste forma é impossível tratar o erro no web services uma vez que não é possível 
            ' definir uma classe de exceção no web services - Otimizar para um fim anterior

            Throw ex
        Finally
            ' Fechando conexão, não será utilizada mais
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Cria um novo objeto EntregadorBO
    ''' </summary>
    ''' <returns>Novo objeto EntregadorBO</returns>
    ''' <remarks></remarks>
    Public Function Novo() As EntregadorBO

        ' Opens the connection only so the permission check can resolve the user; no row is
        ' written.
        Try
            '
            ' Abrindo conexão com o banco de dados
            '
            BDados.AbrirConexao()
            '
            ' Verificando premissão do usuário
            '
            If Not _acessoPermitido("Alterar") Then
                ' Creating a new object requires the Alterar flag, not Incluir. The Incluir flag
                ' is checked only when the object is inserted through Incluir.
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Returning inside the Try still runs the Finally, so the connection is closed before
            ' the caller receives the object. The object is bound to BDados but has no database
            ' row until it is inserted.
            Return New EntregadorBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            '
            ' Dispensando conexão com o banco de dados
            '
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Incluir um novo registro de EntregadorBO no banco de dados
    ''' </summary>
    ''' <param name="Entregador"></param>
    ''' <returns>Sequencia utilizada na transação</returns>
    ''' <remarks></remarks>
    Public Function Incluir(ByRef Entregador As EntregadorBO) As Integer

        ' Runs on the plain connection without a TransactionScope, so this insert is not grouped
        ' with any other write made by this class.
        Try
            '
            ' Abrindo conexão com o banco de dados
            '
            BDados.AbrirConexao()
            '
            ' Verificando premissão do usuário
            '
            If Not _acessoPermitido("Incluir") Then
                ' Insertion is the one operation guarded by the Incluir flag.
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            '
            ' Inserindo registro que contempla o novo objeto
            '
            Entregador.DefinirBDados(Me.BDados)

            ' Binds the object to this BancoDeDados, then returns the Integer that _incluir
            ' produces. The Finally closes the connection after that value has been computed.
            Return Entregador._incluir

        Catch ex As Exception
            Throw ex
        Finally
            '
            ' Dispensando conexão com o banco de dados
            '
            BDados.FecharConexao()
        End Try

    End Function


    ''' <summary>
    ''' Alterar um registro de EntregadorBO no banco de dados
    ''' </summary>
    ''' <param name="Entregador"></param>
    ''' <remarks></remarks>
    Public Sub Alterar(ByRef Entregador As EntregadorBO)

        ' Like Incluir, this is a single write on the plain connection with no TransactionScope,
        ' guarded by the Alterar flag.
        Try
            '
            ' Abrindo conexão com o banco de dados
            '
            BDados.AbrirConexao()
            '
            ' Verificando premissão do usuário
            '
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            '
            ' Alterando registro que contempla o objeto
            '
            Entregador.DefinirBDados(Me.BDados)

            ' Runs after the object has been given this instance's BancoDeDados, so the update
            ' goes through the connection opened above.
            Entregador._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            '
            ' Dispensando conexão com o banco de dados
            '
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Métodos de exclusão de objetos"

    ''' <summary>Exluir</summary>
    ''' <param name="EntregadorBO">Objeto a ser excluído do banco de dados</param>
    Public Sub Excluir(ByRef EntregadorBO As List(Of EntregadorBO), Optional ByVal IcSincronizando As Boolean = False)


        ' Same open, check, close and reopen-inside-scope pattern as the batch Salvar, but guarded
        ' by the Excluir flag.
        Try
            '
            ' Abrindo conexão com o banco de dados
            '
            BDados.AbrirConexao()
            '
            ' Verificando premissão do usuário
            '
            If Not _acessoPermitido("Excluir") Then
                ' Deletion has its own flag, FlMEntregadorE, separate from the Alterar flag used
                ' for saving.
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            '
            'Fecha a conexão de acordo com a transação 'IDISTRIBUTED'
            '
            BDados.FecharConexao()
            '
            ' Iniciando transação distribuída
            '
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                '
                ' Abrindo conexão com banco de dados para registrar a sequência da transação
                '
                BDados.AbrirConexao()

                ' Every object in the list is deleted; there is no FoiAtualizado-style filter. The
                ' deletes run in list order inside one RequiresNew transaction. If the fourth of
                ' five throws, Complete is never reached, and the transaction, including the first
                ' three deletes, is rolled back.
                For Each EntregadorBOCorrente As EntregadorBO In EntregadorBO

                    ' Each object is bound to the connection opened inside the scope before its
                    ' delete runs.
                    EntregadorBOCorrente.DefinirBDados(Me.BDados)

                    EntregadorBOCorrente._excluir()

                Next
                '
                ' Transação pode ser finalizada
                '
                scope.Complete()
            End Using

        Catch ex As Exception
            ' O erro de enviar um erro (exceção) e não um retorno de ErroGenericoException
            ' é que não permite fazer tratamento deste no web services, pois a exceção é 
            ' filtrada no métdo Invoke do Dispatcher do web server
            ' deste forma é impossível tratar o erro no web services uma vez que não é possível 
            ' definir uma classe de exceção no web services - Otimizar para um fim anterior

            Throw ex
        Finally
            ' Executando comando que fecha a conexão corrente
            '
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>Exluir</summary>
    ''' <param name="EntregadorBO">Objeto a ser excluído do banco de dados</param>
    Public Sub Excluir(ByRef EntregadorBO As EntregadorBO, Optional ByVal IcSincronizando As Boolean = False)


        ' Single-object form of the batch delete above: the same permission flag and the same
        ' transaction sequence, with one delete inside the scope.
        Try
            '
            ' Abrindo conexão com o banco de dados
            '
            BDados.AbrirConexao()
            '
            ' Verificando premissão do usuário
            '
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            '
            'Fecha a conexão de acordo com a transação 'IDISTRIBUTED'
            '
            BDados.FecharConexao()
            '
            ' Iniciando transação distribuída
            '
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                '
                ' Abrindo conexão com banco de dados para registrar a sequência da transação
                '
                BDados.AbrirConexao()


                EntregadorBO.DefinirBDados(Me.BDados)

                ' Complete follows only if this delete returns normally. An exception leaves the
                ' scope uncompleted, and its transaction is rolled back when the Using block
                ' disposes it.
                EntregadorBO._excluir()


                '
                ' Transação pode ser finalizada
                '
                scope.Complete()
            End Using

        Catch ex As Exception
            ' O erro de enviar um erro (exceção) e não um retorno de ErroGenericoException
            ' é que não permite fazer tratamento deste no web services, pois a exceção é 
            ' filtrada no métdo Invoke do Dispatcher do web server
            ' deste forma é impossível tratar o erro no web services uma vez que não é possível 
            ' definir uma classe de exceção no web services - Otimizar para um fim anterior

            Throw ex
        Finally
            ' Executando comando que fecha a conexão corrente
            '
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Métodos auxiliares"

    ''' <summary>
    ''' Maps an operation name to one of the user's Entregador flags and returns True only when that
    ''' flag equals 1. "Consultar" with FlMEntregadorC = 1 gives True, and with 0 gives False.
    ''' "Imprimir" gives True whatever the flags. Any unlisted name, such as "Salvar", throws
    ''' instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        ' Starts False; each listed Case overwrites it.
        Dim FlPermitido As Boolean = False
        ' The user is resolved on every call rather than kept in a field. This lookup receives
        ' BDados, which is why the public methods open the connection before asking.
        Dim usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' Alterado devido ao conceito de que todos os usuários
        ' do distribuidor poderia manutenir os dados do distribuidor
        '
        Select Case dsMetodo
            Case "Consultar"
                ' Strict comparison with 1: a flag of 0, 2 or any other value denies access.
                FlPermitido = (usuario.FlMEntregadorC = 1)
            Case "Incluir"
                FlPermitido = (usuario.FlMEntregadorI = 1)
            Case "Alterar"
                FlPermitido = (usuario.FlMEntregadorA = 1)
            Case "Excluir"
                FlPermitido = (usuario.FlMEntregadorE = 1)
            Case "Imprimir"
                ' Imprimir needs no flag, and no method in this class asks for it.
                FlPermitido = True
            Case Else
                ' An unknown name raises ErroGenericoException rather than returning False, so a
                ' misspelt operation name in a caller shows up at once as an exception.
                Throw New ErroGenericoException((String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico")))
        End Select

        ' Returned to a caller that throws its own ErroGenericoException when this is False.
        Return FlPermitido

    End Function

#End Region

#Region "Funções especiais para implementar este Tabela"

    ''' <summary>
    ''' Looks up the Entregador by its person code rather than by its own key. It follows Obter's
    ''' sequence: open, check, read the first row, close.
    ''' </summary>
    Public Function ObterPessoa(ByRef CdPessoa As Integer) As EntregadorBO
        ' A CdPessoa of 0 is rejected before the connection is opened; any non-zero value is sent
        ' to the DAL.
        If CdPessoa = 0 Then
            Throw New System.Exception("Erro na consulta da Entregador, não foi informado o código para pesquisa")
        End If

        ' Same factory call as the other readers; the connection reaches the DAL only through
        ' Me.BDados.
        Dim DAL As IEntregadorDAL = FabricaDeDados.FabricarEntregadorDAL
        Dim drEntregador As System.Data.Common.DbDataReader
        Dim Objeto As EntregadorBO = Nothing

        Try
            '
            ' Abrindo conexão com o banco de dados
            '
            BDados.AbrirConexao()
            '
            ' Verificando premissão do usuário
            '
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            '
            ' Presume-se que o acesso a este método é para alteração
            ' de forma que deve ser colocado um lock ao carregar o 
            ' objeto
            ' / Parâmetro (chave) inexistente, não implementar lock
            '
            ' Executando consulta
            '
            drEntregador = DAL._obterPessoa(Me.BDados, CdPessoa)
            '
            ' Verificando resultado da consulta
            '
            If drEntregador.Read Then

                ' Criando novo objeto
                '
                Dim NovoEntregadorBO As New EntregadorBO(Me.BDados)

                ' Only the first row is used. If several ENTREGADOR rows share the CdPessoa, the
                ' others are ignored, and because the DAL query has no ORDER BY, which row comes
                ' first is not fixed.
                With NovoEntregadorBO

                    If drEntregador("Cd_Entregador") IsNot DBNull.Value Then
                        .CdEntregador = drEntregador("Cd_Entregador")
                    Else
                        .CdEntregador = Nothing
                    End If

                    If drEntregador("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drEntregador("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If drEntregador("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drEntregador("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If


                    ' On a found row, this equals the CdPessoa argument, since the DAL filters
                    ' ENTREGADOR.CD_PESSOA on it.
                    If drEntregador("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = drEntregador("Cd_Pessoa")
                    Else
                        .CdPessoa = 0
                    End If
                    If drEntregador("Nm_Entregador") IsNot DBNull.Value Then
                        .NmEntregador = drEntregador("Nm_Entregador")
                    Else
                        .NmEntregador = String.Empty
                    End If
                    If drEntregador("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = drEntregador("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If drEntregador("Cd_EpCob") IsNot DBNull.Value Then
                        .CdEpCob = drEntregador("Cd_EpCob")
                    Else
                        .CdEpCob = String.Empty
                    End If
                    If drEntregador("Cd_Ep") IsNot DBNull.Value Then
                        .CdEp = drEntregador("Cd_Ep")
                    Else
                        .CdEp = String.Empty
                    End If
                    If drEntregador("Cd_IEstRg") IsNot DBNull.Value Then
                        .CdIEstRg = drEntregador("Cd_IEstRg")
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If drEntregador("Cd_Telefone") IsNot DBNull.Value Then
                        .CdTelefone = drEntregador("Cd_Telefone")
                    Else
                        .CdTelefone = String.Empty
                    End If
                    If drEntregador("No_TipoPessoa") IsNot DBNull.Value Then
                        .NoTipoPessoa = drEntregador("No_TipoPessoa")
                    Else
                        .NoTipoPessoa = String.Empty
                    End If
                    ' Date fallback to String.Empty, as in the other copies.
                    If drEntregador("Dt_FundNasc") IsNot DBNull.Value Then
                        .DtFundNasc = drEntregador("Dt_FundNasc")
                    Else
                        .DtFundNasc = String.Empty
                    End If
                    If drEntregador("Nm_Fantasia") IsNot DBNull.Value Then
                        .NmFantasia = drEntregador("Nm_Fantasia")
                    Else
                        .NmFantasia = String.Empty
                    End If
                    If drEntregador("Nm_Filiacao") IsNot DBNull.Value Then
                        .NmFiliacao = drEntregador("Nm_Filiacao")
                    Else
                        .NmFiliacao = String.Empty
                    End If
                    If drEntregador("Fl_IssRetido") IsNot DBNull.Value Then
                        .FlIssRetido = drEntregador("Fl_IssRetido")
                    Else
                        .FlIssRetido = String.Empty
                    End If
                    If drEntregador("No_Imovel") IsNot DBNull.Value Then
                        .NoImovel = drEntregador("No_Imovel")
                    Else
                        .NoImovel = String.Empty
                    End If
                    If drEntregador("Ds_ComplementoCob") IsNot DBNull.Value Then
                        .DsComplementoCob = drEntregador("Ds_ComplementoCob")
                    Else
                        .DsComplementoCob = String.Empty
                    End If
                    If drEntregador("No_ImovelCob") IsNot DBNull.Value Then
                        .NoImovelCob = drEntregador("No_ImovelCob")
                    Else
                        .NoImovelCob = String.Empty
                    End If
                    If drEntregador("Cd_Bairro") IsNot DBNull.Value Then
                        .CdBairro = drEntregador("Cd_Bairro")
                    Else
                        .CdBairro = String.Empty
                    End If
                    If drEntregador("Nm_LogradouroCob") IsNot DBNull.Value Then
                        .NmLogradouroCob = drEntregador("Nm_LogradouroCob")
                    Else
                        .NmLogradouroCob = String.Empty
                    End If
                    If drEntregador("Nm_Logradouro") IsNot DBNull.Value Then
                        .NmLogradouro = drEntregador("Nm_Logradouro")
                    Else
                        .NmLogradouro = String.Empty
                    End If
                    If drEntregador("Cd_BairroCob") IsNot DBNull.Value Then
                        .CdBairroCob = drEntregador("Cd_BairroCob")
                    Else
                        .CdBairroCob = String.Empty
                    End If
                    If drEntregador("Cd_CidadeCob") IsNot DBNull.Value Then
                        .CdCidadeCob = drEntregador("Cd_CidadeCob")
                    Else
                        .CdCidadeCob = String.Empty
                    End If
                    If drEntregador("Cd_UfCob") IsNot DBNull.Value Then
                        .CdUfCob = drEntregador("Cd_UfCob")
                    Else
                        .CdUfCob = String.Empty
                    End If
                    If drEntregador("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = drEntregador("Cd_UF")
                    Else
                        .CdUF = String.Empty
                    End If
                    If drEntregador("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = drEntregador("Cd_Cidade")
                    Else
                        .CdCidade = String.Empty
                    End If
                    If drEntregador("Dt_Inclusao") IsNot DBNull.Value Then
                        .DtInclusao = drEntregador("Dt_Inclusao")
                    Else
                        .DtInclusao = String.Empty
                    End If
                    If drEntregador("Cd_IMunicipal") IsNot DBNull.Value Then
                        .CdIMunicipal = drEntregador("Cd_IMunicipal")
                    Else
                        .CdIMunicipal = String.Empty
                    End If
                    If drEntregador("Ds_Complemento") IsNot DBNull.Value Then
                        .DsComplemento = drEntregador("Ds_Complemento")
                    Else
                        .DsComplemento = String.Empty
                    End If
                    If drEntregador("No_ChecksumPAF") IsNot DBNull.Value Then
                        .NoChecksumPAF = drEntregador("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = String.Empty
                    End If
                    If drEntregador("Nm_GrupoCliente") IsNot DBNull.Value Then
                        .NmGrupoCliente = drEntregador("Nm_GrupoCliente")
                    Else
                        .NmGrupoCliente = String.Empty
                    End If
                    If drEntregador("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = drEntregador("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If
                    If drEntregador("Ds_SiglaUFCob") IsNot DBNull.Value Then
                        .DsSiglaUFCob = drEntregador("Ds_SiglaUFCob")
                    Else
                        .DsSiglaUFCob = String.Empty
                    End If
                    If drEntregador("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = drEntregador("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If
                    If drEntregador("Nm_CidadeCob") IsNot DBNull.Value Then
                        .NmCidadeCob = drEntregador("Nm_CidadeCob")
                    Else
                        .NmCidadeCob = String.Empty
                    End If
                    If drEntregador("Nm_Bairro") IsNot DBNull.Value Then
                        .NmBairro = drEntregador("Nm_Bairro")
                    Else
                        .NmBairro = String.Empty
                    End If
                    If drEntregador("Nm_BairroCob") IsNot DBNull.Value Then
                        .NmBairroCob = drEntregador("Nm_BairroCob")
                    Else
                        .NmBairroCob = String.Empty
                    End If
                    If drEntregador("Cd_TipoLogradouro") IsNot DBNull.Value Then
                        .CdTipoLogradouro = drEntregador("Cd_TipoLogradouro")
                    Else
                        .CdTipoLogradouro = String.Empty
                    End If
                    If drEntregador("Cd_TipoLogradouroCob") IsNot DBNull.Value Then
                        .CdTipoLogradouroCob = drEntregador("Cd_TipoLogradouroCob")
                    Else
                        .CdTipoLogradouroCob = String.Empty
                    End If

                    If drEntregador("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drEntregador("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Set only after the full mapping, so the method returns a complete object or
                ' Nothing.
                Objeto = NovoEntregadorBO

            End If

        Catch ex As Exception
            ' O erro de enviar um erro (exceção) e não um retorno de ErroGenericoException
            ' é que não permite fazer tratamento deste no web services, pois a exceção é 
            ' filtrada no métdo Invoke do Dispatcher do web server
            ' deste forma é impossível tratar o erro no web services uma vez que não é possível 
            ' definir uma classe de exceção no web services - Otimizar para um fim anterior

            Throw ex
        Finally
            ' Executando comando que fecha a conexão corrente
            BDados.FecharConexao()
            ' Fechando leitor para liberar a conexão para uso em outras telas
            If Not drEntregador Is Nothing Then
                ' The reader is closed on every path, including a denied permission, where it was
                ' never assigned.
                drEntregador.Close()
            End If
        End Try

        ' Nothing when no Entregador is linked to that person.
        Return Objeto

    End Function

    ''' <summary>
    ''' Finds one Entregador by user code and CdCgcCpf by reusing the DAL's general _consultar
    ''' query.
    ''' </summary>
    Public Function ObteEntregadorPeloCdCgcCpf(ByRef CdPessoaUsuaria As Integer, ByRef CdCgcCpf As String) As EntregadorBO
        ' OrElse rejects the call when either key is missing: (0, "123") and (5, "") both throw,
        ' while (5, "123") goes on to the query.
        If CdPessoaUsuaria = 0 OrElse CdCgcCpf = String.Empty Then
            Throw New System.Exception("Erro na consulta da Entregador, não foi informado o código para pesquisa")
        End If

        Dim DAL As IEntregadorDAL = FabricaDeDados.FabricarEntregadorDAL
        Dim drEntregador As System.Data.Common.DbDataReader
        Dim Objeto As EntregadorBO = Nothing

        Try
            '
            ' Abrindo conexão com o banco de dados
            '
            BDados.AbrirConexao()
            '
            ' Verificando premissão do usuário
            '
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Passing 0 for CdEntregador and an empty name makes the DAL add only the
            ' CD_PESSOAUSUARIA and CD_CGCCPF filters. Its ORDER BY CD_ENTREGADOR means that, when
            ' several rows match, the one with the lowest CD_ENTREGADOR is returned.
            drEntregador = DAL._consultar(Me.BDados, 0, CdPessoaUsuaria, CdCgcCpf, "")
            '
            ' Verificando resultado da consulta
            '
            If drEntregador.Read Then

                ' Criando novo objeto
                '
                Dim NovoEntregadorBO As New EntregadorBO(Me.BDados)

                ' Same mapping as the other five copies; keep them identical.
                With NovoEntregadorBO

                    If drEntregador("Cd_Entregador") IsNot DBNull.Value Then
                        .CdEntregador = drEntregador("Cd_Entregador")
                    Else
                        .CdEntregador = Nothing
                    End If

                    If drEntregador("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drEntregador("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If drEntregador("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drEntregador("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If


                    If drEntregador("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = drEntregador("Cd_Pessoa")
                    Else
                        .CdPessoa = 0
                    End If
                    If drEntregador("Nm_Entregador") IsNot DBNull.Value Then
                        .NmEntregador = drEntregador("Nm_Entregador")
                    Else
                        .NmEntregador = String.Empty
                    End If
                    If drEntregador("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = drEntregador("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If drEntregador("Cd_EpCob") IsNot DBNull.Value Then
                        .CdEpCob = drEntregador("Cd_EpCob")
                    Else
                        .CdEpCob = String.Empty
                    End If
                    If drEntregador("Cd_Ep") IsNot DBNull.Value Then
                        .CdEp = drEntregador("Cd_Ep")
                    Else
                        .CdEp = String.Empty
                    End If
                    If drEntregador("Cd_IEstRg") IsNot DBNull.Value Then
                        .CdIEstRg = drEntregador("Cd_IEstRg")
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If drEntregador("Cd_Telefone") IsNot DBNull.Value Then
                        .CdTelefone = drEntregador("Cd_Telefone")
                    Else
                        .CdTelefone = String.Empty
                    End If
                    If drEntregador("No_TipoPessoa") IsNot DBNull.Value Then
                        .NoTipoPessoa = drEntregador("No_TipoPessoa")
                    Else
                        .NoTipoPessoa = String.Empty
                    End If
                    If drEntregador("Dt_FundNasc") IsNot DBNull.Value Then
                        .DtFundNasc = drEntregador("Dt_FundNasc")
                    Else
                        .DtFundNasc = String.Empty
                    End If
                    If drEntregador("Nm_Fantasia") IsNot DBNull.Value Then
                        .NmFantasia = drEntregador("Nm_Fantasia")
                    Else
                        .NmFantasia = String.Empty
                    End If
                    If drEntregador("Nm_Filiacao") IsNot DBNull.Value Then
                        .NmFiliacao = drEntregador("Nm_Filiacao")
                    Else
                        .NmFiliacao = String.Empty
                    End If
                    If drEntregador("Fl_IssRetido") IsNot DBNull.Value Then
                        .FlIssRetido = drEntregador("Fl_IssRetido")
                    Else
                        .FlIssRetido = String.Empty
                    End If
                    If drEntregador("No_Imovel") IsNot DBNull.Value Then
                        .NoImovel = drEntregador("No_Imovel")
                    Else
                        .NoImovel = String.Empty
                    End If
                    If drEntregador("Ds_ComplementoCob") IsNot DBNull.Value Then
                        .DsComplementoCob = drEntregador("Ds_ComplementoCob")
                    Else
                        .DsComplementoCob = String.Empty
                    End If
                    If drEntregador("No_ImovelCob") IsNot DBNull.Value Then
                        .NoImovelCob = drEntregador("No_ImovelCob")
                    Else
                        .NoImovelCob = String.Empty
                    End If
                    If drEntregador("Cd_Bairro") IsNot DBNull.Value Then
                        .CdBairro = drEntregador("Cd_Bairro")
                    Else
                        .CdBairro = String.Empty
                    End If
                    If drEntregador("Nm_LogradouroCob") IsNot DBNull.Value Then
                        .NmLogradouroCob = drEntregador("Nm_LogradouroCob")
                    Else
                        .NmLogradouroCob = String.Empty
                    End If
                    If drEntregador("Nm_Logradouro") IsNot DBNull.Value Then
                        .NmLogradouro = drEntregador("Nm_Logradouro")
                    Else
                        .NmLogradouro = String.Empty
                    End If
                    If drEntregador("Cd_BairroCob") IsNot DBNull.Value Then
                        .CdBairroCob = drEntregador("Cd_BairroCob")
                    Else
                        .CdBairroCob = String.Empty
                    End If
                    If drEntregador("Cd_CidadeCob") IsNot DBNull.Value Then
                        .CdCidadeCob = drEntregador("Cd_CidadeCob")
                    Else
                        .CdCidadeCob = String.Empty
                    End If
                    If drEntregador("Cd_UfCob") IsNot DBNull.Value Then
                        .CdUfCob = drEntregador("Cd_UfCob")
                    Else
                        .CdUfCob = String.Empty
                    End If
                    If drEntregador("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = drEntregador("Cd_UF")
                    Else
                        .CdUF = String.Empty
                    End If
                    If drEntregador("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = drEntregador("Cd_Cidade")
                    Else
                        .CdCidade = String.Empty
                    End If
                    If drEntregador("Dt_Inclusao") IsNot DBNull.Value Then
                        .DtInclusao = drEntregador("Dt_Inclusao")
                    Else
                        .DtInclusao = String.Empty
                    End If
                    If drEntregador("Cd_IMunicipal") IsNot DBNull.Value Then
                        .CdIMunicipal = drEntregador("Cd_IMunicipal")
                    Else
                        .CdIMunicipal = String.Empty
                    End If
                    If drEntregador("Ds_Complemento") IsNot DBNull.Value Then
                        .DsComplemento = drEntregador("Ds_Complemento")
                    Else
                        .DsComplemento = String.Empty
                    End If
                    If drEntregador("No_ChecksumPAF") IsNot DBNull.Value Then
                        .NoChecksumPAF = drEntregador("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = String.Empty
                    End If
                    If drEntregador("Nm_GrupoCliente") IsNot DBNull.Value Then
                        .NmGrupoCliente = drEntregador("Nm_GrupoCliente")
                    Else
                        .NmGrupoCliente = String.Empty
                    End If
                    If drEntregador("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = drEntregador("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If
                    If drEntregador("Ds_SiglaUFCob") IsNot DBNull.Value Then
                        .DsSiglaUFCob = drEntregador("Ds_SiglaUFCob")
                    Else
                        .DsSiglaUFCob = String.Empty
                    End If
                    If drEntregador("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = drEntregador("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If
                    If drEntregador("Nm_CidadeCob") IsNot DBNull.Value Then
                        .NmCidadeCob = drEntregador("Nm_CidadeCob")
                    Else
                        .NmCidadeCob = String.Empty
                    End If
                    If drEntregador("Nm_Bairro") IsNot DBNull.Value Then
                        .NmBairro = drEntregador("Nm_Bairro")
                    Else
                        .NmBairro = String.Empty
                    End If
                    If drEntregador("Nm_BairroCob") IsNot DBNull.Value Then
                        .NmBairroCob = drEntregador("Nm_BairroCob")
                    Else
                        .NmBairroCob = String.Empty
                    End If
                    If drEntregador("Cd_TipoLogradouro") IsNot DBNull.Value Then
                        .CdTipoLogradouro = drEntregador("Cd_TipoLogradouro")
                    Else
                        .CdTipoLogradouro = String.Empty
                    End If
                    If drEntregador("Cd_TipoLogradouroCob") IsNot DBNull.Value Then
                        .CdTipoLogradouroCob = drEntregador("Cd_TipoLogradouroCob")
                    Else
                        .CdTipoLogradouroCob = String.Empty
                    End If

                    ' Same 0 fallback for No_CheckSum as elsewhere.
                    If drEntregador("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drEntregador("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Only the first matching row becomes the result; further rows remain unread.
                Objeto = NovoEntregadorBO

            End If

        Catch ex As Exception
            ' O erro de enviar um erro (exceção) e não um retorno de ErroGenericoException
            ' é que não permite fazer tratamento deste no web services, pois a exceção é 
            ' filtrada no métdo Invoke do Dispatcher do web server
            ' deste forma é impossível tratar o erro no web services uma vez que não é possível 
            ' definir uma classe de exceção no web services - Otimizar para um fim anterior

            Throw ex
        Finally
            ' Executando comando que fecha a conexão corrente
            BDados.FecharConexao()
            ' Fechando leitor para liberar a conexão para uso em outras telas
            If Not drEntregador Is Nothing Then
                ' The reader is closed whether or not a row was found.
                drEntregador.Close()
            End If
        End Try

        ' Nothing when no Entregador matches both keys.
        Return Objeto

    End Function

#End Region

End Class
