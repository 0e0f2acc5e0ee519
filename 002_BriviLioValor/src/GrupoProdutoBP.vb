Option Explicit On
Option Infer Off

Imports System.Transactions
Imports BriviLio.Valor.Comum

''' <summary>
''' Classe que representa a camada de Regras de Negócios (BP) para Grupo de Produtos
''' </summary>
Public Class GrupoProdutoBP
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO

    Public Sub New()
        ' This constructor always throws, so every instance is tied either to a module's database
        ' or to a BancoDeDados passed in.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe GrupoProdutoBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Cria uma nova instância da classe GrupoProdutoBP com Banco de Dados relacioando ao módulo do sistema
    ''' </summary>
    ''' <param name="NoModuloSistema">Módulo do Sistema</param>
    ''' <param name="UsuarioVO">Usuário logado no sistema</param>
    ''' <remarks>
    ''' Rotina de inicialização para o banco de dados da classe GrupoProdutoBP e guarda a identificação do usuário
    ''' </remarks>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' A module not listed here leaves _BDados as Nothing, and the first use of BDados in any
        ' method then raises a NullReferenceException.
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Administrativo
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Administrativo)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Loja
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Loja)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.SAT
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SAT)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.PAF
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PAF)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFCe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFCe)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CTe)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Estoque)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Contábil
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Contábil)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.MDFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MDFe)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFSe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFSe)
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' This shares the given BancoDeDados instead of creating one, so opening and closing it is
    ''' left to whoever passed it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoGrupoProduto(ByVal DsAndamento As String)


    ''' <summary>
    ''' Efetua a consulta no banco de dados de GrupoProduto
    ''' </summary>
    ''' <param name="CdGrupoProduto">Código do GrupoProduto</param>
    ''' <param name="NmGrupoProduto">Nome da GrupoProduto</param>
    ''' <param name="NmCampoParaOrdernar">Nome do campo para ordenar</param>
    ''' <remarks>
    ''' <p>Métodos Envolvidos:</p>
    ''' <list type="Number">
    '''     <item>GrupoProduto.DAL(FabricaDeDados)</item>
    ''' </list>
    ''' </remarks>
    Public Function Consultar(Optional ByVal CdGrupoProduto As Int32 = 0, Optional ByVal NmGrupoProduto As String = "", Optional ByVal NmCampoParaOrdernar As String = "") As Generic.List(Of GrupoProdutoBO)
        Dim IGrupoProdutoDAL As IGrupoProdutoDAL = FabricaDeDados.FabricarGrupoProdutoDAL
        Dim drgrupoproduto As Data.Common.DbDataReader = Nothing
        Dim ResultadoGrupoProdutoBO As New Generic.List(Of GrupoProdutoBO)

        Try

            ' The connection is opened before the permission check because the check loads the
            ' user through Me.BDados. The Finally closes it on both success and failure.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar o Grupo de Produtos")
            End If

            drgrupoproduto = IGrupoProdutoDAL._consultar(Me.BDados, CdGrupoProduto, NmGrupoProduto, NmCampoParaOrdernar)

            Do While drgrupoproduto.Read()
                ' Each object is built with this BancoDeDados, so later calls on it start out
                ' using the same database as this BP.
                Dim GrupoProdutoBO As GrupoProdutoBO = New GrupoProdutoBO(Me.BDados)

                With GrupoProdutoBO
                    ' Null columns become defaults: 0 for code, rates, expense value and checksum,
                    ' False for the sync flag, an empty name and Nothing for the image. A stored
                    ' zero therefore cannot be told apart from a missing one.
                    If Not drgrupoproduto.Item("Cd_GrupoProduto") Is DBNull.Value Then
                        .CdGrupoProduto = CType(drgrupoproduto.Item("Cd_GrupoProduto"), Int32)
                    Else
                        ' CType(Nothing, Int32) is 0, so a null code reads the same as "no code",
                        ' the value that Obter rejects.
                        .CdGrupoProduto = CType(Nothing, Int32)
                    End If

                    If Not drgrupoproduto.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(drgrupoproduto.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If Not drgrupoproduto.Item("Nm_GrupoProduto") Is DBNull.Value Then
                        .NmGrupoProduto = CType(drgrupoproduto.Item("Nm_GrupoProduto"), String)
                    Else
                        .NmGrupoProduto = String.Empty
                    End If
                    If Not drgrupoproduto.Item("Tx_Despesa") Is DBNull.Value Then
                        .TxDespesa = CType(drgrupoproduto.Item("Tx_Despesa"), Decimal)
                    Else
                        .TxDespesa = 0
                    End If
                    If Not drgrupoproduto.Item("Tx_Margem") Is DBNull.Value Then
                        .TxMargem = CType(drgrupoproduto.Item("Tx_Margem"), Decimal)
                    Else
                        .TxMargem = 0
                    End If
                    If Not drgrupoproduto.Item("Vl_Despesa") Is DBNull.Value Then
                        .VlDespesa = CType(drgrupoproduto.Item("Vl_Despesa"), Decimal)
                    Else
                        .VlDespesa = 0
                    End If
                    If Not drgrupoproduto.Item("Im_GrupoProduto") Is DBNull.Value Then
                        .ImGrupoProduto = CType(drgrupoproduto.Item("Im_GrupoProduto"), Byte())
                    Else
                        .ImGrupoProduto = Nothing
                    End If

                    If Not drgrupoproduto.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(drgrupoproduto.Item("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ResultadoGrupoProdutoBO.Add(GrupoProdutoBO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()

            If Not drgrupoproduto Is Nothing Then
                drgrupoproduto.Close()
            End If
        End Try

        ' A query with no rows returns an empty list, never Nothing.
        Return ResultadoGrupoProdutoBO
    End Function

    ''' <summary>
    ''' Consulta a GrupoProduto pelo banco de dados e retornar um objeto do tipo GrupoProdutoBO
    ''' </summary>
    ''' <param name="CdGrupoProduto">Código do GrupoProduto</param>
    ''' <remarks>
    ''' <p>Função	: Consulta a GrupoProduto pelo banco de dados e retornar um objeto do tipo GrupoProdutoBO</p>
    ''' <p>Métodos Envolvidos:</p>
    ''' <list type="Number">
    '''     <item>GrupoProduto.DAL(FabricaDeDados)</item>
    ''' </list>
    ''' </remarks>
    Public Function Obter(ByRef CdGrupoProduto As Integer) As GrupoProdutoBO

        ' Zero is rejected before any connection is opened. A code that matches no row returns
        ' Nothing instead of throwing.
        If CdGrupoProduto = 0 Then
            Throw New Exception("Erro na consulta da GrupoProduto, não foi informado o código para pesquisa")
        End If

        Dim IGrupoProdutoDAL As IGrupoProdutoDAL = FabricaDeDados.FabricarGrupoProdutoDAL
        Dim drGrupoProduto As Data.Common.DbDataReader

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar o Grupo de Produtos")
            End If

            drGrupoProduto = IGrupoProdutoDAL._obter(Me.BDados, CdGrupoProduto)

            ' Only the first row is read, and any further rows are ignored.
            If drGrupoProduto.Read() Then

                Dim GrupoProdutoBO As GrupoProdutoBO = New GrupoProdutoBO(Me.BDados)

                With GrupoProdutoBO
                    If Not drGrupoProduto.Item("Cd_GrupoProduto") Is DBNull.Value Then
                        .CdGrupoProduto = CType(drGrupoProduto.Item("Cd_GrupoProduto"), Integer)
                    Else
                        .CdGrupoProduto = CType(Nothing, Integer)
                    End If

                    If Not drGrupoProduto.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(drGrupoProduto.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If Not drGrupoProduto.Item("Nm_GrupoProduto") Is DBNull.Value Then
                        .NmGrupoProduto = CType(drGrupoProduto.Item("Nm_GrupoProduto"), String)
                    Else
                        .NmGrupoProduto = String.Empty
                    End If
                    If Not drGrupoProduto.Item("Tx_Despesa") Is DBNull.Value Then
                        .TxDespesa = CType(drGrupoProduto.Item("Tx_Despesa"), Decimal)
                    Else
                        .TxDespesa = 0
                    End If
                    If Not drGrupoProduto.Item("Tx_Margem") Is DBNull.Value Then
                        .TxMargem = CType(drGrupoProduto.Item("Tx_Margem"), Decimal)
                    Else
                        .TxMargem = 0
                    End If
                    If Not drGrupoProduto.Item("Vl_Despesa") Is DBNull.Value Then
                        .VlDespesa = CType(drGrupoProduto.Item("Vl_Despesa"), Decimal)
                    Else
                        .VlDespesa = 0
                    End If
                    If Not drGrupoProduto.Item("Im_GrupoProduto") Is DBNull.Value Then
                        .ImGrupoProduto = CType(drGrupoProduto.Item("Im_GrupoProduto"), Byte())
                    Else
                        .ImGrupoProduto = Nothing
                    End If

                    If Not drGrupoProduto.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(drGrupoProduto.Item("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                Obter = GrupoProdutoBO

            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()

            If Not drGrupoProduto Is Nothing Then
                drGrupoProduto.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Efetua a consulta no banco de dados de GrupoProduto
    ''' </summary>
    ''' <param name="CdGrupoProduto">Código do GrupoProduto</param>
    ''' <param name="NmGrupoProduto">Nome da GrupoProduto</param>
    ''' <param name="NmCampoParaOrdernar">Nome do campo para ordenar</param>
    ''' <remarks>
    ''' <p>Métodos Envolvidos:</p>
    ''' <list type="Number">
    '''     <item>GrupoProduto.DAL(FabricaDeDados)</item>
    ''' </list>
    ''' </remarks>
    Friend Function _consultar(Optional ByVal CdGrupoProduto As Int32 = 0, Optional ByVal NmGrupoProduto As String = "", Optional ByVal NmCampoParaOrdernar As String = "") As Generic.List(Of GrupoProdutoBO)
        ' Unlike Consultar, this neither opens nor closes the connection, so the caller must
        ' already have Me.BDados open and keeps ownership of it. Only the reader is closed here.
        Dim IGrupoProdutoDAL As IGrupoProdutoDAL = FabricaDeDados.FabricarGrupoProdutoDAL
        Dim drgrupoproduto As Data.Common.DbDataReader = Nothing
        Dim ResultadoGrupoProdutoBO As New Generic.List(Of GrupoProdutoBO)

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar o Grupo de Produtos")
            End If

            drgrupoproduto = IGrupoProdutoDAL._consultar(Me.BDados, CdGrupoProduto, NmGrupoProduto, NmCampoParaOrdernar)

            Do While drgrupoproduto.Read()
                Dim GrupoProdutoBO As GrupoProdutoBO = New GrupoProdutoBO(Me.BDados)

                With GrupoProdutoBO
                    If Not drgrupoproduto.Item("Cd_GrupoProduto") Is DBNull.Value Then
                        .CdGrupoProduto = CType(drgrupoproduto.Item("Cd_GrupoProduto"), Int32)
                    Else
                        .CdGrupoProduto = CType(Nothing, Int32)
                    End If

                    If Not drgrupoproduto.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(drgrupoproduto.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If Not drgrupoproduto.Item("Nm_GrupoProduto") Is DBNull.Value Then
                        .NmGrupoProduto = CType(drgrupoproduto.Item("Nm_GrupoProduto"), String)
                    Else
                        .NmGrupoProduto = String.Empty
                    End If

                    If Not drgrupoproduto.Item("Tx_Despesa") Is DBNull.Value Then
                        .TxDespesa = CType(drgrupoproduto.Item("Tx_Despesa"), Decimal)
                    Else
                        .TxDespesa = 0
                    End If
                    If Not drgrupoproduto.Item("Tx_Margem") Is DBNull.Value Then
                        .TxMargem = CType(drgrupoproduto.Item("Tx_Margem"), Decimal)
                    Else
                        .TxMargem = 0
                    End If
                    If Not drgrupoproduto.Item("Vl_Despesa") Is DBNull.Value Then
                        .VlDespesa = CType(drgrupoproduto.Item("Vl_Despesa"), Decimal)
                    Else
                        .VlDespesa = 0
                    End If
                    If Not drgrupoproduto.Item("Im_GrupoProduto") Is DBNull.Value Then
                        .ImGrupoProduto = CType(drgrupoproduto.Item("Im_GrupoProduto"), Byte())
                    Else
                        .ImGrupoProduto = Nothing
                    End If

                    If Not drgrupoproduto.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(drgrupoproduto.Item("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ResultadoGrupoProdutoBO.Add(GrupoProdutoBO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            If Not drgrupoproduto Is Nothing Then
                drgrupoproduto.Close()
            End If
        End Try

        Return ResultadoGrupoProdutoBO
    End Function

    ''' <summary>
    ''' Consulta a GrupoProduto pelo banco de dados e retornar um objeto do tipo GrupoProdutoBO
    ''' </summary>
    ''' <param name="CdGrupoProduto">Código do GrupoProduto</param>
    ''' <remarks>
    ''' <p>Função	: Consulta a GrupoProduto pelo banco de dados e retornar um objeto do tipo GrupoProdutoBO</p>
    ''' <p>Métodos Envolvidos:</p>
    ''' <list type="Number">
    '''     <item>GrupoProduto.DAL(FabricaDeDados)</item>
    ''' </list>
    ''' </remarks>
    Friend Function _obter(ByRef CdGrupoProduto As Integer) As GrupoProdutoBO

        If CdGrupoProduto = 0 Then
            Throw New Exception("Erro na consulta da GrupoProduto, não foi informado o código para pesquisa")
        End If

        ' Like _consultar, this relies on a connection the caller has already opened and leaves it
        ' open. Zero is still rejected before any database access.
        Dim IGrupoProdutoDAL As IGrupoProdutoDAL = FabricaDeDados.FabricarGrupoProdutoDAL
        Dim drGrupoProduto As Data.Common.DbDataReader

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar o Grupo de Produtos")
            End If

            drGrupoProduto = IGrupoProdutoDAL._obter(Me.BDados, CdGrupoProduto)

            If drGrupoProduto.Read() Then
                Dim GrupoProdutoBO As GrupoProdutoBO = New GrupoProdutoBO(Me.BDados)

                With GrupoProdutoBO
                    If Not drGrupoProduto.Item("Cd_GrupoProduto") Is DBNull.Value Then
                        .CdGrupoProduto = CType(drGrupoProduto.Item("Cd_GrupoProduto"), Integer)
                    Else
                        .CdGrupoProduto = CType(Nothing, Integer)
                    End If

                    If Not drGrupoProduto.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(drGrupoProduto.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If Not drGrupoProduto.Item("Nm_GrupoProduto") Is DBNull.Value Then
                        .NmGrupoProduto = CType(drGrupoProduto.Item("Nm_GrupoProduto"), String)
                    Else
                        .NmGrupoProduto = String.Empty
                    End If
                    If Not drGrupoProduto.Item("Tx_Despesa") Is DBNull.Value Then
                        .TxDespesa = CType(drGrupoProduto.Item("Tx_Despesa"), Decimal)
                    Else
                        .TxDespesa = 0
                    End If
                    If Not drGrupoProduto.Item("Tx_Margem") Is DBNull.Value Then
                        .TxMargem = CType(drGrupoProduto.Item("Tx_Margem"), Decimal)
                    Else
                        .TxMargem = 0
                    End If
                    If Not drGrupoProduto.Item("Vl_Despesa") Is DBNull.Value Then
                        .VlDespesa = CType(drGrupoProduto.Item("Vl_Despesa"), Decimal)
                    Else
                        .VlDespesa = 0
                    End If
                    If Not drGrupoProduto.Item("Im_GrupoProduto") Is DBNull.Value Then
                        .ImGrupoProduto = CType(drGrupoProduto.Item("Im_GrupoProduto"), Byte())
                    Else
                        .ImGrupoProduto = Nothing
                    End If

                    If Not drGrupoProduto.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(drGrupoProduto.Item("No_CheckSum"), Int32)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                _obter = GrupoProdutoBO
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not drGrupoProduto Is Nothing Then
                drGrupoProduto.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Efetua as alterações, exclusões e inserções de uma coleçao de objeto GrupoProduto
    ''' </summary>
    ''' <param name="GrupoProdutoBO">Lista de objetos a ser gravado</param>
    ''' <remarks>
    ''' <p>Função: Método de gravação de uma lista de objetos da GrupoProduto na base de dados independente se são inclusões, alterações e exclusões</p>
    ''' <p>Métodos Envolvidos:</p>
    ''' <list type="Number">
    '''     <item>GrupoProduto.GrupoProdutoBO.Salvar</item>
    ''' </list>
    ''' </remarks>
    Public Sub Salvar(ByRef GrupoProdutoBO As Generic.List(Of GrupoProdutoBO))
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                ' Permission is checked once for the whole list, before the transaction starts, so
                ' a denied user causes no write at all.
                Throw New ErroGenericoException("Usuário não tem permissão para alterar o Grupo de Produtos")
            End If

            'Fechando a conexão pois a transação possui uma conexão exclusive para ela
            Me.BDados.FecharConexao()

            ' RequiresNew always starts its own transaction, even when the caller is already
            ' inside one, so these writes commit or roll back on their own. If any _salvar throws,
            ' Complete is never reached, and disposing the scope rolls back every item written
            ' before it.
            Using Transacao As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a conexão novamente para ter uma conexão de transação única
                Me.BDados.AbrirConexao()
                ' Only items with FoiAtualizado set are written and unchanged items are skipped.
                ' An empty list, or one with no changed items, commits an empty transaction.
                For Each ItGrupoProdutoBO As GrupoProdutoBO In GrupoProdutoBO

                    'Vai gravando individualmetne
                    If ItGrupoProdutoBO.FoiAtualizado Then
                        ' Each item is pointed at this BancoDeDados so that its write runs on the
                        ' connection enlisted in the transaction.
                        ItGrupoProdutoBO.DefinirBDados(Me.BDados)
                        ItGrupoProdutoBO._salvar()
                    End If
                Next
                Transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Salva as alterações, exclusões e inserções de uma coleçao de objeto GrupoProduto
    ''' </summary>
    ''' <param name="GrupoProdutoBO">Objeto a ser gravado</param>
    ''' <remarks>
    ''' <p>Função: Método de gravação de um objeto da GrupoProduto na base de dados independente se é inclusões, alterações e exclusões</p>
    ''' <p>Métodos Envolvidos:</p>
    ''' <list type="Number">
    '''     <item>GrupoProduto.GrupoProdutoBO.Salvar</item>
    ''' </list>
    ''' </remarks>
    Public Sub Salvar(ByRef GrupoProdutoBO As GrupoProdutoBO)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para alterar o Grupo de Produtos")
            End If

            'Fechando a conexão pois a transação possui uma conexão exclusive para ela
            Me.BDados.FecharConexao()

            ' The single-object Salvar also uses its own RequiresNew transaction. It calls _salvar
            ' without checking FoiAtualizado, so the object is always written.
            Using Transacao As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a conexão novamente para ter uma conexão de transação única
                Me.BDados.AbrirConexao()
                GrupoProdutoBO.DefinirBDados(Me.BDados)
                GrupoProdutoBO._salvar()
                Transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Cria um novo objeto do tipo GrupoProdutoBO para incluir novo cadastro
    ''' </summary>
    ''' <remarks>
    ''' <p>Função: Cria um novo objeto do tipo GrupoProdutoBO para incluir novo cadastro</p>
    ''' <p>Métodos Envolvidos:</p>
    ''' <list type="Number">
    '''     <item>nao possui</item>
    ''' </list>
    ''' </remarks>
    Public Function Novo() As GrupoProdutoBO
        Try

            Me.BDados.AbrirConexao()

            ' Only the Incluir permission is checked here, and nothing is written. The returned
            ' object is bound to this BancoDeDados, and the Finally closes the connection after
            ' the return value is produced.
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir o Grupo de Produtos")
            End If

            Return New GrupoProdutoBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inclui a GrupoProduto informado na camada DAL
    ''' </summary>
    ''' <param name="GrupoProduto">objeto a ser incluído</param>
    ''' <remarks>
    ''' <p>Função: Inclui a GrupoProduto informado na camada DAL</p>
    ''' <p>Métodos Envolvidos:</p>
    ''' <list type="Number">
    '''     <item>GrupoProduto.DAL(FabricaDeDados)</item>
    ''' </list>
    ''' </remarks>
    Public Function Incluir(ByRef GrupoProduto As GrupoProdutoBO) As Integer
        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir o Grupo de Produtos")
            End If

            ' Incluir runs without a TransactionScope, on the connection opened above. The
            ' returned Integer is whatever _incluir produces.
            GrupoProduto.DefinirBDados(Me.BDados)
            Return GrupoProduto._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Altera a GrupoProduto informado na camada DAL
    ''' </summary>
    ''' <param name="GrupoProduto">objeto a ser alterado</param>
    ''' <remarks>
    ''' <p>Função: Altera a GrupoProduto informado na camada DAL</p>
    ''' <p>Métodos Envolvidos:</p>
    ''' <list type="Number">
    '''     <item>GrupoProduto.DAL(FabricaDeDados)</item>
    ''' </list>
    ''' </remarks>
    Public Sub Alterar(ByRef GrupoProduto As GrupoProdutoBO)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar o Grupo de Produtos")
            End If

            ' Alterar runs without a TransactionScope, so only what _alterar itself does on this
            ' connection applies.
            GrupoProduto.DefinirBDados(Me.BDados)
            GrupoProduto._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui a coleção de objeto de GrupoProduto informado na camada DAL
    ''' </summary>
    ''' <param name="GrupoProdutoBO">objeto a ser excluído</param>
    ''' <param name="IcSincronizando">Variável que informa se o sistema está atualizando ou não a base de dados.</param>
    ''' <remarks>
    ''' <p>Função: Exclui o GrupoProduto informado na camada DAL</p>
    ''' <p>Métodos Envolvidos:</p>
    ''' <list type="Number">
    '''     <item>GrupoProduto.DAL(FabricaDeDados)</item>
    ''' </list>
    ''' </remarks>
    Public Sub Excluir(ByRef GrupoProdutoBO As Generic.List(Of GrupoProdutoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                ' Permission is checked once for the whole list, before any item is touched, so a
                ' denied user causes no deletion at all.
                Throw New ErroGenericoException("Usuário não tem permissão para excluir o Grupo de Produtos")
            End If
            'Fechando a conexão pois a transação possui uma conexão exclusive para ela
            Me.BDados.FecharConexao()

            Using Transacao As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a conexão novamente para ter uma conexão de transação única
                Me.BDados.AbrirConexao()

                ' Unlike the list version of Salvar, every item is deleted without any
                ' FoiAtualizado filter. One failing item rolls back all deletions in the list.
                For Each ItgrupoprodutoBO As GrupoProdutoBO In GrupoProdutoBO
                    ItgrupoprodutoBO.DefinirBDados(Me.BDados)
                    ItgrupoprodutoBO._excluir()
                Next
                Transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui a GrupoProduto informado na camada DAL
    ''' </summary>
    ''' <param name="GrupoProdutoBO">objeto a ser excluído</param>
    ''' <param name="IcSincronizando">Variável que informa se o sistema está atualizando ou não a base de dados.</param>
    ''' <remarks>
    ''' <p>Função: Exclui o GrupoProduto informado na camada DAL</p>
    ''' <p>Métodos Envolvidos:</p>
    ''' <list type="Number">
    '''     <item>GrupoProduto.DAL(FabricaDeDados)</item>
    ''' </list>
    ''' </remarks>
    Public Sub Excluir(ByRef GrupoProdutoBO As GrupoProdutoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir o Grupo de Produtos")
            End If
            'Fechando a conexão pois a transação possui uma conexão exclusive para ela
            Me.BDados.FecharConexao()

            ' Even a single delete runs in its own RequiresNew transaction, opened on a fresh
            ' connection for the same enlistment reason as in the list version.
            Using Transacao As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                'Abre a conexão novamente para ter uma conexão de transação única
                Me.BDados.AbrirConexao()
                GrupoProdutoBO.DefinirBDados(Me.BDados)
                GrupoProdutoBO._excluir()
                Transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
 
    ''' <summary>
    ''' Consultar, Impressao and Exportacao are always allowed. Incluir, Alterar and Excluir need
    ''' the matching user flag to equal exactly 1, so any other flag value denies. Any other method
    ''' name throws instead of returning False. The user is loaded through Me.BDados before the
    ''' Select, even for names that need no flag.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim mtodoPermitidoFuncao As Boolean = False
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                mtodoPermitidoFuncao = True
            Case "Incluir"
                mtodoPermitidoFuncao = (UsuarioBO.FlCSecoesI = 1)
            Case "Alterar"
                mtodoPermitidoFuncao = (UsuarioBO.FlCSecoesA = 1)
            Case "Excluir"
                mtodoPermitidoFuncao = (UsuarioBO.FlCSecoesE = 1)
            Case "Impressao"
                mtodoPermitidoFuncao = True
            Case "Exportacao"
                mtodoPermitidoFuncao = True
            Case Else
                ' The message carries the requested method name so the unknown value shows up in
                ' the error.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return mtodoPermitidoFuncao
    End Function

End Class
