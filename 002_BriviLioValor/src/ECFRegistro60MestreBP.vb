' Business layer for the ECF Registro 60 master rows. It opens and closes the database connection
' through BancoDeDados, checks access with _acessoPermitido, and fetches readers from the DAL
' built by FabricaDeDados. Public Consultar/Obter read rows into ECFRegistro60MestreBO objects,
' each bound to this instance's BDados. Writes hand BDados to each BO through DefinirBDados and
' call its own _salvar/_incluir/_alterar/_excluir. Public methods own the connection themselves,
' while the Friend _consultar/_obter expect the caller to have BDados already open. Batch saves
' and deletes run inside a new TransactionScope so the whole list commits or rolls back together.
Imports BriviLio.Valor.Comum
Imports System.Transactions

Public Class ECFRegistro60MestreBP
#Region "Atributos"
    ''' <summary>
    ''' Database wrapper shared by every call of this instance and handed to every BO it creates or
    ''' writes, so BOs and this class work on the same connection.
    ''' </summary>
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' User identity passed to Contexto._obterUsuario on each access check.
    ''' </summary>
    Dim _usuarioVO As UsuarioVO
#End Region

#Region "Construtor"
    ''' <summary>
    ''' Always throws, so an instance can only be built with a module or an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ECFRegistro60MestreBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a BancoDeDados for the given module; each listed module maps to a BancoDeDados of
    ''' that same module, and a value not listed leaves _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.ADM
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ADM)
            Case Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PDV)
            Case Enumerador.ModuloSistema.Ponto
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Ponto)
            Case Enumerador.ModuloSistema.TEF
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.TEF)
            Case Enumerador.ModuloSistema.Escolas
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Escolas)
            Case Enumerador.ModuloSistema.Padaria
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Padaria)
            Case Enumerador.ModuloSistema.Shopping
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Shopping)
            Case Enumerador.ModuloSistema.InterATM
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.InterATM)
            Case Enumerador.ModuloSistema.WebService
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.WebService)
            Case Enumerador.ModuloSistema.WMS
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.WMS)
            Case Enumerador.ModuloSistema.SisArquivos
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SisArquivos)
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Friend constructor that reuses a BancoDeDados supplied by other code in the assembly, so
    ''' this instance can take part in that caller's connection and transaction instead of creating
    ''' its own.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Propriedades"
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
#End Region

