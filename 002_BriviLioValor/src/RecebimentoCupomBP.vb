' Business layer for RecebimentoCupom rows. Each public method opens the shared BancoDeDados
' connection, checks the operation name through _acessoPermitido, hands the work to a DAL from
' FabricaDeDados or to the RecebimentoCupomBO itself, and closes the connection in a Finally
' block. Reads turn DbDataReader rows into RecebimentoCupomBO objects, mapping DBNull columns to
' Nothing. Saves and deletes close the connection after the permission check and reopen it inside
' a new TransactionScope, so all items of one call commit together or not at all. The Friend
' _consultar and _obter variants skip connection handling, so their caller must already hold the
' connection open.
Option Explicit On

Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Contexto

Public Class RecebimentoCupomBP

    ''' <summary>
    ''' Connection wrapper passed to every DAL call and bound into each RecebimentoCupomBO this
    ''' class creates or receives, so queries and objects work on the same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity that _acessoPermitido passes to Contexto._obterUsuario before any permission
    ''' decision.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    Public Event AndamentoRecebimentoCupom(ByVal DsAndamento As String)

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module and a user, or with an
    ''' existing BancoDeDados through the Friend constructor.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe RecebimentoCupomBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets a BancoDeDados built for that same module with an empty second
    ''' argument. A module value matched by no Case leaves _BDados as Nothing, while _usuarioVO is
    ''' still stored.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.FusionBooK
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FusionBooK, "")
            Case Comum.Enumerador.ModuloSistema.FusionCTe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FusionCTe, "")
            Case Comum.Enumerador.ModuloSistema.FusionMDFe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FusionMDFe, "")
            Case Comum.Enumerador.ModuloSistema.FusionOFFice
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FusionOFFice, "")
            Case Comum.Enumerador.ModuloSistema.FusionNFe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FusionNFe, "")
            Case Comum.Enumerador.ModuloSistema.AtualizadorBase
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AtualizadorBase, "")
            Case Comum.Enumerador.ModuloSistema.FusionPAF
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FusionPAF, "")
            Case Comum.Enumerador.ModuloSistema.FusionADM
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FusionADM, "")
            Case Comum.Enumerador.ModuloSistema.FusionSAT
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FusionSAT, "")
            Case Comum.Enumerador.ModuloSistema.FusionNFCe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FusionNFCe, "")
            Case Comum.Enumerador.ModuloSistema.FusionMED
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FusionMED, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns instead of building one, so the Friend
    ''' _consultar and _obter can run on a connection the caller opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

