' Provides the business-rule layer for BrindeFidelidade records, sitting between callers and the
' data-access object built by FabricaDeDados and the BrindeFidelidadeBO objects it fills. Each
' public method opens the BancoDeDados held in _BDados, runs the _acessoPermitido check, then
' reads through the DAL or calls a persistence method on the BO, and closes the connection in
' Finally. The Friend methods _consultar and _obter skip opening and closing the connection, so
' they rely on a caller that shares its already open BancoDeDados through the Friend constructor.
' The Salvar and Excluir methods check permission on a short-lived connection, close it, then
' reopen it inside a RequiresNew TransactionScope so that the whole batch is committed only when
' escopo.Complete is reached. Every reader row is copied into a BO by the same column mapping,
' with DBNull replaced by fixed defaults.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

''' -----------------------------------------------------------------------------
''' Project	 : Comercial
''' Class	 : BrindeFidelidade
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Classe de regra de negócio BrindeFidelidadeBP
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class BrindeFidelidadeBP

#Region "Métodos Construtores"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Método construtor [VAZIO] (acesso direto não permitido)
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub New()
        ' The parameterless constructor always throws, so any instance must be built with a system
        ' module or with an existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe BrindeFidelidadeBP sem informar o módulo do Sistema")
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Método construtor [PADRÃO] COMPLETO
    ''' </summary>
    ''' <param name="NoModuloSistema">Id do Módulo do Sistema que está acessando o BP</param>
    ''' <param name="UsuarioVO">Usuário corrente</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module builds a BancoDeDados for that same module. Any other module value
        ' matches no case, so _BDados stays Nothing and the first AbrirConexao call on it fails.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.NFe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFe, "")
            Case Comum.Enumerador.ModuloSistema.CTe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")
            Case Comum.Enumerador.ModuloSistema.Valor
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor, "")
            Case Comum.Enumerador.ModuloSistema.Simples
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Simples, "")
            Case Comum.Enumerador.ModuloSistema.UnidadeVenda
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.UnidadeVenda, "")
            Case Comum.Enumerador.ModuloSistema.Patrimonio
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Patrimonio, "")
            Case Comum.Enumerador.ModuloSistema.Modulador
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Modulador, "")
            Case Comum.Enumerador.ModuloSistema.Transporte
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Transporte, "")
            Case Comum.Enumerador.ModuloSistema.Spot
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Spot, "")
            Case Comum.Enumerador.ModuloSistema.Visual
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Visual, "")
            Case Comum.Enumerador.ModuloSistema.Funcional
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Funcional, "")
        End Select
        ' Usuário da controladoria
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Método construtor [EXCEPCIONAL] (usado por outros objetos de regra quando existir um relacionamento
    ''' entre as entidades e a necessidade de consultar a entidade a partir do outro lado,
    ''' utilizando neste caso a mesma instancia da conexão com o Banco aberta no chamador)
    ''' </summary>
    ''' <param name="BDados">Instância da conexão do banco de dados já aberta</param>
    ''' <param name="UsuarioVO">Dados do usuário</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        ' The caller's BancoDeDados instance is shared rather than a new one created, so the
        ' Friend methods _consultar and _obter can run on a connection that the caller has already
        ' opened and will close itself.
        Me._BDados = BDados
        ' Usuário da controladoria
        Me._usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Objetos de Conexão e VO de acesso"

    ''' <summary>
    ''' The single connection holder that every method opens and closes, and that is handed to each
    ''' BrindeFidelidadeBO created or saved here.
    ''' </summary>
    Private _BDados As BancoDeDados

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    ''' <summary>
    ''' The current user, passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

#End Region

#Region "Métodos Delegate e Eventos"

    Public Event AndamentoBrindeFidelidade(ByVal DsAndamento As String)


#End Region

#Region "Métodos de Consulta"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Consulta dados da tabela BrindeFidelidade com base na chave primária
    ''' </summary>
    ''' <param name="CdBrindeFidelidade">Identificador da entidade</param>
    ''' <returns>Dados da BrindeFidelidade</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Consultar(Optional ByVal CdBrindeFidelidade As Integer = 0, Optional ByVal NmBrinde As String = "", Optional ByVal NoTipoBrindeFidelidade As Integer = 0, Optional ByVal IcDisponivelParaResgate As Integer = -1) As List(Of BrindeFidelidadeBO)
        ' The filter values, including the defaults 0, empty string and -1, are passed to the DAL
        ' unchanged. IcDisponivelParaResgate is an Integer rather than a Boolean, so -1 reaches
        ' the DAL as a value distinct from 0 and 1. How each value filters the rows is decided in
        ' the DAL, not here.
        Dim objDAL As IBrindeFidelidadeDAL = FabricaDeDados.FabricarBrindeFidelidadeDAL
        Dim objDR As DbDataReader = Nothing
        Dim listaBrindeFidelidade As New List(Of BrindeFidelidadeBO)

        Try
            ' Abertura da conexão
            Me.BDados.AbrirConexao()
            ' Se o acesso não for permitido---> Lança exceção
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' Carga da Entidade
            objDR = objDAL._consultar(Me.BDados, CdBrindeFidelidade, NmBrinde, NoTipoBrindeFidelidade, IcDisponivelParaResgate)
            ' Navega no DataSet resultante
            Do While objDR.Read()
                ' Each row gets its own BO, built with the same BDados so that later persistence
                ' calls on it can use this connection.
                Dim BrindeFidelidadeBO As New BrindeFidelidadeBO(Me.BDados)
                With BrindeFidelidadeBO
                    ' A DBNull column becomes 0 for integer fields and String.Empty for text
                    ' fields. Boolean, Decimal and byte-array fields get Nothing, which a
                    ' non-nullable Boolean or Decimal property stores as False or 0.
                    If objDR("Cd_BrindeFidelidade") IsNot DBNull.Value Then .CdBrindeFidelidade = CType(objDR("Cd_BrindeFidelidade"), Integer) Else .CdBrindeFidelidade = 0
                    If objDR("Ic_DisponivelParaResgate") IsNot DBNull.Value Then .IcDisponivelParaResgate = CType(objDR("Ic_DisponivelParaResgate"), Boolean) Else .IcDisponivelParaResgate = Nothing
                    If objDR("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(objDR("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    ' The image column is cast directly to a byte array. A column of any other
                    ' non-null type throws an InvalidCastException, and the Catch below rethrows
                    ' it.
                    If objDR("Im_Brinde") IsNot DBNull.Value Then .ImBrinde = CType(objDR("Im_Brinde"), Byte()) Else .ImBrinde = Nothing
                    If objDR("Nm_Brinde") IsNot DBNull.Value Then .NmBrinde = CType(objDR("Nm_Brinde"), String) Else .NmBrinde = String.Empty
                    If objDR("No_TipoBrindeFidelidade") IsNot DBNull.Value Then .NoTipoBrindeFidelidade = CType(objDR("No_TipoBrindeFidelidade"), Integer) Else .NoTipoBrindeFidelidade = 0
                    If objDR("Ds_TipoBrindeFidelidade") IsNot DBNull.Value Then .DsTipoBrindeFidelidade = CType(objDR("Ds_TipoBrindeFidelidade"), String) Else .DsTipoBrindeFidelidade = String.Empty
                    If objDR("Qt_Ponto") IsNot DBNull.Value Then .QtPonto = CType(objDR("Qt_Ponto"), Decimal) Else .QtPonto = Nothing
                    If objDR("Vl_Desconto") IsNot DBNull.Value Then .VlDesconto = CType(objDR("Vl_Desconto"), Decimal) Else .VlDesconto = Nothing
                    If objDR("Nm_Brinde") IsNot DBNull.Value Then .NmBrinde = CType(objDR("Nm_Brinde"), String) Else .NmBrinde = String.Empty
                    If objDR("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(objDR("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                ' Rows are added in the order the reader returns them, and this method applies no
                ' sorting or deduplication of its own.
                listaBrindeFidelidade.Add(BrindeFidelidadeBO)
            Loop
        Catch ex As Exception
            ' The exception is rethrown to the caller; the Finally block still runs before it
            ' leaves the method.
            Throw (ex)
        Finally
            ' Runs on success and on failure alike, so the connection opened at the start of this
            ' method is released even when the permission check throws.
            Me.BDados.FecharConexao()
            If Not objDR Is Nothing Then objDR.Close()
        End Try
        ' When the reader returns no rows, the loop never runs and the caller gets an empty list
        ' rather than Nothing.
        Return listaBrindeFidelidade
    End Function


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Consulta dados da tabela BrindeFidelidade com base na chave primária
    ''' </summary>
    ''' <param name="CdBrindeFidelidade">Identificador da entidade</param>
    ''' <returns>Dados da BrindeFidelidade</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Obter(ByRef CdBrindeFidelidade As Integer) As BrindeFidelidadeBO
        ' The check for a code of 0 happens before any connection is opened, so Obter(0) throws a
        ' plain Exception without touching the database.
        If CdBrindeFidelidade = 0 Then
            Throw New Exception("Erro na consulta da BrindeFidelidade, não foi informado o código para pesquisa")
        End If
        Dim objDAL As IBrindeFidelidadeDAL = FabricaDeDados.FabricarBrindeFidelidadeDAL
        Dim objDR As DbDataReader = Nothing
        Dim objBrindeFidelidade As BrindeFidelidadeBO = Nothing

        Try
            ' Abertura da conexão
            Me.BDados.AbrirConexao()
            ' Se o acesso não for permitido---> Lança exceção
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' Carga da Entidade
            objDR = objDAL._obter(Me.BDados, CdBrindeFidelidade)
            ' Navega no DataSet resultante
            If objDR.Read Then
                ' Only the first row is read. When the reader has no row, objBrindeFidelidade
                ' stays Nothing and the method returns Nothing instead of throwing.
                Dim objBrindeFidelidade_temp As New BrindeFidelidadeBO(Me.BDados)
                With objBrindeFidelidade_temp
                    If objDR("Cd_BrindeFidelidade") IsNot DBNull.Value Then .CdBrindeFidelidade = CType(objDR("Cd_BrindeFidelidade"), Integer) Else .CdBrindeFidelidade = 0
                    If objDR("Ic_DisponivelParaResgate") IsNot DBNull.Value Then .IcDisponivelParaResgate = CType(objDR("Ic_DisponivelParaResgate"), Boolean) Else .IcDisponivelParaResgate = Nothing
                    If objDR("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(objDR("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If objDR("Im_Brinde") IsNot DBNull.Value Then .ImBrinde = CType(objDR("Im_Brinde"), Byte()) Else .ImBrinde = Nothing
                    If objDR("Nm_Brinde") IsNot DBNull.Value Then .NmBrinde = CType(objDR("Nm_Brinde"), String) Else .NmBrinde = String.Empty
                    If objDR("No_TipoBrindeFidelidade") IsNot DBNull.Value Then .NoTipoBrindeFidelidade = CType(objDR("No_TipoBrindeFidelidade"), Integer) Else .NoTipoBrindeFidelidade = 0
                    If objDR("Ds_TipoBrindeFidelidade") IsNot DBNull.Value Then .DsTipoBrindeFidelidade = CType(objDR("Ds_TipoBrindeFidelidade"), String) Else .DsTipoBrindeFidelidade = String.Empty
                    If objDR("Qt_Ponto") IsNot DBNull.Value Then .QtPonto = CType(objDR("Qt_Ponto"), Decimal) Else .QtPonto = Nothing
                    If objDR("Vl_Desconto") IsNot DBNull.Value Then .VlDesconto = CType(objDR("Vl_Desconto"), Decimal) Else .VlDesconto = Nothing
                    If objDR("Nm_Brinde") IsNot DBNull.Value Then .NmBrinde = CType(objDR("Nm_Brinde"), String) Else .NmBrinde = String.Empty
                    If objDR("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(objDR("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                ' The result is assigned only after every column has been mapped, so an exception
                ' during mapping never leaves a partly filled object to return.
                objBrindeFidelidade = objBrindeFidelidade_temp
            End If

        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
            If Not objDR Is Nothing Then objDR.Close()
        End Try
        ' A code of 0 throws, an unknown code returns Nothing, and a code that matches a row
        ' returns a single BO bound to BDados.
        Return objBrindeFidelidade
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Consulta dados da tabela BrindeFidelidade com base em filtros não chave ou chave parcial
    ''' </summary>
    ''' <param name="CdBrindeFidelidade">Identificador da entidade</param>
    ''' <returns>Lista de dados da BrindeFidelidade</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Function _consultar(Optional ByVal CdBrindeFidelidade As Integer = 0, Optional ByVal NmBrinde As String = "", Optional ByVal NoTipoBrindeFidelidade As Integer = 0, Optional ByVal IcDisponivelParaResgate As Integer = -1) As List(Of BrindeFidelidadeBO)
        ' Same query and mapping as Consultar, but the connection is neither opened nor closed
        ' here. The caller must already have BDados open, typically an object of another rule
        ' class that built this instance through the Friend constructor.
        Dim objDAL As IBrindeFidelidadeDAL = FabricaDeDados.FabricarBrindeFidelidadeDAL
        Dim objDR As DbDataReader = Nothing
        Dim listaBrindeFidelidade As New List(Of BrindeFidelidadeBO)

        Try
            ' Se o acesso não for permitido---> Lança exceção
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' Carga da Entidade
            objDR = objDAL._consultar(Me.BDados, CdBrindeFidelidade, NmBrinde, NoTipoBrindeFidelidade, IcDisponivelParaResgate)
            ' Navega no DataSet resultante
            Do While objDR.Read()
                ' Each row gets a BO bound to the shared BDados, so it persists through the
                ' caller's connection.
                Dim BrindeFidelidadeBO As New BrindeFidelidadeBO(Me.BDados)
                With BrindeFidelidadeBO
                    If objDR("Cd_BrindeFidelidade") IsNot DBNull.Value Then .CdBrindeFidelidade = CType(objDR("Cd_BrindeFidelidade"), Integer) Else .CdBrindeFidelidade = 0
                    If objDR("Ic_DisponivelParaResgate") IsNot DBNull.Value Then .IcDisponivelParaResgate = CType(objDR("Ic_DisponivelParaResgate"), Boolean) Else .IcDisponivelParaResgate = Nothing
                    If objDR("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(objDR("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If objDR("Im_Brinde") IsNot DBNull.Value Then .ImBrinde = CType(objDR("Im_Brinde"), Byte()) Else .ImBrinde = Nothing
                    If objDR("Nm_Brinde") IsNot DBNull.Value Then .NmBrinde = CType(objDR("Nm_Brinde"), String) Else .NmBrinde = String.Empty
                    If objDR("No_TipoBrindeFidelidade") IsNot DBNull.Value Then .NoTipoBrindeFidelidade = CType(objDR("No_TipoBrindeFidelidade"), Integer) Else .NoTipoBrindeFidelidade = 0
                    If objDR("Ds_TipoBrindeFidelidade") IsNot DBNull.Value Then .DsTipoBrindeFidelidade = CType(objDR("Ds_TipoBrindeFidelidade"), String) Else .DsTipoBrindeFidelidade = String.Empty
                    If objDR("Qt_Ponto") IsNot DBNull.Value Then .QtPonto = CType(objDR("Qt_Ponto"), Decimal) Else .QtPonto = Nothing
                    If objDR("Vl_Desconto") IsNot DBNull.Value Then .VlDesconto = CType(objDR("Vl_Desconto"), Decimal) Else .VlDesconto = Nothing
                    If objDR("Nm_Brinde") IsNot DBNull.Value Then .NmBrinde = CType(objDR("Nm_Brinde"), String) Else .NmBrinde = String.Empty
                    If objDR("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(objDR("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                listaBrindeFidelidade.Add(BrindeFidelidadeBO)
            Loop
        Catch ex As Exception
            ' Rethrown so the caller that owns the connection can decide whether to roll back and
            ' when to close.
            Throw (ex)
        Finally
            ' Only the reader is closed here; the connection stays open for the caller that owns
            ' it.
            If Not objDR Is Nothing Then objDR.Close()
        End Try
        ' An empty result gives an empty list.
        Return listaBrindeFidelidade
    End Function


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Consulta dados da tabela BrindeFidelidade com base na chave primária
    ''' </summary>
    ''' <param name="CdBrindeFidelidade">Identificador da entidade</param>
    ''' <returns>Dados da BrindeFidelidade</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Function _obter(ByRef CdBrindeFidelidade As Integer) As BrindeFidelidadeBO
        ' The code is validated before the permission check, exactly as in Obter.
        If CdBrindeFidelidade = 0 Then
            Throw New Exception("Erro na consulta da BrindeFidelidade, não foi informado o código para pesquisa")
        End If
        Dim objDAL As IBrindeFidelidadeDAL = FabricaDeDados.FabricarBrindeFidelidadeDAL
        Dim objDR As DbDataReader = Nothing
        Dim objBrindeFidelidade As BrindeFidelidadeBO = Nothing

        Try
            ' Se o acesso não for permitido---> Lança exceção
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' Carga da Entidade
            objDR = objDAL._obter(Me.BDados, CdBrindeFidelidade)
            ' Navega no DataSet resultante
            If objDR.Read Then
                ' Only the first matching row is mapped; no row means the method returns Nothing.
                Dim objBrindeFidelidade_temp As New BrindeFidelidadeBO(Me.BDados)
                With objBrindeFidelidade_temp
                    If objDR("Cd_BrindeFidelidade") IsNot DBNull.Value Then .CdBrindeFidelidade = CType(objDR("Cd_BrindeFidelidade"), Integer) Else .CdBrindeFidelidade = 0
                    If objDR("Ic_DisponivelParaResgate") IsNot DBNull.Value Then .IcDisponivelParaResgate = CType(objDR("Ic_DisponivelParaResgate"), Boolean) Else .IcDisponivelParaResgate = Nothing
                    If objDR("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(objDR("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If objDR("Im_Brinde") IsNot DBNull.Value Then .ImBrinde = CType(objDR("Im_Brinde"), Byte()) Else .ImBrinde = Nothing
                    If objDR("Nm_Brinde") IsNot DBNull.Value Then .NmBrinde = CType(objDR("Nm_Brinde"), String) Else .NmBrinde = String.Empty
                    If objDR("No_TipoBrindeFidelidade") IsNot DBNull.Value Then .NoTipoBrindeFidelidade = CType(objDR("No_TipoBrindeFidelidade"), Integer) Else .NoTipoBrindeFidelidade = 0
                    If objDR("Ds_TipoBrindeFidelidade") IsNot DBNull.Value Then .DsTipoBrindeFidelidade = CType(objDR("Ds_TipoBrindeFidelidade"), String) Else .DsTipoBrindeFidelidade = String.Empty
                    If objDR("Qt_Ponto") IsNot DBNull.Value Then .QtPonto = CType(objDR("Qt_Ponto"), Decimal) Else .QtPonto = Nothing
                    If objDR("Vl_Desconto") IsNot DBNull.Value Then .VlDesconto = CType(objDR("Vl_Desconto"), Decimal) Else .VlDesconto = Nothing
                    If objDR("Nm_Brinde") IsNot DBNull.Value Then .NmBrinde = CType(objDR("Nm_Brinde"), String) Else .NmBrinde = String.Empty
                    If objDR("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(objDR("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                objBrindeFidelidade = objBrindeFidelidade_temp
            End If

        Catch ex As Exception
            ' Rethrown with the connection still open, leaving its handling to the caller.
            Throw (ex)
        Finally
            ' The reader is closed but the connection is not, because it belongs to the caller.
            If Not objDR Is Nothing Then objDR.Close()
        End Try
        ' Returns Nothing when nothing matched.
        Return objBrindeFidelidade
    End Function

#End Region

#Region "Métodos de Persistência Transacional (Transaction-Scope)"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Salva a coleção de BrindeFidelidades , decidindo se é inclusão, alteração ou exclusão
    ''' (SOMENTE PARA OBJETOS NÃO INCLUÍDOS POR OUTROS)
    ''' </summary>
    ''' <param name="BrindeFidelidadeBO">Coleção de Objeto de negócio BrindeFidelidade</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub Salvar(ByRef BrindeFidelidadeBO As List(Of BrindeFidelidadeBO))
        ' The permission check runs on its own connection, which is closed again before the
        ' TransactionScope is created. The connection is then reopened inside the scope, which
        ' lets a provider that enlists on open join the new transaction.
        Try
            ' Abertura da conexão
            Me.BDados.AbrirConexao()
            ' Se o acesso não for permitido---> Lança exceção
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            Me.BDados.FecharConexao()

            ' Coloca o bloco de código na TransactionScope
            Using escopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' The list is processed in order on the one connection that was opened inside the
                ' scope.
                For Each bf As BrindeFidelidadeBO In BrindeFidelidadeBO
                    ' Only items flagged FoiAtualizado are saved. For example, with three items of
                    ' which one is flagged, _salvar runs once, and an empty list or a list with no
                    ' flagged items commits an empty transaction.
                    If bf.FoiAtualizado Then
                        ' The BO is pointed at this connection before _salvar so that its write
                        ' runs inside the transaction scope.
                        bf.DefinirBDados(Me.BDados)
                        bf._salvar()
                    End If
                Next
                ' Confirma o processamento 
                escopo.Complete()
            End Using
        Catch ex As Exception
            ' When any _salvar throws, escopo.Complete is never reached and disposing the scope
            ' rolls back the items already saved earlier in the loop. The exception then reaches
            ' the caller.
            Throw (ex)
        Finally
            ' The connection is closed after the Using block has already disposed the scope, both
            ' on commit and on rollback.
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Salva a BrindeFidelidade , decidindo se é inclusão, alteração ou exclusão
    ''' (SOMENTE PARA OBJETOS NÃO INCLUÍDOS POR OUTROS)
    ''' </summary>
    ''' <param name="BrindeFidelidadeBO">Objeto de negócio BrindeFidelidade</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub Salvar(ByRef BrindeFidelidadeBO As BrindeFidelidadeBO)
        ' Unlike the list overload, this one calls _salvar without checking FoiAtualizado, so the
        ' given object is always sent for saving.
        Try
            ' Abertura da conexão
            Me.BDados.AbrirConexao()
            ' Se o acesso não for permitido---> Lança exceção
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            Me.BDados.FecharConexao()

            ' Coloca o bloco de código na TransactionScope
            Using escopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                BrindeFidelidadeBO.DefinirBDados(Me.BDados)
                ' Whether this becomes an insert, an update or a delete is decided inside the BO's
                ' _salvar, not here.
                BrindeFidelidadeBO._salvar()
                ' Confirma o processamento 
                escopo.Complete()
            End Using
        Catch ex As Exception
            ' Reached without Complete having run, so the scope has already rolled back by this
            ' point.
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub
#End Region

#Region "Métodos de Persistência Transacional (Transaction Control PROPRIEDADE do BP)"
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Instancia uma nova BrindeFidelidade
    ''' </summary>
    ''' <returns>Nova BrindeFidelidade</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Novo() As BrindeFidelidadeBO
        ' A connection is opened only for the permission check. The Finally block still runs after
        ' the Return, so the new BO is handed back bound to a BDados that is already closed.
        Try
            ' Abertura da conexão
            Me.BDados.AbrirConexao()
            ' Se o acesso não for permitido---> Lança exceção
            If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ' The new BO is only created in memory; nothing is written until it is saved or
            ' included.
            Return New BrindeFidelidadeBO(Me.BDados)
        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Inclui a BrindeFidelidade apenas informada
    ''' </summary>
    ''' <param name="BrindeFidelidade">BrindeFidelidade a ser Incluído</param>
    ''' <returns>BrindeFidelidade incluída</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function Incluir(ByRef BrindeFidelidade As BrindeFidelidadeBO) As Integer
        ' No TransactionScope is used here, so the insert runs on the plain connection and takes
        ' part only in whatever transaction the caller already has.
        Try
            ' Abertura da conexão
            Me.BDados.AbrirConexao()
            ' Se o acesso não for permitido---> Lança exceção
            If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            ' Realiza a inclusão
            BrindeFidelidade.DefinirBDados(Me.BDados)
            ' Returns the integer produced by the BO's _incluir, and the Finally block closes the
            ' connection after that value has been obtained.
            Return BrindeFidelidade._incluir()
        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Altera a BrindeFidelidade apenas informada
    ''' </summary>
    ''' <param name="BrindeFidelidade">BrindeFidelidade a ser Alterado</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub Alterar(ByRef BrindeFidelidade As BrindeFidelidadeBO)
        ' No TransactionScope is used, so the update runs in whatever ambient transaction the
        ' caller has, if any.
        Try
            ' Abertura da conexão
            Me.BDados.AbrirConexao()
            ' Se o acesso não for permitido---> Lança exceção
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ' Realiza o alterar
            BrindeFidelidade.DefinirBDados(Me.BDados)
            ' The connection must be set on the BO before _alterar, because the BO performs the
            ' update itself.
            BrindeFidelidade._alterar()
        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Excluir as BrindeFidelidadees informada
    ''' </summary>
    ''' <param name="BrindeFidelidadeBO">Coleção de BrindeFidelidade a ser Excluir</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub Excluir(ByRef BrindeFidelidadeBO As List(Of BrindeFidelidadeBO), Optional ByVal IcSincronizando As Boolean = False)
        ' Same pattern as the list Salvar, with the check done first and the connection then
        ' reopened inside a RequiresNew scope. Here every item is deleted, with no FoiAtualizado
        ' filter.
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()
            ' Coloca o bloco de código na TransactionScope
            Using escopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' An empty list opens the scope and commits without deleting anything.
                For Each BrindeFidelidade As BrindeFidelidadeBO In BrindeFidelidadeBO
                    BrindeFidelidade.DefinirBDados(Me.BDados)
                    ' When one deletion throws, Complete is skipped, so the deletions already done
                    ' earlier in the list are rolled back with it.
                    BrindeFidelidade._excluir()
                Next
                ' Confirma o processamento 
                escopo.Complete()
            End Using
        Catch ex As Exception
            Throw (ex)
        Finally
            ' The connection is closed after the scope has been disposed, whether the deletions
            ' committed or rolled back.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Excluir as BrindeFidelidades informada
    ''' </summary>
    ''' <param name="BrindeFidelidadeBO">BrindeFidelidade a ser Excluir</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub Excluir(ByRef BrindeFidelidadeBO As BrindeFidelidadeBO, Optional ByVal IcSincronizando As Boolean = False)
        ' Deletes a single object inside its own RequiresNew transaction, using the same
        ' permission-then-reopen sequence as the list overload.
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()
            ' Coloca o bloco de código na TransactionScope
            Using escopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                BrindeFidelidadeBO.DefinirBDados(Me.BDados)
                ' The BO is bound to the connection opened inside the scope so that its delete is
                ' part of that transaction.
                BrindeFidelidadeBO._excluir()
                ' Confirma o processamento 
                escopo.Complete()
            End Using
        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Métodos privados"
    ''' <summary>
    ''' The user is looked up through Contexto using the current user and BDados, which is why every
    ''' public caller opens the connection before calling this check. The answer then depends only
    ''' on dsMetodo, which must be one of the five names handled below.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim lAcessoPermitido As Boolean = False
        Dim objUsuario As UsuarioBO

        ' Receives this instance's BDados, so it runs on whatever connection state the caller set
        ' up beforehand.
        objUsuario = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' The five names listed below all return True. Any other name throws; for example "Salvar"
        ' would throw, which is why both Salvar overloads pass "Alterar".
        Select Case dsMetodo
            Case "Consultar"
                lAcessoPermitido = True
            Case "Incluir"
                lAcessoPermitido = True
            Case "Alterar"
                lAcessoPermitido = True
            Case "Excluir"
                lAcessoPermitido = True
            Case "Imprimir"
                lAcessoPermitido = True
            Case Else
                ' The exception message joins the method name with the support hint into the
                ' single placeholder.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        ' Reached only for one of the five accepted names.
        Return lAcessoPermitido
    End Function

#End Region

End Class
