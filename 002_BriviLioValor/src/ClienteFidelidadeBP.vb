' Manages loyalty customers. Reads go through the IClienteFidelidadeDAL made by FabricaDeDados,
' and each reader row is copied column by column into a ClienteFidelidadeBO, with database nulls
' turned into 0, String.Empty, False or Nothing. Public methods open the shared BancoDeDados, run
' _acessoPermitido and close the connection in Finally; the Friend _consultar and _obter variants
' neither open nor close it, so they expect a caller that already holds it open. Writes reopen the
' connection inside a RequiresNew TransactionScope, bind each BO to it with DefinirBDados and call
' the BO's own _salvar, _incluir, _alterar or _excluir. Incluir and Alterar also write a ClienteBO
' row for each company returned by EmpresaUsuariaBP inside the same scope, then create an external
' user through Controlador.UsuarioExternoBP once the scope is done.
Imports BriviLio.Valor.Comum
Imports System.Transactions

Public Class ClienteFidelidadeBP

    ''' <summary>
    ''' Connection wrapper used by every method of this class and handed to each BO it reads or
    ''' writes; it stays Nothing when the public constructor receives a module outside its Select
    ''' Case.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Identity passed to Contexto._obterUsuario in the permission check and to the
    ''' EmpresaUsuariaBP built by _empresaUsuariaBP.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    Public Event AndamentoClienteFidelidade(DsAndamento As String)


#Region "Construtores"

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module and a user or, inside the
    ''' assembly, with an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ClienteFidelidadeBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each of the eleven listed modules gets a BancoDeDados created with the same module value
        ' and an empty second argument; any other value creates none and leaves _BDados as
        ' Nothing.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.DOMINIO_ACESSOSISTEMA
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.DOMINIO_ACESSOSISTEMA, "")
            Case Enumerador.ModuloSistema.FRENTE_CAIXA
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FRENTE_CAIXA, "")
            Case Enumerador.ModuloSistema.GERENCIAMENTO_VENDA_AUTOMOTIVO
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.GERENCIAMENTO_VENDA_AUTOMOTIVO, "")
            Case Enumerador.ModuloSistema.GERENCIAMENTO_VENDA_FARMACIA
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.GERENCIAMENTO_VENDA_FARMACIA, "")
            Case Enumerador.ModuloSistema.GERENCIAMENTO_VENDA_DEFAULT
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.GERENCIAMENTO_VENDA_DEFAULT, "")
            Case Enumerador.ModuloSistema.TSERVIDOR
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.TSERVIDOR, "")
            Case Enumerador.ModuloSistema.DFE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.DFE, "")
            Case Enumerador.ModuloSistema.CONTROLADOR
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CONTROLADOR, "")
            Case Enumerador.ModuloSistema.APPCONTAEMPRESA
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.APPCONTAEMPRESA, "")
            Case Enumerador.ModuloSistema.APPCONTAOBRA
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.APPCONTAOBRA, "")
            Case Enumerador.ModuloSistema.PAINELADMINISTRATIVO
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PAINELADMINISTRATIVO, "")
        End Select
        ' The user is stored whatever module was given, including the case where no BancoDeDados
        ' was created.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados already owned by another component, so both issue their commands
    ''' through the same wrapper and the same open connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Every method reads the connection through this property rather than the field, so the object
    ''' set by either constructor is the one used.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

#End Region


