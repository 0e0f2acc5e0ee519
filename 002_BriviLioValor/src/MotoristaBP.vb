' Serves MotoristaBO records: it builds a BancoDeDados for the chosen system module, checks a
' permission name through _acessoPermitido, and then either reads rows through an IMotoristaDAL
' made by FabricaDeDados or gives MotoristaBO objects the shared BancoDeDados so they run their
' own insert, update, save or delete. The public methods open the connection, run the permission
' check, do the work and close the connection in Finally. The Friend readers _consultar and _obter
' read the same way but leave the connection alone, so their caller must already have it open.
' Saves and deletes close the connection after the permission check and reopen it inside a
' RequiresNew TransactionScope, so a batch is committed as a whole or not at all. Each reader row
' is copied into a MotoristaBO, with NULL columns replaced by empty strings, "0", zero or False.
Option Explicit On
Option Strict On

''' <summary>
''' Each instance works on one BancoDeDados and one UsuarioVO, set at construction; no method in the
''' class replaces either of them afterwards.
''' </summary>
Public Class MotoristaBP

    ''' <summary>
    ''' Declares a notification that hands subscribers a progress description as text.
    ''' </summary>
    Public Event AndamentoMotorista(ByVal DsAndamento As String)

    ''' <summary>
    ''' This same BancoDeDados is handed to every MotoristaBO the class creates, reads or persists,
    ''' through the MotoristaBO constructor or DefinirBDados, so they all work through one
    ''' connection object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario, together with the connection, on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Construction without arguments always throws ContrutorBPSemModuloException, so callers must
    ''' supply either a module or an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe MotoristaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module builds a BancoDeDados for that same module with an empty second argument.
    ''' A module value that matches none of the ten Case branches leaves _BDados as Nothing, and
    ''' later calls through BDados would then have no connection object to use.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        'O new está sendo colocado com valor fixo devido ao fato de nós estarmos 
        ' passando todos os níveis do Modulo (Módulo, BU e EP) em string.

        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Vendas
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Vendas, "")
            Case Comum.Enumerador.ModuloSistema.Compras
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Compras, "")
            Case Comum.Enumerador.ModuloSistema.Integrador
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Integrador, "")
            Case Comum.Enumerador.ModuloSistema.Servicos
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Servicos, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.Faturamento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Faturamento, "")
            Case Comum.Enumerador.ModuloSistema.Frotas
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Frotas, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro_Pessoal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro_Pessoal, "")
            Case Comum.Enumerador.ModuloSistema.Contabilidade
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contabilidade, "")
            Case Comum.Enumerador.ModuloSistema.ECommerce
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ECommerce, "")
        End Select

        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Takes an existing BancoDeDados instead of building one, so code in the same assembly can
    ''' make this class work on a connection it already holds.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#Region "Public"
    ''' <summary>
    ''' Every method reads the connection through this property, so it returns whatever object the
    ''' constructor stored.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Read by _acessoPermitido to look up the user for each permission check.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Returns one MotoristaBO for every row that the DAL's _consultar yields for the filters. The
    ''' defaults of 0 and empty strings are passed on unchanged, so the DAL decides how an unset
    ''' filter behaves. When no rows match, the result is an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoa As Integer = 0, Optional ByVal CdCgcCpf As String = "", Optional ByVal NmPessoa As String = "") As List(Of MotoristaBO)
        ' A new DAL is made on each call through FabricaDeDados, so no DAL state carries over
        ' between calls.
        Dim ObjMotoristaDAL As IMotoristaDAL = FabricaDeDados.FabricarMotoristaDAL()
        ' Starts as Nothing so the Finally block can tell whether a reader was returned before an
        ' error occurred.
        Dim DReader As Common.DbDataReader = Nothing

        Dim ListMotorista As List(Of MotoristaBO) = New List(Of MotoristaBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido passes
            ' BDados to Contexto._obterUsuario.
            BDados.AbrirConexao()
            ' Validacao das Permissões do Usuário 
            If Not _acessoPermitido("Consultar") Then
                '16/04/2007 - Mensagem alterada
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            'Chamada ao Método que irá efetuar a consulta
            DReader = ObjMotoristaDAL._consultar(BDados, CdPessoa, CdCgcCpf, NmPessoa)

            'Controle para instanciar a coleção de MotoristaBO a ser retornada
            While DReader.Read
                ' Each row gets its own MotoristaBO bound to this class's BancoDeDados, so later
                ' saves of these objects go through the same connection object.
                Dim ObjMotorista As MotoristaBO = New MotoristaBO(BDados)
                With ObjMotorista
                    ' Each column is tested against DBNull before conversion because CInt, CBool
                    ' and CStr cannot convert DBNull.Value. A NULL column gets a default value
                    ' instead.
                    If DReader("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = CInt(DReader("Cd_Pessoa"))
                    Else
                        .CdPessoa = 0
                    End If

                    ' CBool maps a numeric or bit value to Boolean: 0 gives False and any nonzero
                    ' value gives True. A NULL column also gives False.
                    If DReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(DReader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If DReader("Nm_Pessoa") IsNot DBNull.Value Then
                        .NmPessoa = CStr(DReader("Nm_Pessoa"))
                    Else
                        .NmPessoa = String.Empty
                    End If

                    If DReader("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = CStr(DReader("Cd_CgcCpf"))
                    Else
                        .CdCgcCpf = String.Empty
                    End If

                    If DReader("Cd_Ep") IsNot DBNull.Value Then
                        .CdEp = CStr(DReader("Cd_Ep"))
                    Else
                        .CdEp = String.Empty
                    End If

                    If DReader("Cd_IEstRg") IsNot DBNull.Value Then
                        .CdIEstRg = CStr(DReader("Cd_IEstRg"))
                    Else
                        .CdIEstRg = String.Empty
                    End If

                    If DReader("Cd_Telefone") IsNot DBNull.Value Then
                        .CdTelefone = CStr(DReader("Cd_Telefone"))
                    Else
                        .CdTelefone = String.Empty
                    End If

                    ' Stored as text through CStr rather than as a Date, so the property holds
                    ' whatever string the conversion produces from the column value.
                    If DReader("Dt_FundNasc") IsNot DBNull.Value Then
                        .DtFundNasc = CStr(DReader("Dt_FundNasc"))
                    Else
                        .DtFundNasc = String.Empty
                    End If

                    If DReader("Nm_Filiacao") IsNot DBNull.Value Then
                        .NmFiliacao = CStr(DReader("Nm_Filiacao"))
                    Else
                        .NmFiliacao = String.Empty
                    End If

                    ' The address code columns No_Imovel, Cd_Bairro, Cd_TipoLogradouro, Cd_UF and
                    ' Cd_Cidade fall back to "0" through CStr(0), not to an empty string. For
                    ' example, a row with both Cd_Bairro and Nm_Bairro NULL yields CdBairro = "0"
                    ' and NmBairro = "".
                    If DReader("No_Imovel") IsNot DBNull.Value Then
                        .NoImovel = CStr(DReader("No_Imovel"))
                    Else
                        .NoImovel = CStr(0)
                    End If

                    If DReader("Cd_Bairro") IsNot DBNull.Value Then
                        .CdBairro = CStr(DReader("Cd_Bairro"))
                    Else
                        .CdBairro = CStr(0)
                    End If

                    If DReader("Cd_TipoLogradouro") IsNot DBNull.Value Then
                        .CdTipoLogradouro = CStr(DReader("Cd_TipoLogradouro"))
                    Else
                        .CdTipoLogradouro = CStr(0)
                    End If

                    If DReader("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = CStr(DReader("Cd_UF"))
                    Else
                        .CdUF = CStr(0)
                    End If

                    If DReader("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = CStr(DReader("Cd_Cidade"))
                    Else
                        .CdCidade = CStr(0)
                    End If

                    If DReader("Dt_Inclusao") IsNot DBNull.Value Then
                        .DtInclusao = CStr(DReader("Dt_Inclusao"))
                    Else
                        .DtInclusao = String.Empty
                    End If

                    If DReader("Nm_Logradouro") IsNot DBNull.Value Then
                        .NmLogradouro = CStr(DReader("Nm_Logradouro"))
                    Else
                        .NmLogradouro = String.Empty
                    End If

                    If DReader("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = CStr(DReader("Ds_SiglaUF"))
                    Else
                        .DsSiglaUF = String.Empty
                    End If

                    If DReader("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = CStr(DReader("Nm_Cidade"))
                    Else
                        .NmCidade = String.Empty
                    End If

                    If DReader("Nm_Bairro") IsNot DBNull.Value Then
                        .NmBairro = CStr(DReader("Nm_Bairro"))
                    Else
                        .NmBairro = String.Empty
                    End If

                    If DReader("Ds_Complemento") IsNot DBNull.Value Then
                        .DsComplemento = CStr(DReader("Ds_Complemento"))
                    Else
                        .DsComplemento = String.Empty
                    End If

                    If DReader("Ds_PontoDeReferencia") IsNot DBNull.Value Then
                        .DsPontoDeReferencia = CStr(DReader("Ds_PontoDeReferencia"))
                    Else
                        .DsPontoDeReferencia = String.Empty
                    End If

                    ' Read as an Integer and set to 0 when NULL, like CdPessoa.
                    If DReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(DReader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                'Adicionando o motorista a coleção de retorno
                ListMotorista.Add(ObjMotorista)
            End While
        Catch excecao As Exception
            ' Any failure, including a denied permission or a bad conversion, reaches the caller;
            ' the Finally block still runs first.
            Throw excecao
        Finally
            ' Runs on success and on failure, so the returned objects come back with their shared
            ' BancoDeDados closed until a later call reopens it.
            BDados.FecharConexao()
            If DReader IsNot Nothing Then DReader.Close()
        End Try
        Return ListMotorista
    End Function

    ''' <summary>
    ''' Looks up a single record by code. A code of 0 is rejected with a plain Exception before any
    ''' connection is opened. Only the first row of the reader is used, and the method returns
    ''' Nothing when the DAL returns no row.
    ''' </summary>
    Public Function Obter(ByRef CdPessoa As Integer) As MotoristaBO
        If (CdPessoa = 0) Then
            Throw New System.Exception("Erro na consulta da Motorista, não foi informado o código para pesquisa")
        End If
        Dim ObjMotoristaDAL As IMotoristaDAL = FabricaDeDados.FabricarMotoristaDAL()
        Dim DReader As Common.DbDataReader
        Dim ObjMotorista As MotoristaBO = Nothing
        Try
            ' Opened before the permission check for the same reason as in Consultar: the user
            ' lookup needs BDados.
            BDados.AbrirConexao()
            ' Validacao das Permissões do Usuário 
            If Not _acessoPermitido("Consultar") Then
                '16/04/2007 - Mensagem alterada
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            'Chamada ao Método que irá efetuar a consulta
            DReader = ObjMotoristaDAL._obter(BDados, CdPessoa)
            'Atribuindo o valor do DReader ao Objeto MotoristaBO
            If DReader.Read Then
                ' Built only when a row exists, so ObjMotorista stays Nothing when the code is not
                ' found.
                ObjMotorista = New MotoristaBO(BDados)

                With ObjMotorista

                    ' Uses the same NULL defaults as Consultar: empty strings for text, "0" for
                    ' the address codes, and 0 or False for the numeric and flag columns.
                    If DReader("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = CInt(DReader("Cd_Pessoa"))
                    Else
                        .CdPessoa = 0
                    End If

                    If DReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(DReader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If DReader("Nm_Pessoa") IsNot DBNull.Value Then
                        .NmPessoa = CStr(DReader("Nm_Pessoa"))
                    Else
                        .NmPessoa = String.Empty
                    End If

                    If DReader("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = CStr(DReader("Cd_CgcCpf"))
                    Else
                        .CdCgcCpf = String.Empty
                    End If

                    If DReader("Cd_Ep") IsNot DBNull.Value Then
                        .CdEp = CStr(DReader("Cd_Ep"))
                    Else
                        .CdEp = String.Empty
                    End If

                    If DReader("Cd_IEstRg") IsNot DBNull.Value Then
                        .CdIEstRg = CStr(DReader("Cd_IEstRg"))
                    Else
                        .CdIEstRg = String.Empty
                    End If

                    If DReader("Cd_Telefone") IsNot DBNull.Value Then
                        .CdTelefone = CStr(DReader("Cd_Telefone"))
                    Else
                        .CdTelefone = String.Empty
                    End If

                    If DReader("Dt_FundNasc") IsNot DBNull.Value Then
                        .DtFundNasc = CStr(DReader("Dt_FundNasc"))
                    Else
                        .DtFundNasc = String.Empty
                    End If

                    If DReader("Nm_Filiacao") IsNot DBNull.Value Then
                        .NmFiliacao = CStr(DReader("Nm_Filiacao"))
                    Else
                        .NmFiliacao = String.Empty
                    End If

                    ' A NULL No_Imovel becomes "0", as in every reader in this class.
                    If DReader("No_Imovel") IsNot DBNull.Value Then
                        .NoImovel = CStr(DReader("No_Imovel"))
                    Else
                        .NoImovel = CStr(0)
                    End If

                    If DReader("Cd_Bairro") IsNot DBNull.Value Then
                        .CdBairro = CStr(DReader("Cd_Bairro"))
                    Else
                        .CdBairro = CStr(0)
                    End If

                    If DReader("Cd_TipoLogradouro") IsNot DBNull.Value Then
                        .CdTipoLogradouro = CStr(DReader("Cd_TipoLogradouro"))
                    Else
                        .CdTipoLogradouro = CStr(0)
                    End If

                    If DReader("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = CStr(DReader("Cd_UF"))
                    Else
                        .CdUF = CStr(0)
                    End If

                    If DReader("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = CStr(DReader("Cd_Cidade"))
                    Else
                        .CdCidade = CStr(0)
                    End If

                    If DReader("Dt_Inclusao") IsNot DBNull.Value Then
                        .DtInclusao = CStr(DReader("Dt_Inclusao"))
                    Else
                        .DtInclusao = String.Empty
                    End If

                    If DReader("Nm_Logradouro") IsNot DBNull.Value Then
                        .NmLogradouro = CStr(DReader("Nm_Logradouro"))
                    Else
                        .NmLogradouro = String.Empty
                    End If

                    If DReader("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = CStr(DReader("Ds_SiglaUF"))
                    Else
                        .DsSiglaUF = String.Empty
                    End If

                    If DReader("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = CStr(DReader("Nm_Cidade"))
                    Else
                        .NmCidade = String.Empty
                    End If

                    If DReader("Nm_Bairro") IsNot DBNull.Value Then
                        .NmBairro = CStr(DReader("Nm_Bairro"))
                    Else
                        .NmBairro = String.Empty
                    End If

                    If DReader("Ds_Complemento") IsNot DBNull.Value Then
                        .DsComplemento = CStr(DReader("Ds_Complemento"))
                    Else
                        .DsComplemento = String.Empty
                    End If

                    If DReader("Ds_PontoDeReferencia") IsNot DBNull.Value Then
                        .DsPontoDeReferencia = CStr(DReader("Ds_PontoDeReferencia"))
                    Else
                        .DsPontoDeReferencia = String.Empty
                    End If

                    If DReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(DReader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch excecao As Exception
            Throw excecao
        Finally
            ' Closes the connection and the reader whether the lookup found a row, found none or
            ' threw.
            BDados.FecharConexao()
            If DReader IsNot Nothing Then DReader.Close()
        End Try
        ' Nothing here means no row matched CdPessoa.
        Return ObjMotorista
    End Function

    ''' <summary>
    ''' Reads exactly as Consultar does but never opens or closes the connection. The caller must
    ''' already have BDados open and must close it afterwards; this method closes only the reader.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoa As Integer = 0,
                          Optional ByVal CdCgcCpf As String = "",
                          Optional ByVal NmPessoa As String = "") As List(Of MotoristaBO)

        ' The DAL is given this class's BancoDeDados, so the query runs on whatever connection
        ' state the caller set up.
        Dim _objMotoristaDAL As IMotoristaDAL = FabricaDeDados.FabricarMotoristaDAL()
        Dim _dReader As Common.DbDataReader = Nothing

        Dim _ListMotorista As List(Of MotoristaBO) = New List(Of MotoristaBO)

        Try
            ' Validacao das Permissões do Usuário 
            If Not _acessoPermitido("Consultar") Then
                '16/04/2007 - Mensagem alterada
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            'Chamada ao Método que irá efetuar a consulta
            _dReader = _objMotoristaDAL._consultar(BDados, CdPessoa, CdCgcCpf, NmPessoa)

            'Controle para instanciar a coleção de MotoristaBO a ser retornada
            While _dReader.Read
                ' Bound to the same BancoDeDados the caller is already using.
                Dim objMotorista As MotoristaBO = New MotoristaBO(BDados)
                With objMotorista
                    ' The NULL handling here matches Consultar, Obter and _obter column by column,
                    ' so a change to one mapping must be repeated in all four readers to keep
                    ' results consistent.
                    If _dReader("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = CInt(_dReader("Cd_Pessoa"))
                    Else
                        .CdPessoa = 0
                    End If

                    If _dReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(_dReader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If _dReader("Nm_Pessoa") IsNot DBNull.Value Then
                        .NmPessoa = CStr(_dReader("Nm_Pessoa"))
                    Else
                        .NmPessoa = String.Empty
                    End If

                    If _dReader("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = CStr(_dReader("Cd_CgcCpf"))
                    Else
                        .CdCgcCpf = String.Empty
                    End If

                    If _dReader("Cd_Ep") IsNot DBNull.Value Then
                        .CdEp = CStr(_dReader("Cd_Ep"))
                    Else
                        .CdEp = String.Empty
                    End If

                    If _dReader("Cd_IEstRg") IsNot DBNull.Value Then
                        .CdIEstRg = CStr(_dReader("Cd_IEstRg"))
                    Else
                        .CdIEstRg = String.Empty
                    End If

                    If _dReader("Cd_Telefone") IsNot DBNull.Value Then
                        .CdTelefone = CStr(_dReader("Cd_Telefone"))
                    Else
                        .CdTelefone = String.Empty
                    End If

                    If _dReader("Dt_FundNasc") IsNot DBNull.Value Then
                        .DtFundNasc = CStr(_dReader("Dt_FundNasc"))
                    Else
                        .DtFundNasc = String.Empty
                    End If

                    If _dReader("Nm_Filiacao") IsNot DBNull.Value Then
                        .NmFiliacao = CStr(_dReader("Nm_Filiacao"))
                    Else
                        .NmFiliacao = String.Empty
                    End If

                    ' A NULL No_Imovel becomes "0" here too, not an empty string.
                    If _dReader("No_Imovel") IsNot DBNull.Value Then
                        .NoImovel = CStr(_dReader("No_Imovel"))
                    Else
                        .NoImovel = CStr(0)
                    End If

                    If _dReader("Cd_Bairro") IsNot DBNull.Value Then
                        .CdBairro = CStr(_dReader("Cd_Bairro"))
                    Else
                        .CdBairro = CStr(0)
                    End If

                    If _dReader("Cd_TipoLogradouro") IsNot DBNull.Value Then
                        .CdTipoLogradouro = CStr(_dReader("Cd_TipoLogradouro"))
                    Else
                        .CdTipoLogradouro = CStr(0)
                    End If

                    If _dReader("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = CStr(_dReader("Cd_UF"))
                    Else
                        .CdUF = CStr(0)
                    End If

                    If _dReader("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = CStr(_dReader("Cd_Cidade"))
                    Else
                        .CdCidade = CStr(0)
                    End If

                    If _dReader("Dt_Inclusao") IsNot DBNull.Value Then
                        .DtInclusao = CStr(_dReader("Dt_Inclusao"))
                    Else
                        .DtInclusao = String.Empty
                    End If

                    If _dReader("Nm_Logradouro") IsNot DBNull.Value Then
                        .NmLogradouro = CStr(_dReader("Nm_Logradouro"))
                    Else
                        .NmLogradouro = String.Empty
                    End If

                    If _dReader("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = CStr(_dReader("Ds_SiglaUF"))
                    Else
                        .DsSiglaUF = String.Empty
                    End If

                    If _dReader("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = CStr(_dReader("Nm_Cidade"))
                    Else
                        .NmCidade = String.Empty
                    End If

                    If _dReader("Nm_Bairro") IsNot DBNull.Value Then
                        .NmBairro = CStr(_dReader("Nm_Bairro"))
                    Else
                        .NmBairro = String.Empty
                    End If

                    If _dReader("Ds_Complemento") IsNot DBNull.Value Then
                        .DsComplemento = CStr(_dReader("Ds_Complemento"))
                    Else
                        .DsComplemento = String.Empty
                    End If

                    If _dReader("Ds_PontoDeReferencia") IsNot DBNull.Value Then
                        .DsPontoDeReferencia = CStr(_dReader("Ds_PontoDeReferencia"))
                    Else
                        .DsPontoDeReferencia = String.Empty
                    End If

                    ' Set to 0 when NULL, as in the public readers.
                    If _dReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(_dReader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                'Adicionando o motorista a coleção de retorno
                _ListMotorista.Add(objMotorista)
            End While

        Catch excecao As Exception
            Throw excecao
        Finally
            ' Only the reader is closed; the connection is left as the caller had it.
            If _dReader IsNot Nothing Then _dReader.Close()
        End Try
        ' An empty list comes back when no row matched.
        Return _ListMotorista
    End Function

    ''' <summary>
    ''' Has the same contract as Obter: 0 is rejected before any work, the method returns Nothing
    ''' when no row is found, and only the first row is read. It does not open or close the
    ''' connection, so the caller must manage it.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoa As Integer) As MotoristaBO
        If (CdPessoa = 0) Then
            Throw New System.Exception("Erro na consulta da Motorista, não foi informado o código para pesquisa")
        End If

        Dim _objMotoristaDAL As IMotoristaDAL = FabricaDeDados.FabricarMotoristaDAL()
        Dim _dReader As Common.DbDataReader
        Dim _objMotorista As MotoristaBO = Nothing

        Try
            ' Validacao das Permissões do Usuário 
            If Not _acessoPermitido("Consultar") Then
                '16/04/2007 - Mensagem alterada
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            'Chamada ao Método que irá efetuar a consulta
            _dReader = _objMotoristaDAL._obter(BDados, CdPessoa)
            'Atribuindo o valor do _dReader ao Objeto MotoristaBO
            If _dReader.Read Then
                ' Built only when the reader has a row.
                _objMotorista = New MotoristaBO(BDados)

                With _objMotorista
                    ' The column mappings and NULL defaults are the same as in the other three
                    ' readers.
                    If _dReader("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = CInt(_dReader("Cd_Pessoa"))
                    Else
                        .CdPessoa = 0
                    End If

                    If _dReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(_dReader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If _dReader("Nm_Pessoa") IsNot DBNull.Value Then
                        .NmPessoa = CStr(_dReader("Nm_Pessoa"))
                    Else
                        .NmPessoa = String.Empty
                    End If

                    If _dReader("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = CStr(_dReader("Cd_CgcCpf"))
                    Else
                        .CdCgcCpf = String.Empty
                    End If

                    If _dReader("Cd_Ep") IsNot DBNull.Value Then
                        .CdEp = CStr(_dReader("Cd_Ep"))
                    Else
                        .CdEp = String.Empty
                    End If

                    If _dReader("Cd_IEstRg") IsNot DBNull.Value Then
                        .CdIEstRg = CStr(_dReader("Cd_IEstRg"))
                    Else
                        .CdIEstRg = String.Empty
                    End If

                    If _dReader("Cd_Telefone") IsNot DBNull.Value Then
                        .CdTelefone = CStr(_dReader("Cd_Telefone"))
                    Else
                        .CdTelefone = String.Empty
                    End If

                    If _dReader("Dt_FundNasc") IsNot DBNull.Value Then
                        .DtFundNasc = CStr(_dReader("Dt_FundNasc"))
                    Else
                        .DtFundNasc = String.Empty
                    End If

                    If _dReader("Nm_Filiacao") IsNot DBNull.Value Then
                        .NmFiliacao = CStr(_dReader("Nm_Filiacao"))
                    Else
                        .NmFiliacao = String.Empty
                    End If

                    If _dReader("No_Imovel") IsNot DBNull.Value Then
                        .NoImovel = CStr(_dReader("No_Imovel"))
                    Else
                        .NoImovel = CStr(0)
                    End If

                    If _dReader("Cd_Bairro") IsNot DBNull.Value Then
                        .CdBairro = CStr(_dReader("Cd_Bairro"))
                    Else
                        .CdBairro = CStr(0)
                    End If

                    If _dReader("Cd_TipoLogradouro") IsNot DBNull.Value Then
                        .CdTipoLogradouro = CStr(_dReader("Cd_TipoLogradouro"))
                    Else
                        .CdTipoLogradouro = CStr(0)
                    End If

                    If _dReader("Cd_UF") IsNot DBNull.Value Then
                        .CdUF = CStr(_dReader("Cd_UF"))
                    Else
                        .CdUF = CStr(0)
                    End If

                    If _dReader("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = CStr(_dReader("Cd_Cidade"))
                    Else
                        .CdCidade = CStr(0)
                    End If

                    If _dReader("Dt_Inclusao") IsNot DBNull.Value Then
                        .DtInclusao = CStr(_dReader("Dt_Inclusao"))
                    Else
                        .DtInclusao = String.Empty
                    End If

                    If _dReader("Nm_Logradouro") IsNot DBNull.Value Then
                        .NmLogradouro = CStr(_dReader("Nm_Logradouro"))
                    Else
                        .NmLogradouro = String.Empty
                    End If

                    If _dReader("Ds_SiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = CStr(_dReader("Ds_SiglaUF"))
                    Else
                        .DsSiglaUF = String.Empty
                    End If

                    If _dReader("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = CStr(_dReader("Nm_Cidade"))
                    Else
                        .NmCidade = String.Empty
                    End If

                    If _dReader("Nm_Bairro") IsNot DBNull.Value Then
                        .NmBairro = CStr(_dReader("Nm_Bairro"))
                    Else
                        .NmBairro = String.Empty
                    End If

                    If _dReader("Ds_Complemento") IsNot DBNull.Value Then
                        .DsComplemento = CStr(_dReader("Ds_Complemento"))
                    Else
                        .DsComplemento = String.Empty
                    End If

                    If _dReader("Ds_PontoDeReferencia") IsNot DBNull.Value Then
                        .DsPontoDeReferencia = CStr(_dReader("Ds_PontoDeReferencia"))
                    Else
                        .DsPontoDeReferencia = String.Empty
                    End If

                    If _dReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(_dReader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch excecao As Exception
            Throw excecao
        Finally
            ' Closes only the reader; the connection stays open for the caller.
            If _dReader IsNot Nothing Then _dReader.Close()
        End Try
        ' Nothing means no row matched CdPessoa.
        Return _objMotorista
    End Function

    ''' <summary>
    ''' Saves a list inside one new transaction. Only objects whose FoiAtualizado() returns True get
    ''' this BancoDeDados and a call to _salvar, so unchanged items cause no database work. Complete
    ''' runs only after every save has returned, so an exception from any item leaves the scope
    ''' uncompleted and the whole batch is rolled back.
    ''' </summary>
    Public Sub Salvar(ByRef MotoristaBO As List(Of MotoristaBO))
        Try
            ' Opened here only so the permission check can load the user; it is closed again
            ' before the transaction starts.
            BDados.AbrirConexao()
            ' Validacao das Permissões do Usuário
            If Not _acessoPermitido("Alterar") Then
                '16/04/2007 - Mensagem alterada
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            'Fechando a conexão pois o TransactionScope estava iniciando uma transação de distribuída
            ' por manter uma conexão aberta quando se inicia o TransactionScope
            BDados.FecharConexao()
            ' RequiresNew starts a transaction that is independent of any ambient one, so an outer
            ' scope's rollback does not undo this batch, and this batch's rollback does not undo
            ' the outer scope.
            Using Trn As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                'reabrindo a conexão
                BDados.AbrirConexao() 'abre a conexão 
                ' With an empty list the loop does nothing, and an empty transaction is completed.
                For Each objMotorista As MotoristaBO In MotoristaBO
                    If objMotorista.FoiAtualizado() Then
                        ' Rebinding each object to this BancoDeDados makes its save run on the
                        ' connection opened inside the scope, even when another instance created
                        ' the object.
                        objMotorista.DefinirBDados(BDados)
                        objMotorista._salvar()
                    End If
                Next

                ' Without this call, disposing the scope at End Using rolls back every save made
                ' in the loop.
                Trn.Complete()
            End Using
        Catch excecao As Exception
            Throw excecao
        Finally
            ' Runs after the scope has been disposed, whether the batch committed or rolled back.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Saves a single object. Unlike the list overload, it does not check FoiAtualizado, so _salvar
    ''' always runs for the object given.
    ''' </summary>
    Public Sub Salvar(ByRef MotoristaBO As MotoristaBO)
        Try
            BDados.AbrirConexao()
            ' Validacao das Permissões do Usuário 
            If Not _acessoPermitido("Alterar") Then
                '16/04/2007 - Mensagem alterada
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            'Fechando a conexão pois o TransactionScope estava iniciando uma transação de distribuída
            ' por manter uma conexão aberta quando se inicia o TransactionScope
            BDados.FecharConexao()
            Using Trn As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                'reabrindo a conexão
                BDados.AbrirConexao() 'abre a conexão 
                ' Binds the object to the connection reopened inside the scope before it saves
                ' itself.
                MotoristaBO.DefinirBDados(BDados)
                MotoristaBO._salvar()
                ' Reached only if _salvar returns without throwing; otherwise the scope rolls the
                ' save back.
                Trn.Complete()
            End Using
        Catch excecao As Exception
            Throw excecao
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an unsaved MotoristaBO bound to this BancoDeDados and writes nothing to the
    ''' database. Access is checked with the "Alterar" permission name, not "Incluir".
    ''' </summary>
    Public Function Novo() As MotoristaBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The return value is fixed before Finally closes the connection, so the new object
            ' holds a BancoDeDados whose connection is closed.
            Return New MotoristaBO(BDados)
        Catch excecao As Exception
            Throw excecao
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one object and returns the Integer produced by its _incluir. Unlike Salvar and
    ''' Excluir, it runs on the connection opened here without a TransactionScope.
    ''' </summary>
    Public Function Incluir(ByRef Motorista As MotoristaBO) As Integer

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' Binds the object to this class's connection before it inserts itself.
            Motorista.DefinirBDados(BDados)
            Return Motorista._incluir()
        Catch excecao As Exception
            Throw excecao
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Updates one object through _alterar on the connection opened here. There is no
    ''' TransactionScope, so whether the update is atomic is decided inside _alterar.
    ''' </summary>
    Public Sub Alterar(ByRef Motorista As MotoristaBO)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Binds the object to this class's connection before it updates itself.
            Motorista.DefinirBDados(BDados)
            Motorista._alterar()

        Catch excecao As Exception
            Throw excecao
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every object in the list inside one RequiresNew transaction. Unlike the list Salvar,
    ''' there is no FoiAtualizado filter, so _excluir runs for every item.
    ''' </summary>
    Public Sub Excluir(ByRef MotoristaBO As List(Of MotoristaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            ' Validacao das Permissões do Usuário
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            'Fechando a conexão pois o TransactionScope estava iniciando uma transação de distribuída
            ' por manter uma conexão aberta quando se inicia o TransactionScope
            BDados.FecharConexao()

            ' An exception from any item's _excluir skips Complete, so all deletions in the batch
            ' are rolled back when the scope is disposed.
            Using Trn As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                'reabrindo a conexão
                BDados.AbrirConexao()
                'abre a conexão 
                For Each objMotorista As MotoristaBO In MotoristaBO
                    ' Each object is bound to the connection reopened inside the scope before it
                    ' deletes itself.
                    objMotorista.DefinirBDados(BDados)
                    objMotorista._excluir()
                Next

                ' Commits every deletion in the list at once when the scope ends.
                Trn.Complete()
            End Using
        Catch excecao As Exception
            Throw excecao
        Finally
            ' Closes the connection after the scope has finished, whether it committed or rolled
            ' back.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a single object with the same permission check, close-and-reopen order and commit
    ''' rule as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef MotoristaBO As MotoristaBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            ' Validacao das Permissões do Usuário 
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            'Fechando a conexão pois o TransactionScope estava iniciando uma transação de distribuída
            ' por manter uma conexão aberta quando se inicia o TransactionScope
            BDados.FecharConexao()

            Using Trn As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                'reabrindo a conexão
                BDados.AbrirConexao()
                'abre a conexão 
                MotoristaBO.DefinirBDados(BDados)
                ' If this throws, Complete is skipped and the deletion is rolled back when the
                ' scope is disposed.
                MotoristaBO._excluir()

                Trn.Complete()
            End Using
        Catch excecao As Exception
            Throw excecao
        Finally
            ' Always closes the connection, including after a denied permission.
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Private"

    ''' <summary>
    ''' Loads the current user from the context using usuarioVO and BDados, which is why every
    ''' caller opens the connection first. The result then depends only on the method name: each of
    ''' the five names below returns True, and any other name throws ErroGenericoException rather
    ''' than returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _usuarioBO As UsuarioBO
        Dim _icAcessoPermitido As Boolean = False

        'Obtendo o objeto usuário do contexto
        _usuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        'Todo método em qualquer BP deve ser verificado o acesso antes de executá-lo'
        Select Case dsMetodo
            Case "Consultar"
                _icAcessoPermitido = True
            Case "Incluir"
                _icAcessoPermitido = True
            Case "Alterar"
                _icAcessoPermitido = True
            Case "Excluir"
                _icAcessoPermitido = True
            Case "Imprimir"
                _icAcessoPermitido = True
            ' For example, "Imprimir" returns True, while a name such as "Listar" reaches this
            ' branch and throws an exception whose message includes the name.
            Case Else
                '16/04/2007 - Mensagem alterada
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        ' Reached only through one of the five named cases, so the value returned here is True.
        Return _icAcessoPermitido
    End Function

#End Region

End Class
