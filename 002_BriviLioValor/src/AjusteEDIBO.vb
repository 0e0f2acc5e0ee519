' Holds one AjusteEDI record in memory and moves it to and from the database through an
' IAjusteEDIDAL that each method obtains from FabricaDeDados, always passing the BancoDeDados kept
' in _BDados. _consultar fills the fields by the composite key CdPessoaUsuaria, IdAjusteEDI and
' IdResumoEletronicoCartaoEDI. _salvar picks _incluir or _alterar from NoEdicaoObjeto, or from an
' existence check when neither mode is set. Both run _validar first, and _alterar writes only when
' a freshly loaded clone differs from this object. Property setters raise _icFoiAtualizado when a
' value really changes and _consultar clears it, so FoiAtualizado reports edits made since the
' last load.
Imports System.Data.Common

Public Class AjusteEDIBO

#Region "Atributos"



    Private _conexao As DbConnection

    Private _cdPessoaUsuaria As Integer 'Chave Estrangeira
    Private _dsComprovanteVendaOriginal As String
    Private _dsNumeroCartao As String
    Private _dsNumeroDocumento As String
    Private _dsTerminal As String
    Private _dsTipoAjusteEDI As String
    Private _dtPagamentoOriginal As DateTime
    Private _dtSolicitacaoCancelamento As DateTime
    Private _dtTransacaoOriginal As DateTime
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Together with _cdPessoaUsuaria and _idResumoEletronicoCartaoEDI this forms the key that
    ''' _consultar, _excluir, _salvar's existence check and the checksum lookup all send to the DAL;
    ''' a zero in any of the three makes _consultar throw.
    ''' </summary>
    Private _idAjusteEDI As Integer ' PRIMARY KEY
    Private _idResumoEletronicoCartaoEDI As Integer 'Chave Estrangeira
    Private _noLanCcBancaria As Integer
    Private _noResumoDeVendaOriginal As Integer
    Private _noTipoAjusteEDI As Integer
    Private _vlAjusteEDI As Decimal
    ''' <summary>
    ''' Read from the database by _consultar and compared in _validar against the current stored
    ''' value to detect a concurrent edit; its setter does not raise _icFoiAtualizado, and it is
    ''' neither cloned nor compared.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Decides the branch in _salvar and, when Alterando, turns on the checksum check in _validar;
    ''' Limpar and _clonarObjeto leave it untouched.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' While True, _validar performs no check at all, neither the checksum nor the required-field
    ''' rules.
    ''' </summary>
    Private _icSincronizando As Boolean
    '##TOKEN_ADICIONAR_ATRIBUTO##

    Private _BDados As BancoDeDados

    '@AlteracoesObjeto - 14/3/2013
    'Esta variável guarda se o objeto foi alterado, mesmo que para o mesmo valor, pois
    'por esta propriedade poderíamos pensar que o objeto não foi alterado se o valor
    'atual é igual ao valor anterior porém o usuário setou a propriedade determinando
    'que ela esta alterada.
    Private _icFoiAtualizado As Boolean = False
    '#

#End Region

