' Business object for one bank-account record keyed by agency, bank, account and user code. It
' holds the record's fields, tracks whether any setter changed a value, and sends loads and writes
' through a DAL obtained from FabricaDeDados. Loading goes through _consultar, which fills the
' properties from the first reader row and then clears the change flag. Saving goes through
' _salvar, which picks insert or update from NoEdicaoObjeto or, failing that, from an existence
' check. Both paths call _validar, and updates re-read the stored row so that nothing is written
' when no compared field has changed. Every data call receives the BancoDeDados given at
' construction or through DefinirBDados.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class ConBanBO
    Private _conexao As DbConnection

#Region "Propriedades"
    ''' <summary>
    ''' Backing fields for the properties below. Each setter from CdAgencia through
    ''' IcUtilizaExtratoArquivoOFX raises _icFoiAtualizado only when the new value differs.
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando are stored without marking a change.
    ''' </summary>
    Private _cdAgencia As Int32
    Private _cdBanco As Int32
    Private _cdClienteBanco As Int32
    Private _cdConBan As Int32
    Private _cdConta As Int32
    Private _cdContaCMC7 As String
    Private _cdContaGerencialAtivo As Int32
    Private _cdPessoaUsuaria As Int32
    Private _cdTelefone As String
    Private _dvAgencia As String
    Private _dvConta As String
    Private _icSincronizado As Boolean
    Private _nmCorrentista As String
    Private _nmGerente As String
    Private _vlLimiteChequeEsp As Decimal
    Private _nmBanco As String
    Private _dsConta As String
    Private _dsContaCorrentista As String
    Private _icUtilizaChequeTroco As Boolean
    Private _dsConvenioNoBanco As String
    Private _vlLancamentoCB As Decimal
    Private _noReceita As Integer
    Private _icUtilizaExtratoArquivoOFX As Boolean
    ''' <summary>
    ''' Filled from No_CheckSum when the record is loaded. Before an update in Alterar mode,
    ''' _validar compares it with the value currently stored, so it must come from a recent
    ''' _consultar for the edit to pass.
    ''' </summary>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Edit mode that drives the choice in _salvar and decides whether _validar performs the
    ''' checksum comparison.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so no required-field or checksum check is made.
    ''' </summary>
    Private _icSincronizando As Boolean

    Public Property CdAgencia() As Int32
        Get
            Return _cdAgencia
        End Get

        Set(value As Int32)
            ' Comparing before assigning keeps the change flag False when a caller rewrites the
            ' same value, so copying identical data leaves FoiAtualizado as it was.
            If _cdAgencia <> value Then
                _cdAgencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdBanco() As Int32
        Get
            Return _cdBanco
        End Get

        Set(value As Int32)
            If _cdBanco <> value Then
                _cdBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdClienteBanco() As Int32
        Get
            Return _cdClienteBanco
        End Get

        Set(value As Int32)
            If _cdClienteBanco <> value Then
                _cdClienteBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdConBan() As Int32
        Get
            Return _cdConBan
        End Get

        Set(value As Int32)
            If _cdConBan <> value Then
                _cdConBan = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdConta() As Int32
        Get
            Return _cdConta
        End Get

        Set(value As Int32)
            If _cdConta <> value Then
                _cdConta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdContaCMC7() As String
        Get
            Return _cdContaCMC7
        End Get

        Set(value As String)
            ' VB string <> treats Nothing and an empty string as equal, so switching between them
            ' neither flags a change nor replaces a stored Nothing.
            If _cdContaCMC7 <> value Then
                _cdContaCMC7 = value
                _icFoiAtualizado = True
            End If

        End Set
    End Property

    Public Property CdContaGerencialAtivo() As Int32
        Get
            Return _cdContaGerencialAtivo
        End Get

        Set(value As Int32)
            If _cdContaGerencialAtivo <> value Then
                _cdContaGerencialAtivo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Int32
        Get
            Return _cdPessoaUsuaria
        End Get

        Set(value As Int32)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTelefone() As String
        Get
            Return _cdTelefone
        End Get

        Set(value As String)
            If _cdTelefone <> value Then
                _cdTelefone = value
                _icFoiAtualizado = True
            End If

        End Set
    End Property

    Public Property DvAgencia() As String
        Get
            Return _dvAgencia
        End Get

        Set(value As String)
            If _dvAgencia <> value Then
                _dvAgencia = value
                _icFoiAtualizado = True
            End If

        End Set
    End Property

    Public Property DvConta() As String
        Get
            Return _dvConta
        End Get

        Set(value As String)
            If _dvConta <> value Then
                _dvConta = value
                _icFoiAtualizado = True
            End If

        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get

        Set(value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmCorrentista() As String
        Get
            Return _nmCorrentista
        End Get

        Set(value As String)
            If _nmCorrentista <> value Then
                _nmCorrentista = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmGerente() As String
        Get
            Return _nmGerente
        End Get

        Set(value As String)
            If _nmGerente <> value Then
                _nmGerente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlLimiteChequeEsp() As Decimal
        Get
            Return _vlLimiteChequeEsp
        End Get

        Set(value As Decimal)
            If _vlLimiteChequeEsp <> value Then
                _vlLimiteChequeEsp = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmBanco() As String
        Get
            Return _nmBanco
        End Get

        Set(value As String)
            If _nmBanco <> value Then
                _nmBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsConta() As String
        Get
            Return _dsConta
        End Get

        Set(value As String)
            If _dsConta <> value Then
                _dsConta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsContaCorrentista() As String
        Get
            Return _dsContaCorrentista
        End Get

        Set(value As String)
            If _dsContaCorrentista <> value Then
                _dsContaCorrentista = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcUtilizaChequeTroco() As Boolean
        Get
            Return _icUtilizaChequeTroco
        End Get

        Set(value As Boolean)
            If _icUtilizaChequeTroco <> value Then
                _icUtilizaChequeTroco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsConvenioNoBanco() As String
        Get
            Return _dsConvenioNoBanco
        End Get

        Set(value As String)
            If _dsConvenioNoBanco <> value Then
                _dsConvenioNoBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlLancamentoCB() As Decimal
        Get
            Return _vlLancamentoCB
        End Get

        Set(value As Decimal)
            If _vlLancamentoCB <> value Then
                _vlLancamentoCB = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoReceita() As Integer
        Get
            Return _noReceita
        End Get

        Set(value As Integer)
            If _noReceita <> value Then
                _noReceita = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcUtilizaExtratoArquivoOFX() As Boolean
        Get
            Return _icUtilizaExtratoArquivoOFX
        End Get

        Set(value As Boolean)
            If _icUtilizaExtratoArquivoOFX <> value Then
                _icUtilizaExtratoArquivoOFX = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get

        Set(value As Int32)
            ' Assigned without the equality check or change flag, so loading a checksum never by
            ' itself marks the object as edited.
            _noCheckSum = value
        End Set
    End Property


    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property
    Public Property IcSincronizando As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property
    ''' <summary>
    ''' Database handle passed to every DAL call made by this object and shared with the copies made
    ''' by _clonarObjeto.
    ''' </summary>
    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados As BancoDeDados

        Get
            Return _BDados

        End Get

    End Property

    ''' <summary>
    ''' Resets the data fields to zero, empty or False by writing the backing fields directly. The
    ''' change flag, edit mode, synchronizing flag and BDados therefore keep their current values.
    ''' </summary>
    Public Sub Limpar()
        _cdAgencia = 0
        _cdBanco = 0
        _cdClienteBanco = 0
        _cdConBan = 0
        _cdConta = 0
        _cdContaCMC7 = String.Empty
        _cdContaGerencialAtivo = 0
        _cdPessoaUsuaria = 0
        _cdTelefone = String.Empty
        _dvAgencia = String.Empty
        _dvConta = String.Empty
        _icSincronizado = False
        _nmCorrentista = String.Empty
        _nmGerente = String.Empty
        _vlLimiteChequeEsp = 0
        _nmBanco = String.Empty
        _dsConta = String.Empty
        _dsConvenioNoBanco = String.Empty
        _icUtilizaChequeTroco = False
        _dsContaCorrentista = String.Empty
        _noReceita = 0
        _vlLancamentoCB = 0
        _icUtilizaExtratoArquivoOFX = False
        _noCheckSum = 0

    End Sub
#End Region
    ''' <summary>
    ''' Set by any setter that changes a value and cleared only at the end of a successful
    ''' _consultar. FoiAtualizado exposes it so callers can tell whether edits were made since the
    ''' last load.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Int32
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Replaces the BancoDeDados used by all later data calls. A copy made afterwards by
    ''' _clonarObjeto takes whichever one is current.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    ''' <summary>
    ''' Friend, so instances are created only inside this assembly. Each instance starts bound to
    ''' the given BancoDeDados with the change flag False.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados

    End Sub
#Region "Funções de Banco"
    ''' <summary>
    ''' Loads the record identified by agency, bank, account and user code. All four must be
    ''' non-zero, or a plain Exception naming the missing one is thrown before the DAL is reached.
    ''' </summary>
    Friend Sub _consultar()

        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ConBan, não foi informado o código CdPessoaUsuaria para pesquisa")
        End If

        If CdAgencia = 0 Then
            Throw New Exception("Erro na consulta da ConBan, não foi informado o código CdAgencia para pesquisa")
        End If

        If CdBanco = 0 Then
            Throw New Exception("Erro na consulta da ConBan, não foi informado o código CdBanco para pesquisa")
        End If

        If CdConta = 0 Then
            Throw New Exception("Erro na consulta da ConBan, não foi informado o código CdConta para pesquisa")
        End If

        ' A fresh DAL is fabricated for each operation; the object keeps no DAL of its own.
        Dim dal As IConBanDAL = FabricaDeDados.FabricarConBanDAL()
        Dim DR As DbDataReader = Nothing
        Try
            ' Only the four key values come from this object. The remaining filter arguments are
            ' passed as zero, empty or -1, and only the first returned row is read.
            DR = dal._consultar(BDados, CdAgencia, CdBanco, 0, 0, CdConta, String.Empty, CdPessoaUsuaria, String.Empty, String.Empty, -1)

            ' When no row matches, every property keeps its previous value and no error is raised;
            ' the change flag is still cleared below.
            If DR.Read() = True Then
                If Not (DR("Cd_Agencia") Is DBNull.Value) Then
                    CdAgencia = DR("Cd_Agencia")
                Else
                    ' Nothing assigned to an Int32 property becomes 0, so a null key column reads
                    ' as the same 0 that the guards above reject.
                    CdAgencia = Nothing
                End If

                If Not (DR("Cd_Banco") Is DBNull.Value) Then
                    CdBanco = DR("Cd_Banco")
                Else
                    CdBanco = Nothing
                End If

                If Not (DR("Cd_ClienteBanco") Is DBNull.Value) Then
                    CdClienteBanco = DR("Cd_ClienteBanco")
                Else
                    CdClienteBanco = Nothing
                End If

                If Not (DR("Cd_ConBan") Is DBNull.Value) Then
                    CdConBan = DR("Cd_ConBan")
                Else
                    CdConBan = Nothing
                End If

                If Not (DR("Cd_Conta") Is DBNull.Value) Then
                    CdConta = DR("Cd_Conta")
                Else
                    CdConta = Nothing
                End If

                If Not (DR("Cd_ContaCMC7") Is DBNull.Value) Then
                    CdContaCMC7 = DR("Cd_ContaCMC7")
                Else
                    CdContaCMC7 = String.Empty
                End If

                If Not (DR("Cd_ContaGerencialAtivo") Is DBNull.Value) Then
                    CdContaGerencialAtivo = DR("Cd_ContaGerencialAtivo")
                Else
                    CdContaGerencialAtivo = Nothing
                End If

                If Not (DR("Cd_PessoaUsuaria") Is DBNull.Value) Then
                    CdPessoaUsuaria = DR("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = Nothing
                End If

                If Not (DR("Cd_Telefone") Is DBNull.Value) Then
                    CdTelefone = DR("Cd_Telefone")
                Else
                    CdTelefone = String.Empty
                End If

                If Not (DR("Dv_Agencia") Is DBNull.Value) Then
                    DvAgencia = DR("Dv_Agencia")
                Else
                    DvAgencia = String.Empty
                End If

                If Not (DR("Dv_Conta") Is DBNull.Value) Then
                    DvConta = DR("Dv_Conta")
                Else
                    DvConta = String.Empty
                End If

                If Not (DR("Ic_Sincronizado") Is DBNull.Value) Then
                    IcSincronizado = DR("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If

                If Not (DR("Nm_Correntista") Is DBNull.Value) Then
                    NmCorrentista = DR("Nm_Correntista")
                Else
                    NmCorrentista = String.Empty
                End If

                If Not (DR("Nm_Gerente") Is DBNull.Value) Then
                    NmGerente = DR("Nm_Gerente")
                Else
                    NmGerente = String.Empty
                End If

                If Not (DR("Vl_LimiteChequeEsp") Is DBNull.Value) Then
                    VlLimiteChequeEsp = DR("Vl_LimiteChequeEsp")
                Else
                    VlLimiteChequeEsp = 0
                End If

                If Not (DR("Nm_Banco") Is DBNull.Value) Then
                    NmBanco = DR("Nm_Banco")
                Else
                    NmBanco = String.Empty
                End If

                If Not (DR("Ds_Conta") Is DBNull.Value) Then
                    DsConta = DR("Ds_Conta")
                Else
                    DsConta = String.Empty
                End If

                If Not (DR("Ic_UtilizaChequeTroco") Is DBNull.Value) Then
                    IcUtilizaChequeTroco = DR("Ic_UtilizaChequeTroco")
                Else
                    IcUtilizaChequeTroco = False
                End If

                If Not (DR("Ds_ConvenioNoBanco") Is DBNull.Value) Then
                    DsConvenioNoBanco = DR("Ds_ConvenioNoBanco")
                Else
                    DsConvenioNoBanco = String.Empty
                End If

                If Not (DR("Ds_ContaCorrentista") Is DBNull.Value) Then
                    DsContaCorrentista = DR("Ds_ContaCorrentista")
                Else
                    DsContaCorrentista = String.Empty
                End If

                If Not (DR("Ic_UtilizaExtratoArquivoOFX") Is DBNull.Value) Then
                    IcUtilizaExtratoArquivoOFX = DR("Ic_UtilizaExtratoArquivoOFX")
                Else
                    IcUtilizaExtratoArquivoOFX = False
                End If

                ' The stored checksum is kept here so that _validar can later detect whether the
                ' row changed after this load.
                If Not (DR("No_CheckSum") Is DBNull.Value) Then
                    NoCheckSum = DR("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If

            End If
            ' The setters above raise the flag while copying columns, so it is cleared after the
            ' copy to make a freshly loaded object read as unchanged. If a column conversion
            ' throws, this line is skipped and the flag stays as the setters left it.
            _icFoiAtualizado = False

        Catch excecao As Exception
            Throw excecao
        Finally
            ' The reader is closed whether the load succeeded or threw. DR stays Nothing if the
            ' DAL call itself failed, so the check avoids calling Close on nothing.
            If Not DR Is Nothing Then
                DR.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Chooses the write by NoEdicaoObjeto: Incluir always inserts, Alterar always updates, and any
    ''' other mode asks the DAL whether the four-key record exists.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                Dim dal As IConBanDAL = FabricaDeDados.FabricarConBanDAL()
                ' In this path NoEdicaoObjeto is not Alterar, so the update reached here runs
                ' _validar without the checksum comparison.
                If dal._existe(Me.BDados, Me.CdAgencia, Me.CdBanco, Me.CdConta, Me.CdPessoaUsuaria) Then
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
    ''' Takes a new CdConBan from the DAL only while it is still 0, and does so before validating. A
    ''' record that then fails validation keeps the identifier it was given.
    ''' </summary>
    Friend Function _incluir() As Integer

        Try
            Dim dal As IConBanDAL = FabricaDeDados.FabricarConBanDAL()
            If (Me.CdConBan = 0) Then
                Me.CdConBan = Me._consultarIdentificadorConBan(dal)
            End If
            Me._validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates first, so checksum and required-field errors stop the update before the stored row
    ''' is re-read. It then writes only when _registroFoiAlterado finds a difference.
    ''' </summary>
    Friend Function _alterar()

        Try
            Me._validar()
            Dim dal As IConBanDAL = FabricaDeDados.FabricarConBanDAL()
            If (Me._registroFoiAlterado()) Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the same four keys used for loading. No validation runs, and zero keys are passed
    ''' to the DAL as they are.
    ''' </summary>
    Friend Sub _excluir()

        Try

            Dim dal As IConBanDAL = FabricaDeDados.FabricarConBanDAL()
            dal._excluir(Me.BDados, Me.CdAgencia, Me.CdBanco, Me.CdConta, Me.CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Copies this object, reloads the copy from storage with the same keys, and reports a change
    ''' when any compared field differs. Example: if no row matches, the copy keeps every value it
    ''' was given, all compared fields match, and the result is False, so no update is sent. With
    ''' IcSincronizando set, zero keys get past _validar and make the copy's _consultar throw
    ''' instead.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim aConBan = Me._clonarObjeto()
        aConBan._consultar()
        Return Not Me._objetoEIgual(aConBan)
    End Function
    ''' <summary>
    ''' Copies the keys and every field that _objetoEIgual compares onto a new object that shares
    ''' BDados. NmBanco, DsConta, DsContaCorrentista, VlLancamentoCB, NoReceita, NoCheckSum and the
    ''' edit mode are left at their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As ConBanBO
        Dim aConBan As New ConBanBO(Me.BDados)
        With aConBan
            .CdAgencia = Me.CdAgencia
            .CdBanco = Me.CdBanco
            .CdClienteBanco = Me.CdClienteBanco
            .CdConBan = Me.CdConBan
            .CdConta = Me.CdConta
            .CdContaCMC7 = Me.CdContaCMC7
            .CdContaGerencialAtivo = Me.CdContaGerencialAtivo
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdTelefone = Me.CdTelefone
            .DvAgencia = Me.DvAgencia
            .DvConta = Me.DvConta
            .IcSincronizado = Me.IcSincronizado
            .NmCorrentista = Me.NmCorrentista
            .NmGerente = Me.NmGerente
            .VlLimiteChequeEsp = Me.VlLimiteChequeEsp
            .IcUtilizaChequeTroco = Me.IcUtilizaChequeTroco
            .DsConvenioNoBanco = Me.DsConvenioNoBanco
            .IcUtilizaExtratoArquivoOFX = Me.IcUtilizaExtratoArquivoOFX
        End With
        Return aConBan
    End Function
    ''' <summary>
    ''' Compares the fields one by one and returns False at the first difference. NmBanco, DsConta,
    ''' DsContaCorrentista, VlLancamentoCB, NoReceita and NoCheckSum are not compared, so an edit to
    ''' only those makes _alterar send nothing. String fields use VB comparison, where Nothing
    ''' equals an empty string.
    ''' </summary>
    Friend Function _objetoEIgual(ConBanBO As ConBanBO) As Boolean
        With ConBanBO
            If (.CdAgencia <> Me.CdAgencia) Then
                Return False
            ElseIf (.CdBanco <> Me.CdBanco) Then
                Return False
            ElseIf (.CdClienteBanco <> Me.CdClienteBanco) Then
                Return False
            ElseIf (.CdConBan <> Me.CdConBan) Then
                Return False
            ElseIf (.CdConta <> Me.CdConta) Then
                Return False
            ElseIf (.CdContaCMC7 <> Me.CdContaCMC7) Then
                Return False
            ElseIf (.CdContaGerencialAtivo <> Me.CdContaGerencialAtivo) Then
                Return False
            ElseIf (.CdPessoaUsuaria <> Me.CdPessoaUsuaria) Then
                Return False
            ElseIf (.CdTelefone <> Me.CdTelefone) Then
                Return False
            ElseIf (.DvAgencia <> Me.DvAgencia) Then
                Return False
            ElseIf (.DvConta <> Me.DvConta) Then
                Return False
            ElseIf (.IcSincronizado <> Me.IcSincronizado) Then
                Return False
            ElseIf (.NmCorrentista <> Me.NmCorrentista) Then
                Return False
            ElseIf (.NmGerente <> Me.NmGerente) Then
                Return False
            ElseIf (.VlLimiteChequeEsp <> Me.VlLimiteChequeEsp) Then
                Return False
            ElseIf (.icUtilizaChequeTroco <> Me.icUtilizaChequeTroco) Then
                Return False
            ElseIf (.DsConvenioNoBanco <> Me.DsConvenioNoBanco) Then
                Return False
            ElseIf (.icUtilizaExtratoArquivoOFX <> Me.icUtilizaExtratoArquivoOFX) Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

    ''' <summary>
    ''' Asks the DAL for the identifier to give a new record. The DAL is passed in so that _incluir
    ''' uses the same instance for the identifier and the insert.
    ''' </summary>
    Private Function _consultarIdentificadorConBan(ByRef dal As IConBanDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Collects every failure into one list before throwing, so the caller gets all problems at
    ''' once in a single ErroValidacaoException rather than only the first.
    ''' </summary>
    Private Sub _validar()
        Dim dal As IConBanDAL = FabricaDeDados.FabricarConBanDAL()
        Dim listaExcessoes As New List(Of ExceptionValidacaoVO)

        Dim temExcessao As Boolean = False
        Dim picNoCheckSum As Integer

        ' Synchronization writes bypass every check below, including the checksum and required
        ' fields.
        If Me.IcSincronizando Then
            Return
        End If

        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then

            ' Reads the checksum currently stored for the four keys. A mismatch with the one
            ' loaded into this object means the row was changed after this copy was read, and the
            ' update is refused.
            picNoCheckSum = dal._obterNoCheckSum(Me.BDados, Me.CdAgencia, Me.CdBanco, Me.CdConta, Me.CdPessoaUsuaria)

            If (picNoCheckSum <> Me.NoCheckSum) Then
                ' Reported under the CdAgencia key even though it concerns the checksum, so
                ' callers that map errors to fields will show it against the agency.
                listaExcessoes.Add(New ExceptionValidacaoVO("CdAgencia", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                temExcessao = True
            End If

        End If

        If Me.CdPessoaUsuaria = 0 Then
            listaExcessoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria"))
            temExcessao = True
        End If

        If Me.CdBanco = 0 Then
            listaExcessoes.Add(New ExceptionValidacaoVO("CdBanco", "Obrigatório"))
            temExcessao = True
        End If


        If Me.CdAgencia = 0 Then
            listaExcessoes.Add(New ExceptionValidacaoVO("CdAgencia", "Obrigatório"))
            temExcessao = True
        End If

        If Me.CdConta = 0 Then
            listaExcessoes.Add(New ExceptionValidacaoVO("CdConta", "Obrigatório"))
            temExcessao = True
        End If


        ' Because VB string equality treats Nothing as empty, a name that was never set is also
        ' reported here.
        If Me.NmCorrentista = String.Empty Then
            listaExcessoes.Add(New ExceptionValidacaoVO("NmCorrentista", "Obrigatório"))
            temExcessao = True
        End If

        If (temExcessao) Then
            ' Example: with CdBanco 0 and an empty NmCorrentista, two entries are added and the
            ' message reads "Erro na validação da ConBan 0".
            Throw New ErroValidacaoException(String.Format("Erro na validação da ConBan {0}", Me.CdBanco.ToString), Nothing, listaExcessoes)
        End If
    End Sub
    ''' <summary>
    ''' Passes the given user, bank, agency, account and base date straight to the DAL, together
    ''' with this object's BDados, and returns whatever the DAL returns. The instance's own key
    ''' properties are not used.
    ''' </summary>
    Friend Function _AtualizaSaldoConBan(CdPessoaUsuaria As Integer,
                                                 cdBanco As Int32,
                                                 cdAgencia As Int32,
                                                 CdConta As Int32,
                                                 DtBaseAtualizacaoSaldo As DateTime)

        Dim dal As IConBanDAL = FabricaDeDados.FabricarConBanDAL()

        Return dal._AtualizaSaldoConBan(Me.BDados, CdPessoaUsuaria, cdBanco, cdAgencia, CdConta, DtBaseAtualizacaoSaldo)

    End Function
#End Region

End Class
