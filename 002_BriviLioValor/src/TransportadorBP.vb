''' <summary>
''' Objeto para controle de Acesso a Pessoa com sua respectiva lógica de Negócio
''' </summary>
Public Class TransportadorBP
    'Declaração de variáveis
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Kept exactly as handed to the constructor and exposed through usuarioVO. _acessoPermitido
    ''' passes it, together with BDados, to Contexto._obterUsuario on every permission check, so it
    ''' must be set before any data method runs.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    'Construtores
    Public Sub New()
        ' The parameterless constructor always throws. Every instance must therefore come from one
        ' of the two constructors below, which either choose a module or receive an existing
        ' BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TransportadorBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados of its own for the given module, then stores the user. Every branch
    ''' passes an empty string as the second BancoDeDados argument. Neither ByRef argument is
    ''' reassigned, so the caller's variables are left unchanged.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module maps to a BancoDeDados built with that same module value. A value
        ' that matches no case leaves _BDados as Nothing. The first method that then calls
        ' BDados.AbrirConexao fails with a NullReferenceException.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.NFE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFE, "")
            Case Comum.Enumerador.ModuloSistema.NFSE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFSE, "")
            Case Comum.Enumerador.ModuloSistema.CTE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTE, "")
            Case Comum.Enumerador.ModuloSistema.MDFE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFE, "")
            Case Comum.Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PDV, "")
            Case Comum.Enumerador.ModuloSistema.CONFIG
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CONFIG, "")
            Case Comum.Enumerador.ModuloSistema.CONTROLE_ANTI_FOFOCA
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CONTROLE_ANTI_FOFOCA, "")
            Case Comum.Enumerador.ModuloSistema.AdmNet
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AdmNet, "")
            Case Comum.Enumerador.ModuloSistema.Sincronizador
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Sincronizador, "")
            Case Comum.Enumerador.ModuloSistema.Agendador
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Agendador, "")
        End Select

        ' The user is stored after the database object, so both are in place before any query or
        ' permission check reads them.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Friend constructor that reuses a BancoDeDados supplied by code in the same assembly. This
    ''' object then works on that caller's instance instead of building a new one per module.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    'Propriedades
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            ' Every method in this class reaches the database through this property. Each
            ' TransportadorBO created, read, saved or deleted here is given this same instance.
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            ' Returns the user object stored by the constructor. _acessoPermitido reads it through
            ' this property.
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoTransportador(ByVal DsAndamento As String)

    ''' <summary>
    ''' Retorna consulta de Pessoa no Banco de dados
    ''' </summary>
    ''' <param name="CdPessoa">Código da Pessoa</param>
    ''' <returns>List(Of TransportadorBO)</returns>
    Public Function Consultar(Optional CdPessoa As Integer = 0, Optional CdCgcCpf As String = "", Optional NmPessoa As String = "") As List(Of TransportadorBO)

        ' Consultar opens and closes its own connection and checks the Consultar permission. It
        ' then turns every row from the data layer into a TransportadorBO. The three filters are
        ' passed through to the data layer unchanged, including their defaults of 0 and empty
        ' strings. A fresh data access object is obtained from the factory on each call. A result
        ' with no rows yields an empty list, never Nothing.
        Dim oAcessoADados As ITransportadorDAL = FabricaDeDados.FabricarTransportadorDAL
        Dim oDataReader As Common.DbDataReader = Nothing
        Dim oTransportadorBO As TransportadorBO = Nothing
        Dim oListTransportadorBO As New List(Of TransportadorBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()

            ' The check comes before the query, so a refusal stops the method before the data
            ' layer is called.
            If Not (_acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader depends on BDados' open connection. That is why it is read to the end
            ' inside this Try, before Finally closes the connection.
            oDataReader = oAcessoADados._consultar(BDados, CdPessoa, CdCgcCpf, NmPessoa)

            ' One TransportadorBO is created per row. With zero rows the loop body never runs, and
            ' the empty list created above is returned.
            While oDataReader.Read()
                ' Each object receives this instance's BDados, so later Salvar, Alterar or Excluir
                ' calls find it bound to the same database object.
                oTransportadorBO = New TransportadorBO(BDados)
                With oTransportadorBO

                    ' Every column follows the same pattern. A DBNull value is replaced by a fixed
                    ' default: 0 for codes and numbers, False for the flag, String.Empty for
                    ' texts. Otherwise the Object from the reader is assigned and converted to the
                    ' property's type at run time. For example, a row whose Cd_Pessoa is NULL
                    ' gives CdPessoa = 0. The reader must supply every column named in this block.
                    If Not IsDBNull(oDataReader.Item("Cd_Pessoa")) Then
                        .CdPessoa = oDataReader.Item("Cd_Pessoa")
                    Else
                        .CdPessoa = 0
                    End If

                    ' A NULL sync flag is read as False, so callers cannot tell it apart from a
                    ' stored False.
                    If Not IsDBNull(oDataReader.Item("Ic_Sincronizado")) Then
                        .IcSincronizado = oDataReader.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    ' A NULL RNTRC becomes 0, the same value as a stored zero.
                    If Not IsDBNull(oDataReader.Item("No_RNTRC")) Then
                        .NoRNTRC = oDataReader.Item("No_RNTRC")
                    Else
                        .NoRNTRC = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("No_TipoProprietario")) Then
                        .NoTipoProprietario = oDataReader.Item("No_TipoProprietario")
                    Else
                        .NoTipoProprietario = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Ds_TipoProprietario")) Then
                        .DsTipoProprietario = oDataReader.Item("Ds_TipoProprietario")
                    Else
                        .DsTipoProprietario = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Pessoa")) Then
                        .NmPessoa = oDataReader.Item("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Fantasia")) Then
                        .NmFantasia = oDataReader.Item("Nm_Fantasia")
                    Else
                        .NmFantasia = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_CgcCpf")) Then
                        .CdCgcCpf = oDataReader.Item("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_Ep")) Then
                        .CdEp = oDataReader.Item("Cd_Ep")
                    Else
                        .CdEp = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_IEstRg")) Then
                        .CdIEstRg = oDataReader.Item("Cd_IEstRg")
                    Else
                        .CdIEstRg = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_Telefone")) Then
                        .CdTelefone = oDataReader.Item("Cd_Telefone")
                    Else
                        .CdTelefone = String.Empty
                    End If

                    ' A NULL person type becomes 0, while its description Ds_TipoPessoa further
                    ' down falls back to String.Empty.
                    If Not IsDBNull(oDataReader.Item("No_TipoPessoa")) Then
                        .NoTipoPessoa = oDataReader.Item("No_TipoPessoa")
                    Else
                        .NoTipoPessoa = 0
                    End If

                    ' The date columns Dt_FundNasc and, further down, Dt_Inclusao fall back to
                    ' String.Empty rather than to a date value when NULL.
                    If Not IsDBNull(oDataReader.Item("Dt_FundNasc")) Then
                        .DtFundNasc = oDataReader.Item("Dt_FundNasc")
                    Else
                        .DtFundNasc = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Filiacao")) Then
                        .NmFiliacao = oDataReader.Item("Nm_Filiacao")
                    Else
                        .NmFiliacao = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("No_Imovel")) Then
                        .NoImovel = oDataReader.Item("No_Imovel")
                    Else
                        .NoImovel = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_Bairro")) Then
                        .CdBairro = oDataReader.Item("Cd_Bairro")
                    Else
                        .CdBairro = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_TipoLogradouro")) Then
                        .CdTipoLogradouro = oDataReader.Item("Cd_TipoLogradouro")
                    Else
                        .CdTipoLogradouro = 0
                    End If

                    ' Codes for UF, city, district and street type default to 0 independently. A
                    ' row can therefore carry a city code of 0 while its name fields hold text, or
                    ' the reverse.
                    If Not IsDBNull(oDataReader.Item("Cd_UF")) Then
                        .CdUF = oDataReader.Item("Cd_UF")
                    Else
                        .CdUF = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_Cidade")) Then
                        .CdCidade = oDataReader.Item("Cd_Cidade")
                    Else
                        .CdCidade = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Dt_Inclusao")) Then
                        .DtInclusao = oDataReader.Item("Dt_Inclusao")
                    Else
                        .DtInclusao = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Logradouro")) Then
                        .NmLogradouro = oDataReader.Item("Nm_Logradouro")
                    Else
                        .NmLogradouro = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Ds_TipoPessoa")) Then
                        .DsTipoPessoa = oDataReader.Item("Ds_TipoPessoa")
                    Else
                        .DsTipoPessoa = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Ds_SiglaUF")) Then
                        .DsSiglaUF = oDataReader.Item("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Cidade")) Then
                        .NmCidade = oDataReader.Item("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Bairro")) Then
                        .NmBairro = oDataReader.Item("Nm_Bairro")
                    Else
                        .NmBairro = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Ds_Complemento")) Then
                        .DsComplemento = oDataReader.Item("Ds_Complemento")
                    Else
                        .DsComplemento = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Ds_PontoDeReferencia")) Then
                        .DsPontoDeReferencia = oDataReader.Item("Ds_PontoDeReferencia")
                    Else
                        .DsPontoDeReferencia = String.Empty
                    End If

                    ' NoCheckSum is copied as stored, with 0 when NULL. Nothing in this class
                    ' computes or compares it.
                    If Not IsDBNull(oDataReader.Item("No_CheckSum")) Then
                        .NoCheckSum = oDataReader.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ' The object is added only after all its columns are mapped. A conversion error on
                ' any column ends the whole call and does not leave a half-filled object in the
                ' list.
                oListTransportadorBO.Add(oTransportadorBO)
            End While

        Catch ex As System.Exception
            ' Any exception, including a refused permission, leaves the method after the Finally
            ' block has run.
            Throw ex
        Finally
            ' Runs on success and on every failure, so the connection opened above is closed on
            ' each path. The reader is closed only when the data layer actually returned one.
            BDados.FecharConexao()
            If Not (oDataReader Is Nothing) Then
                oDataReader.Close()
            End If
        End Try

        Return oListTransportadorBO
    End Function

    ''' <summary>
    ''' Retorna consulta de Pessoa no Banco de dados
    ''' </summary>
    ''' <param name="CdPessoa">Código da Pessoa</param>
    ''' <returns>TransportadorBO</returns>
    Public Function Obter(ByRef CdPessoa As Integer) As TransportadorBO

        ' Obter needs a nonzero code. A value of 0 is refused with a plain Exception before any
        ' connection is opened, so nothing needs closing on that path. Negative codes are not
        ' refused here.
        If CdPessoa = 0 Then Throw New Exception("Erro na consulta da Transportador, não foi informado o código para pesquisa")

        ' Follows the same flow as Consultar for a single code: open the connection, check the
        ' permission, read at most one row, close in Finally.
        Dim oAcessoADados As ITransportadorDAL = FabricaDeDados.FabricarTransportadorDAL
        Dim oDataReader As Common.DbDataReader = Nothing
        Dim oTransportadorBO As TransportadorBO = Nothing

        Try
            ' Opened before the permission check for the same reason as in Consultar: the user
            ' lookup goes through BDados.
            BDados.AbrirConexao()


            If Not (_acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            oDataReader = oAcessoADados._obter(BDados, CdPessoa)

            ' Only the first row is read. If the data layer returns none, oTransportadorBO stays
            ' Nothing and Nothing is returned, so callers must test the result before using it.
            ' Any further rows are ignored.
            If oDataReader.Read() Then

                ' The object is created only once a row exists, which is what lets Nothing mean
                ' "not found".
                oTransportadorBO = New TransportadorBO(BDados)

                With oTransportadorBO

                    ' Same column mapping and defaults as in Consultar. A change to one mapping
                    ' has to be repeated in Consultar, Obter, _consultar and _obter for their
                    ' results to stay alike.
                    If Not IsDBNull(oDataReader.Item("Cd_Pessoa")) Then
                        .CdPessoa = oDataReader.Item("Cd_Pessoa")
                    Else
                        .CdPessoa = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Ic_Sincronizado")) Then
                        .IcSincronizado = oDataReader.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not IsDBNull(oDataReader.Item("No_RNTRC")) Then
                        .NoRNTRC = oDataReader.Item("No_RNTRC")
                    Else
                        .NoRNTRC = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("No_TipoProprietario")) Then
                        .NoTipoProprietario = oDataReader.Item("No_TipoProprietario")
                    Else
                        .NoTipoProprietario = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Ds_TipoProprietario")) Then
                        .DsTipoProprietario = oDataReader.Item("Ds_TipoProprietario")
                    Else
                        .DsTipoProprietario = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Pessoa")) Then
                        .NmPessoa = oDataReader.Item("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Fantasia")) Then
                        .NmFantasia = oDataReader.Item("Nm_Fantasia")
                    Else
                        .NmFantasia = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_CgcCpf")) Then
                        .CdCgcCpf = oDataReader.Item("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_Ep")) Then
                        .CdEp = oDataReader.Item("Cd_Ep")
                    Else
                        .CdEp = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_IEstRg")) Then
                        .CdIEstRg = oDataReader.Item("Cd_IEstRg")
                    Else
                        .CdIEstRg = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_Telefone")) Then
                        .CdTelefone = oDataReader.Item("Cd_Telefone")
                    Else
                        .CdTelefone = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("No_TipoPessoa")) Then
                        .NoTipoPessoa = oDataReader.Item("No_TipoPessoa")
                    Else
                        .NoTipoPessoa = 0
                    End If

                    ' As in Consultar, a NULL date gives String.Empty.
                    If Not IsDBNull(oDataReader.Item("Dt_FundNasc")) Then
                        .DtFundNasc = oDataReader.Item("Dt_FundNasc")
                    Else
                        .DtFundNasc = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Filiacao")) Then
                        .NmFiliacao = oDataReader.Item("Nm_Filiacao")
                    Else
                        .NmFiliacao = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("No_Imovel")) Then
                        .NoImovel = oDataReader.Item("No_Imovel")
                    Else
                        .NoImovel = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_Bairro")) Then
                        .CdBairro = oDataReader.Item("Cd_Bairro")
                    Else
                        .CdBairro = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_TipoLogradouro")) Then
                        .CdTipoLogradouro = oDataReader.Item("Cd_TipoLogradouro")
                    Else
                        .CdTipoLogradouro = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_UF")) Then
                        .CdUF = oDataReader.Item("Cd_UF")
                    Else
                        .CdUF = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_Cidade")) Then
                        .CdCidade = oDataReader.Item("Cd_Cidade")
                    Else
                        .CdCidade = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Dt_Inclusao")) Then
                        .DtInclusao = oDataReader.Item("Dt_Inclusao")
                    Else
                        .DtInclusao = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Logradouro")) Then
                        .NmLogradouro = oDataReader.Item("Nm_Logradouro")
                    Else
                        .NmLogradouro = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Ds_TipoPessoa")) Then
                        .DsTipoPessoa = oDataReader.Item("Ds_TipoPessoa")
                    Else
                        .DsTipoPessoa = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Ds_SiglaUF")) Then
                        .DsSiglaUF = oDataReader.Item("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Cidade")) Then
                        .NmCidade = oDataReader.Item("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Bairro")) Then
                        .NmBairro = oDataReader.Item("Nm_Bairro")
                    Else
                        .NmBairro = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Ds_Complemento")) Then
                        .DsComplemento = oDataReader.Item("Ds_Complemento")
                    Else
                        .DsComplemento = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Ds_PontoDeReferencia")) Then
                        .DsPontoDeReferencia = oDataReader.Item("Ds_PontoDeReferencia")
                    Else
                        .DsPontoDeReferencia = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("No_CheckSum")) Then
                        .NoCheckSum = oDataReader.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If


                End With
            End If

        Catch ex As System.Exception
            Throw ex
        Finally
            ' Closes the connection on success, on a refused permission and on a read error alike.
            BDados.FecharConexao()
            If Not (oDataReader Is Nothing) Then
                oDataReader.Close()
            End If
        End Try

        Return oTransportadorBO
    End Function

    ''' <summary>
    ''' Friend variant of Consultar for code that manages the connection itself. It neither opens
    ''' nor closes BDados, so the caller must open it before the call and close it afterwards. It
    ''' still checks the Consultar permission and maps rows exactly as Consultar does.
    ''' </summary>
    Friend Function _consultar(Optional CdPessoa As Integer = 0, Optional CdCgcCpf As String = "", Optional NmPessoa As String = "") As List(Of TransportadorBO)

        Dim oAcessoADados As ITransportadorDAL = FabricaDeDados.FabricarTransportadorDAL
        Dim oDataReader As Common.DbDataReader = Nothing
        Dim oTransportadorBO As TransportadorBO = Nothing
        Dim oListTransportadorBO As New List(Of TransportadorBO)

        Try
            ' The permission check goes through BDados inside _acessoPermitido, so it relies on
            ' the caller's connection being usable already.
            If Not (_acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The query runs on whatever connection state the caller left in BDados.
            oDataReader = oAcessoADados._consultar(BDados, CdPessoa, CdCgcCpf, NmPessoa)

            While oDataReader.Read()
                oTransportadorBO = New TransportadorBO(BDados)

                With oTransportadorBO

                    ' Same mapping as Consultar: NULL becomes 0, False or String.Empty depending
                    ' on the column.
                    If Not IsDBNull(oDataReader.Item("Cd_Pessoa")) Then
                        .CdPessoa = oDataReader.Item("Cd_Pessoa")
                    Else
                        .CdPessoa = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Ic_Sincronizado")) Then
                        .IcSincronizado = oDataReader.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not IsDBNull(oDataReader.Item("No_RNTRC")) Then
                        .NoRNTRC = oDataReader.Item("No_RNTRC")
                    Else
                        .NoRNTRC = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("No_TipoProprietario")) Then
                        .NoTipoProprietario = oDataReader.Item("No_TipoProprietario")
                    Else
                        .NoTipoProprietario = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Ds_TipoProprietario")) Then
                        .DsTipoProprietario = oDataReader.Item("Ds_TipoProprietario")
                    Else
                        .DsTipoProprietario = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Pessoa")) Then
                        .NmPessoa = oDataReader.Item("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Fantasia")) Then
                        .NmFantasia = oDataReader.Item("Nm_Fantasia")
                    Else
                        .NmFantasia = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_CgcCpf")) Then
                        .CdCgcCpf = oDataReader.Item("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_Ep")) Then
                        .CdEp = oDataReader.Item("Cd_Ep")
                    Else
                        .CdEp = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_IEstRg")) Then
                        .CdIEstRg = oDataReader.Item("Cd_IEstRg")
                    Else
                        .CdIEstRg = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_Telefone")) Then
                        .CdTelefone = oDataReader.Item("Cd_Telefone")
                    Else
                        .CdTelefone = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("No_TipoPessoa")) Then
                        .NoTipoPessoa = oDataReader.Item("No_TipoPessoa")
                    Else
                        .NoTipoPessoa = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Dt_FundNasc")) Then
                        .DtFundNasc = oDataReader.Item("Dt_FundNasc")
                    Else
                        .DtFundNasc = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Filiacao")) Then
                        .NmFiliacao = oDataReader.Item("Nm_Filiacao")
                    Else
                        .NmFiliacao = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("No_Imovel")) Then
                        .NoImovel = oDataReader.Item("No_Imovel")
                    Else
                        .NoImovel = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_Bairro")) Then
                        .CdBairro = oDataReader.Item("Cd_Bairro")
                    Else
                        .CdBairro = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_TipoLogradouro")) Then
                        .CdTipoLogradouro = oDataReader.Item("Cd_TipoLogradouro")
                    Else
                        .CdTipoLogradouro = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_UF")) Then
                        .CdUF = oDataReader.Item("Cd_UF")
                    Else
                        .CdUF = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_Cidade")) Then
                        .CdCidade = oDataReader.Item("Cd_Cidade")
                    Else
                        .CdCidade = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Dt_Inclusao")) Then
                        .DtInclusao = oDataReader.Item("Dt_Inclusao")
                    Else
                        .DtInclusao = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Logradouro")) Then
                        .NmLogradouro = oDataReader.Item("Nm_Logradouro")
                    Else
                        .NmLogradouro = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Ds_TipoPessoa")) Then
                        .DsTipoPessoa = oDataReader.Item("Ds_TipoPessoa")
                    Else
                        .DsTipoPessoa = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Ds_SiglaUF")) Then
                        .DsSiglaUF = oDataReader.Item("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Cidade")) Then
                        .NmCidade = oDataReader.Item("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Bairro")) Then
                        .NmBairro = oDataReader.Item("Nm_Bairro")
                    Else
                        .NmBairro = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Ds_Complemento")) Then
                        .DsComplemento = oDataReader.Item("Ds_Complemento")
                    Else
                        .DsComplemento = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Ds_PontoDeReferencia")) Then
                        .DsPontoDeReferencia = oDataReader.Item("Ds_PontoDeReferencia")
                    Else
                        .DsPontoDeReferencia = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("No_CheckSum")) Then
                        .NoCheckSum = oDataReader.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If


                End With

                ' Appended once per row. An empty result returns an empty list.
                oListTransportadorBO.Add(oTransportadorBO)
            End While

        Catch ex As System.Exception
            Throw ex
        Finally
            ' Only the reader is closed here. The connection stays as the caller had it.
            If Not (oDataReader Is Nothing) Then
                oDataReader.Close()
            End If
        End Try

        Return oListTransportadorBO
    End Function

    ''' <summary>
    ''' Friend counterpart of Obter for callers that already hold an open connection. It performs
    ''' the same zero-code check, permission check and one-row mapping, without opening or closing
    ''' BDados.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoa As Integer) As TransportadorBO

        ' Zero is rejected before the permission check or any database access.
        If CdPessoa = 0 Then Throw New Exception("Erro na consulta da Transportador, não foi informado o código para pesquisa")

        Dim oAcessoADados As ITransportadorDAL = FabricaDeDados.FabricarTransportadorDAL
        Dim oDataReader As Common.DbDataReader = Nothing
        Dim oTransportadorBO As TransportadorBO = Nothing

        Try
            If Not (_acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Uses the caller's connection in BDados as is.
            oDataReader = oAcessoADados._obter(BDados, CdPessoa)

            ' Returns Nothing when no row comes back. Only the first row is used.
            If oDataReader.Read() Then

                ' Bound to the same BDados the caller passed in through this instance.
                oTransportadorBO = New TransportadorBO(BDados)

                With oTransportadorBO

                    ' Same mapping and defaults as the other three reading methods.
                    If Not IsDBNull(oDataReader.Item("Cd_Pessoa")) Then
                        .CdPessoa = oDataReader.Item("Cd_Pessoa")
                    Else
                        .CdPessoa = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Ic_Sincronizado")) Then
                        .IcSincronizado = oDataReader.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not IsDBNull(oDataReader.Item("No_RNTRC")) Then
                        .NoRNTRC = oDataReader.Item("No_RNTRC")
                    Else
                        .NoRNTRC = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("No_TipoProprietario")) Then
                        .NoTipoProprietario = oDataReader.Item("No_TipoProprietario")
                    Else
                        .NoTipoProprietario = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Ds_TipoProprietario")) Then
                        .DsTipoProprietario = oDataReader.Item("Ds_TipoProprietario")
                    Else
                        .DsTipoProprietario = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Pessoa")) Then
                        .NmPessoa = oDataReader.Item("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Fantasia")) Then
                        .NmFantasia = oDataReader.Item("Nm_Fantasia")
                    Else
                        .NmFantasia = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_CgcCpf")) Then
                        .CdCgcCpf = oDataReader.Item("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_Ep")) Then
                        .CdEp = oDataReader.Item("Cd_Ep")
                    Else
                        .CdEp = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_IEstRg")) Then
                        .CdIEstRg = oDataReader.Item("Cd_IEstRg")
                    Else
                        .CdIEstRg = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_Telefone")) Then
                        .CdTelefone = oDataReader.Item("Cd_Telefone")
                    Else
                        .CdTelefone = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("No_TipoPessoa")) Then
                        .NoTipoPessoa = oDataReader.Item("No_TipoPessoa")
                    Else
                        .NoTipoPessoa = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Dt_FundNasc")) Then
                        .DtFundNasc = oDataReader.Item("Dt_FundNasc")
                    Else
                        .DtFundNasc = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Filiacao")) Then
                        .NmFiliacao = oDataReader.Item("Nm_Filiacao")
                    Else
                        .NmFiliacao = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("No_Imovel")) Then
                        .NoImovel = oDataReader.Item("No_Imovel")
                    Else
                        .NoImovel = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_Bairro")) Then
                        .CdBairro = oDataReader.Item("Cd_Bairro")
                    Else
                        .CdBairro = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_TipoLogradouro")) Then
                        .CdTipoLogradouro = oDataReader.Item("Cd_TipoLogradouro")
                    Else
                        .CdTipoLogradouro = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_UF")) Then
                        .CdUF = oDataReader.Item("Cd_UF")
                    Else
                        .CdUF = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Cd_Cidade")) Then
                        .CdCidade = oDataReader.Item("Cd_Cidade")
                    Else
                        .CdCidade = 0
                    End If

                    If Not IsDBNull(oDataReader.Item("Dt_Inclusao")) Then
                        .DtInclusao = oDataReader.Item("Dt_Inclusao")
                    Else
                        .DtInclusao = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Logradouro")) Then
                        .NmLogradouro = oDataReader.Item("Nm_Logradouro")
                    Else
                        .NmLogradouro = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Ds_TipoPessoa")) Then
                        .DsTipoPessoa = oDataReader.Item("Ds_TipoPessoa")
                    Else
                        .DsTipoPessoa = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Ds_SiglaUF")) Then
                        .DsSiglaUF = oDataReader.Item("Ds_SiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Cidade")) Then
                        .NmCidade = oDataReader.Item("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Nm_Bairro")) Then
                        .NmBairro = oDataReader.Item("Nm_Bairro")
                    Else
                        .NmBairro = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Ds_Complemento")) Then
                        .DsComplemento = oDataReader.Item("Ds_Complemento")
                    Else
                        .DsComplemento = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("Ds_PontoDeReferencia")) Then
                        .DsPontoDeReferencia = oDataReader.Item("Ds_PontoDeReferencia")
                    Else
                        .DsPontoDeReferencia = String.Empty
                    End If

                    If Not IsDBNull(oDataReader.Item("No_CheckSum")) Then
                        .NoCheckSum = oDataReader.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If


                End With
            End If

        Catch ex As System.Exception
            Throw ex
        Finally
            ' Closes only the reader. The connection remains under the caller's control.
            If Not (oDataReader Is Nothing) Then
                oDataReader.Close()
            End If
        End Try

        Return oTransportadorBO
    End Function
    ''' <summary>
    ''' Realiza Gravação de um Objeto de Regra de Negócio TransportadorBO no Banco de Dados
    ''' </summary>
    ''' <param name="TransportadorBO">Uma referência de um Objeto TransportadorBO que será Salvo, o objeto passado via parametro, ao final da execução do método estará com as informações de controle atualizadas e pode ser reutilizado sem necessidade de uma nova consulta ao Banco</param>
    Public Sub Salvar(ByRef TransportadorBO As List(Of TransportadorBO))
        ' Saves a list of TransportadorBO inside one new transaction. The permission check runs on
        ' its own connection, which is closed before the TransactionScope starts. The connection
        ' is then reopened inside the scope, so the saves run while that transaction is active.
        ' Only objects whose FoiAtualizado is True are saved. An empty list, or one with no
        ' changed objects, completes a transaction that did no work.
        Try
            BDados.AbrirConexao()

            ' Saving is gated by the Alterar permission, which is among the names _acessoPermitido
            ' accepts.
            If Not (_acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closing here and reopening inside the scope keeps the permission lookup outside the
            ' transaction, while every save runs within it.
            BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any ambient transaction the caller
            ' may have. This save therefore commits or rolls back on its own, even when called
            ' inside another TransactionScope.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                ' Opened after the scope exists, so the writes below happen while the new
                ' transaction is current.
                BDados.AbrirConexao()

                ' Example: with three objects where only the second has FoiAtualizado = True, only
                ' that one gets _salvar. If that call throws, Complete is never reached and
                ' disposing the scope rolls the transaction back.
                For Each oTransportadorBO As TransportadorBO In TransportadorBO
                    If (oTransportadorBO.FoiAtualizado) Then
                        ' Each object is bound to this BDados before saving. Its write then uses
                        ' the connection opened inside the scope, not whichever instance it was
                        ' created with.
                        oTransportadorBO.DefinirBDados(BDados)
                        oTransportadorBO._salvar()
                    End If
                Next

                ' Reached only after every changed object saved without error, and disposing the
                ' scope at End Using then commits. Any exception before this line leaves the scope
                ' incomplete, and the transaction is rolled back.
                scope.Complete()
            End Using

        Catch ex As System.Exception
            Throw ex
        Finally
            ' Closes the connection reopened inside the scope, or the first one if the permission
            ' step failed.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object Salvar uses the same permission step and RequiresNew transaction as the list
    ''' overload. It calls _salvar without testing FoiAtualizado, so the object is saved whatever
    ''' its change state.
    ''' </summary>
    Public Sub Salvar(ByRef TransportadorBO As TransportadorBO)
        Try
            BDados.AbrirConexao()

            If Not (_acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                ' Reopened inside the scope, as in the list overload, so the save joins the new
                ' transaction.
                BDados.AbrirConexao()

                ' Binding happens after the reopen, so _salvar uses the connection opened inside
                ' the scope.
                TransportadorBO.DefinirBDados(BDados)
                TransportadorBO._salvar()

                ' If _salvar throws, Complete is skipped and the transaction is rolled back when
                ' the scope is disposed.
                scope.Complete()
            End Using

        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Realiza instância de uma regra de negócio TransportadorBO
    ''' </summary>
    ''' <returns>TransportadorBO</returns>
    Public Function Novo() As TransportadorBO
        ' Novo returns a new TransportadorBO bound to BDados after the Alterar permission check.
        ' Nothing is written to the database here. The connection is opened only so the check can
        ' load the user.
        Try

            BDados.AbrirConexao()

            If Not (_acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' In VB the Finally block runs before the returned object reaches the caller. By the
            ' time the caller gets it, the connection is already closed.
            Return New TransportadorBO(BDados)

        Catch ex As System.Exception
            Throw ex
        Finally
            ' Closes the connection on both the returning path and the throwing path.
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Realiza a inclusão de uma regra de negócio TransportadorBO
    ''' </summary>
    ''' <returns>Integer</returns>
    Public Function Incluir(ByRef Transportador As TransportadorBO) As Integer
        ' Incluir checks the Incluir permission and returns the Integer produced by
        ' TransportadorBO._incluir. Unlike Salvar and Excluir, it opens no TransactionScope. The
        ' insert runs on the plain connection opened here and is not grouped with any other call.
        Try

            BDados.AbrirConexao()

            If Not (_acessoPermitido("Incluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Rebinding to this BDados makes the insert use the connection just opened, even if
            ' the object was created or read by another TransportadorBP.
            Transportador.DefinirBDados(BDados)

            ' The Return expression is evaluated first. Finally then closes the connection, and
            ' only after that is the value handed back.
            Return Transportador._incluir()

        Catch ex As System.Exception
            Throw ex
        Finally
            ' Closes the connection after the insert, or after a refusal or error.
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Realiza a alteração de uma regra de negócio TransportadorBO
    ''' </summary>
    Public Sub Alterar(ByRef Transportador As TransportadorBO)
        ' Alterar updates one object under the Alterar permission. It has no transaction scope of
        ' its own and runs on the connection opened here.
        Try
            BDados.AbrirConexao()

            If Not (_acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The object must be bound before _alterar, so the update runs on the connection that
            ' is open at this point.
            Transportador.DefinirBDados(BDados)
            ' Any error from the update leaves through the Catch once Finally has closed the
            ' connection.
            Transportador._alterar()

        Catch ex As System.Exception
            Throw ex
        Finally
            ' Closes the connection on success and on failure.
            BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Exclui uma Pessoa ao qual tenha suas informações preenchidas, se as informações estiverem incompletas o sistema disparará uma exceção
    ''' </summary>
    ''' <param name="TransportadorBO">Uma referência de um Objeto TransportadorBO que será Excluida, o objeto passado via parametro, ao final da execução do método estará com as informações de controle atualizadas e pode ser reutilizado sem necessidade de uma nova consulta ao Banco</param>
    Public Sub Excluir(ByRef TransportadorBO As List(Of TransportadorBO), Optional IcSincronizando As Boolean = False)
        ' Deletes every object in the list inside one new transaction. Unlike the list Salvar,
        ' there is no change-state filter, so each item gets _excluir. A failure on any item skips
        ' Complete, and the whole transaction is rolled back.
        Try
            BDados.AbrirConexao()

            If Not (_acessoPermitido("Excluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' The permission connection is closed, so the deletes run on a connection opened
            ' inside the RequiresNew scope.
            BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                ' Opened after the scope is created, so the deletes belong to the new transaction.
                BDados.AbrirConexao()

                For Each oTransportadorBO As TransportadorBO In TransportadorBO
                    ' Each object is rebound before deleting, so all deletes share the connection
                    ' opened inside the scope.
                    oTransportadorBO.DefinirBDados(BDados)
                    oTransportadorBO._excluir()
                Next

                ' Example: with objects A and B, if B's _excluir throws, this line is never
                ' reached and A's deletion is rolled back too.
                scope.Complete()
            End Using

        Catch ex As System.Exception
            Throw ex
        Finally
            ' Closes the connection whether the deletes committed, were rolled back or were
            ' refused.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui uma Pessoa ao qual tenha suas informações preenchidas, se as informações estiverem incompletas o sistema disparará uma exceção
    ''' </summary>
    ''' <param name="TransportadorBO">Uma referência de um Objeto TransportadorBO que será Excluida, o objeto passado via parametro, ao final da execução do método estará com as informações de controle atualizadas e pode ser reutilizado sem necessidade de uma nova consulta ao Banco</param>
    Public Sub Excluir(ByRef TransportadorBO As TransportadorBO, Optional IcSincronizando As Boolean = False)
        ' Single-object Excluir follows the same sequence as the list overload: permission check
        ' on a first connection, close, new transaction, reopen, bind, delete, Complete.
        Try

            BDados.AbrirConexao()

            If Not (_acessoPermitido("Excluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed before the scope begins, as in the other transactional methods.
            BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' Bound after the reopen, so the delete runs inside the new transaction.
                TransportadorBO.DefinirBDados(BDados)
                TransportadorBO._excluir()

                ' Without this call, disposing the scope rolls the delete back.
                scope.Complete()
            End Using

        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Permission gate used by every data method in this class. It loads the user through
    ''' Contexto._obterUsuario with usuarioVO and BDados, so BDados must be usable when it is
    ''' called. The outcome depends only on dsMetodo: the five listed names return True, and any
    ''' other name throws ErroGenericoException. It never returns False.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean
        Dim blnPermitido As Boolean = False
        ' Any exception raised by this lookup leaves through the calling method's Catch and
        ' Finally.
        Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            ' Example: "Consultar", "Alterar" or "Imprimir" give True. Salvar and Novo pass
            ' "Alterar", so they are covered by this case.
            Case "Consultar", "Incluir", "Alterar", "Excluir", "Imprimir"
                blnPermitido = True
            Case Else
                ' An unlisted name such as "Salvar" ends here, with a message that includes the
                ' name passed in.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        ' Reached only from the listed case, so the value returned here is True.
        Return blnPermitido
    End Function

End Class