#Region "Construtor"

    ''' <summary>
    ''' Only stores the reference; the same BancoDeDados is later handed to every DAL call and to
    ''' clones made by _clonarObjeto.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Integer)
            ' The flag is raised only on a real change, so assigning the value already held leaves
            ' FoiAtualizado as it was.
            If (Not _cdPessoaUsuaria = Value) Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsComprovanteVendaOriginal() As String
        Get
            Return _dsComprovanteVendaOriginal
        End Get
        Set(ByVal Value As String)
            ' VB string equality treats Nothing and an empty string as equal, so replacing "" with
            ' Nothing, or the reverse, is not counted as a change.
            If (Not _dsComprovanteVendaOriginal = Value) Then
                _dsComprovanteVendaOriginal = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsNumeroCartao() As String
        Get
            Return _dsNumeroCartao
        End Get
        Set(ByVal Value As String)
            If (Not _dsNumeroCartao = Value) Then
                _dsNumeroCartao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsNumeroDocumento() As String
        Get
            Return _dsNumeroDocumento
        End Get
        Set(ByVal Value As String)
            If (Not _dsNumeroDocumento = Value) Then
                _dsNumeroDocumento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsTerminal() As String
        Get
            Return _dsTerminal
        End Get
        Set(ByVal Value As String)
            If (Not _dsTerminal = Value) Then
                _dsTerminal = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsTipoAjusteEDI() As String
        Get
            Return _dsTipoAjusteEDI
        End Get
        Set(ByVal Value As String)
            If (Not _dsTipoAjusteEDI = Value) Then
                _dsTipoAjusteEDI = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtPagamentoOriginal() As DateTime
        Get
            Return _dtPagamentoOriginal
        End Get
        Set(ByVal Value As DateTime)
            ' DateTime equality compares exact ticks, so the same day with a different time counts
            ' as a change.
            If (Not _dtPagamentoOriginal = Value) Then
                _dtPagamentoOriginal = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtSolicitacaoCancelamento() As DateTime
        Get
            Return _dtSolicitacaoCancelamento
        End Get
        Set(ByVal Value As DateTime)
            If (Not _dtSolicitacaoCancelamento = Value) Then
                _dtSolicitacaoCancelamento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtTransacaoOriginal() As DateTime
        Get
            Return _dtTransacaoOriginal
        End Get
        Set(ByVal Value As DateTime)
            If (Not _dtTransacaoOriginal = Value) Then
                _dtTransacaoOriginal = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If (Not _icSincronizado = Value) Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdAjusteEDI() As Integer
        Get
            Return _idAjusteEDI
        End Get
        Set(ByVal Value As Integer)
            If (Not _idAjusteEDI = Value) Then
                _idAjusteEDI = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdResumoEletronicoCartaoEDI() As Integer
        Get
            Return _idResumoEletronicoCartaoEDI
        End Get
        Set(ByVal Value As Integer)
            If (Not _idResumoEletronicoCartaoEDI = Value) Then
                _idResumoEletronicoCartaoEDI = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoLanCcBancaria() As Integer
        Get
            Return _noLanCcBancaria
        End Get
        Set(ByVal Value As Integer)
            If (Not _noLanCcBancaria = Value) Then
                _noLanCcBancaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoResumoDeVendaOriginal() As Integer
        Get
            Return _noResumoDeVendaOriginal
        End Get
        Set(ByVal Value As Integer)
            If (Not _noResumoDeVendaOriginal = Value) Then
                _noResumoDeVendaOriginal = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoAjusteEDI() As Integer
        Get
            Return _noTipoAjusteEDI
        End Get
        Set(ByVal Value As Integer)
            If (Not _noTipoAjusteEDI = Value) Then
                _noTipoAjusteEDI = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlAjusteEDI() As Decimal
        Get
            Return _vlAjusteEDI
        End Get
        Set(ByVal Value As Decimal)
            If (Not _vlAjusteEDI = Value) Then
                _vlAjusteEDI = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '@CheckSum - 12/2/2013
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Value As Integer)
            ' Plain assignment with no change tracking, as in the two properties below, because
            ' these values describe the object's state rather than record data.
            _noCheckSum = Value
        End Set
    End Property

    '@Grupo - 29/1/2014
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property

    '@IcSincronizando - 20/7/2014
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only here; DefinirBDados is the way to swap the database reference after construction.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    '##TOKEN_ADICIONAR_PROPRIEDADE##

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Limpa os valores da BO
    ''' </summary>
    Public Sub Limpar()
        ' Writes the fields directly, so _icFoiAtualizado is not raised; assigning Nothing gives
        ' zero to numbers, False to Boolean and DateTime.MinValue to dates, while _noEdicaoObjeto,
        ' _icSincronizando, _BDados and the flag itself keep their values.
        _cdPessoaUsuaria = Nothing
        _dsComprovanteVendaOriginal = String.Empty
        _dsNumeroCartao = String.Empty
        _dsNumeroDocumento = String.Empty
        _dsTerminal = String.Empty
        _dsTipoAjusteEDI = String.Empty
        _dtPagamentoOriginal = Nothing
        _dtSolicitacaoCancelamento = Nothing
        _dtTransacaoOriginal = Nothing
        _icSincronizado = Nothing
        _idAjusteEDI = Nothing
        _idResumoEletronicoCartaoEDI = Nothing
        _noLanCcBancaria = Nothing
        _noResumoDeVendaOriginal = Nothing
        _noTipoAjusteEDI = Nothing
        _vlAjusteEDI = Nothing
        _noCheckSum = Nothing
        '##TOKEN_LIMPAR##
    End Sub

    '@AlteracoesObjeto - 14/3/2013
    ''' <summary>
    ''' Este método retorna true caso o objeto foi alterado, false caso contrário
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Esta propriedade não é alterada nos métodos responsáveis de interagir com o
    ''' banco de dadoso, para isto use o método _registroFoiAlterado()</remarks>
    Public Function FoiAtualizado() As Boolean
        ' True once any tracked setter has changed a value since construction or the last
        ' _consultar; _alterar does not use it and instead compares with the database through
        ' _registroFoiAlterado.
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Define o conexao 
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' Every later CRUD call, and clones made afterwards, use this new reference.
        Me._BDados = BDados
    End Sub


#End Region

#Region "Métodos CRUDSG"

    Friend Sub _consultar()
        ' For Integer, comparing with Nothing means comparing with 0, so all three keys must be
        ' non-zero; for example IdAjusteEDI = 0 skips the query and throws the exception below.
        If (((Me.CdPessoaUsuaria <> Nothing AndAlso Me.IdAjusteEDI <> Nothing)) AndAlso Me.IdResumoEletronicoCartaoEDI <> Nothing) Then
            Dim DAL As IAjusteEDIDAL = FabricaDeDados.FabricarAjusteEDIDAL()
            Dim objDataReader As DbDataReader = Nothing
            Try
                ' Only the three key filters carry values; the other criteria are passed as an
                ' empty string or Nothing, and only the first returned row is read.
                objDataReader = DAL._consultar(Me.BDados, Me.CdPessoaUsuaria, "", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Me.IdAjusteEDI, Me.IdResumoEletronicoCartaoEDI, Nothing, Nothing, Nothing)
                ' When no row matches, every field keeps the value it had before the call.
                If (objDataReader.Read) Then
                    If (Not objDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        ' Each assignment goes through the property setter and may raise
                        ' _icFoiAtualizado; that is undone once all columns are read.
                        Me.CdPessoaUsuaria = CInt(objDataReader.Item("Cd_PessoaUsuaria"))
                    Else
                        Me.CdPessoaUsuaria = Nothing
                    End If
                    If (Not objDataReader.Item("Ds_ComprovanteVendaOriginal") Is DBNull.Value) Then
                        Me.DsComprovanteVendaOriginal = CStr(objDataReader.Item("Ds_ComprovanteVendaOriginal"))
                    Else
                        Me.DsComprovanteVendaOriginal = String.Empty
                    End If
                    If (Not objDataReader.Item("Ds_NumeroCartao") Is DBNull.Value) Then
                        Me.DsNumeroCartao = CStr(objDataReader.Item("Ds_NumeroCartao"))
                    Else
                        Me.DsNumeroCartao = String.Empty
                    End If
                    If (Not objDataReader.Item("Ds_NumeroDocumento") Is DBNull.Value) Then
                        Me.DsNumeroDocumento = CStr(objDataReader.Item("Ds_NumeroDocumento"))
                    Else
                        Me.DsNumeroDocumento = String.Empty
                    End If
                    If (Not objDataReader.Item("Ds_Terminal") Is DBNull.Value) Then
                        Me.DsTerminal = CStr(objDataReader.Item("Ds_Terminal"))
                    Else
                        Me.DsTerminal = String.Empty
                    End If
                    If (Not objDataReader.Item("Ds_TipoAjusteEDI") Is DBNull.Value) Then
                        Me.DsTipoAjusteEDI = CStr(objDataReader.Item("Ds_TipoAjusteEDI"))
                    Else
                        Me.DsTipoAjusteEDI = String.Empty
                    End If
                    If (Not objDataReader.Item("Dt_PagamentoOriginal") Is DBNull.Value) Then
                        Me.DtPagamentoOriginal = CDate(objDataReader.Item("Dt_PagamentoOriginal"))
                    Else
                        Me.DtPagamentoOriginal = Nothing
                    End If
                    If (Not objDataReader.Item("Dt_SolicitacaoCancelamento") Is DBNull.Value) Then
                        Me.DtSolicitacaoCancelamento = CDate(objDataReader.Item("Dt_SolicitacaoCancelamento"))
                    Else
                        Me.DtSolicitacaoCancelamento = Nothing
                    End If
                    If (Not objDataReader.Item("Dt_TransacaoOriginal") Is DBNull.Value) Then
                        Me.DtTransacaoOriginal = CDate(objDataReader.Item("Dt_TransacaoOriginal"))
                    Else
                        Me.DtTransacaoOriginal = Nothing
                    End If
                    If (Not objDataReader.Item("Ic_Sincronizado") Is DBNull.Value) Then
                        Me.IcSincronizado = CBool(objDataReader.Item("Ic_Sincronizado"))
                    Else
                        ' Nothing for a Boolean yields False, so a NULL column and a stored False
                        ' load the same way.
                        Me.IcSincronizado = Nothing
                    End If
                    If (Not objDataReader.Item("Id_AjusteEDI") Is DBNull.Value) Then
                        Me.IdAjusteEDI = CInt(objDataReader.Item("Id_AjusteEDI"))
                    Else
                        Me.IdAjusteEDI = Nothing
                    End If
                    If (Not objDataReader.Item("Id_ResumoEletronicoCartaoEDI") Is DBNull.Value) Then
                        Me.IdResumoEletronicoCartaoEDI = CInt(objDataReader.Item("Id_ResumoEletronicoCartaoEDI"))
                    Else
                        Me.IdResumoEletronicoCartaoEDI = Nothing
                    End If
                    If (Not objDataReader.Item("No_LanCcBancaria") Is DBNull.Value) Then
                        Me.NoLanCcBancaria = CInt(objDataReader.Item("No_LanCcBancaria"))
                    Else
                        Me.NoLanCcBancaria = Nothing
                    End If
                    If (Not objDataReader.Item("No_ResumoDeVendaOriginal") Is DBNull.Value) Then
                        Me.NoResumoDeVendaOriginal = CInt(objDataReader.Item("No_ResumoDeVendaOriginal"))
                    Else
                        Me.NoResumoDeVendaOriginal = Nothing
                    End If
                    If (Not objDataReader.Item("No_TipoAjusteEDI") Is DBNull.Value) Then
                        Me.NoTipoAjusteEDI = CInt(objDataReader.Item("No_TipoAjusteEDI"))
                    Else
                        Me.NoTipoAjusteEDI = Nothing
                    End If
                    If (Not objDataReader.Item("Vl_AjusteEDI") Is DBNull.Value) Then
                        Me.VlAjusteEDI = CDec(objDataReader.Item("Vl_AjusteEDI"))
                    Else
                        Me.VlAjusteEDI = Nothing
                    End If
                    If (Not objDataReader.Item("No_CheckSum") Is DBNull.Value) Then
                        ' Kept so that a later _alterar can compare it with the value then in the
                        ' database.
                        Me.NoCheckSum = CType(objDataReader.Item("No_CheckSum"), Integer)
                    Else
                        Me.NoCheckSum = Nothing
                    End If
                    '##TOKEN_CONSULTAR_FILL##
                End If
                ' Marks the loaded state as unchanged; this also happens when no row was found.
                _icFoiAtualizado = False
            Catch erro As Exception
                Throw erro
            Finally
                ' Runs after both success and failure, so the reader is closed before the
                ' exception leaves the method.
                If (Not objDataReader Is Nothing) Then objDataReader.Close()
            End Try
        Else
            Throw New Exception("Erro na consulta da AjusteEDI, não foi informado o código para pesquisa")
        End If
    End Sub

    Friend Sub _salvar()
        Try
            ' An explicit mode wins; otherwise the DAL is asked whether the key already exists,
            ' and the answer chooses update or insert.
            If (NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo) Then
                _incluir()
            ElseIf (NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando) Then
                _alterar()
            Else
                Dim DAL As IAjusteEDIDAL = FabricaDeDados.FabricarAjusteEDIDAL()
                ' In this branch NoEdicaoObjeto is not Alterando, so _alterar's validation skips
                ' the checksum comparison.
                If (DAL._existe(Me.BDados, Me.CdPessoaUsuaria, Me.IdAjusteEDI, Me.IdResumoEletronicoCartaoEDI)) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch erro As Exception
            Throw erro
        End Try
    End Sub

    ''' <summary>
    ''' Validation runs before the DAL is reached, so invalid data raises ErroValidacaoException and
    ''' nothing is inserted.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim DAL As IAjusteEDIDAL = FabricaDeDados.FabricarAjusteEDIDAL()
            _validar()
            DAL._incluir(Me.BDados, Me)


        Catch erro As Exception
            Throw erro
        End Try


    End Function

    ''' <summary>
    ''' _validar runs before the comparison, so an unchanged record still fails on a stale checksum
    ''' or a missing required field.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim DAL As IAjusteEDIDAL = FabricaDeDados.FabricarAjusteEDIDAL()
            ' Skips the write when the stored row already holds the same values, which spares an
            ' UPDATE that would change nothing.
            If (_registroFoiAlterado()) Then
                DAL._alterar(Me.BDados, Me)
            End If
        Catch erro As Exception
            Throw erro
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the composite key only, with no call to _validar and no checksum comparison.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim DAL As IAjusteEDIDAL = FabricaDeDados.FabricarAjusteEDIDAL()
            DAL._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.IdAjusteEDI, Me.IdResumoEletronicoCartaoEDI)

        Catch erro As Exception
            Throw erro
        End Try

    End Sub

#End Region

#Region "Métodos Privados"
    ''' <summary>
    ''' Clones this object, reloads the clone from the database by the same keys and compares.
    ''' Example: VlAjusteEDI here is 10.5 and the stored row holds 10.0; after _consultar the clone
    ''' has 10.0, the comparison fails and the result is True. If no row exists, the clone keeps the
    ''' copied values and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objAjusteEDI As AjusteEDIBO = Me._clonarObjeto()
        objAjusteEDI._consultar()
        Return Not Me._objetoEIgual(objAjusteEDI)
    End Function

    ''' <summary>
    ''' Copies the sixteen record fields through the setters, so the clone's own flag may be raised;
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied, and the clone shares this
    ''' object's BancoDeDados.
    ''' </summary>
    Friend Function _clonarObjeto() As AjusteEDIBO
        Dim objAjusteEDI As New AjusteEDIBO(Me.BDados)
        With objAjusteEDI
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsComprovanteVendaOriginal = Me.DsComprovanteVendaOriginal
            .DsNumeroCartao = Me.DsNumeroCartao
            .DsNumeroDocumento = Me.DsNumeroDocumento
            .DsTerminal = Me.DsTerminal
            .DsTipoAjusteEDI = Me.DsTipoAjusteEDI
            .DtPagamentoOriginal = Me.DtPagamentoOriginal
            .DtSolicitacaoCancelamento = Me.DtSolicitacaoCancelamento
            .DtTransacaoOriginal = Me.DtTransacaoOriginal
            .IcSincronizado = Me.IcSincronizado
            .IdAjusteEDI = Me.IdAjusteEDI
            .IdResumoEletronicoCartaoEDI = Me.IdResumoEletronicoCartaoEDI
            .NoLanCcBancaria = Me.NoLanCcBancaria
            .NoResumoDeVendaOriginal = Me.NoResumoDeVendaOriginal
            .NoTipoAjusteEDI = Me.NoTipoAjusteEDI
            .VlAjusteEDI = Me.VlAjusteEDI
            '##TOKEN_CLONAR##
        End With
        Return objAjusteEDI
    End Function

    ''' <summary>
    ''' Compares exactly the sixteen fields copied by _clonarObjeto and returns False at the first
    ''' difference; NoCheckSum is left out, so a checksum change alone does not count as a
    ''' difference.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal AjusteEDIBO As AjusteEDIBO) As Boolean
        With AjusteEDIBO
            If (.CdPessoaUsuaria <> Me.CdPessoaUsuaria) Then Return False
            If (.DsComprovanteVendaOriginal <> Me.DsComprovanteVendaOriginal) Then Return False
            If (.DsNumeroCartao <> Me.DsNumeroCartao) Then Return False
            If (.DsNumeroDocumento <> Me.DsNumeroDocumento) Then Return False
            If (.DsTerminal <> Me.DsTerminal) Then Return False
            If (.DsTipoAjusteEDI <> Me.DsTipoAjusteEDI) Then Return False
            If (.DtPagamentoOriginal <> Me.DtPagamentoOriginal) Then Return False
            If (.DtSolicitacaoCancelamento <> Me.DtSolicitacaoCancelamento) Then Return False
            If (.DtTransacaoOriginal <> Me.DtTransacaoOriginal) Then Return False
            If (.IcSincronizado <> Me.IcSincronizado) Then Return False
            If (.IdAjusteEDI <> Me.IdAjusteEDI) Then Return False
            If (.IdResumoEletronicoCartaoEDI <> Me.IdResumoEletronicoCartaoEDI) Then Return False
            If (.NoLanCcBancaria <> Me.NoLanCcBancaria) Then Return False
            If (.NoResumoDeVendaOriginal <> Me.NoResumoDeVendaOriginal) Then Return False
            If (.NoTipoAjusteEDI <> Me.NoTipoAjusteEDI) Then Return False
            If (.VlAjusteEDI <> Me.VlAjusteEDI) Then Return False
            '##TOKEN_OBJETO_EIGUAL##
        End With
        Return True
    End Function

    ''' <summary>
    ''' Returns whatever identifier the DAL reports for this database, using the same BancoDeDados
    ''' as the other calls.
    ''' </summary>
    Private Function _consultarIdentificadorAjusteEDI(ByRef dal As IAjusteEDIDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()

        ' Errors are collected rather than thrown one by one, so a single exception reports every
        ' failed rule at once.
        Dim DAL As IAjusteEDIDAL = FabricaDeDados.FabricarAjusteEDIDAL()

        'Parte 1 Criação do Objeto usado para retorno dos avisos
        Dim listErroValidacao As New List(Of ExceptionValidacaoVO)
        Dim icErroValidacao As Boolean = False

        'Parte 2 : Validações e regras de validação
        'Validação 1 : Validação de concorrência

        '@Grupo - 29/1/2014
        If (Me.IcSincronizando = False) Then
        ' The checksum is compared only in Alterando mode, and not when _salvar reaches _alterar
        ' through the existence check.
        If (Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando) Then
            ' Example: this object was loaded with NoCheckSum 7 and another save has since stored
            ' 8, so the values differ and the edit is refused as outdated.
            Dim noCheckSum As Integer = DAL._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.IdAjusteEDI, Me.IdResumoEletronicoCartaoEDI)
            If (noCheckSum <> Me.NoCheckSum) Then
                listErroValidacao.Add(New ExceptionValidacaoVO("IdAjusteEDI", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErroValidacao = True
            End If
        End If

        'Validação 2 : Validação de Preenchimento
        If ((Me.CdPessoaUsuaria = Nothing)) Then
            ' Nothing means zero for Integer and Decimal here, so a VlAjusteEDI of 0 or a
            ' NoTipoAjusteEDI of 0 is reported as missing, just like an unset key.
            listErroValidacao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório informar CdPessoaUsuaria na tabela AjusteEDI"))
            icErroValidacao = True
        End If
        If (Me.IdResumoEletronicoCartaoEDI = Nothing) Then
            listErroValidacao.Add(New ExceptionValidacaoVO("IdResumoEletronicoCartaoEDI", "Obrigatório informar IdResumoEletronicoCartaoEDI na tabela AjusteEDI"))
            icErroValidacao = True
        End If
        If (Me.IdAjusteEDI = Nothing) Then
            listErroValidacao.Add(New ExceptionValidacaoVO("IdAjusteEDI", "Obrigatório informar IdAjusteEDI na tabela AjusteEDI"))
            icErroValidacao = True
        End If
        If (Me.VlAjusteEDI = Nothing) Then
            listErroValidacao.Add(New ExceptionValidacaoVO("VlAjusteEDI", "Obrigatório informar VlAjusteEDI na tabela AjusteEDI"))
            icErroValidacao = True
        End If
        If (Me.NoTipoAjusteEDI = Nothing) Then
            listErroValidacao.Add(New ExceptionValidacaoVO("NoTipoAjusteEDI", "Obrigatório informar NoTipoAjusteEDI na tabela AjusteEDI"))
            icErroValidacao = True
        End If
        '##TOKEN_VALIDAR_PREENCHIMENTO##
        'Final do processo
        If (icErroValidacao = True) Then
            ' Raised only after every rule has run; the message includes IdAjusteEDI and the list
            ' holds one entry per failed rule, each tied to a property name.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdAjusteEDI.ToString()), Nothing, listErroValidacao)
        End If
        End If
    End Sub

#End Region

End Class
