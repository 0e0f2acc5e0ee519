' Represents one database row identified by a managerial-account code, a user code and a posting
' date, carrying credit, debit, opening and closing values plus a checksum. Its data setters raise
' a change flag only when a value really differs, and _consultar clears that flag after filling
' the object from a reader obtained through a DAL built by FabricaDeDados. _salvar chooses between
' insert and update from NoEdicaoObjeto, or asks the DAL whether the key exists when neither mode
' is set. An update is sent only after a clone is re-read from the database and found to differ
' from this object. Every DAL call receives the BancoDeDados held here.
Option Compare Binary
Option Explicit On
Option Infer Off
Option Strict On

Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class SaldoDiarioContaGerencialBO

    Private _cdContaGerencial As Int32
    Private _cdPessoaUsuaria As Int32
    Private _dtLancamento As DateTime
    Private _icSincronizado As Boolean
    Private _vlCredito As Decimal
    Private _vlDebito As Decimal
    Private _vlSaldoFinal As Decimal
    Private _vlSaldoInicial As Decimal
    ''' <summary>
    ''' Loaded by _consultar, but not part of change tracking, cloning or comparison, so a
    ''' checksum-only difference never triggers an update.
    ''' </summary>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Selects the insert or update path in _salvar; any other value makes _salvar ask the DAL
    ''' whether the key exists.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' While True, _validar returns at once without checking anything.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Set by the data setters only on a real change and reset to False by _consultar, even when no
    ''' row was read.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    ''' <summary>
    ''' Friend, so instances come from inside the assembly; the BancoDeDados reference is stored and
    ''' later handed to clones.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Public Property CdContaGerencial() As Int32
        Get
            Return _cdContaGerencial
        End Get
        Set(ByVal value As Int32)
            ' Assigning the current value is ignored, e.g. setting CdContaGerencial to 5 when it
            ' is already 5 leaves _icFoiAtualizado unchanged.
            If (Not (Me._cdContaGerencial = value)) Then
                Me._cdContaGerencial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Int32)
            If (Not (Me._cdPessoaUsuaria = value)) Then
                Me._cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtLancamento() As DateTime
        Get
            Return _dtLancamento
        End Get
        Set(ByVal value As DateTime)
            If (Not (Me._dtLancamento = value)) Then
                Me._dtLancamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If (Not (Me._icSincronizado = value)) Then
                Me._icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCredito() As Decimal
        Get
            Return _vlCredito
        End Get
        Set(ByVal value As Decimal)
            If (Not (Me._vlCredito = value)) Then
                Me._vlCredito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlDebito() As Decimal
        Get
            Return _vlDebito
        End Get
        Set(ByVal value As Decimal)
            If (Not (Me._vlDebito = value)) Then
                Me._vlDebito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlSaldoFinal() As Decimal
        Get
            Return _vlSaldoFinal
        End Get
        Set(ByVal value As Decimal)
            If (Not (Me._vlSaldoFinal = value)) Then
                Me._vlSaldoFinal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlSaldoInicial() As Decimal
        Get
            Return _vlSaldoInicial
        End Get
        Set(ByVal value As Decimal)
            If (Not (Me._vlSaldoInicial = value)) Then
                Me._vlSaldoInicial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)
            ' Unlike the data properties, this setter neither compares nor marks the object as
            ' changed.
            Me._noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(ByVal value As TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(ByVal value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    ''' <summary>
    ''' Writes the fields directly, bypassing the setters, so the change flag, edit mode, syncing
    ''' flag and BDados survive; each field takes its type default (0, False, zero Decimal, default
    ''' DateTime).
    ''' </summary>
    Public Sub Limpar()
        _cdContaGerencial = Nothing
        _cdPessoaUsuaria = Nothing
        _dtLancamento = Nothing
        _icSincronizado = Nothing
        _vlCredito = Nothing
        _vlDebito = Nothing
        _vlSaldoFinal = Nothing
        _vlSaldoInicial = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the database reference; clones made afterwards share the new one.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    ''' <summary>
    ''' Needs both codes non-zero and a non-default date, otherwise it throws before touching the
    ''' database.
    ''' </summary>
    Friend Sub _consultar()
        If (Me.CdContaGerencial <> 0 AndAlso Me.CdPessoaUsuaria <> 0) AndAlso (Me.DtLancamento <> Nothing) Then
            Dim dal As ISaldoDiarioContaGerencialDAL = FabricaDeDados.FabricarSaldoDiarioContaGerencialDAL()
            Dim i As DbDataReader = Nothing
            Try
                i = dal._consultar(Me.BDados, Me.CdContaGerencial, Me.CdPessoaUsuaria, Me.DtLancamento)
                ' Only the first row is read; if there is none, the current values stay as they
                ' were.
                If (i.Read) Then
                    ' A DBNull column becomes the type default, so a null credit reads as 0 and a
                    ' null date as the default DateTime.
                    If (i.Item("Cd_ContaGerencial") IsNot DBNull.Value) Then Me.CdContaGerencial = CType(i.Item("Cd_ContaGerencial"), Int32) Else Me.CdContaGerencial = Nothing
                    If (i.Item("Cd_PessoaUsuaria") IsNot DBNull.Value) Then Me.CdPessoaUsuaria = CType(i.Item("Cd_PessoaUsuaria"), Int32) Else Me.CdPessoaUsuaria = Nothing
                    If (i.Item("Dt_Lancamento") IsNot DBNull.Value) Then Me.DtLancamento = CType(i.Item("Dt_Lancamento"), DateTime) Else Me.DtLancamento = Nothing
                    If (i.Item("Ic_Sincronizado") IsNot DBNull.Value) Then Me.IcSincronizado = CType(i.Item("Ic_Sincronizado"), Boolean) Else Me.IcSincronizado = Nothing
                    If (i.Item("Vl_Credito") IsNot DBNull.Value) Then Me.VlCredito = CType(i.Item("Vl_Credito"), Decimal) Else Me.VlCredito = Nothing
                    If (i.Item("Vl_Debito") IsNot DBNull.Value) Then Me.VlDebito = CType(i.Item("Vl_Debito"), Decimal) Else Me.VlDebito = Nothing
                    If (i.Item("Vl_SaldoFinal") IsNot DBNull.Value) Then Me.VlSaldoFinal = CType(i.Item("Vl_SaldoFinal"), Decimal) Else Me.VlSaldoFinal = Nothing
                    If (i.Item("Vl_SaldoInicial") IsNot DBNull.Value) Then Me.VlSaldoInicial = CType(i.Item("Vl_SaldoInicial"), Decimal) Else Me.VlSaldoInicial = Nothing
                    If (i.Item("No_CheckSum") IsNot DBNull.Value) Then Me.NoCheckSum = CType(i.Item("No_CheckSum"), Int32) Else Me.NoCheckSum = Nothing
                End If
                ' Values just assigned through the setters raised the change flag; clearing it
                ' makes loaded data count as unmodified.
                _icFoiAtualizado = False
            Catch ex As Exception
                Throw ex
            Finally
                ' The reader is closed whether the read succeeded or threw.
                If Not i Is Nothing Then i.Close()
            End Try
        Else
            Throw New Exception("Erro na consulta da SaldoDiarioContaGerencial, não foi informado o código para pesquisa")
        End If
    End Sub

    ''' <summary>
    ''' Example: with NoEdicaoObjeto neither Incluindo nor Alterando and the DAL reporting that the
    ''' key exists, the call goes to _alterar; otherwise it goes to _incluir.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = TipoEdicao.Incluindo Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alterando Then
                Me._alterar()
            Else
                Dim dal As ISaldoDiarioContaGerencialDAL = FabricaDeDados.FabricarSaldoDiarioContaGerencialDAL()
                If dal._existe(Me.BDados, Me.CdContaGerencial, Me.CdPessoaUsuaria, Me.DtLancamento) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Validation runs before the DAL insert, so a validation exception prevents the insert.
    ''' </summary>
    Friend Function _incluir() As Int32


        Try
            Dim dal As ISaldoDiarioContaGerencialDAL = FabricaDeDados.FabricarSaldoDiarioContaGerencialDAL()

            Me._validar()

            dal._incluir(Me.BDados, Me)


        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates first, then issues the DAL update only when the stored row differs from this
    ''' object, which costs one extra query per update.
    ''' </summary>
    Friend Function _alterar() As Object
        Try

            Me._validar()
            Dim dal As ISaldoDiarioContaGerencialDAL = FabricaDeDados.FabricarSaldoDiarioContaGerencialDAL()
            If Me._registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the three key values alone; the other fields play no part.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As ISaldoDiarioContaGerencialDAL = FabricaDeDados.FabricarSaldoDiarioContaGerencialDAL()
            dal._excluir(Me.BDados, Me.CdContaGerencial, Me.CdPessoaUsuaria, Me.DtLancamento)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Example: if no row matches the key, the clone keeps the values copied from this object,
    ''' _objetoEIgual returns True, this returns False, and _alterar sends no update.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim SaldoDiarioContaGerencialConsultado As SaldoDiarioContaGerencialBO = Me._clonarObjeto()

        SaldoDiarioContaGerencialConsultado._consultar()

        Return Not (Me._objetoEIgual(SaldoDiarioContaGerencialConsultado))
    End Function

    ''' <summary>
    ''' Copies the eight compared properties and shares BDados; NoCheckSum, NoEdicaoObjeto and
    ''' IcSincronizando are left at their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As SaldoDiarioContaGerencialBO
        Dim SaldoKeyConta As New SaldoDiarioContaGerencialBO(Me.BDados)
        With SaldoKeyConta
            .CdContaGerencial = Me.CdContaGerencial
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DtLancamento = Me.DtLancamento
            .IcSincronizado = Me.IcSincronizado
            .VlCredito = Me.VlCredito
            .VlDebito = Me.VlDebito
            .VlSaldoFinal = Me.VlSaldoFinal
            .VlSaldoInicial = Me.VlSaldoInicial
        End With

        Return SaldoKeyConta
    End Function

    ''' <summary>
    ''' Stops at the first differing property among the eight data properties; NoCheckSum is not
    ''' compared.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal SaldoDiarioContaGerencialBO As SaldoDiarioContaGerencialBO) As Boolean
        With SaldoDiarioContaGerencialBO
            If .CdContaGerencial <> Me.CdContaGerencial Then Return False
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .DtLancamento <> Me.DtLancamento Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .VlCredito <> Me.VlCredito Then Return False
            If .VlDebito <> Me.VlDebito Then Return False
            If .VlSaldoFinal <> Me.VlSaldoFinal Then Return False
            If .VlSaldoInicial <> Me.VlSaldoInicial Then Return False
        End With

        Return True
    End Function

    ''' <summary>
    ''' Returns whatever the DAL's _consultarIdentificador yields for this object's BDados.
    ''' </summary>
    Private Function _consultarIdentificadorSaldoDiarioContaGerencial(ByRef dal As ISaldoDiarioContaGerencialDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()
        Dim dal As ISaldoDiarioContaGerencialDAL = FabricaDeDados.FabricarSaldoDiarioContaGerencialDAL()
        Dim erros As New List(Of ExceptionValidacaoVO)
        Dim erroCritico As Boolean = False

        If Me.IcSincronizando Then Exit Sub

        ' When erroCritico is True, throws ErroValidacaoException carrying the erros list, with a
        ' message naming CdContaGerencial.
        If erroCritico Then
            Dim ex As New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdContaGerencial.ToString), Nothing, erros)
            Throw ex
        End If
    End Sub

End Class
