' Business logic for HistoricoChequeTrocoBO records. Reads go through an IHistoricoChequeTrocoDAL
' obtained from FabricaDeDados, whose data reader is mapped column by column into BOs. Writes are
' delegated to the BO's own _salvar, _incluir, _alterar and _excluir, after DefinirBDados hands
' the BO this class's BancoDeDados. Every public operation first passes _acessoPermitido, opens
' the connection itself and closes it in Finally. The Friend _consultar and _obter neither open
' nor close the connection, so the caller must already hold it open, as when another BP shares its
' BancoDeDados through the Friend constructor.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class HistoricoChequeTrocoBP
    ''' <summary>
    ''' Database handle used for every DAL call and given to every BO this class creates or saves.
    ''' It stays Nothing when the public constructor receives a module that none of its Case
    ''' branches lists.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed at construction; only _acessoPermitido reads it, to fetch the UsuarioBO through
    ''' Contexto.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

#Region "Construtores da Classe"
    ''' <summary>
    ''' Construtor sem parâmetros, recusado para obrigar a informar o modulo do sistema
    ''' </summary>
    Public Sub New()
        ' Always throws, so an instance can only exist through a constructor that supplies a
        ' module or an existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe HistoricoChequeTrocoBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Construtor padrão para Criar uma nova instancia da Classe de Negócios do Histórico de Cheque Troco
    ''' </summary>
    ''' <param name="NoModuloSistema">Módulo do sistema que está instanciando esta classe de negócios</param>
    ''' <param name="UsuarioVO">Usuário (VO) logado no sistema.</param>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, _
                   ByRef UsuarioVO As UsuarioVO)
        ' Each listed module builds a BancoDeDados for that same module with an empty second
        ' argument. Any other enum value matches no Case and leaves _BDados unset while still
        ' storing the user.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Axy
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Axy, "")
            Case Enumerador.ModuloSistema.Comercial
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Comercial, "")
            Case Enumerador.ModuloSistema.Configuracao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Configuracao, "")
            Case Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.Patrimonio
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Patrimonio, "")
            Case Enumerador.ModuloSistema.NotaFiscalEletronica
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NotaFiscalEletronica, "")
            Case Enumerador.ModuloSistema.ControleCheque_CFC1_
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleCheque_CFC1_, "")
            Case Enumerador.ModuloSistema.ConciliacaoBancaria_CNF1_
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ConciliacaoBancaria_CNF1_, "")
            Case Enumerador.ModuloSistema.Pedido_PED1_
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Pedido_PED1_, "")
            Case Enumerador.ModuloSistema.Faturamento_FAT1
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Faturamento_FAT1, "")
            Case Enumerador.ModuloSistema.Consignacao_CSG1
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Consignacao_CSG1, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados owned by another BP instead of creating one, so this instance works on
    ''' that BP's connection. Opening and closing it stays the owner's job, which is why the Friend
    ''' _consultar and _obter never open or close it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados,
                   ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Propriedades da Classe"
    ''' <summary>
    ''' Retorna o Banco de dados desta BP.
    ''' </summary>
    ''' <remarks>É informado automaticamente quando é instânciado por outo BP.</remarks>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' Retorna o Usuario da Instancia em uso.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Consultar HistoricoChequeTroco
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoLanCcBancaria As Integer = 0, Optional ByVal NoSequenciaHistoricoChequeTroco As Integer = 0, Optional ByVal IdLancamento As Integer = 0, Optional ByVal CdBanco As Integer = 0, Optional ByVal CdAgencia As Integer = 0, Optional ByVal CdConta As Integer = 0) As List(Of HistoricoChequeTrocoBO)
        ' A fresh DAL instance is fetched on each call; nothing DAL-related is kept between calls.
        Dim HistoricoChequeTrocoDAL As IHistoricoChequeTrocoDAL = FabricaDeDados.FabricarHistoricoChequeTrocoDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim HistoricoChequeTrocoBO As New Generic.List(Of HistoricoChequeTrocoBO)
        Try
            ' The connection must be open before _acessoPermitido runs, because that check loads
            ' the user through Contexto using BDados.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' All seven filters, each defaulting to 0, go unchanged to the DAL's _consultar, which
            ' decides how they shape the query.
            dr = HistoricoChequeTrocoDAL._consultar(BDados, CdPessoaUsuaria, NoLanCcBancaria, NoSequenciaHistoricoChequeTroco, IdLancamento, CdBanco, CdAgencia, CdConta)
            Do While dr.Read
                ' Each BO is built with this BP's BancoDeDados, so later saves or deletes on it
                ' target the same database.
                Dim _obj As New HistoricoChequeTrocoBO(BDados)
                With _obj
                    ' Every column follows the same pattern: a database NULL becomes 0 for numeric
                    ' fields, String.Empty for text and Nothing for the date and Ic_Sincronizado.
                    ' A NULL Cd_Banco therefore reads back as CdBanco = 0, the same value as a
                    ' stored zero.
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0

                    If Not dr("Ds_HistoricoChequeTroco") Is DBNull.Value Then .DsHistoricoChequeTroco = dr("Ds_HistoricoChequeTroco") Else .DsHistoricoChequeTroco = String.Empty

                    ' The date column becomes Nothing when NULL, not a zero or empty string like
                    ' the other columns.
                    If Not dr("Dt_HistoricoChequeTroco") Is DBNull.Value Then .DtHistoricoChequeTroco = dr("Dt_HistoricoChequeTroco") Else .DtHistoricoChequeTroco = Nothing

                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = Nothing

                    If Not dr("No_HistoricoChequeTroco") Is DBNull.Value Then .NoHistoricoChequeTroco = dr("No_HistoricoChequeTroco") Else .NoHistoricoChequeTroco = 0

                    If Not dr("No_LanCcBancaria") Is DBNull.Value Then .NoLanCcBancaria = dr("No_LanCcBancaria") Else .NoLanCcBancaria = 0

                    If Not dr("No_SequenciaHistoricoChequeTroco") Is DBNull.Value Then .NoSequenciaHistoricoChequeTroco = dr("No_SequenciaHistoricoChequeTroco") Else .NoSequenciaHistoricoChequeTroco = 0

                    If Not dr("Ds_TipoHistoricoChequeTroco") Is DBNull.Value Then .DsTipoHistoricoChequeTroco = dr("Ds_TipoHistoricoChequeTroco") Else .DsTipoHistoricoChequeTroco = String.Empty

                    If Not dr("Cd_Banco") Is DBNull.Value Then .CdBanco = dr("Cd_Banco") Else .CdBanco = 0

                    If Not dr("Cd_Agencia") Is DBNull.Value Then .CdAgencia = dr("Cd_Agencia") Else .CdAgencia = 0

                    If Not dr("Cd_Conta") Is DBNull.Value Then .CdConta = dr("Cd_Conta") Else .CdConta = 0

                    If Not dr("Id_Lancamento") Is DBNull.Value Then .IdLancamento = dr("Id_Lancamento") Else .IdLancamento = 0

                    ' No_CheckSum is copied as stored; this class never computes or checks it.
                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0

                End With
                ' One BO per reader row, kept in reader order.
                HistoricoChequeTrocoBO.Add(_obj)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error alike, so the connection opened above is always
            ' released, followed by the reader if it was created.
            Me.BDados.FecharConexao()
            If Not dr Is Nothing Then dr.Close()
        End Try
        ' A query that returns no rows yields an empty list, never Nothing.
        Return HistoricoChequeTrocoBO
    End Function

    ''' <summary>
    ''' Obter Histórico Cheque troco pela chave primária
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer, ByRef NoSequenciaHistoricoChequeTroco As Integer) As HistoricoChequeTrocoBO
        ' The three-part key is rejected only when all parts are zero. For example, (5, 0, 0)
        ' passes and is sent to the DAL unchanged.
        If CdPessoaUsuaria = 0 And NoLanCcBancaria = 0 And NoSequenciaHistoricoChequeTroco = 0 Then
            Throw New Exception("Erro na consulta da HistoricoChequeTroco, não foi informado o código para pesquisa")
        End If
        Dim HistoricoChequeTrocoDAL As IHistoricoChequeTrocoDAL = FabricaDeDados.FabricarHistoricoChequeTrocoDAL()
        Dim dr As Common.DbDataReader
        Dim HistoricoChequeTroco As HistoricoChequeTrocoBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            ' Lookup by key uses the same "Consultar" permission as the list query.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = HistoricoChequeTrocoDAL._obter(BDados, CdPessoaUsuaria, NoLanCcBancaria, NoSequenciaHistoricoChequeTroco)
            ' Only the first row is read. Any further rows the DAL returns are ignored.
            If dr.Read Then
                Dim _obj As New HistoricoChequeTrocoBO(BDados)
                With _obj
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0

                    If Not dr("Ds_HistoricoChequeTroco") Is DBNull.Value Then .DsHistoricoChequeTroco = dr("Ds_HistoricoChequeTroco") Else .DsHistoricoChequeTroco = String.Empty

                    If Not dr("Dt_HistoricoChequeTroco") Is DBNull.Value Then .DtHistoricoChequeTroco = dr("Dt_HistoricoChequeTroco") Else .DtHistoricoChequeTroco = Nothing

                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = Nothing

                    If Not dr("No_HistoricoChequeTroco") Is DBNull.Value Then .NoHistoricoChequeTroco = dr("No_HistoricoChequeTroco") Else .NoHistoricoChequeTroco = 0

                    If Not dr("No_LanCcBancaria") Is DBNull.Value Then .NoLanCcBancaria = dr("No_LanCcBancaria") Else .NoLanCcBancaria = 0

                    If Not dr("No_SequenciaHistoricoChequeTroco") Is DBNull.Value Then .NoSequenciaHistoricoChequeTroco = dr("No_SequenciaHistoricoChequeTroco") Else .NoSequenciaHistoricoChequeTroco = 0

                    If Not dr("Ds_TipoHistoricoChequeTroco") Is DBNull.Value Then .DsTipoHistoricoChequeTroco = dr("Ds_TipoHistoricoChequeTroco") Else .DsTipoHistoricoChequeTroco = String.Empty

                    If Not dr("Cd_Banco") Is DBNull.Value Then .CdBanco = dr("Cd_Banco") Else .CdBanco = 0

                    If Not dr("Cd_Agencia") Is DBNull.Value Then .CdAgencia = dr("Cd_Agencia") Else .CdAgencia = 0

                    If Not dr("Cd_Conta") Is DBNull.Value Then .CdConta = dr("Cd_Conta") Else .CdConta = 0

                    If Not dr("Id_Lancamento") Is DBNull.Value Then .IdLancamento = dr("Id_Lancamento") Else .IdLancamento = 0

                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0

                End With
                ' Stays Nothing when no row matched, so callers must test the result for Nothing
                ' rather than expect an exception.
                HistoricoChequeTroco = _obj
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return HistoricoChequeTroco
    End Function

    ''' <summary>
    ''' Same column mapping and defaults as Consultar, but meant for calls from another BP that
    ''' shares this BancoDeDados. It uses the connection the caller already opened and leaves it
    ''' open, closing only the reader.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoLanCcBancaria As Integer = 0, Optional ByVal NoSequenciaHistoricoChequeTroco As Integer = 0, Optional ByVal IdLancamento As Integer = 0, Optional ByVal CdBanco As Integer = 0, Optional ByVal CdAgencia As Integer = 0, Optional ByVal CdConta As Integer = 0) As List(Of HistoricoChequeTrocoBO)
        Dim HistoricoChequeTrocoDAL As IHistoricoChequeTrocoDAL = FabricaDeDados.FabricarHistoricoChequeTrocoDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim HistoricoChequeTrocoBO As New Generic.List(Of HistoricoChequeTrocoBO)
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = HistoricoChequeTrocoDAL._consultar(BDados, CdPessoaUsuaria, NoLanCcBancaria, NoSequenciaHistoricoChequeTroco, IdLancamento, CdBanco, CdAgencia, CdConta)
            Do While dr.Read
                Dim _obj As New HistoricoChequeTrocoBO(BDados)
                With _obj
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0

                    If Not dr("Ds_HistoricoChequeTroco") Is DBNull.Value Then .DsHistoricoChequeTroco = dr("Ds_HistoricoChequeTroco") Else .DsHistoricoChequeTroco = String.Empty

                    If Not dr("Dt_HistoricoChequeTroco") Is DBNull.Value Then .DtHistoricoChequeTroco = dr("Dt_HistoricoChequeTroco") Else .DtHistoricoChequeTroco = Nothing

                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = Nothing

                    If Not dr("No_HistoricoChequeTroco") Is DBNull.Value Then .NoHistoricoChequeTroco = dr("No_HistoricoChequeTroco") Else .NoHistoricoChequeTroco = 0

                    If Not dr("No_LanCcBancaria") Is DBNull.Value Then .NoLanCcBancaria = dr("No_LanCcBancaria") Else .NoLanCcBancaria = 0

                    If Not dr("No_SequenciaHistoricoChequeTroco") Is DBNull.Value Then .NoSequenciaHistoricoChequeTroco = dr("No_SequenciaHistoricoChequeTroco") Else .NoSequenciaHistoricoChequeTroco = 0

                    If Not dr("Ds_TipoHistoricoChequeTroco") Is DBNull.Value Then .DsTipoHistoricoChequeTroco = dr("Ds_TipoHistoricoChequeTroco") Else .DsTipoHistoricoChequeTroco = String.Empty

                    If Not dr("Cd_Banco") Is DBNull.Value Then .CdBanco = dr("Cd_Banco") Else .CdBanco = 0

                    If Not dr("Cd_Agencia") Is DBNull.Value Then .CdAgencia = dr("Cd_Agencia") Else .CdAgencia = 0

                    If Not dr("Cd_Conta") Is DBNull.Value Then .CdConta = dr("Cd_Conta") Else .CdConta = 0

                    If Not dr("Id_Lancamento") Is DBNull.Value Then .IdLancamento = dr("Id_Lancamento") Else .IdLancamento = 0

                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0

                End With
                HistoricoChequeTrocoBO.Add(_obj)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return HistoricoChequeTrocoBO
    End Function

    ''' <summary>
    ''' Same zero-key rule and single-row read as Obter, but it leaves the connection exactly as the
    ''' calling BP left it.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer, ByRef NoSequenciaHistoricoChequeTroco As Integer) As HistoricoChequeTrocoBO
        If CdPessoaUsuaria = 0 And NoLanCcBancaria = 0 And NoSequenciaHistoricoChequeTroco = 0 Then
            Throw New Exception("Erro na consulta da HistoricoChequeTroco, não foi informado o código para pesquisa")
        End If
        Dim HistoricoChequeTrocoDAL As IHistoricoChequeTrocoDAL = FabricaDeDados.FabricarHistoricoChequeTrocoDAL()
        Dim dr As Common.DbDataReader
        Dim HistoricoChequeTroco As HistoricoChequeTrocoBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = HistoricoChequeTrocoDAL._obter(BDados, CdPessoaUsuaria, NoLanCcBancaria, NoSequenciaHistoricoChequeTroco)
            If dr.Read Then
                Dim _obj As New HistoricoChequeTrocoBO(BDados)
                With _obj
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0

                    If Not dr("Ds_HistoricoChequeTroco") Is DBNull.Value Then .DsHistoricoChequeTroco = dr("Ds_HistoricoChequeTroco") Else .DsHistoricoChequeTroco = String.Empty

                    If Not dr("Dt_HistoricoChequeTroco") Is DBNull.Value Then .DtHistoricoChequeTroco = dr("Dt_HistoricoChequeTroco") Else .DtHistoricoChequeTroco = Nothing

                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = Nothing

                    If Not dr("No_HistoricoChequeTroco") Is DBNull.Value Then .NoHistoricoChequeTroco = dr("No_HistoricoChequeTroco") Else .NoHistoricoChequeTroco = 0

                    If Not dr("No_LanCcBancaria") Is DBNull.Value Then .NoLanCcBancaria = dr("No_LanCcBancaria") Else .NoLanCcBancaria = 0

                    If Not dr("No_SequenciaHistoricoChequeTroco") Is DBNull.Value Then .NoSequenciaHistoricoChequeTroco = dr("No_SequenciaHistoricoChequeTroco") Else .NoSequenciaHistoricoChequeTroco = 0

                    If Not dr("Ds_TipoHistoricoChequeTroco") Is DBNull.Value Then .DsTipoHistoricoChequeTroco = dr("Ds_TipoHistoricoChequeTroco") Else .DsTipoHistoricoChequeTroco = String.Empty

                    If Not dr("Cd_Banco") Is DBNull.Value Then .CdBanco = dr("Cd_Banco") Else .CdBanco = 0

                    If Not dr("Cd_Agencia") Is DBNull.Value Then .CdAgencia = dr("Cd_Agencia") Else .CdAgencia = 0

                    If Not dr("Cd_Conta") Is DBNull.Value Then .CdConta = dr("Cd_Conta") Else .CdConta = 0

                    If Not dr("Id_Lancamento") Is DBNull.Value Then .IdLancamento = dr("Id_Lancamento") Else .IdLancamento = 0

                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0

                End With
                HistoricoChequeTroco = _obj
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return HistoricoChequeTroco
    End Function

    ''' <summary>
    ''' Salvar Um ou mais HistoricoChequeTroco
    ''' </summary>
    Public Sub Salvar(ByRef HistoricoChequeTrocoBO As List(Of HistoricoChequeTrocoBO))
        Try
            Me.BDados.AbrirConexao()
            ' The permission check runs on its own short-lived connection.
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' Closing here lets the next open happen inside the new TransactionScope, while that
            ' scope's transaction is the ambient one.
            Me.BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even when the caller is already inside
            ' a scope, so this batch commits or rolls back on its own.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each transItem As HistoricoChequeTrocoBO In HistoricoChequeTrocoBO
                    ' Only items flagged by FoiAtualizado are written; unchanged items in the list
                    ' are skipped without touching the database.
                    If transItem.FoiAtualizado Then
                        ' Each item is pointed at this BP's BancoDeDados before saving, so all
                        ' writes share the connection opened inside the scope.
                        transItem.DefinirBDados(Me.BDados)
                        transItem._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned normally. An exception skips Complete,
                ' and disposing an incomplete TransactionScope rolls its transaction back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, releasing the connection in both
            ' the committed and the failed case.
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Salvar Uma HistoricoChequeTroco
    ''' </summary>
    Public Sub Salvar(ByRef HistoricoChequeTrocoBO As HistoricoChequeTrocoBO)
        ' Single-item form of Salvar. It uses the same check-close-reopen sequence inside a
        ' RequiresNew scope, but it saves without consulting FoiAtualizado.
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            Me.BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                HistoricoChequeTrocoBO.DefinirBDados(Me.BDados)
                HistoricoChequeTrocoBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Creating a blank BO requires the "Alterar" permission, not "Incluir". The returned BO
    ''' already carries this BP's BancoDeDados.
    ''' </summary>
    Public Function Novo() As HistoricoChequeTrocoBO
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ' The Return value is built before Finally runs, so the connection closes after the BO
            ' exists but before the caller receives it.
            Return New HistoricoChequeTrocoBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever integer the BO's _incluir produces. Unlike Salvar and Excluir, the insert
    ''' runs on a plain open connection with no TransactionScope.
    ''' </summary>
    Public Function Incluir(ByRef HistoricoChequeTroco As HistoricoChequeTrocoBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            HistoricoChequeTroco.DefinirBDados(Me.BDados)
            Return HistoricoChequeTroco._incluir
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Applies the BO's _alterar under the "Alterar" permission, also outside any TransactionScope,
    ''' and closes the connection afterwards.
    ''' </summary>
    Public Sub Alterar(ByRef HistoricoChequeTroco As HistoricoChequeTrocoBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            HistoricoChequeTroco.DefinirBDados(Me.BDados)
            HistoricoChequeTroco._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui uma ou mais HistoricoChequeTroco da Base de Dados
    ''' </summary>
    Public Sub Excluir(ByRef HistoricoChequeTrocoBO As List(Of HistoricoChequeTrocoBO), Optional ByVal IcSincronizando As Boolean = False)
        ' Deletes every item in the list, with no FoiAtualizado filter. All deletions share one
        ' RequiresNew transaction, completed only after the last _excluir succeeds.
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each transItem As HistoricoChequeTrocoBO In HistoricoChequeTrocoBO
                    ' Rebinding each item to this BP's BancoDeDados makes its delete run on the
                    ' connection opened inside the scope, even if the item came from another BP.
                    transItem.DefinirBDados(Me.BDados)
                    transItem._excluir()
                Next
                ' A failure on any item skips this line, so the scope is disposed without Complete
                ' and the transaction is rolled back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui a HistoricoChequeTroco da Base de Dados
    ''' </summary>
    Public Sub Excluir(ByRef HistoricoChequeTrocoBO As HistoricoChequeTrocoBO, Optional ByVal IcSincronizando As Boolean = False)
        ' Single-item delete using the same permission check, connection reopen and RequiresNew
        ' scope as the list form.
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                HistoricoChequeTrocoBO.DefinirBDados(Me.BDados)
                HistoricoChequeTrocoBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Maps an operation name to a permission flag. The name must match one of the Case strings
    ''' exactly, including "Impremir".
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _permitido As Boolean = False
        ' The user is loaded through Contexto with this BP's BancoDeDados. Callers therefore run
        ' this check on an open connection: the public methods open one first, and the Friend ones
        ' rely on the owning BP's.
        Dim _usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        ' Each recognised name sets the flag to True, so a call with a known name never reaches
        ' the callers' "sem permissão" branches.
        Select Case dsMetodo
            Case "Consultar"
                _permitido = True
            Case "Incluir"
                _permitido = True
            Case "Alterar"
                _permitido = True
            Case "Excluir"
                _permitido = True
            Case "Impremir"
                _permitido = True
            Case Else
                ' An unrecognised operation name is reported as a missing permission for that name
                ' and stops the calling method before it reaches the DAL or the BO.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return _permitido
    End Function

    Public Event AndamentoHistoricoChequeTroco(ByVal DsAndamento As String)

End Class