#Region "Metodos de Consulta"

    ''' <summary>
    ''' Consulta um conjunto de RecebimentoCupom
    ''' </summary>
    ''' Método responsável pela consulta as RecebimentoCupom
    ''' Fornecendo um ID ele consulta a tabela de RecebimentoCupom
    ''' <returns>Retorna uma lista de RecebimentoCupomBO</returns>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal DtEmissao As DateTime = Nothing, Optional NoCupomFiscal As Integer = Nothing,  Optional NoImpressora As Byte = Nothing,  Optional NoRecebimento As Integer = Nothing) As List(Of RecebimentoCupomBO)

        ' A new DAL instance is made on each call. The optional filters default to Nothing, which
        ' for these value types means 0 and DateTime.MinValue, and they are passed through
        ' unchanged: Consultar(NoCupomFiscal:=15) sends 0, MinValue, 15, 0, 0 to _DAL._consultar.
        Dim _DAL As IRecebimentoCupomDAL = FabricaDeDados.FabricarRecebimentoCupomDAL()
        Dim _drdRecebimentoCupom As Common.DbDataReader = Nothing

        Dim _RecebimentoCupomBOLista As New List(Of RecebimentoCupomBO)

        Dim RecebimentoCupomBO As RecebimentoCupomBO
        Try
            ' The permission check passes BDados to Contexto._obterUsuario, so it runs after the
            ' connection is opened, not before.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            _drdRecebimentoCupom = _DAL._consultar(Me.BDados, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, NoRecebimento)


            ' One RecebimentoCupomBO is built per row, each bound to the same BDados. No rows
            ' yields an empty list, never Nothing.
            While _drdRecebimentoCupom.Read

                RecebimentoCupomBO = New RecebimentoCupomBO(Me.BDados)

                With RecebimentoCupomBO

                    ' Every column is tested against DBNull before assignment. A null column sets
                    ' Nothing, which becomes the default value of the property's type.
                    If _drdRecebimentoCupom("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = _drdRecebimentoCupom("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If _drdRecebimentoCupom("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = _drdRecebimentoCupom("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If _drdRecebimentoCupom("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _drdRecebimentoCupom("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _drdRecebimentoCupom("No_CupomFiscal") IsNot DBNull.Value Then
                        .NoCupomFiscal = _drdRecebimentoCupom("No_CupomFiscal")
                    Else
                        .NoCupomFiscal = Nothing
                    End If
                    If _drdRecebimentoCupom("No_Impressora") IsNot DBNull.Value Then
                        .NoImpressora = _drdRecebimentoCupom("No_Impressora")
                    Else
                        .NoImpressora = Nothing
                    End If
                    If _drdRecebimentoCupom("No_Recebimento") IsNot DBNull.Value Then
                        .NoRecebimento = _drdRecebimentoCupom("No_Recebimento")
                    Else
                        .NoRecebimento = Nothing
                    End If
                    If _drdRecebimentoCupom("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _drdRecebimentoCupom("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                _RecebimentoCupomBOLista.Add(RecebimentoCupomBO)

            End While
            Return _RecebimentoCupomBOLista
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on every exception, including a permission failure. It closes
            ' the connection, and also the reader whenever the DAL returned one.
            Me.BDados.FecharConexao()
            If _drdRecebimentoCupom IsNot Nothing Then
                _drdRecebimentoCupom.Close()
            End If
        End Try
    End Function


    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As DateTime, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef NoRecebimento As Integer) As RecebimentoCupomBO

        ' Rejects a lookup with no key. With And every part is evaluated, and comparing to Nothing
        ' tests for 0 or DateTime.MinValue. So Obter(0, Nothing, 0, 0, 7) passes because
        ' NoRecebimento is 7, while Obter(0, Nothing, 0, 0, 0) throws before any connection is
        ' opened.
        If (CdPessoaUsuaria = Nothing And DtEmissao = Nothing And NoCupomFiscal = Nothing And NoImpressora = Nothing And NoRecebimento = Nothing) Then
            Throw New Exception("Erro na consulta da RecebimentoCupom, não foi informado o código para pesquisa")
        End If

        Dim _DAL As IRecebimentoCupomDAL = FabricaDeDados.FabricarRecebimentoCupomDAL()
        Dim _drdRecebimentoCupom As Common.DbDataReader = Nothing
        Dim _RecebimentoCupomBO As RecebimentoCupomBO = Nothing

        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            
            _drdRecebimentoCupom = _DAL._obter(Me.BDados, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, NoRecebimento)

            ' Only the first row is read. With no row the method returns Nothing, so callers must
            ' test for Nothing before using the result.
            If (_drdRecebimentoCupom.Read) Then

                _RecebimentoCupomBO = New RecebimentoCupomBO(Me.BDados)

                With _RecebimentoCupomBO

                    If _drdRecebimentoCupom("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = _drdRecebimentoCupom("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If _drdRecebimentoCupom("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = _drdRecebimentoCupom("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If _drdRecebimentoCupom("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _drdRecebimentoCupom("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _drdRecebimentoCupom("No_CupomFiscal") IsNot DBNull.Value Then
                        .NoCupomFiscal = _drdRecebimentoCupom("No_CupomFiscal")
                    Else
                        .NoCupomFiscal = Nothing
                    End If
                    If _drdRecebimentoCupom("No_Impressora") IsNot DBNull.Value Then
                        .NoImpressora = _drdRecebimentoCupom("No_Impressora")
                    Else
                        .NoImpressora = Nothing
                    End If
                    If _drdRecebimentoCupom("No_Recebimento") IsNot DBNull.Value Then
                        .NoRecebimento = _drdRecebimentoCupom("No_Recebimento")
                    Else
                        .NoRecebimento = Nothing
                    End If
                    If _drdRecebimentoCupom("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _drdRecebimentoCupom("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

            End If
            Return _RecebimentoCupomBO
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If _drdRecebimentoCupom IsNot Nothing Then
                _drdRecebimentoCupom.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same mapping as Consultar but without AbrirConexao or FecharConexao, so the caller must have
    ''' BDados open, for example inside its own transaction. Only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal DtEmissao As DateTime = Nothing, Optional NoCupomFiscal As Integer = Nothing,  Optional NoImpressora As Byte = Nothing,  Optional NoRecebimento As Integer = Nothing) As List(Of RecebimentoCupomBO)

        Dim _DAL As IRecebimentoCupomDAL = FabricaDeDados.FabricarRecebimentoCupomDAL()
        Dim _drdRecebimentoCupom As Common.DbDataReader = Nothing

        Dim _RecebimentoCupomBOLista As New List(Of RecebimentoCupomBO)

        Dim RecebimentoCupomBO As RecebimentoCupomBO
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _drdRecebimentoCupom = _DAL._consultar(Me.BDados, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, NoRecebimento)
            While _drdRecebimentoCupom.Read

                RecebimentoCupomBO = New RecebimentoCupomBO(Me.BDados)

                With RecebimentoCupomBO

                    If _drdRecebimentoCupom("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = _drdRecebimentoCupom("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If _drdRecebimentoCupom("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = _drdRecebimentoCupom("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If _drdRecebimentoCupom("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _drdRecebimentoCupom("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _drdRecebimentoCupom("No_CupomFiscal") IsNot DBNull.Value Then
                        .NoCupomFiscal = _drdRecebimentoCupom("No_CupomFiscal")
                    Else
                        .NoCupomFiscal = Nothing
                    End If
                    If _drdRecebimentoCupom("No_Impressora") IsNot DBNull.Value Then
                        .NoImpressora = _drdRecebimentoCupom("No_Impressora")
                    Else
                        .NoImpressora = Nothing
                    End If
                    If _drdRecebimentoCupom("No_Recebimento") IsNot DBNull.Value Then
                        .NoRecebimento = _drdRecebimentoCupom("No_Recebimento")
                    Else
                        .NoRecebimento = Nothing
                    End If
                    If _drdRecebimentoCupom("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _drdRecebimentoCupom("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                _RecebimentoCupomBOLista.Add(RecebimentoCupomBO)

            End While
            Return _RecebimentoCupomBOLista
        Catch ex As Exception
            Throw ex
        Finally
            If _drdRecebimentoCupom IsNot Nothing Then
                _drdRecebimentoCupom.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Friend counterpart of Obter with the same all-empty key guard and first-row-only result,
    ''' leaving connection state to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As DateTime, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef NoRecebimento As Integer) As RecebimentoCupomBO

        If (CdPessoaUsuaria = Nothing And DtEmissao = Nothing And NoCupomFiscal = Nothing And NoImpressora = Nothing And NoRecebimento = Nothing) Then
            Throw New Exception("Erro na consulta da RecebimentoCupom, não foi informado o código para pesquisa")
        End If

        Dim _DAL As IRecebimentoCupomDAL = FabricaDeDados.FabricarRecebimentoCupomDAL()
        Dim _drdRecebimentoCupom As Common.DbDataReader = Nothing
        Dim _RecebimentoCupomBO As RecebimentoCupomBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _drdRecebimentoCupom = _DAL._obter(Me.BDados, CdPessoaUsuaria, DtEmissao, NoCupomFiscal, NoImpressora, NoRecebimento)

            If (_drdRecebimentoCupom.Read) Then

                _RecebimentoCupomBO = New RecebimentoCupomBO(Me.BDados)

                With _RecebimentoCupomBO

                    If _drdRecebimentoCupom("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = _drdRecebimentoCupom("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If _drdRecebimentoCupom("Dt_Emissao") IsNot DBNull.Value Then
                        .DtEmissao = _drdRecebimentoCupom("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If _drdRecebimentoCupom("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _drdRecebimentoCupom("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _drdRecebimentoCupom("No_CupomFiscal") IsNot DBNull.Value Then
                        .NoCupomFiscal = _drdRecebimentoCupom("No_CupomFiscal")
                    Else
                        .NoCupomFiscal = Nothing
                    End If
                    If _drdRecebimentoCupom("No_Impressora") IsNot DBNull.Value Then
                        .NoImpressora = _drdRecebimentoCupom("No_Impressora")
                    Else
                        .NoImpressora = Nothing
                    End If
                    If _drdRecebimentoCupom("No_Recebimento") IsNot DBNull.Value Then
                        .NoRecebimento = _drdRecebimentoCupom("No_Recebimento")
                    Else
                        .NoRecebimento = Nothing
                    End If
                    If _drdRecebimentoCupom("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _drdRecebimentoCupom("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

            End If
            Return _RecebimentoCupomBO
        Catch ex As Exception
            Throw ex
        Finally
            If _drdRecebimentoCupom IsNot Nothing Then
                _drdRecebimentoCupom.Close()
            End If
        End Try
    End Function


#End Region

#Region "Métodos de Alteração"

    ''' <summary>
    ''' Saves a batch in one transaction. Only objects whose FoiAtualizado is True are written, each
    ''' after being bound to this BDados; the others are left untouched.
    ''' </summary>
    Public Sub Salvar(ByRef RecebimentoCupomBO As List(Of RecebimentoCupomBO))
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection used for the permission check is closed so it can be reopened inside
            ' the new TransactionScope, where an ADO.NET provider that supports it enlists the
            ' connection in that transaction.
            Me.BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any ambient one, so these writes
            ' commit or roll back on their own.
            Using scope As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                For Each _iRecebimentoCupomBO As RecebimentoCupomBO In RecebimentoCupomBO
                    If _iRecebimentoCupomBO.FoiAtualizado Then
                        _iRecebimentoCupomBO.DefinirBDados(Me.BDados)
                        _iRecebimentoCupomBO._salvar(False)
                    End If
                Next
                ' Reached only if every _salvar returned normally. An exception skips Complete,
                ' and disposing the scope then rolls back every save in the batch.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, saves the object without testing FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef RecebimentoCupomBO As RecebimentoCupomBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            Using scope As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                ' DefinirBDados receives the connection opened inside the scope before _salvar
                ' runs.
                RecebimentoCupomBO.DefinirBDados(Me.BDados)
                RecebimentoCupomBO._salvar(False)
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Métodos de Outras Tabelas"

    ''' <summary>
    ''' Permission is checked under the Alterar name. The returned object is only built in memory
    ''' and bound to BDados, whose connection is closed again before the caller receives it.
    ''' </summary>
    Public Function Novo() As RecebimentoCupomBO
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New RecebimentoCupomBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region "Metodos de Inclusão"

    ''' <summary>
    ''' Returns the Integer that RecebimentoCupomBO._incluir returns. Unlike Salvar and Excluir
    ''' there is no TransactionScope here, so the insert runs on the plain connection.
    ''' </summary>
    Public Function Incluir(ByRef RecebimentoCupom As RecebimentoCupomBO) As Integer

        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            RecebimentoCupom.DefinirBDados(Me.BDados)
            Return RecebimentoCupom._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

#End Region

#Region "Metodos de Alteração"

    ''' <summary>
    ''' Same shape as Incluir: permission check, binding to BDados, then _alterar, all outside any
    ''' TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef RecebimentoCupom As RecebimentoCupomBO)

        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            RecebimentoCupom.DefinirBDados(Me.BDados)
            RecebimentoCupom._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Metodos de Exclusão"

    ''' <summary>
    ''' Deletes every object in the list, with no FoiAtualizado filter, inside one new transaction.
    ''' A failure on any item rolls back the deletes already done.
    ''' </summary>
    Public Sub Excluir(ByRef RecebimentoCupomBO As List(Of RecebimentoCupomBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using scope As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each _iRecebimentoCupomBO As RecebimentoCupomBO In RecebimentoCupomBO

                    _iRecebimentoCupomBO.DefinirBDados(Me.BDados)
                    _iRecebimentoCupomBO._excluir()

                Next
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-object delete using the same sequence as the list overload: close after the
    ''' permission check, open a new scope, then reopen the connection.
    ''' </summary>
    Public Sub Excluir(ByRef RecebimentoCupomBO As RecebimentoCupomBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using scope As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()


                RecebimentoCupomBO.DefinirBDados(Me.BDados)
                RecebimentoCupomBO._excluir()

                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Funcoes Privadas"
    ''' <summary>
    ''' Grants by operation name only. The five names in the Select return True, and any other
    ''' string throws instead of returning False: _acessoPermitido("Imprimir") throws because the
    ''' listed case is "Impremir".
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        'permissao negada por padrao
        Dim ic_PermissaoUsuario As Boolean = False
        ' The user is loaded through Contexto with BDados, which is why every public caller opens
        ' the connection before this check.
        Dim _UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                ic_PermissaoUsuario = True
            Case "Incluir"
                ic_PermissaoUsuario = True
            Case "Alterar"
                ic_PermissaoUsuario = True
            Case "Excluir"
                ic_PermissaoUsuario = True
            Case "Impremir"
                ic_PermissaoUsuario = True
            Case Else
                'Lança erro de negação de acesso ao modulo
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return ic_PermissaoUsuario
    End Function
#End Region

End Class
