' Manages tank-gauge records and drives the gauges themselves. It lists, fetches, saves, inserts
' and deletes gauge rows through the data-access factory, using the connection held in _BDados,
' and it services a message queue through which tank readings are requested and answered. Public
' methods open and close that connection around each call and ask _acessoPermitido first; the
' Friend _consultar and _obter do neither and expect the caller's connection to be open already.
' MedirTanque queues a request and polls until the queue's pending messages are answered, as
' AtenderMesangeModuloSistema does, then turns each answer into a stored MedicaoDeTanqueBO. For
' model 2 the answer is built from EZInterface calls through Logon and MedirTanquesEZETEC, in the
' same fixed-position layout the parser reads.
Imports System.Threading
Imports System.Transactions

Public Class MedidorDeTanqueBP
    ''' <summary>
    ''' Connection wrapper shared with every BO and sub-BP this class creates, so their work runs on
    ''' this same connection, including inside the TransactionScope of Salvar and Excluir.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
    ''' <summary>
    ''' Evento lançado pelas classes de negócio 
    ''' </summary>
    ''' <param name="DsAndamento">Texto que será exibido</param>
    Public Event AndamentoMedidorDeTanque(ByVal DsAndamento As String)
    ''' <summary>
    ''' Evento lançado pelas classes de negócio 
    ''' </summary>
    ''' <param name="DsAndamento">Texto que será exibido</param>
    Public Event Andamento(ByVal DsAndamento As String)

    ''' <summary>
    ''' Re-entry guard for AtenderMesangeModuloSistema: set while a pass over the queue runs, so an
    ''' overlapping call returns True at once instead of handling the same messages twice; it is
    ''' cleared on every exit path of the running pass.
    ''' </summary>
    Private IcAtendendoSolicitacaoSistema As Boolean
    Private DsUltimaConsultaAutomacao As String
    Private DsUltimaRespostaAutomacao As String
    Private IcIniciouControleDeResponsabilidade As Boolean
    Private DsUltimoErroAutomacao As String
    Private _idConexaoCarregada As Integer
    ''' <summary>
    ''' Construtor da classe de negócio
    ''' </summary>
    Public Sub New()
        ' The parameterless form always throws, so every instance must be built with a module and
        ' a user, or with a shared BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe MedidorDeTanqueBP sem informar o módulo do Sistema")
    End Sub
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' Each listed module gets a BancoDeDados for that same module, with an empty string as the
        ' second argument.
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.VALOR
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.VALOR, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.DFE
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.DFE, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.SINTEGRA
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.SINTEGRA, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.BOLETO
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.BOLETO, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.DigiFisco
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.DigiFisco, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.SPED
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.SPED, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Estoque, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Comum
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Comum, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Ponto
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Ponto, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ECF
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ECF, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.EFD
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.EFD, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Construtor utilizado quando a classe foi chamada a partir de outra classe de BO
    ''' caso em que NÃO é utilizado um BD de contexto, pois já estaremos sendo chamados
    ''' dento de outro contexto.
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco que está em curso</param>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' Takes the caller's BancoDeDados rather than creating one, so this BP's Friend methods
        ' run on the connection the caller already opened.
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Representa o BD de contexto da BP
    ''' </summary>
    ''' <value>Somente Leitura</value>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
    ''' <summary>
    ''' Recebe a consulta de Causas e modelo de MedidorDeTanque
    ''' </summary>
    ''' <param name="CdMedidorDeTanque">Código do MedidorDeTanque na tabela de medidor de tanque</param>
    ''' <returns>Retorna uma lista de objeto preenchida de acordo com a consulta</returns>
    Public Function Consultar(Optional ByVal CdMedidorDeTanque As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of MedidorDeTanqueBO)
        ' Opens the connection, checks permission, then maps each reader row to a
        ' MedidorDeTanqueBO bound to BDados; every column read as DBNull becomes 0, False or
        ' String.Empty, so callers never see DBNull. With no matching rows the list comes back
        ' empty, not Nothing.
        Dim MedidorDeTanqueDAL As IMedidorDeTanqueDAL = FabricaDeDados.FabricarMedidorDeTanqueDAL
        Dim Dr As Common.DbDataReader = Nothing
        Dim ListadeMedidorDeTanque As New List(Of MedidorDeTanqueBO)
        Try
            ' Opened before the permission check because _acessoPermitido loads the user through
            ' BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Dr = MedidorDeTanqueDAL._consultar(BDados, CdMedidorDeTanque, CdPessoaUsuaria)

            While Dr.Read
                ' Each BO is bound to the same BDados so its own later operations reuse this
                ' connection.
                Dim MedidorDeTanqueTemp As New MedidorDeTanqueBO(BDados)
                With MedidorDeTanqueTemp
                    If Not Dr("Cd_MedidorDeTanque") Is DBNull.Value Then
                        .CdMedidorDeTanque = Dr("Cd_MedidorDeTanque")
                    Else
                        .CdMedidorDeTanque = 0
                    End If

                    If Not Dr("Cd_ModeloMedidorDeTanque") Is DBNull.Value Then
                        .CdModeloMedidorDeTanque = Dr("Cd_ModeloMedidorDeTanque")
                    Else
                        .CdModeloMedidorDeTanque = 0
                    End If

                    If Not Dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = Dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not Dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = Dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not Dr("Nm_Computador") Is DBNull.Value Then
                        .NmComputador = Dr("Nm_Computador")
                    Else
                        .NmComputador = String.Empty
                    End If

                    If Not Dr("No_IP") Is DBNull.Value Then
                        .NoIP = Dr("No_IP")
                    Else
                        .NoIP = String.Empty
                    End If

                    If Not Dr("No_PortaAutomacao") Is DBNull.Value Then
                        .NoPortaAutomacao = Dr("No_PortaAutomacao")
                    Else
                        .NoPortaAutomacao = 0
                    End If

                    If Not Dr("No_PortaMedidor") Is DBNull.Value Then
                        .NoPortaMedidor = Dr("No_PortaMedidor")
                    Else
                        .NoPortaMedidor = 0
                    End If

                    If Not Dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = Dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ListadeMedidorDeTanque.Add(MedidorDeTanqueTemp)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection before the reader; if the DAL call threw, Dr is still Nothing
            ' and the Close is skipped.
            BDados.FecharConexao()
            If Not Dr Is Nothing Then
                Dr.Close()
            End If
        End Try
        Return ListadeMedidorDeTanque
    End Function
    ''' <summary>
    ''' Obtém um MedidorDeTanqueBO populado com a consulta de MedidorDeTanque
    ''' </summary>
    ''' <param name="CdMedidorDeTanque">Código do MedidorDeTanque</param>
    ''' <returns>Retorna um objeto MedidorDeTanqueBO preenchido de acordo com a consulta</returns>
    Public Function Obter(ByRef CdMedidorDeTanque As Integer, ByRef CdPessoaUsuaria As Integer) As MedidorDeTanqueBO
        ' At least one code must be non-zero: with both 0 the method throws before touching the
        ' database.
        If CdMedidorDeTanque = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da MedidorDeTanque, não foi informado o código para pesquisa")
        End If
        Dim MedidorDeTanqueDAL As IMedidorDeTanqueDAL = FabricaDeDados.FabricarMedidorDeTanqueDAL
        Dim DrConsulta As Common.DbDataReader
        Dim MedidorDeTanqueBO As MedidorDeTanqueBO = Nothing
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DrConsulta = MedidorDeTanqueDAL._obter(BDados, CdMedidorDeTanque, CdPessoaUsuaria)

            ' Only the first row is read; with no row the method returns Nothing, so callers must
            ' test for it.
            If DrConsulta.Read Then

                Dim MedidorDeTanqueTemp As New MedidorDeTanqueBO(BDados)

                With MedidorDeTanqueTemp
                    If Not DrConsulta("Cd_MedidorDeTanque") Is DBNull.Value Then
                        .CdMedidorDeTanque = DrConsulta("Cd_MedidorDeTanque")
                    Else
                        .CdMedidorDeTanque = 0
                    End If

                    If Not DrConsulta("Cd_ModeloMedidorDeTanque") Is DBNull.Value Then
                        .CdModeloMedidorDeTanque = DrConsulta("Cd_ModeloMedidorDeTanque")
                    Else
                        .CdModeloMedidorDeTanque = 0
                    End If

                    If Not DrConsulta("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = DrConsulta("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not DrConsulta("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DrConsulta("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not DrConsulta("Nm_Computador") Is DBNull.Value Then
                        .NmComputador = DrConsulta("Nm_Computador")
                    Else
                        .NmComputador = String.Empty
                    End If

                    If Not DrConsulta("No_IP") Is DBNull.Value Then
                        .NoIP = DrConsulta("No_IP")
                    Else
                        .NoIP = String.Empty
                    End If

                    If Not DrConsulta("No_PortaAutomacao") Is DBNull.Value Then
                        .NoPortaAutomacao = DrConsulta("No_PortaAutomacao")
                    Else
                        .NoPortaAutomacao = 0
                    End If

                    If Not DrConsulta("No_PortaMedidor") Is DBNull.Value Then
                        .NoPortaMedidor = DrConsulta("No_PortaMedidor")
                    Else
                        .NoPortaMedidor = 0
                    End If

                    If Not DrConsulta("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DrConsulta("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                MedidorDeTanqueBO = MedidorDeTanqueTemp
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            ' Sempre fecha o data reader
            If Not DrConsulta Is Nothing Then
                DrConsulta.Close()
            End If

        End Try
        ' Retorna o objeto montado para quem chamou
        Return MedidorDeTanqueBO
    End Function
    ''' <summary>
    ''' Recebe a consulta de Causas e modelo de MedidorDeTanque
    ''' </summary>
    ''' <param name="CdMedidorDeTanque">Código do MedidorDeTanque na tabela de medidor de tanque</param>
    ''' <returns>Retorna uma lista de objeto preenchida de acordo com a consulta</returns>
    Friend Function _consultar(Optional ByVal CdMedidorDeTanque As Integer = 0, _
                               Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of MedidorDeTanqueBO)
        ' Same row mapping as Consultar, but it opens and closes no connection: BDados must
        ' already be open, as it is when reached through the Friend constructor or from inside
        ' this class. Only the reader is closed here.
        Dim MedidorDeTanqueDAL As IMedidorDeTanqueDAL = FabricaDeDados.FabricarMedidorDeTanqueDAL
        Dim Dr As Common.DbDataReader = Nothing
        Dim ListadeMedidorDeTanque As New List(Of MedidorDeTanqueBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Dr = MedidorDeTanqueDAL._consultar(BDados, CdMedidorDeTanque, CdPessoaUsuaria)

            While Dr.Read
                Dim MedidorDeTanqueTemp As New MedidorDeTanqueBO(BDados)
                With MedidorDeTanqueTemp
                    If Not Dr("Cd_MedidorDeTanque") Is DBNull.Value Then
                        .CdMedidorDeTanque = Dr("Cd_MedidorDeTanque")
                    Else
                        .CdMedidorDeTanque = 0
                    End If

                    If Not Dr("Cd_ModeloMedidorDeTanque") Is DBNull.Value Then
                        .CdModeloMedidorDeTanque = Dr("Cd_ModeloMedidorDeTanque")
                    Else
                        .CdModeloMedidorDeTanque = 0
                    End If

                    If Not Dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = Dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not Dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = Dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not Dr("Nm_Computador") Is DBNull.Value Then
                        .NmComputador = Dr("Nm_Computador")
                    Else
                        .NmComputador = String.Empty
                    End If

                    If Not Dr("No_IP") Is DBNull.Value Then
                        .NoIP = Dr("No_IP")
                    Else
                        .NoIP = String.Empty
                    End If

                    If Not Dr("No_PortaAutomacao") Is DBNull.Value Then
                        .NoPortaAutomacao = Dr("No_PortaAutomacao")
                    Else
                        .NoPortaAutomacao = 0
                    End If

                    If Not Dr("No_PortaMedidor") Is DBNull.Value Then
                        .NoPortaMedidor = Dr("No_PortaMedidor")
                    Else
                        .NoPortaMedidor = 0
                    End If

                    If Not Dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = Dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ListadeMedidorDeTanque.Add(MedidorDeTanqueTemp)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not Dr Is Nothing Then
                Dr.Close()
            End If
        End Try
        Return ListadeMedidorDeTanque
    End Function
    ''' <summary>
    ''' Obtém um MedidorDeTanqueBO populado com a consulta de MedidorDeTanque
    ''' </summary>
    ''' <param name="CdMedidorDeTanque">Código do MedidorDeTanque</param>
    ''' <returns>Retorna um objeto MedidorDeTanqueBO preenchido de acordo com a consulta</returns>
    Friend Function _obter(ByRef CdMedidorDeTanque As Integer, ByRef CdPessoaUsuaria As Integer) As MedidorDeTanqueBO
        ' Connection-neutral twin of Obter, with the same both-zero rule and Nothing on no row;
        ' MedirTanque calls it once per answered message, on its open connection, to learn the
        ' gauge model.
        If CdMedidorDeTanque = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da MedidorDeTanque, não foi informado o código para pesquisa")
        End If
        Dim MedidorDeTanqueDAL As IMedidorDeTanqueDAL = FabricaDeDados.FabricarMedidorDeTanqueDAL
        Dim DrConsulta As Common.DbDataReader
        Dim MedidorDeTanqueBO As MedidorDeTanqueBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DrConsulta = MedidorDeTanqueDAL._obter(BDados, CdMedidorDeTanque, CdPessoaUsuaria)

            If DrConsulta.Read Then

                Dim MedidorDeTanqueTemp As New MedidorDeTanqueBO(BDados)

                With MedidorDeTanqueTemp
                    If Not DrConsulta("Cd_MedidorDeTanque") Is DBNull.Value Then
                        .CdMedidorDeTanque = DrConsulta("Cd_MedidorDeTanque")
                    Else
                        .CdMedidorDeTanque = 0
                    End If

                    If Not DrConsulta("Cd_ModeloMedidorDeTanque") Is DBNull.Value Then
                        .CdModeloMedidorDeTanque = DrConsulta("Cd_ModeloMedidorDeTanque")
                    Else
                        .CdModeloMedidorDeTanque = 0
                    End If

                    If Not DrConsulta("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = DrConsulta("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not DrConsulta("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DrConsulta("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not DrConsulta("Nm_Computador") Is DBNull.Value Then
                        .NmComputador = DrConsulta("Nm_Computador")
                    Else
                        .NmComputador = String.Empty
                    End If

                    If Not DrConsulta("No_IP") Is DBNull.Value Then
                        .NoIP = DrConsulta("No_IP")
                    Else
                        .NoIP = String.Empty
                    End If

                    If Not DrConsulta("No_PortaAutomacao") Is DBNull.Value Then
                        .NoPortaAutomacao = DrConsulta("No_PortaAutomacao")
                    Else
                        .NoPortaAutomacao = 0
                    End If

                    If Not DrConsulta("No_PortaMedidor") Is DBNull.Value Then
                        .NoPortaMedidor = DrConsulta("No_PortaMedidor")
                    Else
                        .NoPortaMedidor = 0
                    End If

                    If Not DrConsulta("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DrConsulta("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                MedidorDeTanqueBO = MedidorDeTanqueTemp
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not DrConsulta Is Nothing Then
                DrConsulta.Close()
            End If

        End Try
        ' Retorna o objeto montado para quem chamou
        Return MedidorDeTanqueBO
    End Function
    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is set, all in one new transaction: either every
    ''' saved item commits or, if any _salvar throws, none do.
    ''' </summary>
    Public Sub Salvar(ByRef MedidorDeTanqueBO As List(Of MedidorDeTanqueBO))
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection used for the permission check is closed so that the next one is
            ' opened inside the TransactionScope, where it can enlist in the new transaction.
            BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any ambient one the caller holds.
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each _MedidorDeTanqueBO As MedidorDeTanqueBO In MedidorDeTanqueBO

                    If _MedidorDeTanqueBO.FoiAtualizado Then
                        ' Rebinding each BO to this BDados makes its _salvar run on the connection
                        ' opened inside the scope.
                        _MedidorDeTanqueBO.DefinirBDados(BDados)
                        _MedidorDeTanqueBO._salvar()
                    End If

                Next
                ' Complete marks the scope to commit when Using disposes it; if an exception skips
                ' this line, disposal rolls the work back. Exit Sub still runs the Using disposal
                ' and then Finally.
                TS.Complete()
                Exit Sub
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Salva o MedidorDeTanqueBO informado no banco de dados
    ''' </summary>
    ''' <param name="MedidorDeTanqueBO">Objeto MedidorDeTanqueBO a ser salvo</param>
    Public Sub Salvar(ByRef MedidorDeTanqueBO As MedidorDeTanqueBO)
        ' Same flow as the list form for a single BO, without the FoiAtualizado test: the object
        ' is saved whether or not it reports changes.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                MedidorDeTanqueBO.DefinirBDados(BDados)
                MedidorDeTanqueBO._salvar()

                TS.Complete()
                Exit Sub
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Cria um novo MedidorDeTanqueBO
    ''' </summary>
    ''' <returns>Objeto novo do tipo MedidorDeTanqueBO</returns>
    Public Function Novo() As MedidorDeTanqueBO
        ' Requires the Alterar permission; the connection is opened only for that check and is
        ' closed in Finally after the new, unsaved BO has been built.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New MedidorDeTanqueBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Inclui o nota MedidorDeTanque no banco de dados com o estado atual dele
    ''' </summary>
    ''' <returns>Código gerado na base de dados (caso a configuração do BD contemple auto-numeração) </returns>    
    Public Function Incluir(ByRef MedidorDeTanque As MedidorDeTanqueBO) As Integer

        ' Runs without a TransactionScope: the insert goes through the plain connection and the
        ' value _incluir returns is handed back to the caller.
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            MedidorDeTanque.DefinirBDados(BDados)

            Return MedidorDeTanque._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function
    ''' <summary>
    ''' Altera o estado do objeto MedidorDeTanque de acordo com o estado atual dele
    ''' </summary>
    Public Sub Alterar(ByRef MedidorDeTanque As MedidorDeTanqueBO)

        ' Like Incluir, runs _alterar on the plain connection with no transaction scope.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            MedidorDeTanque.DefinirBDados(BDados)

            MedidorDeTanque._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Exclui o objeto do banco de dados
    ''' </summary>    
    Public Sub Excluir(ByRef MedidorDeTanqueBO As List(Of MedidorDeTanqueBO), Optional ByVal IcSincronizando As Boolean = False)
        ' Deletes every BO in the list, with no FoiAtualizado filter, in one new transaction, so a
        ' failure on any item rolls back the deletes already done.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each _MedidorDeTanqueBO As MedidorDeTanqueBO In MedidorDeTanqueBO
                    _MedidorDeTanqueBO.DefinirBDados(BDados)
                    _MedidorDeTanqueBO._excluir()
                Next
                TS.Complete()
                Exit Sub
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Exclui o objeto do banco de dados
    ''' </summary>    
    Public Sub Excluir(ByRef MedidorDeTanqueBO As MedidorDeTanqueBO, Optional ByVal IcSincronizando As Boolean = False)

        ' Deletes one BO under a RequiresNew scope that is marked complete only after _excluir
        ' returns.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)

                MedidorDeTanqueBO.DefinirBDados(BDados)
                MedidorDeTanqueBO._excluir()
                TS.Complete()
                Exit Sub
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
    '***********************************************************************
    'PROPRIEDADES
    '***********************************************************************

    Public Function _EmpresaUsuariaBP() As EmpresaUsuariaBP
        ' Each call builds a new EmpresaUsuariaBP on this BP's BDados and user, so it works on the
        ' same connection.
        Return New EmpresaUsuariaBP(BDados, usuarioVO)
    End Function
    Public Function _mensagemModuloSistemaBP() As MensagemModuloSistemaBP
        ' Returns a fresh MensagemModuloSistemaBP on every call, sharing this BDados;
        ' AtenderMesangeModuloSistema and MedirTanque call it only after opening the connection.
        Return New MensagemModuloSistemaBP(BDados, usuarioVO)
    End Function
    ''' <summary>
    ''' Verifica se o usuário atual da sessão tem permissão de acesso ao método em questão    
    ''' </summary>
    ''' <returns>um boolean informando se o usuário tem permissão de acesso</returns>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Each of the five names handled yields True; any name not listed throws
        ' ErroGenericoException instead of returning False, so the callers' False branches are
        ' reached only if a case is changed to set False.
        Dim IcAcessoPermitido As Boolean = False
        ' The user is loaded through BDados, which is why every public caller opens the connection
        ' before asking.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        'em principio nesta versão a validação está simplificada
        'usuários alterar
        'usuários consultar
        'usuários excluir
        Select Case dsMetodo

            Case "Consultar"
                IcAcessoPermitido = True

            Case "Incluir"
                'todos podem incluir
                IcAcessoPermitido = True

            Case "Alterar"
                IcAcessoPermitido = True

            Case "Excluir"
                'todos podem excluir
                IcAcessoPermitido = True

            Case "Impremir"
                'todos podem imprimir
                IcAcessoPermitido = True

            Case Else
                'se não conseguiu definir as permissões
                'tudo fica com acesso proibido
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return IcAcessoPermitido

    End Function

#Region "Controle de MedidorDeTanque"

    ''' <summary>
    ''' Handles one pass over the messages queued for NmComputador under MEDIDORDETANQUE and answers
    ''' each; returns False when the queue is empty, True when every message went through the loop,
    ''' and True at once when another pass is already running.
    ''' </summary>
    Public Function AtenderMesangeModuloSistema(ByRef MedidorDeTanqueBO As MedidorDeTanqueBO, ByRef CdPessoaUsuaria As Integer, ByRef NmComputador As String) As Boolean

        Dim MensagensModuloSistema As List(Of MensagemModuloSistemaBO)
        Dim Comando() As String ' Array de Comandos é diferente, cada comando se divide por ;
        Dim DsRetorno As String = String.Empty
        Dim DsMensagemRetornaAutomacao As String = String.Empty
        Dim IcMensagemAtendida As Boolean = False
        Dim IcConectado As Boolean

        ' Check and set happen before the Try, so this early return never reaches the Finally that
        ' would clear the running pass's flag.
        If IcAtendendoSolicitacaoSistema Then Return True
        IcAtendendoSolicitacaoSistema = True
        Try
            BDados.AbrirConexao()

            MensagensModuloSistema = _mensagemModuloSistemaBP._obterFilaDeMensagem(NmComputador, "MEDIDORDETANQUE")

            ' Returning here still runs Finally, which closes the connection; IcConectado is still
            ' False, so no logoff is attempted.
            If MensagensModuloSistema.Count = 0 Then
                IcAtendendoSolicitacaoSistema = False
                Return False
            End If
            IcConectado = False

            ' Model 2 logs on to the concentrator once for the whole batch; Logon returns the new
            ' state, so IcConectado stays False if the logon failed.
            If MedidorDeTanqueBO.CdModeloMedidorDeTanque = 2 Then 'EZTEC
                IcConectado = Logon(MedidorDeTanqueBO, IcConectado)
            End If

            For Each MensagemModuloSistemaBO As MensagemModuloSistemaBO In MensagensModuloSistema

                ' Fields are split on semicolons: for a message a;MedirTanque;3, Comando(1) is
                ' MedirTanque and Comando(2) is 3, the tank passed on. Indexing past the split
                ' throws, and the general Catch rethrows it, ending the pass.
                Comando = Split(MensagemModuloSistemaBO.DsMensagem, ";")

                RaiseEvent Andamento("Atendendo Mensagem Sistema :" & Comando(1))
                ' The raw message is kept so the exclusion Catch below knows which queued message
                ' to delete.
                DsMensagemRetornaAutomacao = MensagemModuloSistemaBO.DsMensagem
                ' The command match ignores case because both sides are upper-cased.
                Select Case UCase(Comando(1))
                    Case UCase("MedirTanque")
                        If MedidorDeTanqueBO.CdModeloMedidorDeTanque = 1 Then 'Forlógica
                            DsRetorno = MedidorDeTanqueBO.ObterMedicaoDoTanque(Comando(2))
                        ElseIf MedidorDeTanqueBO.CdModeloMedidorDeTanque = 2 Then 'EZTEC

                            If IcConectado Then
                                ' A 300 ms pause comes before each tank query to the concentrator.
                                Thread.Sleep(300)
                                DsRetorno = MedirTanquesEZETEC(Comando(2))
                            End If
                        End If
                    Case Else
                        DsRetorno = "Pesquisa desconhecida: " & MensagemModuloSistemaBO.DsMensagem
                End Select

                ' The reply is filed under the BO's NmComputador, not the NmComputador parameter
                ' used to read the queue, so it lands under the same key only when the two names
                ' agree.
                _mensagemModuloSistemaBP._responderMensagem(MedidorDeTanqueBO.NmComputador, "MEDIDORDETANQUE", MensagemModuloSistemaBO.DsMensagem, DsRetorno)

                RaiseEvent Andamento("Resposta :" & DsRetorno)

            Next
            IcMensagemAtendida = True
            RaiseEvent Andamento("Mensagem Sistema Concluido")

        Catch exp As ExceptionExclusaoCartaoAutomacao
            ' On this exception the current message is deleted rather than answered and the
            ' concentrator is logged off. The flag is cleared so the guard does not turn away the
            ' recursive call below, which opens what it needs and works through the rest of the
            ' queue.
            _mensagemModuloSistemaBP._excluirMensagem(MedidorDeTanqueBO.NmComputador, "MEDIDORDETANQUE", DsMensagemRetornaAutomacao)
            If IcConectado Then IcConectado = Logon(MedidorDeTanqueBO, IcConectado)
            IcAtendendoSolicitacaoSistema = False
            AtenderMesangeModuloSistema(MedidorDeTanqueBO, CdPessoaUsuaria, NmComputador)
            RaiseEvent Andamento("Mensagem Sistema Concluido")
        Catch exc As Exception
            Throw exc
        Finally
            ' Logon called with True logs off and returns False, so the concentrator is
            ' disconnected on every exit.
            If IcConectado Then IcConectado = Logon(MedidorDeTanqueBO, IcConectado)
            BDados.FecharConexao()
            IcAtendendoSolicitacaoSistema = False
        End Try


        ' After the exclusion path this stays False, even if the recursive call answered the
        ' remaining messages.
        Return IcMensagemAtendida
    End Function

    ''' <summary>
    ''' Requests a reading by queuing a message through the DAL and waits for the queue to be
    ''' answered. It then converts every answered message into a MedicaoDeTanqueBO, which is
    ''' inserted and returned.
    ''' </summary>
    Public Function MedirTanque(ByVal CdPessoaUsuaria As Integer, ByVal CdMedidorDeTanque As Integer, ByVal NoTanque As Integer) As List(Of MedicaoDeTanqueBO)
        Dim MedidorDeTanqueDAL As IMedidorDeTanqueDAL = FabricaDeDados.FabricarMedidorDeTanqueDAL
        Dim ListaiensMensagem As New List(Of MensagemModuloSistemaBO)
        Dim ListaMedicaoDeTanque As New List(Of MedicaoDeTanqueBO)
        Dim Resposta As String
        Try
            BDados.AbrirConexao()

            RaiseEvent Andamento("Atendendo Mensagem Sistema ")
            MedidorDeTanqueDAL._incluirMensagemModuloSistema(BDados, CdPessoaUsuaria, NoTanque)

            ' Gives the answering side one second before the first poll.
            Thread.Sleep(1000)

            'BUSCAR RESPOSTA
            Dim TimeOut = DateAdd(DateInterval.Second, 180, Now)
            ' Polls every 500 ms. The loop ends once the query with 0 returns nothing, and it
            ' throws after the 180-second deadline passes, so a request can wait about three
            ' minutes.
            While True

                RaiseEvent Andamento("Atendendo Mensagem Sistema ")
                ' Polling is keyed to this machine's name, so only messages filed under it are
                ' seen.
                ListaiensMensagem = _mensagemModuloSistemaBP.Consultar(My.Computer.Name, "MedidorDeTanque", 0)
                If ListaiensMensagem.Count = 0 Then Exit While
                If Now() > TimeOut Then
                    Throw New Exception("Não houve resposta do medidor de tanque")
                End If
                Thread.Sleep(500)

            End While

            ' The gauge has answered every message: the answered ones carry the readings.
            ListaiensMensagem = _mensagemModuloSistemaBP.Consultar(My.Computer.Name, "MedidorDeTanque", 1)
            ' Each message this query returns becomes a reading; nothing here limits them to the
            ' request queued above.
            For Each Mensagem In ListaiensMensagem

                RaiseEvent Andamento("Atendendo Mensagem Sistema ")
                Resposta = Mensagem.DsRespostaMensagem

                ' A new BO per message on the open BDados. The volume line below asks _obter for
                ' the gauge model once per message; _obter returns Nothing when no gauge row
                ' matches, and reading the model from Nothing throws.
                Dim MedicaoDeTanqueBO As New MedicaoDeTanqueBO(BDados)
                With MedicaoDeTanqueBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdMedidorDeTanque = CdMedidorDeTanque
                    .CdMedicaoDeTanque = 0

                    ' Positions are 1-based. In a reply built by MedirTanquesEZETEC, characters
                    ' 18-19 hold TankID padded to two digits, so tank 4 arrives as 04.
                    .NoTanque = CByte(Mid(Resposta, 18, 2))
                    ' Builds day/month/current-year hour:minute:00 from characters 12-13, 10-11,
                    ' 14-15 and 16-17. In the EZ layout the hour and minute come from the 0000
                    ' block, so a reply built on 7 March reads as 7 March of the current year at
                    ' 00:00:00.
                    .DtMedicaoDoTanque = Mid(Resposta, 12, 2) & "/" & Mid(Resposta, 10, 2) & "/" & Format(Year(Now), "0000") & " " & Mid(Resposta, 14, 2) & ":" & Mid(Resposta, 16, 2) & ":00"
                    ' The volume: 8 hex characters from 27 in the gauge's own reply (model 1), 8
                    ' characters of text from 26 in the reply built from the EZClient (model 2), as
                    ' ObterEstoqueFisico reads them.
                    .QtLitros = If(_obter(CdMedidorDeTanque, CdPessoaUsuaria).CdModeloMedidorDeTanque = 2, Mid(Resposta, 26, 8), BriviLio.Valor.Comum.Conversor.ParaSingle.ConvertHexToSingle(Mid(Resposta, 27, 8)))

                    ' Character 21 flags product receipt, and any value other than 0 counts as
                    ' receiving. In the EZ layout it falls inside the 000000 block, so those
                    ' readings are never marked as receiving.
                    If Mid(Resposta, 21, 1) = "0" Then
                        .IcRecebendoProduto = False
                    Else
                        .IcRecebendoProduto = True
                    End If

                    ' Each reading is inserted as soon as it is parsed, before the list is
                    ' returned.
                    ._incluir()

                End With
                ListaMedicaoDeTanque.Add(MedicaoDeTanqueBO)
            Next

        Catch exp As Exception
            Throw exp
        Finally
            BDados.FecharConexao()
        End Try


        Return ListaMedicaoDeTanque
    End Function
    ''' <summary>
    ''' Works as a toggle driven by the caller's state. With an IP and not connected, it logs on and
    ''' returns True on success; when already connected, it logs off and returns False; with no IP
    ''' and not connected, it returns False.
    ''' </summary>
    Friend Function Logon(ByVal MedidorDeTanqueBO As MedidorDeTanqueBO, ByVal IcConectado As Boolean) As Boolean

        'conexão via IP
        Dim psFS As Short
        Dim iReportType As Integer
        Dim hWnd As IntPtr
        ' Captured at entry and written to the concentrator's clock right after a successful
        ' logon.
        Dim DtConcentrador As DateTime = DateTime.Now

        iReportType = 35
        hWnd = 0

        psFS = 1

        If MedidorDeTanqueBO.NoIP <> String.Empty AndAlso Not IcConectado Then
            ' The numeric arguments are passed exactly as they stand. A non-zero result is
            ' reported through Andamento by GoodResult and leaves IcConectado False.
            If Me.GoodResult(BriviLio.Valor.Comum.EZInterface.ClientLogonEx(iReportType, psFS, MedidorDeTanqueBO.NoIP, 5123, 5124, 10000, 0, 0, 0)) Then
                BriviLio.Valor.Comum.EZInterface.SetClientType(16)
                If Me.GoodResult(BriviLio.Valor.Comum.EZInterface.SetDateTime(DtConcentrador)) Then
                    RaiseEvent Andamento("Data e Hora do concentrador atualizada com sucesso")
                End If
                IcConectado = True
            End If
        ElseIf IcConectado Then
            RaiseEvent Andamento("Desconectando no concentrador : " & MedidorDeTanqueBO.NoIP)
            ' The logoff result is reported but does not decide the outcome: the state becomes
            ' False either way.
            Me.GoodResult(BriviLio.Valor.Comum.EZInterface.ClientLogoff())
            IcConectado = False
        End If

        Return IcConectado
    End Function
    ''' <summary>
    ''' Asks the concentrator for one tank's properties and formats TankID and Volume into the
    ''' fixed-position reply that MedirTanque parses; if either EZInterface call fails, the result
    ''' stays String.Empty.
    ''' </summary>
    Private Function MedirTanquesEZETEC(ByVal NoTanque As Integer) As String

        Dim tankOrdinal As Integer = 0
        Dim TankID As Integer = 0
        Dim TankName As String = ""
        Dim ProductID As Integer = 0
        Dim TankStatus As Short = 0
        Dim TankCapacity As Double = 0#
        Dim ProductHeight As Double = 0#

        Dim TCTCVolume As Double = 0
        Dim Volume As Double = 0#
        Dim WaterHeight As Double = 0#
        Dim WaterVolume As Double = 0#
        Dim TankTemperature As Double = 0#
        Dim DeliveryNumber As Double = 0#
        Dim StartTime As Double = 0#
        Dim DeliveryRate As Double = 0#

        Dim ProductChanges As Integer = 0
        Dim ProductStatus As Short = 0
        Dim TankReportMode As Integer = 0

        Dim Resposta As String = String.Empty

        ' Compared with 0 directly rather than through GoodResult, so a tank that cannot be found
        ' yields an empty reply without an Andamento error line.
        If BriviLio.Valor.Comum.EZInterface.GetTankByOrdinal(NoTanque, tankOrdinal) = 0 Then

            ' Only TankID and Volume feed the reply; the other outputs are read and discarded.
            If GoodResult(BriviLio.Valor.Comum.EZInterface.GetTankPropertiesEx(tankOrdinal, TankID, TankName, ProductID, TankStatus, TankCapacity, ProductHeight, _
                                              TCTCVolume, Volume, WaterHeight, WaterVolume, TankTemperature, DeliveryNumber, _
                                              StartTime, DeliveryRate, ProductChanges, ProductStatus, TankReportMode)) Then

                'Formato Layout Automa usado no método Obter Volume de Tanques 
                Resposta = Chr(1) & "i0000000" & Now.Month.ToString.PadLeft(2, "0") & Now.Day.ToString.PadLeft(2, "0") & "0000" & TankID.ToString.PadLeft(2, "0") & "000000" & System.Math.Round(Volume, 2).ToString.PadLeft(8, "0") & "0000000000000000000000000000000000000000000000000&&EE03" & Chr(3)
            End If
        End If
        ' Example: tank 4 holding 1234.5 on 7 March gives 03 at positions 10-11, 07 at 12-13, 04
        ' at 18-19 and 001234.5 at 26-33, with a dot as separator. ToString follows the current
        ' culture's decimal separator, and PadLeft never truncates, so volume text longer than 8
        ' characters shifts every later field.
        Return Resposta

    End Function
    ''' <summary>
    ''' Result 0 means success. Any other code is turned into text by EZInterface.ResultString and
    ''' raised through Andamento before the method returns False, so callers only branch on the
    ''' Boolean.
    ''' </summary>
    Private Function GoodResult(ByVal res As Integer) As Boolean
        Dim msg As String

        If res = 0 Then Return True

        msg = BriviLio.Valor.Comum.EZInterface.ResultString(res)
        RaiseEvent Andamento("        *** Error: (" & res & ") " & msg)
        Return False

    End Function

#End Region

End Class