#Region "Eventos"
    ''' <summary>
    ''' Progress event carrying a description string for callers that subscribe to it.
    ''' </summary>
    Public Event AndamentoECFRegistro60Mestre(ByVal DsAndamento As String)
#End Region

#Region "Métodos"

    ''' <summary>
    ''' The defaults pass straight to the DAL filter: 0 for the user and printer, and a time-only
    ''' date literal that is DateTime.MinValue (the same as Nothing for a DateTime). Returns an
    ''' empty list, never Nothing, when no row matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtMovimento As DateTime = #12:00:00 AM#, Optional ByVal NoImpressora As Byte = 0) As List(Of ECFRegistro60MestreBO)
        Dim objECFRegistro60MestreDAL As IECFRegistro60MestreDAL = FabricaDeDados.FabricarECFRegistro60MestreDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim listECFRegistro60MestreBO As New List(Of ECFRegistro60MestreBO)
        Try
            ' The connection is opened before the access check because _acessoPermitido passes
            ' BDados to Contexto._obterUsuario.
            Me.BDados.AbrirConexao()
            If (Not _acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Each row read below becomes one BO; the reader stays open while the loop runs and is
            ' closed in Finally.
            dr = objECFRegistro60MestreDAL._consultar(Me.BDados, CdPessoaUsuaria, DtMovimento, NoImpressora)
            ' Every column falls back to a default when it is DBNull: 0 for numbers, String.Empty
            ' for text, Nothing (DateTime.MinValue) for the date and False for the sync flag. A
            ' row with a NULL No_Impressora therefore comes back with NoImpressora = 0.
            While dr.Read
                ' Each BO gets this instance's BDados so its own later calls use the same database
                ' wrapper.
                Dim objECFRegistro60MestreBO As New ECFRegistro60MestreBO(Me.BDados)
                With objECFRegistro60MestreBO
                    If (Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If (Not dr.Item("Ds_ModeloECF") Is DBNull.Value) Then .DsModeloECF = dr.Item("Ds_ModeloECF") Else .DsModeloECF = String.Empty
                    If (Not dr.Item("Ds_Transferiu") Is DBNull.Value) Then .DsTransferiu = dr.Item("Ds_Transferiu") Else .DsTransferiu = String.Empty
                    If (Not dr.Item("Dt_Movimento") Is DBNull.Value) Then .DtMovimento = dr.Item("Dt_Movimento") Else .DtMovimento = Nothing
                    If (Not dr.Item("Ic_Sincronizado") Is DBNull.Value) Then .IcSincronizado = dr.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If (Not dr.Item("No_CupomFiscalFinal") Is DBNull.Value) Then .NoCupomFiscalFinal = dr.Item("No_CupomFiscalFinal") Else .NoCupomFiscalFinal = 0
                    If (Not dr.Item("No_CupomFiscalInicial") Is DBNull.Value) Then .NoCupomFiscalInicial = dr.Item("No_CupomFiscalInicial") Else .NoCupomFiscalInicial = 0
                    If (Not dr.Item("No_Impressora") Is DBNull.Value) Then .NoImpressora = dr.Item("No_Impressora") Else .NoImpressora = 0
                    If (Not dr.Item("No_ReinicioDaOperacao") Is DBNull.Value) Then .NoReinicioDaOperacao = dr.Item("No_ReinicioDaOperacao") Else .NoReinicioDaOperacao = 0
                    If (Not dr.Item("Qt_ContReducoes") Is DBNull.Value) Then .QtContReducoes = dr.Item("Qt_ContReducoes") Else .QtContReducoes = 0
                    If (Not dr.Item("Vl_GTotalFinal") Is DBNull.Value) Then .VlGTotalFinal = dr.Item("Vl_GTotalFinal") Else .VlGTotalFinal = 0
                    If (Not dr.Item("Vl_GTotalInicial") Is DBNull.Value) Then .VlGTotalInicial = dr.Item("Vl_GTotalInicial") Else .VlGTotalInicial = 0
                    If (Not dr.Item("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = dr.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
                listECFRegistro60MestreBO.Add(objECFRegistro60MestreBO)

            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection never stays open after this method
            ' returns.
            Me.BDados.FecharConexao()
            If (Not dr Is Nothing) Then dr.Close()
        End Try
        Return listECFRegistro60MestreBO
    End Function
    ''' <summary>
    ''' Returns Nothing when the DAL reader has no row, and only the first row is used if it has
    ''' more than one.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As DateTime, ByRef NoImpressora As Byte) As ECFRegistro60MestreBO
        ' And evaluates all three tests, so the call is refused only when every key is at its
        ' default. Obter(0, Nothing, 0) throws, but Obter(5, Nothing, 0) goes on to the DAL.
        If CdPessoaUsuaria = 0 And DtMovimento = Nothing And NoImpressora = 0 Then Throw New Exception("Erro na consulta da ECFRegistro60Mestre, não foi informado o código para pesquisa")
        Dim objECFRegistro60MestreDAL As IECFRegistro60MestreDAL = FabricaDeDados.FabricarECFRegistro60MestreDAL
        Dim dr As Common.DbDataReader
        Dim objECFRegistro60MestreBO As ECFRegistro60MestreBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If (Not _acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = objECFRegistro60MestreDAL._obter(Me.BDados, CdPessoaUsuaria, DtMovimento, NoImpressora)
            ' If instead of While: at most one BO is built, using the same DBNull defaults as
            ' Consultar.
            If dr.Read Then
                objECFRegistro60MestreBO = New ECFRegistro60MestreBO(Me.BDados)
                With objECFRegistro60MestreBO
                    If (Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If (Not dr.Item("Ds_ModeloECF") Is DBNull.Value) Then .DsModeloECF = dr.Item("Ds_ModeloECF") Else .DsModeloECF = String.Empty
                    If (Not dr.Item("Ds_Transferiu") Is DBNull.Value) Then .DsTransferiu = dr.Item("Ds_Transferiu") Else .DsTransferiu = String.Empty
                    If (Not dr.Item("Dt_Movimento") Is DBNull.Value) Then .DtMovimento = dr.Item("Dt_Movimento") Else .DtMovimento = Nothing
                    If (Not dr.Item("Ic_Sincronizado") Is DBNull.Value) Then .IcSincronizado = dr.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If (Not dr.Item("No_CupomFiscalFinal") Is DBNull.Value) Then .NoCupomFiscalFinal = dr.Item("No_CupomFiscalFinal") Else .NoCupomFiscalFinal = 0
                    If (Not dr.Item("No_CupomFiscalInicial") Is DBNull.Value) Then .NoCupomFiscalInicial = dr.Item("No_CupomFiscalInicial") Else .NoCupomFiscalInicial = 0
                    If (Not dr.Item("No_Impressora") Is DBNull.Value) Then .NoImpressora = dr.Item("No_Impressora") Else .NoImpressora = 0
                    If (Not dr.Item("No_ReinicioDaOperacao") Is DBNull.Value) Then .NoReinicioDaOperacao = dr.Item("No_ReinicioDaOperacao") Else .NoReinicioDaOperacao = 0
                    If (Not dr.Item("Qt_ContReducoes") Is DBNull.Value) Then .QtContReducoes = dr.Item("Qt_ContReducoes") Else .QtContReducoes = 0
                    If (Not dr.Item("Vl_GTotalFinal") Is DBNull.Value) Then .VlGTotalFinal = dr.Item("Vl_GTotalFinal") Else .VlGTotalFinal = 0
                    If (Not dr.Item("Vl_GTotalInicial") Is DBNull.Value) Then .VlGTotalInicial = dr.Item("Vl_GTotalInicial") Else .VlGTotalInicial = 0
                    If (Not dr.Item("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = dr.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection opened above whether or not the read succeeded.
            Me.BDados.FecharConexao()
            If (Not dr Is Nothing) Then dr.Close()
        End Try

        Return objECFRegistro60MestreBO
    End Function

    ''' <summary>
    ''' Same mapping as Consultar but without opening or closing the connection, so the caller must
    ''' have BDados open. This lets code in the assembly read inside a connection or transaction it
    ''' already holds.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtMovimento As DateTime = #12:00:00 AM#, Optional ByVal NoImpressora As Byte = 0) As List(Of ECFRegistro60MestreBO)
        Dim objECFRegistro60MestreDAL As IECFRegistro60MestreDAL = FabricaDeDados.FabricarECFRegistro60MestreDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim listECFRegistro60MestreBO As New List(Of ECFRegistro60MestreBO)
        Try
            ' The access check still runs here and uses whatever connection state the caller left
            ' in BDados.
            If (Not _acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = objECFRegistro60MestreDAL._consultar(Me.BDados, CdPessoaUsuaria, DtMovimento, NoImpressora)
            While dr.Read
                Dim objECFRegistro60MestreBO As New ECFRegistro60MestreBO(Me.BDados)
                With objECFRegistro60MestreBO
                    If (Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If (Not dr.Item("Ds_ModeloECF") Is DBNull.Value) Then .DsModeloECF = dr.Item("Ds_ModeloECF") Else .DsModeloECF = String.Empty
                    If (Not dr.Item("Ds_Transferiu") Is DBNull.Value) Then .DsTransferiu = dr.Item("Ds_Transferiu") Else .DsTransferiu = String.Empty
                    If (Not dr.Item("Dt_Movimento") Is DBNull.Value) Then .DtMovimento = dr.Item("Dt_Movimento") Else .DtMovimento = Nothing
                    If (Not dr.Item("Ic_Sincronizado") Is DBNull.Value) Then .IcSincronizado = dr.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If (Not dr.Item("No_CupomFiscalFinal") Is DBNull.Value) Then .NoCupomFiscalFinal = dr.Item("No_CupomFiscalFinal") Else .NoCupomFiscalFinal = 0
                    If (Not dr.Item("No_CupomFiscalInicial") Is DBNull.Value) Then .NoCupomFiscalInicial = dr.Item("No_CupomFiscalInicial") Else .NoCupomFiscalInicial = 0
                    If (Not dr.Item("No_Impressora") Is DBNull.Value) Then .NoImpressora = dr.Item("No_Impressora") Else .NoImpressora = 0
                    If (Not dr.Item("No_ReinicioDaOperacao") Is DBNull.Value) Then .NoReinicioDaOperacao = dr.Item("No_ReinicioDaOperacao") Else .NoReinicioDaOperacao = 0
                    If (Not dr.Item("Qt_ContReducoes") Is DBNull.Value) Then .QtContReducoes = dr.Item("Qt_ContReducoes") Else .QtContReducoes = 0
                    If (Not dr.Item("Vl_GTotalFinal") Is DBNull.Value) Then .VlGTotalFinal = dr.Item("Vl_GTotalFinal") Else .VlGTotalFinal = 0
                    If (Not dr.Item("Vl_GTotalInicial") Is DBNull.Value) Then .VlGTotalInicial = dr.Item("Vl_GTotalInicial") Else .VlGTotalInicial = 0
                    If (Not dr.Item("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = dr.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
                listECFRegistro60MestreBO.Add(objECFRegistro60MestreBO)

            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection stays open for the caller.
            If (Not dr Is Nothing) Then dr.Close()
        End Try
        Return listECFRegistro60MestreBO
    End Function
    ''' <summary>
    ''' Friend form of Obter with the same all-defaults guard and single-row result. It leaves the
    ''' connection as the caller left it.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As DateTime, ByRef NoImpressora As Byte) As ECFRegistro60MestreBO
        If CdPessoaUsuaria = 0 And DtMovimento = Nothing And NoImpressora = 0 Then Throw New Exception("Erro na consulta da ECFRegistro60Mestre, não foi informado o código para pesquisa")
        Dim objECFRegistro60MestreDAL As IECFRegistro60MestreDAL = FabricaDeDados.FabricarECFRegistro60MestreDAL
        Dim dr As Common.DbDataReader
        Dim objECFRegistro60MestreBO As ECFRegistro60MestreBO = Nothing
        Try
            If (Not _acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = objECFRegistro60MestreDAL._obter(Me.BDados, CdPessoaUsuaria, DtMovimento, NoImpressora)
            If dr.Read Then
                objECFRegistro60MestreBO = New ECFRegistro60MestreBO(Me.BDados)
                With objECFRegistro60MestreBO
                    If (Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If (Not dr.Item("Ds_ModeloECF") Is DBNull.Value) Then .DsModeloECF = dr.Item("Ds_ModeloECF") Else .DsModeloECF = String.Empty
                    If (Not dr.Item("Ds_Transferiu") Is DBNull.Value) Then .DsTransferiu = dr.Item("Ds_Transferiu") Else .DsTransferiu = String.Empty
                    If (Not dr.Item("Dt_Movimento") Is DBNull.Value) Then .DtMovimento = dr.Item("Dt_Movimento") Else .DtMovimento = Nothing
                    If (Not dr.Item("Ic_Sincronizado") Is DBNull.Value) Then .IcSincronizado = dr.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If (Not dr.Item("No_CupomFiscalFinal") Is DBNull.Value) Then .NoCupomFiscalFinal = dr.Item("No_CupomFiscalFinal") Else .NoCupomFiscalFinal = 0
                    If (Not dr.Item("No_CupomFiscalInicial") Is DBNull.Value) Then .NoCupomFiscalInicial = dr.Item("No_CupomFiscalInicial") Else .NoCupomFiscalInicial = 0
                    If (Not dr.Item("No_Impressora") Is DBNull.Value) Then .NoImpressora = dr.Item("No_Impressora") Else .NoImpressora = 0
                    If (Not dr.Item("No_ReinicioDaOperacao") Is DBNull.Value) Then .NoReinicioDaOperacao = dr.Item("No_ReinicioDaOperacao") Else .NoReinicioDaOperacao = 0
                    If (Not dr.Item("Qt_ContReducoes") Is DBNull.Value) Then .QtContReducoes = dr.Item("Qt_ContReducoes") Else .QtContReducoes = 0
                    If (Not dr.Item("Vl_GTotalFinal") Is DBNull.Value) Then .VlGTotalFinal = dr.Item("Vl_GTotalFinal") Else .VlGTotalFinal = 0
                    If (Not dr.Item("Vl_GTotalInicial") Is DBNull.Value) Then .VlGTotalInicial = dr.Item("Vl_GTotalInicial") Else .VlGTotalInicial = 0
                    If (Not dr.Item("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = dr.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is released; the caller keeps ownership of the open connection.
            If (Not dr Is Nothing) Then dr.Close()
        End Try

        Return objECFRegistro60MestreBO
    End Function

    ''' <summary>
    ''' Saves only the BOs whose FoiAtualizado is True; the others are skipped without touching the
    ''' database. An empty list or one with no changed items completes an empty transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ECFRegistro60MestreBO As List(Of ECFRegistro60MestreBO))
        Try
            Me.BDados.AbrirConexao()
            If (Not _acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closes the connection used for the access check so that the next open happens inside
            ' the new transaction scope rather than before it.
            Me.BDados.FecharConexao()
            ' RequiresNew starts a separate transaction even if the caller already has an ambient
            ' one, so this batch commits or rolls back on its own.
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each obj As ECFRegistro60MestreBO In ECFRegistro60MestreBO
                    If (obj.FoiAtualizado) Then
                        ' Rebinds each BO to this instance's BDados so its save runs on the
                        ' connection opened inside the scope, even if it was loaded by another
                        ' instance.
                        obj.DefinirBDados(Me.BDados)
                        obj._salvar()
                    End If
                Next
                ' Reached only if every save succeeded; an exception skips Complete, and disposing
                ' the scope then rolls back all saves in the batch.
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item save: the BO is written whether or not FoiAtualizado is set, inside its own new
    ''' transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ECFRegistro60MestreBO As ECFRegistro60MestreBO)
        Try
            Me.BDados.AbrirConexao()
            If (Not _acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Same close-then-reopen order as the list overload, so the write connection is opened
            ' while the scope is active.
            Me.BDados.FecharConexao()
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ECFRegistro60MestreBO.DefinirBDados(Me.BDados)
                ECFRegistro60MestreBO._salvar()
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Opens the connection only for the access check and returns an unsaved BO bound to BDados;
    ''' Finally closes the connection even after the Return.
    ''' </summary>
    Public Function Novo() As ECFRegistro60MestreBO
        Try
            Me.BDados.AbrirConexao()
            If (Not _acessoPermitido("Incluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            Return New ECFRegistro60MestreBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Returns whatever integer the BO's _incluir produces. Unlike Salvar and Excluir, it runs
    ''' without a TransactionScope, on the connection opened here.
    ''' </summary>
    Public Function Incluir(ByRef ECFRegistro60Mestre As ECFRegistro60MestreBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If (Not _acessoPermitido("Incluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Binds the BO to this instance's open connection before it inserts itself.
            ECFRegistro60Mestre.DefinirBDados(Me.BDados)
            Return ECFRegistro60Mestre._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Updates one BO on this instance's connection with no TransactionScope, so it takes part in
    ''' any ambient transaction the caller already has.
    ''' </summary>
    Public Sub Alterar(ByRef ECFRegistro60Mestre As ECFRegistro60MestreBO)
        Try
            Me.BDados.AbrirConexao()
            If (Not _acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ECFRegistro60Mestre.DefinirBDados(Me.BDados)
            ECFRegistro60Mestre._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every BO in the list within one new transaction, with no FoiAtualizado filter. The
    ''' IcSincronizando argument is accepted but not read here.
    ''' </summary>
    Public Sub Excluir(ByRef ECFRegistro60MestreBO As List(Of ECFRegistro60MestreBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If (Not _acessoPermitido("Excluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' Same close-then-reopen order as Salvar so the deleting connection is opened inside
            ' the scope.
            Me.BDados.FecharConexao()
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each obj As ECFRegistro60MestreBO In ECFRegistro60MestreBO
                    obj.DefinirBDados(Me.BDados)
                    obj._excluir()
                Next
                ' Runs only after every delete succeeded; if any _excluir throws, disposing the
                ' scope rolls back the deletes already done in this batch.
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes one BO inside its own RequiresNew transaction, on a connection reopened after the
    ''' access check.
    ''' </summary>
    Public Sub Excluir(ByRef ECFRegistro60MestreBO As ECFRegistro60MestreBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If (Not _acessoPermitido("Excluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ECFRegistro60MestreBO.DefinirBDados(Me.BDados)
                ECFRegistro60MestreBO._excluir()
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' The result depends only on dsMetodo: each of "Consultar", "Incluir", "Alterar", "Excluir"
    ''' and "Impremir" returns True, and any other name throws ErroGenericoException. The callers'
    ''' "sem permissão" branches therefore run only if this Select changes. Every public caller
    ''' opens BDados before calling this, and the Friend readers rely on their caller having done
    ''' so.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim blnRetorno As Boolean = False
        Dim objUsuarioBO As UsuarioBO

        ' Looks up the user from usuarioVO through the shared BDados before the method name is
        ' checked.
        objUsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case (dsMetodo)
            Case Is = "Consultar"
                blnRetorno = True
            Case Is = "Incluir"
                blnRetorno = True
            Case Is = "Alterar"
                blnRetorno = True
            Case Is = "Excluir"
                blnRetorno = True
            Case Is = "Impremir"
                blnRetorno = True
            ' An unknown name raises an error instead of returning False, so a misspelled method
            ' name from a caller surfaces as an exception.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return blnRetorno
    End Function

#End Region
End Class
