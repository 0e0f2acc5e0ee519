' Business logic for RFID card records. Reads go through an ICartaoRfIdDAL made by FabricaDeDados,
' and each reader row becomes a CartaoRfIdBO bound to this object's BancoDeDados. Saves, inserts,
' updates and deletes run inside a new TransactionScope. Public methods open the connection
' themselves, run _acessoPermitido and call FecharConexao in Finally. Most underscore-prefixed
' Friend methods work on a connection the caller already opened, so they can join the caller's
' unit of work. Inserts and updates also queue a task through a fresh AutomacaoBombaBP built on
' the same BancoDeDados and user.
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador


''' <summary> 
''' BP do CartaoRfId.
''' </summary> 
''' <remarks> 
''' Classe que contem regras de negócio para CartaoRfIdBO
''' </remarks>
Public Class CartaoRfIdBP

    ''' <summary>
    ''' Database object used by every method here and handed to each CartaoRfIdBO this class creates
    ''' or saves. Only the constructors assign it; nothing replaces it afterwards.
    ''' </summary>
    Private _BDados As BancoDeDados
    '''<summary>Obtem o Banco de Dados </summary> 
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
    ''' <summary>
    ''' User given to the constructor. _acessoPermitido resolves it through Contexto._obterUsuario,
    ''' and _automacaoBombaBP passes it on to AutomacaoBombaBP.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    '''<summary>Obtem o usuario logado no sistema </summary> 
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Builds a new AutomacaoBombaBP on every call, with this object's BancoDeDados and user. Task
    ''' inserts therefore run on the same database object, and, when called from Incluir or Alterar,
    ''' while that method's TransactionScope is still ambient. Nothing is cached between calls.
    ''' </summary>
    Function _automacaoBombaBP() As AutomacaoBombaBP
        Return New AutomacaoBombaBP(BDados, Me.usuarioVO)

    End Function

    Public Event AndamentoCartaoRfId(ByVal DsAndamento As String)

    '''<summary>Construtor da classe CartaoRfId </summary> 
    Sub New()
        ' Always throws, so no instance can exist without a module and therefore without a
        ' BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CartaoRfIdBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Construtor que informar para o BD o NomeParaClasse(Relacao_Modulo) qual o modulo que esse BP está sendo utilizado.
    ''' </summary>
    ''' <param name="UsuarioVO"></param> 
    Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        ' Each listed module becomes a BancoDeDados for that same module, with an empty second
        ' argument. A module value that is not listed leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Valor
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Valor, "")
            Case Enumerador.ModuloSistema.PDV
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.PDV, "")
            Case Enumerador.ModuloSistema.Colibri
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Colibri, "")
            Case Enumerador.ModuloSistema.MoBriviLio
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.MoBriviLio, "")
            Case Enumerador.ModuloSistema.MoBriviLioPortaria
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.MoBriviLioPortaria, "")
            Case Enumerador.ModuloSistema.NFCE
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.NFCE, "")
            Case Enumerador.ModuloSistema.NFCENTE
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.NFCENTE, "")
            Case Enumerador.ModuloSistema.ValorCloud
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCloud, "")
            Case Enumerador.ModuloSistema.ValorCloud_NFCE
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCloud_NFCE, "")
            Case Enumerador.ModuloSistema.ValorCloudDesktopNFE
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCloudDesktopNFE, "")
            Case Enumerador.ModuloSistema.ValorCloudWeb
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCloudWeb, "")
        End Select

        Me._usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds instead of creating one. The Friend methods
    ''' below then read and write through the caller's database object and any connection it has
    ''' open.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)

        Me._BDados = BDados

        Me._usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Consultar Cartao de Identificaçao por RF ID 
    ''' </summary>
    ''' <remarks>Retorna uma coleção de CartaoRfIdBO</remarks>
    Public Function Consultar(Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdPessoa As Integer = 0, Optional ByVal DsEtiqueta As String = "", Optional ByVal DsIdentificadorCartao As String = "", Optional ByVal NmPessoa As String = "", Optional ByVal NmFuncionario As String = "", Optional NoTipoIdentificacao As Integer = Nothing) As List(Of CartaoRfIdBO)

        ' Returns every matching card, or an empty list when nothing matches. Unused filters keep
        ' their defaults and go to the DAL unchanged: 0, an empty string, and 0 for
        ' NoTipoIdentificacao, because Nothing for an Integer is 0. A new DAL is obtained from the
        ' factory on each call.
        Dim IcartaoRfIdDal As ICartaoRfIdDAL = FabricaDeDados.FabricarCartaoRfIdDAL
        Dim obj As DbDataReader = Nothing

        Dim CartaosRfId As New List(Of CartaoRfIdBO)
        Try
            ' Opened before the permission check because _acessoPermitido loads the user with this
            ' BancoDeDados.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            obj = IcartaoRfIdDal._consultar(Me.BDados, CdFuncionario, CdPessoaUsuaria, CdPessoa, DsEtiqueta, DsIdentificadorCartao, NmPessoa, NmFuncionario, NoTipoIdentificacao)

            ' The reader starts before the first row. Each Read = True moves to the next row, and
            ' the loop stops after the last one.
            Do While obj.Read = True

                ' Each row gets its own CartaoRfIdBO bound to BDados, so the returned objects can
                ' later be passed to Salvar, Alterar or Excluir.
                Dim oCartaoRfId As New CartaoRfIdBO(Me.BDados)

                With oCartaoRfId
                    ' Every column is tested against DBNull before CType, because converting
                    ' DBNull to Integer, Boolean or String throws. NULL integer codes become 0
                    ' (Nothing for Integer), NULL Ic_Sincronizado becomes False, and NULL texts
                    ' become String.Empty. A NULL Cd_Pessoa and a stored 0 therefore look the same
                    ' to callers.
                    If Not obj("Cd_Pessoa") Is DBNull.Value Then .CdPessoa = CType(obj("Cd_Pessoa"), Integer) Else .CdPessoa = Nothing
                    If Not obj("Cd_Veiculo") Is DBNull.Value Then .CdVeiculo = CType(obj("Cd_Veiculo"), String) Else .CdVeiculo = String.Empty
                    If Not obj("Cd_Funcionario") Is DBNull.Value Then .CdFuncionario = CType(obj("Cd_Funcionario"), Integer) Else .CdFuncionario = Nothing
                    If Not obj("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(obj("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If Not obj("Ds_Etiqueta") Is DBNull.Value Then .DsEtiqueta = CType(obj("Ds_Etiqueta"), String) Else .DsEtiqueta = String.Empty
                    If Not obj("Ds_IdentificadorCartao") Is DBNull.Value Then .DsIdentificadorCartao = CType(obj("Ds_IdentificadorCartao"), String) Else .DsIdentificadorCartao = String.Empty
                    If Not obj("Ds_TipoAtualizacaoAutomacao") Is DBNull.Value Then .DsTipoAtualizacaoAutomacao = CType(obj("Ds_TipoAtualizacaoAutomacao"), String) Else .DsTipoAtualizacaoAutomacao = String.Empty
                    If Not obj("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(obj("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If Not obj("No_PosicaoRegistro") Is DBNull.Value Then .NoPosicaoRegistro = CType(obj("No_PosicaoRegistro"), Integer) Else .NoPosicaoRegistro = Nothing
                    If Not obj("Nm_Funcionario") Is DBNull.Value Then .NmFuncionario = CType(obj("Nm_Funcionario"), String) Else .NmFuncionario = String.Empty
                    If Not obj("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = CType(obj("Nm_Pessoa"), String) Else .NmPessoa = String.Empty
                    ' Image columns are read as whole byte arrays. A NULL image leaves the
                    ' property as Nothing, not as an empty array.
                    If Not obj("Im_Etiqueta") Is DBNull.Value Then .ImEtiqueta = CType(obj("Im_Etiqueta"), Byte()) Else .ImEtiqueta = Nothing
                    If Not obj("Im_Veiculo") Is DBNull.Value Then .ImVeiculo = CType(obj("Im_Veiculo"), Byte()) Else .ImVeiculo = Nothing
                    If Not obj("No_TipoIdentificacao") Is DBNull.Value Then .NoTipoIdentificacao = CType(obj("No_TipoIdentificacao"), Integer) Else .NoTipoIdentificacao = Nothing
                    If Not obj("Ds_TipoIdentificacao") Is DBNull.Value Then .DsTipoIdentificacao = CType(obj("Ds_TipoIdentificacao"), String) Else .DsTipoIdentificacao = String.Empty
                    ' A NULL No_CheckSum is set to 0 explicitly, which is the same value Nothing
                    ' would give.
                    If Not obj("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(obj("No_CheckSum"), Integer) Else .NoCheckSum = 0

                End With

                ' Rows are added in the order the DAL returns them; this method applies no sorting
                ' or de-duplication.
                CartaosRfId.Add(oCartaoRfId)

            Loop

        Catch ex As Exception

            Throw ex
        Finally

            ' Finally runs on success and after any exception, so the connection opened above is
            ' closed. The reader is closed too if the DAL returned one. obj stays Nothing when the
            ' failure came before _consultar returned, which is why it is tested first.
            Me.BDados.FecharConexao()

            If Not obj Is Nothing Then

                obj.Close()

            End If


        End Try

        ' Reached only when no exception escaped.
        Return CartaosRfId

    End Function

    ''' <summary>
    ''' Obtem um registro correspondente a chave da tabela
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da Pessoa Usuaria</param>
    ''' <param name="DsIdentificadorCartao">Descrição do Identificador do Cartao</param>
    ''' <remarks></remarks>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef DsIdentificadorCartao As String) As CartaoRfIdBO

        ' At least one key part is required. Obter(0, "") throws here before any connection is
        ' opened, while Obter(5, "") or Obter(0, "X") go on to the DAL.
        If CdPessoaUsuaria = 0 And DsIdentificadorCartao = String.Empty Then

            Throw New Exception("Erro na consulta da CartaoRfId, não foi informado o código para pesquisa")

        End If

        Dim ICartaoRfIdDAL As ICartaoRfIdDAL = FabricaDeDados.FabricarCartaoRfIdDAL

        Dim Obj As DbDataReader
        Dim oCartaoRfId As CartaoRfIdBO = Nothing

        Try
            ' The connection is opened before the permission check, which loads the user through
            ' it.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then

                Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            End If

            Obj = ICartaoRfIdDAL._obter(Me.BDados, CdPessoaUsuaria, DsIdentificadorCartao)

            ' Only the first row is read. Further rows are ignored, and when there is no row the
            ' method returns Nothing.
            If Obj.Read = True Then


                oCartaoRfId = New CartaoRfIdBO(Me.BDados)

                With oCartaoRfId

                    ' Same NULL mapping as Consultar: 0 for integer codes, False for
                    ' Ic_Sincronizado, empty strings, and Nothing for images.
                    If Not Obj("Cd_Pessoa") Is DBNull.Value Then .CdPessoa = CType(Obj("Cd_Pessoa"), Integer) Else .CdPessoa = Nothing
                    If Not Obj("Cd_Veiculo") Is DBNull.Value Then .CdVeiculo = CType(Obj("Cd_Veiculo"), String) Else .CdVeiculo = String.Empty
                    If Not Obj("Cd_Funcionario") Is DBNull.Value Then .CdFuncionario = CType(Obj("Cd_Funcionario"), Integer) Else .CdFuncionario = Nothing
                    If Not Obj("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(Obj("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If Not Obj("Ds_Etiqueta") Is DBNull.Value Then .DsEtiqueta = CType(Obj("Ds_Etiqueta"), String) Else .DsEtiqueta = String.Empty
                    If Not Obj("Ds_IdentificadorCartao") Is DBNull.Value Then .DsIdentificadorCartao = CType(Obj("Ds_IdentificadorCartao"), String) Else .DsIdentificadorCartao = String.Empty
                    If Not Obj("Ds_TipoAtualizacaoAutomacao") Is DBNull.Value Then .DsTipoAtualizacaoAutomacao = CType(Obj("Ds_TipoAtualizacaoAutomacao"), String) Else .DsTipoAtualizacaoAutomacao = String.Empty
                    If Not Obj("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(Obj("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If Not Obj("No_PosicaoRegistro") Is DBNull.Value Then .NoPosicaoRegistro = CType(Obj("No_PosicaoRegistro"), Integer) Else .NoPosicaoRegistro = Nothing
                    If Not Obj("Nm_Funcionario") Is DBNull.Value Then .NmFuncionario = CType(Obj("Nm_Funcionario"), String) Else .NmFuncionario = String.Empty
                    If Not Obj("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = CType(Obj("Nm_Pessoa"), String) Else .NmPessoa = String.Empty
                    If Not Obj("Im_Etiqueta") Is DBNull.Value Then .ImEtiqueta = CType(Obj("Im_Etiqueta"), Byte()) Else .ImEtiqueta = Nothing
                    If Not Obj("Im_Veiculo") Is DBNull.Value Then .ImVeiculo = CType(Obj("Im_Veiculo"), Byte()) Else .ImVeiculo = Nothing
                    If Not Obj("No_TipoIdentificacao") Is DBNull.Value Then .NoTipoIdentificacao = CType(Obj("No_TipoIdentificacao"), Integer) Else .NoTipoIdentificacao = Nothing
                    If Not Obj("Ds_TipoIdentificacao") Is DBNull.Value Then .DsTipoIdentificacao = CType(Obj("Ds_TipoIdentificacao"), String) Else .DsTipoIdentificacao = String.Empty
                    If Not Obj("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(Obj("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With

            End If

        Catch ex As Exception

            Throw ex

        Finally

            ' The connection is closed even when a record was found, so the returned object holds
            ' BDados without an open connection. Salvar, Alterar and Excluir open it again before
            ' using the object.
            Me.BDados.FecharConexao()

            If Not Obj Is Nothing Then

                Obj.Close()

            End If

        End Try

        ' Nothing when no row matched.
        Return oCartaoRfId

    End Function

    ''' <summary>
    ''' Consultar Cartao de Identificaçao por RF ID 
    ''' </summary>
    ''' <remarks>Retorna uma coleção de CartaoRfIdBO</remarks>
    Friend Function _consultar(Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdPessoa As Integer = 0, Optional ByVal DsEtiqueta As String = "", Optional ByVal DsIdentificadorCartao As String = "", Optional ByVal NmPessoa As String = "", Optional ByVal NmFuncionario As String = "", Optional NoTipoIdentificacao As Integer = Nothing) As List(Of CartaoRfIdBO)

        ' Same query and mapping as Consultar, but it neither opens nor closes the connection. It
        ' expects the caller to have BDados open, which lets it run within the caller's connection
        ' and transaction.
        Dim IcartaoRfIdDal As ICartaoRfIdDAL = FabricaDeDados.FabricarCartaoRfIdDAL
        Dim obj As DbDataReader = Nothing

        Dim CartaosRfId As New List(Of CartaoRfIdBO)
        Try

            ' The permission check still runs and loads the user over the caller's open
            ' connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            obj = IcartaoRfIdDal._consultar(Me.BDados, CdFuncionario, CdPessoaUsuaria, CdPessoa, DsEtiqueta, DsIdentificadorCartao, NmPessoa, NmFuncionario, NoTipoIdentificacao)

            ' Each row becomes a CartaoRfIdBO bound to BDados, with NULL columns mapped as in
            ' Consultar.
            Do While obj.Read = True

                Dim oCartaoRfId As New CartaoRfIdBO(Me.BDados)

                With oCartaoRfId
                    If Not obj("Cd_Pessoa") Is DBNull.Value Then .CdPessoa = CType(obj("Cd_Pessoa"), Integer) Else .CdPessoa = Nothing
                    If Not obj("Cd_Veiculo") Is DBNull.Value Then .CdVeiculo = CType(obj("Cd_Veiculo"), String) Else .CdVeiculo = String.Empty
                    If Not obj("Cd_Funcionario") Is DBNull.Value Then .CdFuncionario = CType(obj("Cd_Funcionario"), Integer) Else .CdFuncionario = Nothing
                    If Not obj("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(obj("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If Not obj("Ds_Etiqueta") Is DBNull.Value Then .DsEtiqueta = CType(obj("Ds_Etiqueta"), String) Else .DsEtiqueta = String.Empty
                    If Not obj("Ds_IdentificadorCartao") Is DBNull.Value Then .DsIdentificadorCartao = CType(obj("Ds_IdentificadorCartao"), String) Else .DsIdentificadorCartao = String.Empty
                    If Not obj("Ds_TipoAtualizacaoAutomacao") Is DBNull.Value Then .DsTipoAtualizacaoAutomacao = CType(obj("Ds_TipoAtualizacaoAutomacao"), String) Else .DsTipoAtualizacaoAutomacao = String.Empty
                    If Not obj("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(obj("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If Not obj("No_PosicaoRegistro") Is DBNull.Value Then .NoPosicaoRegistro = CType(obj("No_PosicaoRegistro"), Integer) Else .NoPosicaoRegistro = Nothing
                    If Not obj("Nm_Funcionario") Is DBNull.Value Then .NmFuncionario = CType(obj("Nm_Funcionario"), String) Else .NmFuncionario = String.Empty
                    If Not obj("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = CType(obj("Nm_Pessoa"), String) Else .NmPessoa = String.Empty
                    If Not obj("Im_Etiqueta") Is DBNull.Value Then .ImEtiqueta = CType(obj("Im_Etiqueta"), Byte()) Else .ImEtiqueta = Nothing
                    If Not obj("Im_Veiculo") Is DBNull.Value Then .ImVeiculo = CType(obj("Im_Veiculo"), Byte()) Else .ImVeiculo = Nothing
                    If Not obj("No_TipoIdentificacao") Is DBNull.Value Then .NoTipoIdentificacao = CType(obj("No_TipoIdentificacao"), Integer) Else .NoTipoIdentificacao = Nothing
                    If Not obj("Ds_TipoIdentificacao") Is DBNull.Value Then .DsTipoIdentificacao = CType(obj("Ds_TipoIdentificacao"), String) Else .DsTipoIdentificacao = String.Empty
                    If Not obj("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(obj("No_CheckSum"), Integer) Else .NoCheckSum = 0

                End With

                CartaosRfId.Add(oCartaoRfId)

            Loop

        Catch ex As Exception

            Throw ex
        Finally

            ' Only the reader is closed here; the connection stays open for the caller's next
            ' step.
            If Not obj Is Nothing Then

                obj.Close()

            End If


        End Try

        Return CartaosRfId

    End Function

    ''' <summary>
    ''' Obtem um registro correspondente a chave da tabela
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da Pessoa Usuaria</param>
    ''' <param name="DsIdentificadorCartao">Descrição do Identificador do Cartao</param>
    ''' <remarks></remarks>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef DsIdentificadorCartao As String) As CartaoRfIdBO

        ' Same key rule as Obter: CdPessoaUsuaria 0 together with an empty identifier throws
        ' before any query.
        If CdPessoaUsuaria = 0 And DsIdentificadorCartao = String.Empty Then

            Throw New Exception("Erro na consulta da CartaoRfId, não foi informado o código para pesquisa")

        End If

        Dim ICartaoRfIdDAL As ICartaoRfIdDAL = FabricaDeDados.FabricarCartaoRfIdDAL

        Dim Obj As DbDataReader
        Dim oCartaoRfId As CartaoRfIdBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then

                Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            End If

            ' Runs on the caller's open connection. Unlike Obter, this method leaves the
            ' connection open afterwards.
            Obj = ICartaoRfIdDAL._obter(Me.BDados, CdPessoaUsuaria, DsIdentificadorCartao)

            ' Only the first row is used, and no row gives Nothing.
            If Obj.Read = True Then


                oCartaoRfId = New CartaoRfIdBO(Me.BDados)

                With oCartaoRfId

                    If Not Obj("Cd_Pessoa") Is DBNull.Value Then .CdPessoa = CType(Obj("Cd_Pessoa"), Integer) Else .CdPessoa = Nothing
                    If Not Obj("Cd_Veiculo") Is DBNull.Value Then .CdVeiculo = CType(Obj("Cd_Veiculo"), String) Else .CdVeiculo = String.Empty
                    If Not Obj("Cd_Funcionario") Is DBNull.Value Then .CdFuncionario = CType(Obj("Cd_Funcionario"), Integer) Else .CdFuncionario = Nothing
                    If Not Obj("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(Obj("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If Not Obj("Ds_Etiqueta") Is DBNull.Value Then .DsEtiqueta = CType(Obj("Ds_Etiqueta"), String) Else .DsEtiqueta = String.Empty
                    If Not Obj("Ds_IdentificadorCartao") Is DBNull.Value Then .DsIdentificadorCartao = CType(Obj("Ds_IdentificadorCartao"), String) Else .DsIdentificadorCartao = String.Empty
                    If Not Obj("Ds_TipoAtualizacaoAutomacao") Is DBNull.Value Then .DsTipoAtualizacaoAutomacao = CType(Obj("Ds_TipoAtualizacaoAutomacao"), String) Else .DsTipoAtualizacaoAutomacao = String.Empty
                    If Not Obj("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(Obj("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If Not Obj("No_PosicaoRegistro") Is DBNull.Value Then .NoPosicaoRegistro = CType(Obj("No_PosicaoRegistro"), Integer) Else .NoPosicaoRegistro = Nothing
                    If Not Obj("Nm_Funcionario") Is DBNull.Value Then .NmFuncionario = CType(Obj("Nm_Funcionario"), String) Else .NmFuncionario = String.Empty
                    If Not Obj("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = CType(Obj("Nm_Pessoa"), String) Else .NmPessoa = String.Empty
                    If Not Obj("Im_Etiqueta") Is DBNull.Value Then .ImEtiqueta = CType(Obj("Im_Etiqueta"), Byte()) Else .ImEtiqueta = Nothing
                    If Not Obj("Im_Veiculo") Is DBNull.Value Then .ImVeiculo = CType(Obj("Im_Veiculo"), Byte()) Else .ImVeiculo = Nothing
                    If Not Obj("No_TipoIdentificacao") Is DBNull.Value Then .NoTipoIdentificacao = CType(Obj("No_TipoIdentificacao"), Integer) Else .NoTipoIdentificacao = Nothing
                    If Not Obj("Ds_TipoIdentificacao") Is DBNull.Value Then .DsTipoIdentificacao = CType(Obj("Ds_TipoIdentificacao"), String) Else .DsTipoIdentificacao = String.Empty
                    If Not Obj("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(Obj("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With

            End If

        Catch ex As Exception

            Throw ex

        Finally

            ' Closes only the reader, so the caller's connection and transaction stay usable.
            If Not Obj Is Nothing Then

                Obj.Close()

            End If

        End Try

        Return oCartaoRfId

    End Function

    ''' <summary>
    ''' Salvar o objeto CartaoRfIdBO 
    ''' </summary>
    ''' <remarks>Salva o objeto na base por meio da coleção List(Of CartaoRfIdBO)</remarks>
    Public Sub Salvar(ByRef CartaoRfIdBO As List(Of CartaoRfIdBO))

        ' Writes the changed items of the list as one unit. If any exception is raised before
        ' Complete, the scope is disposed without committing and every write made in the loop
        ' rolls back.
        Try
            ' This first open serves only the permission check. The connection is closed again
            ' before the transaction starts.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then

                Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            End If


            Me.BDados.FecharConexao()

            ' RequiresNew starts a separate transaction even when the caller already has one. This
            ' save therefore commits or rolls back on its own, independent of any outer scope.
            Using oTrans As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Reopened inside the scope, so the connection is opened while the new transaction
                ' is ambient.
                Me.BDados.AbrirConexao()
                For Each item As CartaoRfIdBO In CartaoRfIdBO


                    ' Items whose FoiAtualizado is False are skipped. DefinirBDados points each
                    ' remaining item at this object's BancoDeDados before _salvar, so items loaded
                    ' elsewhere still write through this connection. An empty list simply
                    ' completes an empty scope.
                    If item.FoiAtualizado Then item.DefinirBDados(Me.BDados) : item._salvar()

                Next

                ' Complete is the last step inside the Using block. An exception from any item
                ' skips it, and disposing the scope rolls everything back.
                oTrans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally

            ' Runs after the Using block has disposed the scope, so the connection closes only
            ' once the transaction has committed or rolled back.
            Me.BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Salvar o objeto CartaoRfIdBO  
    ''' </summary>
    ''' <remarks>Salva o objeto na base por meio do objeto CartaoRfIdBO </remarks>
    Public Sub Salvar(ByRef CartaoRfIdBO As CartaoRfIdBO)

        ' Same sequence as the list overload, but for one object and without the FoiAtualizado
        ' test. The object always reaches _salvar.
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then

                Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            End If


            Me.BDados.FecharConexao()


            Using oTrans As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                ' Rebinds the object to this BancoDeDados, the one opened inside the scope, before
                ' it writes.
                CartaoRfIdBO.DefinirBDados(Me.BDados)

                CartaoRfIdBO._salvar()

                ' The save is committed only if _salvar returned without throwing.
                oTrans.Complete()

            End Using


        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try

    End Sub


    ''' <summary>
    ''' Incluir o um objeto CartaoRfIdBO no repositório 
    ''' </summary>
    ''' <remarks>Cria uma objeto novo do tipo CartaoRfIdBO</remarks>
    Public Function Novo() As CartaoRfIdBO
        ' Opens the connection only so the permission check can load the user. The new object is
        ' created but not written to the database.
        Try
            Me.BDados.AbrirConexao()


            If Not _acessoPermitido("Incluir") Then

                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            End If

            ' The returned object holds BDados. The Finally block still runs after the Return
            ' value is built, so the connection is closed when the caller receives it.
            Return New CartaoRfIdBO(Me.BDados)

        Catch ex As Exception

            Throw ex

        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Incluir o um objeto CartaoRfIdBO no repositório 
    ''' </summary>
    ''' <remarks>Salva o objeto na base por meio do objeto CartaoRfIdBO </remarks>
    Public Sub Incluir(ByRef CartaoRfId As CartaoRfIdBO)

        Try
            ' Unlike Salvar, the permission check runs inside the transaction scope, after the
            ' connection has been opened there.
            Using oTrans As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()


                If Not _acessoPermitido("Incluir") Then

                    Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

                End If

                ' Binds the card to this BancoDeDados so the insert uses the connection opened in
                ' this scope.
                CartaoRfId.DefinirBDados(Me.BDados)

                ' The insert and the task below both run while this scope is ambient. Complete is
                ' reached only if both succeed.
                CartaoRfId._incluir()

                ' No task number is passed, so _incluirTarefaIdentificacaoRFIDAutomacao derives
                ' the task from NoTipoIdentificacao. For some types it queues nothing.
                _incluirTarefaIdentificacaoRFIDAutomacao(CartaoRfId)

                oTrans.Complete()

            End Using


        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try

    End Sub


    ''' <summary>
    ''' Altera um objeto CartaoRfIdBO no repositório 
    ''' </summary>
    ''' <remarks>Altera o objeto na base por meio do objeto CartaoRfIdBO </remarks>
    Public Sub Alterar(ByRef CartaoRfId As CartaoRfIdBO)

        Try
            ' Same shape as Incluir: open inside a new scope, check permission, update, queue the
            ' automation task, then Complete.
            Using oTrans As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()


                If Not _acessoPermitido("Alterar") Then

                    Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

                End If

                CartaoRfId.DefinirBDados(Me.BDados)

                CartaoRfId._alterar()

                ' An update queues the same task an insert would for the card's type. For example,
                ' a Frentista card queues IncluirIdentificacaoNaAutomacao.
                _incluirTarefaIdentificacaoRFIDAutomacao(CartaoRfId)

                oTrans.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Exclui um objeto CartaoRfIdBO 
    ''' </summary>
    ''' <remarks>Exclui o objeto na base por meio da coleção List(Of CartaoRfIdBO)</remarks>
    Public Sub Excluir(ByRef CartaoRfIdBO As List(Of CartaoRfIdBO), Optional IcSincronizando As Boolean = False)

        ' Deletes every item of the list, with no FoiAtualizado filter, in one new transaction.
        ' One failing delete rolls back the deletes already made earlier in the loop.
        Try
            Me.BDados.AbrirConexao()


            If Not _acessoPermitido("Excluir") Then

                Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            End If

            Me.BDados.FecharConexao()

            Using oTrans As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Opened inside the scope so that all deletes run under the new transaction.
                Me.BDados.AbrirConexao()

                For Each item As CartaoRfIdBO In CartaoRfIdBO

                    ' Each item is rebound to this BancoDeDados before _excluir, so all deletes
                    ' share the connection opened in the scope.
                    item.DefinirBDados(Me.BDados)

                    item._excluir()


                Next

                ' Reached only after every item was deleted without an exception.
                oTrans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally

            Me.BDados.FecharConexao()

        End Try

    End Sub


    ''' <summary>
    ''' Exclui um objeto CartaoRfIdBO 
    ''' </summary>
    ''' <remarks>Exclui o objeto na base por meio do objeto CartaoRfIdBO </remarks>
    Public Sub Excluir(ByRef CartaoRfIdBO As CartaoRfIdBO, Optional IcSincronizando As Boolean = False)

        ' Single-object form of the list overload. The permission check runs on a short-lived
        ' connection, then the delete runs in its own RequiresNew scope. Unlike Incluir and
        ' Alterar, no automation task is queued here.
        Try
            Me.BDados.AbrirConexao()


            If Not _acessoPermitido("Excluir") Then

                Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            End If


            Me.BDados.FecharConexao()


            Using oTrans As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                ' Rebinds the card to the connection opened inside the scope before deleting it.
                CartaoRfIdBO.DefinirBDados(Me.BDados)

                CartaoRfIdBO._excluir()


                oTrans.Complete()
            End Using

        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try


    End Sub

    ''' <summary>
    ''' Returns True for each of the five names in the Select Case and throws ErroGenericoException
    ''' for any other name, so it never returns False. For example, passing "Salvar" would throw,
    ''' which is why both Salvar overloads pass "Alterar". The user is loaded first, so a failure in
    ''' Contexto._obterUsuario surfaces before the name is examined.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim oPermissao As Boolean = False
        Dim oUsuario As UsuarioBO

        ' Uses BDados to load the user, which is why every public method that calls this check
        ' opens the connection beforehand.
        oUsuario = Contexto._obterUsuario(usuarioVO, Me.BDados)

        Select Case dsMetodo

            Case "Consultar"
                oPermissao = True

            Case "Incluir"
                oPermissao = True

            Case "Alterar"
                oPermissao = True

            Case "Excluir"
                oPermissao = True

            Case "Impremir"
                oPermissao = True

            Case Else
                ' The method name and the support note are joined into one string and placed in
                ' the single {0} slot of the message.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return oPermissao

    End Function


    Public Function ObterCartoesComCaixaAberto(ByRef CdPessoaUsuaria As Integer) As List(Of CartaoRfIdBO)

        ' Public wrapper that opens the connection around _obterCartoesComCaixaAberto. There is no
        ' permission check on this path.
        Try

            Me.BDados.AbrirConexao()

            Return _obterCartoesComCaixaAberto(CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        Finally

            ' The Return expression is fully evaluated before Finally runs, so the list is
            ' complete before the connection is closed.
            Me.BDados.FecharConexao()

        End Try


    End Function

    Public Function ObterClienteFidelidade(ByVal CdPessoaUsuaria As Integer, ByVal DsIdentificadorCartao As String) As CartaoRfIdBO
        ' Opens the connection and delegates. _obterClienteFidelidade also calls AbrirConexao and
        ' FecharConexao itself, so on this path each call happens twice.
        Try

            Me.BDados.AbrirConexao()

            Return _obterClienteFidelidade(CdPessoaUsuaria, DsIdentificadorCartao)

        Catch ex As Exception
            Throw ex
        Finally

            Me.BDados.FecharConexao()

        End Try
    End Function

    Public Sub AtualizarTodosIdentificacaoRFIDParaSerCadastradoNaAutomacao(CdPessoaUsuaria As Integer, CdAutomacaoBomba As Integer)
        ' Runs the DAL's bulk update for the given CdPessoaUsuaria and CdAutomacaoBomba in one
        ' call, with no permission check.
        Dim CartaoRfIdDAL As ICartaoRfIdDAL = FabricaDeDados.FabricarCartaoRfIdDAL
        Try

            ' The scope timeout equals the connection timeout in seconds. For example, a
            ' ConnectionTimeout of 30 gives New TimeSpan(0, 0, 30), a 30-second limit for the
            ' whole scope. The connection is opened only after the scope exists.
            Using oTrans As New TransactionScope(TransactionScopeOption.RequiresNew, New TimeSpan(0, 0, Me.BDados.Conexao.ConnectionTimeout))
                Me.BDados.AbrirConexao()
                ' The whole update is a single DAL call, so it commits or rolls back as one step.
                CartaoRfIdDAL._atualizarTodosIdentificacaoRFIDParaSerCadastradoNaAutomacao(Me.BDados, CdPessoaUsuaria, CdAutomacaoBomba)
                oTrans.Complete()

            End Using

        Catch ex As Exception
            ' An exception whose message is exactly this text means nothing was committed, so
            ' it is rethrown like any other one. The test compares message text, so it depends
            ' on that exact wording.
            If ex.Message = "A transação foi anulada." Then
                Throw ex
            Else
                Throw ex
            End If

        Finally

            ' Closes the connection after the scope is disposed, whether the update committed or
            ' not.
            Me.BDados.FecharConexao()

        End Try
    End Sub

    Friend Function _obterCartoesComCaixaAberto(ByRef CdPessoaUsuaria As Integer) As List(Of CartaoRfIdBO)

        ' Expects an open connection, which ObterCartoesComCaixaAberto provides, and maps only
        ' nine columns. NULLs become an explicit 0, False or String.Empty. Properties such as
        ' NmPessoa, the images and NoTipoIdentificacao keep whatever a new CartaoRfIdBO starts
        ' with.
        Dim CartaoRfIdDAL As ICartaoRfIdDAL = FabricaDeDados.FabricarCartaoRfIdDAL
        Dim reader As DbDataReader = Nothing
        Dim oCartaoRfIds As List(Of CartaoRfIdBO) = New List(Of CartaoRfIdBO)

        Try

            ' The reader comes straight from the DAL query; this method adds no filtering of its
            ' own.
            reader = CartaoRfIdDAL._obterCartoesComCaixaAberto(Me.BDados, CdPessoaUsuaria)

            Do While reader.Read
                Dim oCartaoRfId As New CartaoRfIdBO(Me.BDados)
                With oCartaoRfId
                    If Not reader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(reader("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If Not reader("Ds_IdentificadorCartao") Is DBNull.Value Then .DsIdentificadorCartao = CType(reader("Ds_IdentificadorCartao"), String) Else .DsIdentificadorCartao = String.Empty
                    If Not reader("Cd_Pessoa") Is DBNull.Value Then .CdPessoa = CType(reader("Cd_Pessoa"), Integer) Else .CdPessoa = 0
                    If Not reader("Cd_Veiculo") Is DBNull.Value Then .CdVeiculo = CType(reader("Cd_Veiculo"), String) Else .CdVeiculo = String.Empty
                    If Not reader("Cd_Funcionario") Is DBNull.Value Then .CdFuncionario = CType(reader("Cd_Funcionario"), Integer) Else .CdFuncionario = 0
                    If Not reader("Ds_Etiqueta") Is DBNull.Value Then .DsEtiqueta = CType(reader("Ds_Etiqueta"), String) Else .DsEtiqueta = String.Empty
                    If Not reader("Ds_TipoAtualizacaoAutomacao") Is DBNull.Value Then .DsTipoAtualizacaoAutomacao = CType(reader("Ds_TipoAtualizacaoAutomacao"), String) Else .DsTipoAtualizacaoAutomacao = String.Empty
                    If Not reader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(reader("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If Not reader("No_PosicaoRegistro") Is DBNull.Value Then .NoPosicaoRegistro = CType(reader("No_PosicaoRegistro"), Integer) Else .NoPosicaoRegistro = 0
                End With
                oCartaoRfIds.Add(oCartaoRfId)

            Loop

        Catch ex As Exception

            Throw ex
        Finally
            ' Closes the reader and clears the variable. The connection is left to the caller.
            If Not reader Is Nothing Then reader.Close() : reader = Nothing

        End Try

        Return oCartaoRfIds

    End Function

    Friend Function _obterClienteFidelidade(ByVal CdPessoaUsuaria As Integer, ByVal DsIdentificadorCartao As String) As CartaoRfIdBO

        ' Same key rule as Obter: CdPessoaUsuaria 0 together with an empty identifier throws
        ' before anything else.
        If CdPessoaUsuaria = 0 And DsIdentificadorCartao = String.Empty Then

            Throw New Exception("Erro na consulta da CartaoRfId, não foi informado o código para pesquisa")

        End If

        Dim IcartaoRfIdDal As ICartaoRfIdDAL = FabricaDeDados.FabricarCartaoRfIdDAL

        Dim Obj As DbDataReader = Nothing
        Dim oclienteFidelidade As CartaoRfIdBO = Nothing

        Try
            ' Unlike the other Friend readers, this method opens the connection itself and calls
            ' FecharConexao in its Finally block.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then

                Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            End If

            Obj = IcartaoRfIdDal._obterClienteFidelidade(Me.BDados, CdPessoaUsuaria, DsIdentificadorCartao)

            ' Only the first row is read, and no row returns Nothing. It fills nine fields,
            ' including CdGrupoCliente, which the other readers here never set. CdFuncionario,
            ' NmFuncionario, IcSincronizado, the images, NoTipoIdentificacao and NoCheckSum are
            ' left unset.
            If Obj.Read = True Then


                oclienteFidelidade = New CartaoRfIdBO(Me.BDados)

                With oclienteFidelidade

                    If Not Obj("Cd_Pessoa") Is DBNull.Value Then .CdPessoa = CType(Obj("Cd_Pessoa"), Integer) Else .CdPessoa = Nothing
                    If Not Obj("Cd_Veiculo") Is DBNull.Value Then .CdVeiculo = CType(Obj("Cd_Veiculo"), String) Else .CdVeiculo = String.Empty
                    If Not Obj("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(Obj("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If Not Obj("Ds_Etiqueta") Is DBNull.Value Then .DsEtiqueta = CType(Obj("Ds_Etiqueta"), String) Else .DsEtiqueta = String.Empty
                    If Not Obj("Ds_IdentificadorCartao") Is DBNull.Value Then .DsIdentificadorCartao = CType(Obj("Ds_IdentificadorCartao"), String) Else .DsIdentificadorCartao = String.Empty
                    If Not Obj("Ds_TipoAtualizacaoAutomacao") Is DBNull.Value Then .DsTipoAtualizacaoAutomacao = CType(Obj("Ds_TipoAtualizacaoAutomacao"), String) Else .DsTipoAtualizacaoAutomacao = String.Empty
                    If Not Obj("No_PosicaoRegistro") Is DBNull.Value Then .NoPosicaoRegistro = CType(Obj("No_PosicaoRegistro"), Integer) Else .NoPosicaoRegistro = Nothing
                    If Not Obj("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = CType(Obj("Nm_Pessoa"), String) Else .NmPessoa = String.Empty
                    If Not Obj("Cd_GrupoCliente") Is DBNull.Value Then .CdGrupoCliente = CType(Obj("Cd_GrupoCliente"), Integer) Else .CdGrupoCliente = Nothing

                End With

            End If

        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

            If Not Obj Is Nothing Then

                Obj.Close()

            End If

        End Try

        Return oclienteFidelidade

    End Function

    Friend Function _obterQuantidadeIdtenficacaoRFIDQueEstaoVinculadas() As Integer
        ' Passes straight to the DAL count on the caller's connection, with no permission check
        ' and no opening or closing here.
        Dim CartaoRfIdBanco As ICartaoRfIdDAL = FabricaDeDados.FabricarCartaoRfIdDAL

        Try
            Return CartaoRfIdBanco._ObterQuantidadeIdtenficacaoRFIDQueEstaoVinculadas(Me.BDados)

        Catch ex As Exception
            Throw ex
        End Try

    End Function


    Friend Sub _incluirTarefaIdentificacaoRFIDAutomacao(ByRef CartaoRfIdBO As CartaoRfIdBO, Optional NoTarefaIdentificacaoRFIDAutomacao As Enumerador.NoAndamentoTarefaIdentificacaoRFIDAutomacao = Nothing)
        ' An explicit task number above 0 is used as given, for any card type. With the default
        ' (Nothing, which is 0) the task comes from NoTipoIdentificacao: ClienteFidelidade and
        ' Afericao queue ExcluirIdentificacaoNaAutomacao, Frentista queues
        ' IncluirIdentificacaoNaAutomacao, and any other type queues nothing. Example: Incluir on
        ' a Frentista card passes no number, so this queues IncluirIdentificacaoNaAutomacao for
        ' that card's CdPessoaUsuaria and DsIdentificadorCartao.
        If NoTarefaIdentificacaoRFIDAutomacao > 0 Then
            _automacaoBombaBP._IncluirTarefaIdentificacaoRFIDAutomacao(CartaoRfIdBO.CdPessoaUsuaria, CartaoRfIdBO.DsIdentificadorCartao, NoTarefaIdentificacaoRFIDAutomacao)
        Else
            If CartaoRfIdBO.NoTipoIdentificacao = Enumerador.NoTipoIdentificacaoRfid.ClienteFidelidade OrElse CartaoRfIdBO.NoTipoIdentificacao = Enumerador.NoTipoIdentificacaoRfid.Afericao Then
                ' The optional parameter is passed ByVal, so reassigning it here only changes the
                ' local copy seen by the call below.
                NoTarefaIdentificacaoRFIDAutomacao = Enumerador.NoAndamentoTarefaIdentificacaoRFIDAutomacao.ExcluirIdentificacaoNaAutomacao
                _automacaoBombaBP._IncluirTarefaIdentificacaoRFIDAutomacao(CartaoRfIdBO.CdPessoaUsuaria, CartaoRfIdBO.DsIdentificadorCartao, NoTarefaIdentificacaoRFIDAutomacao)
            ElseIf CartaoRfIdBO.NoTipoIdentificacao = Enumerador.NoTipoIdentificacaoRfid.Frentista Then
                NoTarefaIdentificacaoRFIDAutomacao = Enumerador.NoAndamentoTarefaIdentificacaoRFIDAutomacao.IncluirIdentificacaoNaAutomacao
                _automacaoBombaBP._IncluirTarefaIdentificacaoRFIDAutomacao(CartaoRfIdBO.CdPessoaUsuaria, CartaoRfIdBO.DsIdentificadorCartao, NoTarefaIdentificacaoRFIDAutomacao)
            End If

        End If

    End Sub

    Friend Function _consultarCartoesQueSeraoIncluidosNaListaNegra(ByVal CdPessoaUsuaria As Integer) As List(Of CartaoRfIdBO)

        ' Returns only the key pair of each row, CdPessoaUsuaria and DsIdentificadorCartao. Other
        ' properties keep their CartaoRfIdBO defaults, and the caller must supply the open
        ' connection.
        Dim CartaoRfIdDAL As ICartaoRfIdDAL = FabricaDeDados.FabricarCartaoRfIdDAL
        Dim reader As DbDataReader = Nothing

        Dim oCartaoRfIds As List(Of CartaoRfIdBO) = New List(Of CartaoRfIdBO)

        Try

            ' No permission check runs here; the DAL query alone decides which cards come back.
            reader = CartaoRfIdDAL._consultarCartoesQueSeraoIncluidosNaListaNegra(Me.BDados, CdPessoaUsuaria)

            Do While reader.Read
                Dim oCartaoRfId As New CartaoRfIdBO(Me.BDados)
                With oCartaoRfId
                    If Not reader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(reader("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If Not reader("Ds_IdentificadorCartao") Is DBNull.Value Then .DsIdentificadorCartao = CType(reader("Ds_IdentificadorCartao"), String) Else .DsIdentificadorCartao = String.Empty
                End With
                oCartaoRfIds.Add(oCartaoRfId)

            Loop

        Catch ex As Exception

            Throw ex
        Finally
            ' Closes just the reader. NULL keys were mapped to 0 and String.Empty above.
            If Not reader Is Nothing Then reader.Close() : reader = Nothing

        End Try

        Return oCartaoRfIds

    End Function

    Friend Function _consultarCartoesComCaixaAberto(ByVal CdPessoaUsuaria As Integer) As List(Of CartaoRfIdBO)

        ' Same key-only mapping as the method above, but fed by the DAL's
        ' _consultarCartoesQueEstaoComCaixaAberto. By contrast, _obterCartoesComCaixaAberto uses a
        ' different DAL query and maps nine columns instead of two.
        Dim CartaoRfIdDAL As ICartaoRfIdDAL = FabricaDeDados.FabricarCartaoRfIdDAL
        Dim reader As DbDataReader = Nothing

        Dim oCartaoRfIds As List(Of CartaoRfIdBO) = New List(Of CartaoRfIdBO)

        Try

            reader = CartaoRfIdDAL._consultarCartoesQueEstaoComCaixaAberto(Me.BDados, CdPessoaUsuaria)

            Do While reader.Read
                Dim oCartaoRfId As New CartaoRfIdBO(Me.BDados)
                With oCartaoRfId
                    If Not reader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(reader("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If Not reader("Ds_IdentificadorCartao") Is DBNull.Value Then .DsIdentificadorCartao = CType(reader("Ds_IdentificadorCartao"), String) Else .DsIdentificadorCartao = String.Empty
                End With
                oCartaoRfIds.Add(oCartaoRfId)

            Loop

        Catch ex As Exception

            Throw ex
        Finally
            ' Closes the reader in every case; the caller's connection stays open.
            If Not reader Is Nothing Then reader.Close() : reader = Nothing

        End Try

        ' An empty list when the reader had no rows.
        Return oCartaoRfIds

    End Function

End Class