#Region "metodo da classe"
    ''' <summary>
    ''' Consultar das ClienteFidelidades que atendam as condições passadas por parametros
    ''' </summary>
    '''<param name="CdClienteFidelidade">Código do operador da ClienteFidelidade</param>
    '''<param name="CdGrupoCliente">Código da EMpresa do sistema</param>
    '''<param name="NmClienteFidelidade">Nome da operador da ClienteFidelidade</param>
    ''' <returns>Coleção de ClienteFidelidadeVO</returns>
    ''' <remarks></remarks>
    Public Function Consultar(Optional CdClienteFidelidade As Int32 = 0, Optional CdGrupoCliente As Int32 = 0, Optional NmClienteFidelidade As String = "", Optional CdCgcCpf As String = "", Optional CdTelefone As String = "") As List(Of ClienteFidelidadeBO)
        ' Filters default to 0 or empty and are passed unchanged to the DAL, which decides how
        ' each one narrows the query; when no row matches the result is an empty list, never
        ' Nothing.
        Dim ClienteFidelidadeDAL As IClienteFidelidadeDAL = FabricaDeDados.FabricarClienteFidelidadeDAL
        Dim Resultado As Common.DbDataReader = Nothing
        Dim ListaDeClienteFidelidades As New List(Of ClienteFidelidadeBO)

        Try

            ' Opened before the permission check because _acessoPermitido hands BDados to
            ' Contexto._obterUsuario; if the check throws, Finally still closes the connection.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Resultado = ClienteFidelidadeDAL._consultar(BDados, CdClienteFidelidade, CdGrupoCliente, NmClienteFidelidade, CdCgcCpf, CdTelefone)
            ' Each row becomes a new ClienteFidelidadeBO bound to this BDados, and all rows are
            ' read before the reader and connection are closed, so the list is complete once
            ' returned.
            While Resultado.Read
                Dim ClienteFidelidade As New ClienteFidelidadeBO(BDados)

                With ClienteFidelidade
                    ' Every column is tested against DBNull before assignment so that null values
                    ' never reach the BO properties; numeric codes fall back to 0, texts to
                    ' String.Empty, the flag to False and the picture to Nothing.
                    If Resultado("Cd_ClienteFidelidade") IsNot DBNull.Value Then
                        .CdClienteFidelidade = Resultado("Cd_ClienteFidelidade")
                    Else
                        .CdClienteFidelidade = 0
                    End If
                    If Resultado("Cd_GrupoCliente") IsNot DBNull.Value Then
                        .CdGrupoCliente = Resultado("Cd_GrupoCliente")
                    Else
                        .CdGrupoCliente = 0
                    End If
                    If Resultado("Ds_CriptoSenha") IsNot DBNull.Value Then
                        .DsCriptoSenha = Resultado("Ds_CriptoSenha")
                    Else
                        .DsCriptoSenha = String.Empty
                    End If
                    If Resultado("Ds_Email") IsNot DBNull.Value Then
                        .DsEmail = Resultado("Ds_Email")
                    Else
                        .DsEmail = String.Empty
                    End If
                    If Resultado("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = Resultado("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Resultado("Nm_Pessoa") IsNot DBNull.Value Then
                        .NmPessoa = Resultado("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If
                    ' From Cd_Pessoa on, code columns such as Cd_Cidade, Cd_UF and Cd_Bairro fall
                    ' back to String.Empty instead of 0; the declared type of each BO property
                    ' decides how that value is converted.
                    If Resultado("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = Resultado("Cd_Pessoa")
                    Else
                        .CdPessoa = String.Empty
                    End If
                    If Resultado("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = Resultado("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If Resultado("Cd_IEstRg") IsNot DBNull.Value Then
                        .CdIEstRg = Resultado("Cd_IEstRg")
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If Resultado("Dt_fundNasc") IsNot DBNull.Value Then
                        .DtfundNasc = Resultado("Dt_fundNasc")
                    Else
                        .DtfundNasc = String.Empty
                    End If
                    If Resultado("Cd_Telefone") IsNot DBNull.Value Then
                        .CdTelefone = Resultado("Cd_Telefone")
                    Else
                        .CdTelefone = String.Empty
                    End If
                    If Resultado("Cd_TipoLogradouro") IsNot DBNull.Value Then
                        .CdTipoLogradouro = Resultado("Cd_TipoLogradouro")
                    Else
                        .CdTipoLogradouro = String.Empty
                    End If
                    If Resultado("Nm_TipoLogradouro") IsNot DBNull.Value Then
                        .NmTipoLogradouro = Resultado("Nm_TipoLogradouro")
                    Else
                        .NmTipoLogradouro = String.Empty
                    End If
                    If Resultado("Nm_Logradouro") IsNot DBNull.Value Then
                        .NmLogradouro = Resultado("Nm_Logradouro")
                    Else
                        .NmLogradouro = String.Empty
                    End If
                    If Resultado("No_Imovel") IsNot DBNull.Value Then
                        .NoImovel = Resultado("No_Imovel")
                    Else
                        .NoImovel = String.Empty
                    End If
                    If Resultado("Ds_Complemento") IsNot DBNull.Value Then
                        .DsComplemento = Resultado("Ds_Complemento")
                    Else
                        .DsComplemento = String.Empty
                    End If
                    If Resultado("Cd_Ep") IsNot DBNull.Value Then
                        .CdEp = Resultado("Cd_Ep")
                    Else
                        .CdEp = String.Empty
                    End If
                    If Resultado("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = Resultado("Cd_Cidade")
                    Else
                        .CdCidade = String.Empty
                    End If
                    If Resultado("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = Resultado("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If
                    If Resultado("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = Resultado("Cd_UF")
                    Else
                        .CdUF = String.Empty
                    End If
                    If Resultado("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = Resultado("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If
                    If Resultado("Cd_Bairro") IsNot DBNull.Value Then
                        .CdBairro = Resultado("Cd_Bairro")
                    Else
                        .CdBairro = String.Empty
                    End If
                    If Resultado("Nm_Bairro") IsNot DBNull.Value Then
                        .NmBairro = Resultado("Nm_Bairro")
                    Else
                        .NmBairro = String.Empty
                    End If
                    If Resultado("No_TipoPessoa") IsNot DBNull.Value Then
                        .NoTipoPessoa = Resultado("No_TipoPessoa")
                    Else
                        .NoTipoPessoa = String.Empty
                    End If
                    If Resultado("Nm_GrupoCliente") IsNot DBNull.Value Then
                        .NmGrupoCliente = Resultado("Nm_GrupoCliente")
                    Else
                        .NmGrupoCliente = String.Empty
                    End If
                    ' The picture is read as raw bytes: DirectCast needs the provider to return a
                    ' Byte() for this column and throws InvalidCastException for any other type,
                    ' while a null leaves ImClienteFidelidade as Nothing.
                    If Resultado("Im_ClienteFidelidade") IsNot DBNull.Value Then
                        .ImClienteFidelidade = DirectCast(Resultado("Im_ClienteFidelidade"), Byte())
                    Else
                        .ImClienteFidelidade = Nothing
                    End If
                    ' NoCheckSum is copied as stored, with 0 for a null column; nothing here
                    ' computes or checks it.
                    If Resultado("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = Resultado("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Rows are added in the order the DAL returns them.
                ListaDeClienteFidelidades.Add(ClienteFidelidade)
            End While
        Catch ex As Exception

            Throw ex

        Finally
            ' Runs on success and after any exception, so this method never leaves the connection
            ' it opened still open; the reader is closed right after.
            BDados.FecharConexao()
            If Resultado IsNot Nothing Then
                Resultado.Close()
            End If
        End Try

        Return ListaDeClienteFidelidades

    End Function


    ''' <summary>
    ''' Consultar das ClienteFidelidades que atendam as condições passadas por parametros
    ''' </summary>
    '''<param name="CdClienteFidelidade">Código do operador da ClienteFidelidade</param>
    ''' <returns>Coleção de ClienteFidelidadeVO</returns>
    ''' <remarks></remarks>
    Public Function Obter(Optional CdClienteFidelidade As Int32 = 0, Optional CdCgcCpf As String = "") As ClienteFidelidadeBO

        ' At least one key is required: CdClienteFidelidade 0 together with an empty CdCgcCpf
        ' throws before any connection is opened; otherwise both values go to the DAL, which
        ' decides how they are matched.
        If CdClienteFidelidade = 0 AndAlso CdCgcCpf = String.Empty Then
            Throw New Exception("Erro na consulta da ClienteFidelidade, não foi informado o código para pesquisa")
        End If

        Dim ClienteFidelidadeDAL As IClienteFidelidadeDAL = FabricaDeDados.FabricarClienteFidelidadeDAL
        Dim Resultado As Common.DbDataReader = Nothing
        Dim ClienteFidelidadeVOEncontrada As ClienteFidelidadeBO = Nothing

        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The DAL receives both keys at once; for example Obter(0, document) sends code 0 and
            ' the filled document.
            Resultado = ClienteFidelidadeDAL._obter(BDados, CdClienteFidelidade, CdCgcCpf)
            ' Only the first row is mapped and any further rows are ignored; when the DAL returns
            ' no row the method returns Nothing, so callers must test for it.
            If Resultado.Read Then

                Dim ClienteFidelidade As New ClienteFidelidadeBO(BDados)
                With ClienteFidelidade
                    ' Same column mapping and null defaults as Consultar; a column added to the BO
                    ' must be added to each copy of this mapping in the class.
                    If Resultado("Cd_ClienteFidelidade") IsNot DBNull.Value Then
                        .CdClienteFidelidade = Resultado("Cd_ClienteFidelidade")
                    Else
                        .CdClienteFidelidade = 0
                    End If
                    If Resultado("Cd_GrupoCliente") IsNot DBNull.Value Then
                        .CdGrupoCliente = Resultado("Cd_GrupoCliente")
                    Else
                        .CdGrupoCliente = 0
                    End If
                    If Resultado("Ds_CriptoSenha") IsNot DBNull.Value Then
                        .DsCriptoSenha = Resultado("Ds_CriptoSenha")
                    Else
                        .DsCriptoSenha = String.Empty
                    End If
                    If Resultado("Ds_Email") IsNot DBNull.Value Then
                        .DsEmail = Resultado("Ds_Email")
                    Else
                        .DsEmail = String.Empty
                    End If
                    If Resultado("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = Resultado("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Resultado("Nm_Pessoa") IsNot DBNull.Value Then
                        .NmPessoa = Resultado("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If Resultado("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = Resultado("Cd_Pessoa")
                    Else
                        .CdPessoa = String.Empty
                    End If
                    If Resultado("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = Resultado("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If Resultado("Cd_IEstRg") IsNot DBNull.Value Then
                        .CdIEstRg = Resultado("Cd_IEstRg")
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If Resultado("Dt_fundNasc") IsNot DBNull.Value Then
                        .DtfundNasc = Resultado("Dt_fundNasc")
                    Else
                        .DtfundNasc = String.Empty
                    End If
                    If Resultado("Cd_Telefone") IsNot DBNull.Value Then
                        .CdTelefone = Resultado("Cd_Telefone")
                    Else
                        .CdTelefone = String.Empty
                    End If
                    If Resultado("Cd_TipoLogradouro") IsNot DBNull.Value Then
                        .CdTipoLogradouro = Resultado("Cd_TipoLogradouro")
                    Else
                        .CdTipoLogradouro = String.Empty
                    End If
                    If Resultado("Nm_TipoLogradouro") IsNot DBNull.Value Then
                        .NmTipoLogradouro = Resultado("Nm_TipoLogradouro")
                    Else
                        .NmTipoLogradouro = String.Empty
                    End If
                    If Resultado("Nm_Logradouro") IsNot DBNull.Value Then
                        .NmLogradouro = Resultado("Nm_Logradouro")
                    Else
                        .NmLogradouro = String.Empty
                    End If
                    If Resultado("No_Imovel") IsNot DBNull.Value Then
                        .NoImovel = Resultado("No_Imovel")
                    Else
                        .NoImovel = String.Empty
                    End If
                    If Resultado("Ds_Complemento") IsNot DBNull.Value Then
                        .DsComplemento = Resultado("Ds_Complemento")
                    Else
                        .DsComplemento = String.Empty
                    End If
                    If Resultado("Cd_Ep") IsNot DBNull.Value Then
                        .CdEp = Resultado("Cd_Ep")
                    Else
                        .CdEp = String.Empty
                    End If
                    If Resultado("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = Resultado("Cd_Cidade")
                    Else
                        .CdCidade = String.Empty
                    End If
                    If Resultado("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = Resultado("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If
                    If Resultado("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = Resultado("Cd_UF")
                    Else
                        .CdUF = String.Empty
                    End If
                    If Resultado("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = Resultado("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If
                    If Resultado("Cd_Bairro") IsNot DBNull.Value Then
                        .CdBairro = Resultado("Cd_Bairro")
                    Else
                        .CdBairro = String.Empty
                    End If
                    If Resultado("Nm_Bairro") IsNot DBNull.Value Then
                        .NmBairro = Resultado("Nm_Bairro")
                    Else
                        .NmBairro = String.Empty
                    End If
                    If Resultado("No_TipoPessoa") IsNot DBNull.Value Then
                        .NoTipoPessoa = Resultado("No_TipoPessoa")
                    Else
                        .NoTipoPessoa = String.Empty
                    End If
                    If Resultado("Nm_GrupoCliente") IsNot DBNull.Value Then
                        .NmGrupoCliente = Resultado("Nm_GrupoCliente")
                    Else
                        .NmGrupoCliente = String.Empty
                    End If
                    If Resultado("Im_ClienteFidelidade") IsNot DBNull.Value Then
                        .ImClienteFidelidade = DirectCast(Resultado("Im_ClienteFidelidade"), Byte())
                    Else
                        .ImClienteFidelidade = Nothing
                    End If
                    If Resultado("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = Resultado("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ClienteFidelidadeVOEncontrada = ClienteFidelidade
            End If
        Catch ex As Exception

            Throw ex

        Finally
            ' The connection is closed even when the key check passed but the read or the
            ' permission check failed.
            BDados.FecharConexao()
            If Resultado IsNot Nothing Then
                Resultado.Close()
                ' Clearing the variable keeps the reader from being reused after it has been
                ' closed.
                Resultado = Nothing
            End If
        End Try

        Return ClienteFidelidadeVOEncontrada

    End Function

    ''' <summary>
    ''' Consultar das ClienteFidelidades que atendam as condições passadas por parametros
    ''' </summary>
    '''<param name="CdClienteFidelidade">Código do operador da ClienteFidelidade</param>
    ''' <returns>Coleção de ClienteFidelidadeVO</returns>
    ''' <remarks></remarks>
    Friend Function _consultar(Optional CdClienteFidelidade As Int32 = 0, Optional CdGrupoCliente As Int32 = 0, Optional NmClienteFidelidade As String = "", Optional CdCgcCpf As String = "", Optional CdTelefone As String = "") As List(Of ClienteFidelidadeBO)


        ' Same query and mapping as Consultar but without AbrirConexao or FecharConexao: the
        ' caller must already have BDados open, and the connection stays open afterwards for the
        ' caller's next steps, such as work inside its own TransactionScope.
        Dim ClienteFidelidadeDAL As IClienteFidelidadeDAL = FabricaDeDados.FabricarClienteFidelidadeDAL
        Dim Resultado As Common.DbDataReader = Nothing
        Dim ListaDeClienteFidelidades As New List(Of ClienteFidelidadeBO)

        Try
            ' The permission check still runs, using the caller's open connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The filters follow the same rules as in Consultar and are passed to the same DAL
            ' method.
            Resultado = ClienteFidelidadeDAL._consultar(BDados, CdClienteFidelidade, CdGrupoCliente, NmClienteFidelidade, CdCgcCpf, CdTelefone)


            While Resultado.Read
                Dim ClienteFidelidade As New ClienteFidelidadeBO(BDados)
                With ClienteFidelidade
                    If Resultado("Cd_ClienteFidelidade") IsNot DBNull.Value Then
                        .CdClienteFidelidade = Resultado("Cd_ClienteFidelidade")
                    Else
                        .CdClienteFidelidade = 0
                    End If
                    If Resultado("Cd_GrupoCliente") IsNot DBNull.Value Then
                        .CdGrupoCliente = Resultado("Cd_GrupoCliente")
                    Else
                        .CdGrupoCliente = 0
                    End If
                    If Resultado("Ds_CriptoSenha") IsNot DBNull.Value Then
                        .DsCriptoSenha = Resultado("Ds_CriptoSenha")
                    Else
                        .DsCriptoSenha = String.Empty
                    End If
                    If Resultado("Ds_Email") IsNot DBNull.Value Then
                        .DsEmail = Resultado("Ds_Email")
                    Else
                        .DsEmail = String.Empty
                    End If
                    If Resultado("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = Resultado("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Resultado("Nm_Pessoa") IsNot DBNull.Value Then
                        .NmPessoa = Resultado("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If Resultado("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = Resultado("Cd_Pessoa")
                    Else
                        .CdPessoa = String.Empty
                    End If
                    If Resultado("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = Resultado("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If Resultado("Cd_IEstRg") IsNot DBNull.Value Then
                        .CdIEstRg = Resultado("Cd_IEstRg")
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If Resultado("Dt_fundNasc") IsNot DBNull.Value Then
                        .DtfundNasc = Resultado("Dt_fundNasc")
                    Else
                        .DtfundNasc = String.Empty
                    End If
                    If Resultado("Cd_Telefone") IsNot DBNull.Value Then
                        .CdTelefone = Resultado("Cd_Telefone")
                    Else
                        .CdTelefone = String.Empty
                    End If
                    If Resultado("Cd_TipoLogradouro") IsNot DBNull.Value Then
                        .CdTipoLogradouro = Resultado("Cd_TipoLogradouro")
                    Else
                        .CdTipoLogradouro = String.Empty
                    End If
                    If Resultado("Nm_TipoLogradouro") IsNot DBNull.Value Then
                        .NmTipoLogradouro = Resultado("Nm_TipoLogradouro")
                    Else
                        .NmTipoLogradouro = String.Empty
                    End If
                    If Resultado("Nm_Logradouro") IsNot DBNull.Value Then
                        .NmLogradouro = Resultado("Nm_Logradouro")
                    Else
                        .NmLogradouro = String.Empty
                    End If
                    If Resultado("No_Imovel") IsNot DBNull.Value Then
                        .NoImovel = Resultado("No_Imovel")
                    Else
                        .NoImovel = String.Empty
                    End If
                    If Resultado("Ds_Complemento") IsNot DBNull.Value Then
                        .DsComplemento = Resultado("Ds_Complemento")
                    Else
                        .DsComplemento = String.Empty
                    End If
                    If Resultado("Cd_Ep") IsNot DBNull.Value Then
                        .CdEp = Resultado("Cd_Ep")
                    Else
                        .CdEp = String.Empty
                    End If
                    If Resultado("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = Resultado("Cd_Cidade")
                    Else
                        .CdCidade = String.Empty
                    End If
                    If Resultado("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = Resultado("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If
                    If Resultado("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = Resultado("Cd_UF")
                    Else
                        .CdUF = String.Empty
                    End If
                    If Resultado("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = Resultado("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If
                    If Resultado("Cd_Bairro") IsNot DBNull.Value Then
                        .CdBairro = Resultado("Cd_Bairro")
                    Else
                        .CdBairro = String.Empty
                    End If
                    If Resultado("Nm_Bairro") IsNot DBNull.Value Then
                        .NmBairro = Resultado("Nm_Bairro")
                    Else
                        .NmBairro = String.Empty
                    End If
                    If Resultado("No_TipoPessoa") IsNot DBNull.Value Then
                        .NoTipoPessoa = Resultado("No_TipoPessoa")
                    Else
                        .NoTipoPessoa = String.Empty
                    End If
                    If Resultado("Nm_GrupoCliente") IsNot DBNull.Value Then
                        .NmGrupoCliente = Resultado("Nm_GrupoCliente")
                    Else
                        .NmGrupoCliente = String.Empty
                    End If
                    If Resultado("Im_ClienteFidelidade") IsNot DBNull.Value Then
                        .ImClienteFidelidade = DirectCast(Resultado("Im_ClienteFidelidade"), Byte())
                    Else
                        .ImClienteFidelidade = Nothing
                    End If
                    If Resultado("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = Resultado("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With


                ListaDeClienteFidelidades.Add(ClienteFidelidade)
            End While

        Catch ex As Exception

            Throw ex

        Finally
            ' Only the reader is closed here, because the connection belongs to the caller.
            If Resultado IsNot Nothing Then
                Resultado.Close()
            End If
        End Try

        Return ListaDeClienteFidelidades

    End Function

    ''' <summary>
    ''' Consultar das ClienteFidelidades que atendam as condições passadas por parametros
    ''' </summary>
    '''<param name="CdClienteFidelidade">Código da ClienteFidelidade</param>
    ''' <returns>ClienteFidelidadeVO preenchida com dados da ClienteFidelidade</returns>
    ''' <remarks></remarks>
    Friend Function _obter(ByRef CdClienteFidelidade As Int32) As ClienteFidelidadeBO

        ' Only the numeric code is accepted here, and 0 throws before the DAL is reached.
        If CdClienteFidelidade = 0 Then
            Throw New Exception("Erro na consulta da ClienteFidelidade, não foi informado o código para pesquisa")
        End If

        Dim ClienteFidelidadeDAL As IClienteFidelidadeDAL = FabricaDeDados.FabricarClienteFidelidadeDAL
        Dim Resultado As Common.DbDataReader = Nothing
        Dim ClienteFidelidadeVOEncontrada As ClienteFidelidadeBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The CPF/CNPJ argument of the DAL call is always String.Empty, so this variant looks
            ' up by code alone.
            Resultado = ClienteFidelidadeDAL._obter(BDados, CdClienteFidelidade, String.Empty)
            ' As in Obter, only the first row counts and Nothing is returned when there is none.
            If Resultado.Read Then

                Dim ClienteFidelidade As New ClienteFidelidadeBO(BDados)
                With ClienteFidelidade
                    If Resultado("Cd_ClienteFidelidade") IsNot DBNull.Value Then
                        .CdClienteFidelidade = Resultado("Cd_ClienteFidelidade")
                    Else
                        .CdClienteFidelidade = 0
                    End If
                    If Resultado("Cd_GrupoCliente") IsNot DBNull.Value Then
                        .CdGrupoCliente = Resultado("Cd_GrupoCliente")
                    Else
                        .CdGrupoCliente = 0
                    End If
                    If Resultado("Ds_CriptoSenha") IsNot DBNull.Value Then
                        .DsCriptoSenha = Resultado("Ds_CriptoSenha")
                    Else
                        .DsCriptoSenha = String.Empty
                    End If
                    If Resultado("Ds_Email") IsNot DBNull.Value Then
                        .DsEmail = Resultado("Ds_Email")
                    Else
                        .DsEmail = String.Empty
                    End If
                    If Resultado("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = Resultado("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Resultado("Nm_Pessoa") IsNot DBNull.Value Then
                        .NmPessoa = Resultado("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If Resultado("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = Resultado("Cd_Pessoa")
                    Else
                        .CdPessoa = String.Empty
                    End If
                    If Resultado("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = Resultado("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If Resultado("Cd_IEstRg") IsNot DBNull.Value Then
                        .CdIEstRg = Resultado("Cd_IEstRg")
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If Resultado("Dt_fundNasc") IsNot DBNull.Value Then
                        .DtfundNasc = Resultado("Dt_fundNasc")
                    Else
                        .DtfundNasc = String.Empty
                    End If
                    If Resultado("Cd_Telefone") IsNot DBNull.Value Then
                        .CdTelefone = Resultado("Cd_Telefone")
                    Else
                        .CdTelefone = String.Empty
                    End If
                    If Resultado("Cd_TipoLogradouro") IsNot DBNull.Value Then
                        .CdTipoLogradouro = Resultado("Cd_TipoLogradouro")
                    Else
                        .CdTipoLogradouro = String.Empty
                    End If
                    If Resultado("Nm_TipoLogradouro") IsNot DBNull.Value Then
                        .NmTipoLogradouro = Resultado("Nm_TipoLogradouro")
                    Else
                        .NmTipoLogradouro = String.Empty
                    End If
                    If Resultado("Nm_Logradouro") IsNot DBNull.Value Then
                        .NmLogradouro = Resultado("Nm_Logradouro")
                    Else
                        .NmLogradouro = String.Empty
                    End If
                    If Resultado("No_Imovel") IsNot DBNull.Value Then
                        .NoImovel = Resultado("No_Imovel")
                    Else
                        .NoImovel = String.Empty
                    End If
                    If Resultado("Ds_Complemento") IsNot DBNull.Value Then
                        .DsComplemento = Resultado("Ds_Complemento")
                    Else
                        .DsComplemento = String.Empty
                    End If
                    If Resultado("Cd_Ep") IsNot DBNull.Value Then
                        .CdEp = Resultado("Cd_Ep")
                    Else
                        .CdEp = String.Empty
                    End If
                    If Resultado("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = Resultado("Cd_Cidade")
                    Else
                        .CdCidade = String.Empty
                    End If
                    If Resultado("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = Resultado("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If
                    If Resultado("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = Resultado("Cd_UF")
                    Else
                        .CdUF = String.Empty
                    End If
                    If Resultado("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = Resultado("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If
                    If Resultado("Cd_Bairro") IsNot DBNull.Value Then
                        .CdBairro = Resultado("Cd_Bairro")
                    Else
                        .CdBairro = String.Empty
                    End If
                    If Resultado("Nm_Bairro") IsNot DBNull.Value Then
                        .NmBairro = Resultado("Nm_Bairro")
                    Else
                        .NmBairro = String.Empty
                    End If
                    If Resultado("No_TipoPessoa") IsNot DBNull.Value Then
                        .NoTipoPessoa = Resultado("No_TipoPessoa")
                    Else
                        .NoTipoPessoa = String.Empty
                    End If
                    If Resultado("Nm_GrupoCliente") IsNot DBNull.Value Then
                        .NmGrupoCliente = Resultado("Nm_GrupoCliente")
                    Else
                        .NmGrupoCliente = String.Empty
                    End If
                    If Resultado("Im_ClienteFidelidade") IsNot DBNull.Value Then
                        .ImClienteFidelidade = DirectCast(Resultado("Im_ClienteFidelidade"), Byte())
                    Else
                        .ImClienteFidelidade = Nothing
                    End If
                    If Resultado("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = Resultado("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ClienteFidelidadeVOEncontrada = ClienteFidelidade
            End If
        Catch ex As Exception

            Throw ex

        Finally

            ' The caller's connection is left open; only the reader is released.
            If Resultado IsNot Nothing Then
                Resultado.Close()
                Resultado = Nothing
            End If
        End Try

        Return ClienteFidelidadeVOEncontrada

    End Function

    ''' <summary>
    ''' Salvar uma coleção de objetos ClienteFidelidadeVO que foram atualizados 
    ''' </summary>
    ''' <param name="ClienteFidelidadeBO">Coleção de objetos ClienteFidelidadeVO que seram salvos</param>
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef ClienteFidelidadeBO As List(Of ClienteFidelidadeBO))

        Try

            ' The connection is opened only for the permission check and closed before the
            ' TransactionScope starts; it is then reopened inside the scope so that the work done
            ' through it runs under the new transaction.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            ' RequiresNew starts a transaction separate from any ambient one the caller holds; if
            ' escopo.Complete is not reached, disposing the scope rolls back every item already
            ' saved in the loop.
            Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each Cota As ClienteFidelidadeBO In ClienteFidelidadeBO
                    ' Items whose FoiAtualizado returns False are skipped, so a list with no
                    ' changed item writes nothing.
                    If Cota.FoiAtualizado() Then
                        ' DefinirBDados points each item at this BancoDeDados before _salvar, so
                        ' the save runs on the connection opened inside the scope even when the
                        ' item was loaded elsewhere.
                        Cota.DefinirBDados(BDados)
                        Cota._salvar()
                    End If
                Next
                ' Marks the transaction to commit when the Using block ends; an exception thrown
                ' before this line leaves it uncompleted.
                escopo.Complete()
            End Using
        Catch ex As Exception

            Throw ex

        Finally
            ' Closes the connection reopened inside the scope, also when a save failed.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Salvar um objeto que foi atualizado 
    ''' </summary>
    ''' <param name="ClienteFidelidadeBO">Objeto que foi atualizado</param>
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef ClienteFidelidadeBO As ClienteFidelidadeBO)

        Try

            ' Same open, check and close sequence as the list overload, so the permission lookup
            ' stays outside the transaction.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Unlike the list overload there is no FoiAtualizado test: the object is always
                ' passed to _salvar.
                ClienteFidelidadeBO.DefinirBDados(BDados)
                ClienteFidelidadeBO._salvar()
                escopo.Complete()
            End Using
        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' novo objeto do tipo ClienteFidelidadeBO cadastrar
    ''' </summary>
    ''' <remarks></remarks>
    Public Function Novo() As ClienteFidelidadeBO
        Try
            ' The connection is needed only for the permission check, since nothing is read or
            ' written here.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The new BO is bound to this BDados but not stored; Finally closes the connection
            ' after the return value is built, and the object is persisted later through Incluir.
            Return New ClienteFidelidadeBO(BDados)
        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Alterar um objeto que foi atualizado 
    ''' </summary>
    ''' <param name="ClienteFidelidade">Objeto para ser inserido no banco de dados</param>
    ''' <remarks></remarks>
    Public Function Incluir(ByRef ClienteFidelidade As ClienteFidelidadeBO) As Integer
        Try

            ' Permission is checked on a short-lived connection that is closed before the
            ' transaction begins.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            BDados.FecharConexao()
            Dim novoClienteFidelidade As Integer
            ' Groups the loyalty insert and the per-company client rows, so they commit or roll
            ' back together.
            Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
            BDados.AbrirConexao()
            ClienteFidelidade.DefinirBDados(BDados)
            ' The value returned by _incluir is kept and becomes the method's result.
            novoClienteFidelidade = ClienteFidelidade._incluir()
            ' Runs after _incluir on the same connection and scope, so _salvarCliente copies
            ' values from the object _incluir has just handled; a failure for any company undoes
            ' the loyalty insert too.
            _salvarCliente(ClienteFidelidade)
            escopo.Complete()
            End Using

            ' The external user is kept in the controller's database, which this transaction does
            ' not reach, so it is created once the local rows are committed.
            If Comum.ValidarCampo.RetirarMarcadores(ClienteFidelidade.CdTelefone).Length >= 11 Then


                ' For example, if RetirarMarcadores returns a 13-character string, Substring keeps
                ' its first 11 characters; a 10-character result fails the test above and the user
                ' is created with an empty phone instead.
                Dim DsTelefone As String = Comum.ValidarCampo.RetirarMarcadores(ClienteFidelidade.CdTelefone)
                ' The customer's CdCgcCpf goes to the external user together with
                ' Contexto.IdConexao.
                _criarUsuarioExterno(Contexto.IdConexao, ClienteFidelidade.CdCgcCpf, DsTelefone.Substring(0, 11))

            Else

                ' Phones shorter than 11 characters after RetirarMarcadores are not sent at all.
                _criarUsuarioExterno(Contexto.IdConexao, ClienteFidelidade.CdCgcCpf, "")

            End If

            ' Returned only after the external-user call; if that call throws, the local rows stay
            ' committed while the caller receives the exception instead of the code.
            Return novoClienteFidelidade
        Catch ex As Exception

            Throw ex

        Finally
            ' Closes the connection opened inside the scope, on success and on failure alike.
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Alterar um objeto que foi atualizado 
    ''' </summary>
    ''' <param name="ClienteFidelidade">Objeto que foi atualizado</param>
    ''' <remarks></remarks>
    Public Sub Alterar(ByRef ClienteFidelidade As ClienteFidelidadeBO)

        Try

            ' Permission is checked on a short-lived connection that is closed before the
            ' transaction begins, as in Incluir.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            BDados.FecharConexao()
            ' _alterar and the per-company client rows share one RequiresNew transaction, so both
            ' changes commit or neither does.
            Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
            BDados.AbrirConexao()
            ClienteFidelidade.DefinirBDados(BDados)
            ClienteFidelidade._alterar()
            ' The client rows of every company are written again with the values the loyalty
            ' object holds after _alterar.
            _salvarCliente(ClienteFidelidade)
            escopo.Complete()
            End Using

            ' As in Incluir, the external user is created once the local rows are committed.
            If Comum.ValidarCampo.RetirarMarcadores(ClienteFidelidade.CdTelefone).Length >= 11 Then

                ' Same 11-character cut as in Incluir, applied here to the value returned by
                ' RetirarMarcadores before storing it.
                Dim DsTelefone As String = Comum.ValidarCampo.RetirarMarcadores(ClienteFidelidade.CdTelefone).Substring(0, 11)
                _criarUsuarioExterno(Contexto.IdConexao, ClienteFidelidade.CdCgcCpf, DsTelefone)


            Else

                ' A phone shorter than 11 characters after RetirarMarcadores sends an empty
                ' string.
                _criarUsuarioExterno(Contexto.IdConexao, ClienteFidelidade.CdCgcCpf, "")

            End If

        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Excluir uma coleção de objetos ClienteFidelidadeBO que foram excluidos 
    ''' </summary>
    ''' <param name="ClienteFidelidadeBO">Coleção de objetos ClienteFidelidadeBO que seram excluidos</param>
    '''<param name="IcSincronizando">Informa se está sincronizando o Servidor para não gerar propagação novamente</param>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef ClienteFidelidadeBO As List(Of ClienteFidelidadeBO), Optional IcSincronizando As Boolean = False)

        Try

            ' The connection opened for the permission check is closed before the scope starts and
            ' reopened inside it.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Every item in the list is deleted, with no FoiAtualizado-style filter; all
                ' deletes share the scope, so one failing _excluir undoes the ones before it.
                For Each Cota As ClienteFidelidadeBO In ClienteFidelidadeBO
                    Cota.DefinirBDados(BDados)
                    Cota._excluir()
                Next
                escopo.Complete()
            End Using
        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Excluir um objeto  
    ''' </summary>
    ''' <param name="ClienteFidelidadeBO">Objeto que seram excluidos</param>
    ''' <param name="IcSincronizando">Informa se está sincronizando o Servidor para não gerar propagação novamente</param>
    '''<remarks></remarks>
    Public Sub Excluir(ByRef ClienteFidelidadeBO As ClienteFidelidadeBO, Optional IcSincronizando As Boolean = False)

        Try

            ' Same open, check and close sequence as the list overload, followed by a one-item
            ' transaction.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Binds the object to the connection opened inside the scope before _excluir runs.
                ClienteFidelidadeBO.DefinirBDados(BDados)
                ClienteFidelidadeBO._excluir()

                escopo.Complete()
            End Using
        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Obter um objeto UsuarioVO com user do Sistema.
    ''' </summary>
    Public Function UsuarioSistemaVO() As Comum.UsuarioVO
        ' Built on the first call and cached in _usuarioSistemaVO, then reused for each later
        ' external-user creation made by this instance; its name and password come from
        ' Comum.Constante.
        If _usuarioSistemaVO Is Nothing Then
            _usuarioSistemaVO = New Comum.UsuarioVO
            _usuarioSistemaVO.NmUsuario = Comum.Constante.USUARIOSISTEMA
            _usuarioSistemaVO.DsSenha = Comum.Constante.SENHAUSUARIOSISTEMA
        End If
        Return _usuarioSistemaVO
    End Function

    ''' <summary>
    ''' Cache filled lazily by UsuarioSistemaVO; Nothing until the first external user is created.
    ''' </summary>
    Dim _usuarioSistemaVO As Comum.UsuarioVO

    ''' <summary>
    ''' Creates a new EmpresaUsuariaBP on each call, passing this instance's BDados and usuarioVO so
    ''' its queries run on the connection already open here.
    ''' </summary>
    Private Function _empresaUsuariaBP() As EmpresaUsuariaBP
        Return New EmpresaUsuariaBP(BDados, usuarioVO)
    End Function


    ''' <summary>
    ''' Informa se o usuário pode ter acesso ao método que o acionou
    ''' </summary>
    ''' <param name="dsMetodo">Informa o método que será informado</param>
    ''' <returns>Boleano, verdadeiro para acesso com permissão</returns>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Starts as False, but each of the five listed method names sets it to True; any other
        ' name throws ErroGenericoException instead of returning False.
        Dim acessoPermitido As Boolean = False
        ' The user is looked up with the current BDados, which is why callers open the connection
        ' before calling this method.
        Dim Usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                acessoPermitido = True
            Case "Incluir"
                acessoPermitido = True
            Case "Alterar"
                acessoPermitido = True
            Case "Excluir"
                acessoPermitido = True
            Case "Imprimir"
                acessoPermitido = True
            Case Else
                ' The rejected method name is placed in the message, followed by the text asking
                ' the user to contact support.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return acessoPermitido
    End Function

#End Region


#Region "Métodos Friend"
    Public Function ObterClienteFidelidadePeloCgcCpf(ByVal CdCgcCpf As String) As ClienteFidelidadeBO

        Dim ClienteFidelidadeDAL As IClienteFidelidadeDAL = FabricaDeDados.FabricarClienteFidelidadeDAL
        Dim Resultado As Common.DbDataReader = Nothing
        Dim ClienteFidelidadeVOEncontrada As ClienteFidelidadeBO = Nothing

        ' The permission check runs before the Try and before AbrirConexao, so
        ' Contexto._obterUsuario receives BDados in whatever state the caller left it, and an
        ' exception here skips the Finally below.
        If Not _acessoPermitido("Consultar") Then
            Throw New ErroGenericoException("Usuário não tem permissão para consultar")
        End If
        Try

            BDados.AbrirConexao()
            ' The document is passed to the DAL as given, with no empty-value check of its own;
            ' what the DAL returns decides the result.
            Resultado = ClienteFidelidadeDAL._obterClienteFidelidadePeloCgcCpf(BDados, CdCgcCpf)
            ' Only the first row is mapped; Nothing is returned when the document matches no row.
            If Resultado.Read Then

                Dim ClienteFidelidade As New ClienteFidelidadeBO(BDados)
                With ClienteFidelidade
                    If Resultado("Cd_ClienteFidelidade") IsNot DBNull.Value Then
                        .CdClienteFidelidade = Resultado("Cd_ClienteFidelidade")
                    Else
                        .CdClienteFidelidade = 0
                    End If
                    If Resultado("Cd_GrupoCliente") IsNot DBNull.Value Then
                        .CdGrupoCliente = Resultado("Cd_GrupoCliente")
                    Else
                        .CdGrupoCliente = 0
                    End If
                    If Resultado("Ds_CriptoSenha") IsNot DBNull.Value Then
                        .DsCriptoSenha = Resultado("Ds_CriptoSenha")
                    Else
                        .DsCriptoSenha = String.Empty
                    End If
                    If Resultado("Ds_Email") IsNot DBNull.Value Then
                        .DsEmail = Resultado("Ds_Email")
                    Else
                        .DsEmail = String.Empty
                    End If
                    If Resultado("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = Resultado("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Resultado("Nm_Pessoa") IsNot DBNull.Value Then
                        .NmPessoa = Resultado("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If Resultado("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = Resultado("Cd_Pessoa")
                    Else
                        .CdPessoa = String.Empty
                    End If
                    If Resultado("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = Resultado("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If Resultado("Cd_IEstRg") IsNot DBNull.Value Then
                        .CdIEstRg = Resultado("Cd_IEstRg")
                    Else
                        .CdIEstRg = String.Empty
                    End If
                    If Resultado("Dt_fundNasc") IsNot DBNull.Value Then
                        .DtfundNasc = Resultado("Dt_fundNasc")
                    Else
                        .DtfundNasc = String.Empty
                    End If
                    If Resultado("Cd_Telefone") IsNot DBNull.Value Then
                        .CdTelefone = Resultado("Cd_Telefone")
                    Else
                        .CdTelefone = String.Empty
                    End If
                    If Resultado("Cd_TipoLogradouro") IsNot DBNull.Value Then
                        .CdTipoLogradouro = Resultado("Cd_TipoLogradouro")
                    Else
                        .CdTipoLogradouro = String.Empty
                    End If
                    If Resultado("Nm_TipoLogradouro") IsNot DBNull.Value Then
                        .NmTipoLogradouro = Resultado("Nm_TipoLogradouro")
                    Else
                        .NmTipoLogradouro = String.Empty
                    End If
                    If Resultado("Nm_Logradouro") IsNot DBNull.Value Then
                        .NmLogradouro = Resultado("Nm_Logradouro")
                    Else
                        .NmLogradouro = String.Empty
                    End If
                    If Resultado("No_Imovel") IsNot DBNull.Value Then
                        .NoImovel = Resultado("No_Imovel")
                    Else
                        .NoImovel = String.Empty
                    End If
                    If Resultado("Ds_Complemento") IsNot DBNull.Value Then
                        .DsComplemento = Resultado("Ds_Complemento")
                    Else
                        .DsComplemento = String.Empty
                    End If
                    If Resultado("Cd_Ep") IsNot DBNull.Value Then
                        .CdEp = Resultado("Cd_Ep")
                    Else
                        .CdEp = String.Empty
                    End If
                    If Resultado("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = Resultado("Cd_Cidade")
                    Else
                        .CdCidade = String.Empty
                    End If
                    If Resultado("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = Resultado("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If
                    If Resultado("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = Resultado("Cd_UF")
                    Else
                        .CdUF = String.Empty
                    End If
                    If Resultado("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = Resultado("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If
                    If Resultado("Cd_Bairro") IsNot DBNull.Value Then
                        .CdBairro = Resultado("Cd_Bairro")
                    Else
                        .CdBairro = String.Empty
                    End If
                    If Resultado("Nm_Bairro") IsNot DBNull.Value Then
                        .NmBairro = Resultado("Nm_Bairro")
                    Else
                        .NmBairro = String.Empty
                    End If
                    If Resultado("No_TipoPessoa") IsNot DBNull.Value Then
                        .NoTipoPessoa = Resultado("No_TipoPessoa")
                    Else
                        .NoTipoPessoa = String.Empty
                    End If
                    If Resultado("Nm_GrupoCliente") IsNot DBNull.Value Then
                        .NmGrupoCliente = Resultado("Nm_GrupoCliente")
                    Else
                        .NmGrupoCliente = String.Empty
                    End If
                    ' This mapping does not read Im_ClienteFidelidade, so the returned BO keeps
                    ' whatever picture value ClienteFidelidadeBO starts with.
                    If Resultado("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = Resultado("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ClienteFidelidadeVOEncontrada = ClienteFidelidade
            End If
        Catch ex As Exception

            Throw ex

        Finally
            ' Here the reader is closed before the connection, the reverse of the order used in
            ' Consultar.
            If Resultado IsNot Nothing Then
                Resultado.Close()
            End If
            BDados.FecharConexao()
        End Try

        Return ClienteFidelidadeVOEncontrada

    End Function


    Private Sub _criarUsuarioExterno(ByVal IdConexaoReferencia As Integer, Optional DsCPF As String = "", Optional DsTelefone As String = "")
        ' Runs with the built-in system user from UsuarioSistemaVO rather than the caller's
        ' usuarioVO; Incluir and Alterar, the only callers, pass either an empty phone or exactly
        ' its first 11 characters.
        Dim _UsuarioExternoBP As New Controlador.UsuarioExternoBP(UsuarioSistemaVO())
        _UsuarioExternoBP.CriarUsuarioExterno(IdConexaoReferencia, DsCPF, DsTelefone)
    End Sub

    Private Sub _salvarCliente(ByVal ClienteFidelidadeBO As ClienteFidelidadeBO)
        ' Expects the connection and TransactionScope opened by Incluir or Alterar, since it
        ' neither opens nor closes BDados itself.
        Dim ListaDeEmpresasUsuarias As New List(Of EmpresaUsuariaBO)

        ' The new list made above is replaced by the result of EmpresaUsuariaBP._consultar(0); its
        ' length decides how many client rows are written, none when it is empty.
        ListaDeEmpresasUsuarias = _empresaUsuariaBP()._consultar(0)

        ' A single ClienteBO is reused for every company: each pass overwrites the properties set
        ' below and calls _salvar again, so all companies receive the same customer data.
        Dim ClienteBO As New ClienteBO(BDados)

        For Each EmpresaUsuaria As EmpresaUsuariaBO In ListaDeEmpresasUsuarias
            With ClienteBO
                ' The company code is the only value that changes from one pass to the next.
                .CdPessoaUsuaria = EmpresaUsuaria.CdPessoaUsuaria
                ' Both CdPessoa and CdCliente take the loyalty customer's code, tying each client
                ' row to the loyalty record.
                .CdPessoa = ClienteFidelidadeBO.CdClienteFidelidade
                .CdCliente = ClienteFidelidadeBO.CdClienteFidelidade
                .NmCliente = ClienteFidelidadeBO.NmPessoa
                .NoTipoPessoa = ClienteFidelidadeBO.NoTipoPessoa
                .DsEMail = ClienteFidelidadeBO.DsEmail
                .CdGrupoCliente = ClienteFidelidadeBO.CdGrupoCliente
                ' Fixed values written for every company: NoTipoEnvioNF and NoTipoPagamento are 1,
                ' and the credit situation starts as Bloqueado.
                .NoTipoEnvioNF = 1
                .NoSituacaoCredito = Enumerador.SituacaoCredito.Bloqueado
                .NoTipoPagamento = 1
                ' Only the code columns of the address are copied; names such as NmCidade and
                ' NmBairro, and DsComplemento, are not passed on.
                .CdUF = ClienteFidelidadeBO.CdUF
                .CdCidade = ClienteFidelidadeBO.CdCidade
                .CdTipoLogradouro = ClienteFidelidadeBO.CdTipoLogradouro
                .NmLogradouro = ClienteFidelidadeBO.NmLogradouro
                .CdBairro = ClienteFidelidadeBO.CdBairro
                .CdEp = ClienteFidelidadeBO.CdEp
                .CdCgcCpf = ClienteFidelidadeBO.CdCgcCpf
                .CdTelefone = ClienteFidelidadeBO.CdTelefone
                .NoImovel = ClienteFidelidadeBO.NoImovel
                .CdIEstRg = ClienteFidelidadeBO.CdIEstRg
                .DtFundNasc = ClienteFidelidadeBO.DtfundNasc
                ' Runs once per company under the caller's transaction, so a failure for one
                ' company rolls back all of them together with the loyalty change.
                ._salvar()

            End With

        Next

    End Sub

#End Region


End Class
