' Keeps one RecebimentoFiscal record in memory, keyed by CdPessoaUsuaria and NoRecebimentoFiscal,
' and moves it to and from the database through an IRecebimentoFiscalDAL that FabricaDeDados
' builds anew for each operation. Property setters raise a shared change flag only when a value
' actually differs, and _consultar clears that flag after loading a row. _salvar picks insert or
' update from NoEdicaoObjeto and falls back to an existence check. Updates first run _validar,
' which rejects a stale NoCheckSum, and then write only when _registroFoiAlterado finds that the
' stored row differs from memory. Both key fields must be set before _consultar, _excluir or an
' update, and every data call receives the BancoDeDados given to the constructor or to
' DefinirBDados.
Imports System
Imports System.Collections.Generic
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum
Public Class RecebimentoFiscalBO
    Private _conexao As DbConnection

    Private _cdAgenciaRec As Int32
    Private _cdBancoRec As Int32
    Private _cdCgcCpf0 As String
    Private _cdCgcCpf1 As String
    Private _cdCmc7Rec As String
    Private _cdContaRec As String
    Private _cdPessoaUsuaria As Int32
    Private _cdTipo0 As Byte
    Private _cdTipo1 As Byte
    Private _cdTipoRecebimento As Byte
    Private _dtLancamento As DateTime
    Private _dtRecebimento As DateTime
    Private _icSincronizado As Boolean
    Private _nmIdDocumentoRec As String
    ''' <summary>
    ''' NoAtualizacao and NoBDFezAtualizacao are loaded and cloned but left out of _objetoEIgual, so
    ''' a difference in them alone never triggers an update.
    ''' </summary>
    Private _noAtualizacao As Int32
    ''' <summary>
    ''' Empty value is -1, not 0, both in Limpar and when the column is DBNull in _consultar.
    ''' </summary>
    Private _noBDFezAtualizacao As Int32
    Private _noRecebimentoFiscal As Int32
    Private _tpOperacao As Byte
    Private _txMoraRec As Decimal
    Private _vlAmortizacao As Decimal
    Private _vlJurosRec As Decimal
    Private _vlRecebimento As Decimal
    ''' <summary>
    ''' Row version read from storage; _validar compares it with the stored value before an update,
    ''' so it must come from the last _consultar.
    ''' </summary>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Selects the save path in _salvar and whether _validar checks the checksum.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' While True, _validar returns at once, so the checksum check is skipped.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados

#Region "Propriedade "
    ''' <summary>
    ''' Every data property below follows one pattern: the setter assigns and sets _icFoiAtualizado
    ''' only when the new value differs, so assigning the same value leaves the flag untouched.
    ''' </summary>
    Public Property CdAgenciaRec() As Int32
        Set(ByVal valor As Int32)
            If _cdAgenciaRec <> valor Then
                _cdAgenciaRec = valor
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _cdAgenciaRec
        End Get
    End Property
    Public Property CdBancoRec() As Int32
        Set(ByVal valor As Int32)
            If _cdBancoRec <> valor Then
                _cdBancoRec = valor
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _cdBancoRec
        End Get
    End Property
    Public Property CdCgcCpf0() As String
        Set(ByVal valor As String)
            ' VB string <> treats Nothing and String.Empty as equal, so replacing a Nothing field
            ' with "" does not set the change flag.
            If _cdCgcCpf0 <> valor Then
                _cdCgcCpf0 = valor
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _cdCgcCpf0
        End Get
    End Property
    Public Property CdCgcCpf1() As String
        Set(ByVal valor As String)
            If _cdCgcCpf1 <> valor Then
                _cdCgcCpf1 = valor
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _cdCgcCpf1
        End Get
    End Property
    Public Property CdCmc7Rec() As String
        Set(ByVal valor As String)
            If _cdCmc7Rec <> valor Then
                _cdCmc7Rec = valor
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _cdCmc7Rec
        End Get
    End Property
    Public Property CdContaRec() As String
        Set(ByVal valor As String)
            If _cdContaRec <> valor Then
                _cdContaRec = valor
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _cdContaRec
        End Get
    End Property
    Public Property CdPessoaUsuaria() As Int32
        Set(ByVal valor As Int32)
            If _cdPessoaUsuaria <> valor Then
                _cdPessoaUsuaria = valor
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _cdPessoaUsuaria
        End Get
    End Property
    Public Property CdTipo0() As Byte
        Set(ByVal valor As Byte)
            If _cdTipo0 <> valor Then
                _cdTipo0 = valor
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _cdTipo0
        End Get
    End Property
    Public Property CdTipo1() As Byte
        Set(ByVal valor As Byte)
            If _cdTipo1 <> valor Then
                _cdTipo1 = valor
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _cdTipo1
        End Get
    End Property
    Public Property CdTipoRecebimento() As Byte
        Set(ByVal valor As Byte)
            If _cdTipoRecebimento <> valor Then
                _cdTipoRecebimento = valor
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _cdTipoRecebimento
        End Get
    End Property
    Public Property DtLancamento() As DateTime
        Set(ByVal valor As DateTime)
            If _dtLancamento <> valor Then
                _dtLancamento = valor
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _dtLancamento
        End Get
    End Property
    Public Property DtRecebimento() As DateTime
        Set(ByVal valor As DateTime)
            If _dtRecebimento <> valor Then
                _dtRecebimento = valor
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _dtRecebimento
        End Get
    End Property
    ''' <summary>
    ''' IcSincronizado is a stored column and is change-tracked, unlike IcSincronizando further
    ''' down, which only controls validation in memory.
    ''' </summary>
    Public Property IcSincronizado() As Boolean
        Set(ByVal valor As Boolean)
            If _icSincronizado <> valor Then
                _icSincronizado = valor
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _icSincronizado
        End Get
    End Property
    Public Property NmIdDocumentoRec() As String
        Set(ByVal valor As String)
            If _nmIdDocumentoRec <> valor Then
                _nmIdDocumentoRec = valor
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _nmIdDocumentoRec
        End Get
    End Property
    Public Property NoAtualizacao() As Int32
        Set(ByVal valor As Int32)
            If _noAtualizacao <> valor Then
                _noAtualizacao = valor
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _noAtualizacao
        End Get
    End Property
    Public Property NoBDFezAtualizacao() As Int32
        Set(ByVal valor As Int32)
            If _noBDFezAtualizacao <> valor Then
                _noBDFezAtualizacao = valor
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _noBDFezAtualizacao
        End Get
    End Property
    Public Property NoRecebimentoFiscal() As Int32
        Set(ByVal valor As Int32)
            If _noRecebimentoFiscal <> valor Then
                _noRecebimentoFiscal = valor
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _noRecebimentoFiscal
        End Get
    End Property
    Public Property TpOperacao() As Byte
        Set(ByVal valor As Byte)
            If _tpOperacao <> valor Then
                _tpOperacao = valor
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _tpOperacao
        End Get
    End Property
    Public Property TxMoraRec() As Decimal
        Set(ByVal valor As Decimal)
            If _txMoraRec <> valor Then
                _txMoraRec = valor
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _txMoraRec
        End Get
    End Property
    Public Property VlAmortizacao() As Decimal
        Set(ByVal valor As Decimal)
            If _vlAmortizacao <> valor Then
                _vlAmortizacao = valor
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _vlAmortizacao
        End Get
    End Property
    Public Property VlJurosRec() As Decimal
        Set(ByVal valor As Decimal)
            If _vlJurosRec <> valor Then
                _vlJurosRec = valor
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _vlJurosRec
        End Get
    End Property
    Public Property VlRecebimento() As Decimal
        Set(ByVal valor As Decimal)
            If _vlRecebimento <> valor Then
                _vlRecebimento = valor
                _icFoiAtualizado = True
            End If
        End Set
        Get
            Return _vlRecebimento
        End Get
    End Property

    ''' <summary>
    ''' This setter and the next two assign directly and never set _icFoiAtualizado, so changing
    ''' them does not mark the record as changed.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(value As Int32)
            _noCheckSum = value
        End Set
    End Property
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    ''' <summary>
    ''' Read-only here; DefinirBDados is the only way to replace the connection holder after
    ''' construction.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property


#End Region

    ''' <summary>
    ''' Resets every stored field to its empty value by writing the fields directly, so
    ''' _icFoiAtualizado keeps whatever value it had; NoEdicaoObjeto, IcSincronizando and BDados are
    ''' not reset.
    ''' </summary>
    Public Sub Limpar()
        _cdAgenciaRec = 0
        _cdBancoRec = 0
        _cdCgcCpf0 = String.Empty
        _cdCgcCpf1 = String.Empty
        _cdCmc7Rec = String.Empty
        _cdContaRec = String.Empty
        _cdPessoaUsuaria = 0
        _cdTipo0 = 0
        _cdTipo1 = 0
        _cdTipoRecebimento = 0
        _dtLancamento = DateTime.MinValue
        _dtRecebimento = DateTime.MinValue
        _icSincronizado = False
        _nmIdDocumentoRec = String.Empty
        _noAtualizacao = 0
        _noBDFezAtualizacao = -1
        _noRecebimentoFiscal = 0
        _tpOperacao = 0
        _txMoraRec = 0D
        _vlAmortizacao = 0D
        _vlJurosRec = 0D
        _vlRecebimento = 0D
        _noCheckSum = 0
    End Sub
    ''' <summary>
    ''' Shared change flag for all tracked setters; it is cleared only at the end of _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean


#Region "Constructors"
    ''' <summary>
    ''' Friend, so instances can be created only inside this assembly; the given BancoDeDados is
    ''' passed to every DAL call this object makes.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

    ''' <summary>
    ''' True once any tracked setter stored a different value since the last _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#Region "Métodos da classe "
    ''' <summary>
    ''' Loads the row for the current key pair into this object through the property setters,
    ''' turning each DBNull column into the same empty value that Limpar uses.
    ''' </summary>
    Friend Sub _consultar()
        ' A zero in either key part counts as "not informed"; for example, CdPessoaUsuaria = 5
        ' with NoRecebimentoFiscal = 0 throws before any database access.
        If Me.CdPessoaUsuaria = 0 OrElse Me.NoRecebimentoFiscal = 0 Then Throw New Exception("Erro na consulta da RecebimentoFiscal, não foi informado o código para pesquisa")
        Dim dal As IRecebimentoFiscalDAL = FabricaDeDados.FabricarRecebimentoFiscalDAL()
        Dim reader As DbDataReader = Nothing
        Try
            ' The DAL returns an open reader; it is closed in the Finally block whatever happens
            ' here.
            reader = dal._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.NoRecebimentoFiscal)
            ' Only the first row is read. If there is none, every property keeps its current
            ' value, although the change flag is still cleared below.
            If reader.Read() Then
                If Not reader("Cd_AgenciaRec") Is DBNull.Value Then
                    ' The column's Object value is converted implicitly to the property type, so a
                    ' column whose type does not fit raises an exception here.
                    Me.CdAgenciaRec = reader("Cd_AgenciaRec")
                Else
                    Me.CdAgenciaRec = CType(Nothing, Int32)
                End If
                If Not reader("Cd_BancoRec") Is DBNull.Value Then
                    Me.CdBancoRec = reader("Cd_BancoRec")
                Else
                    Me.CdBancoRec = CType(Nothing, Int32)
                End If
                If Not reader("Cd_CgcCpf0") Is DBNull.Value Then
                    Me.CdCgcCpf0 = reader("Cd_CgcCpf0")
                Else
                    Me.CdCgcCpf0 = String.Empty
                End If
                If Not reader("Cd_CgcCpf1") Is DBNull.Value Then
                    Me.CdCgcCpf1 = reader("Cd_CgcCpf1")
                Else
                    Me.CdCgcCpf1 = String.Empty
                End If
                If Not reader("Cd_Cmc7Rec") Is DBNull.Value Then
                    Me.CdCmc7Rec = reader("Cd_Cmc7Rec")
                Else
                    Me.CdCmc7Rec = String.Empty
                End If
                If Not reader("Cd_ContaRec") Is DBNull.Value Then
                    Me.CdContaRec = reader("Cd_ContaRec")
                Else
                    Me.CdContaRec = String.Empty
                End If
                If Not reader("Cd_PessoaUsuaria") Is DBNull.Value Then
                    ' The key fields are overwritten from the row too, which is what lets a clone
                    ' loaded by _registroFoiAlterado hold the stored copy in full.
                    Me.CdPessoaUsuaria = reader("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = CType(Nothing, Int32)
                End If
                If Not reader("Cd_Tipo0") Is DBNull.Value Then
                    Me.CdTipo0 = reader("Cd_Tipo0")
                Else
                    Me.CdTipo0 = CType(Nothing, Byte)
                End If
                If Not reader("Cd_Tipo1") Is DBNull.Value Then
                    Me.CdTipo1 = reader("Cd_Tipo1")
                Else
                    Me.CdTipo1 = CType(Nothing, Byte)
                End If
                If Not reader("Cd_TipoRecebimento") Is DBNull.Value Then
                    Me.CdTipoRecebimento = reader("Cd_TipoRecebimento")
                Else
                    Me.CdTipoRecebimento = CType(Nothing, Byte)
                End If
                If Not reader("Dt_Lancamento") Is DBNull.Value Then
                    Me.DtLancamento = reader("Dt_Lancamento")
                Else
                    ' CType(Nothing, DateTime) yields DateTime.MinValue, the same empty date
                    ' Limpar sets.
                    Me.DtLancamento = CType(Nothing, DateTime)
                End If
                If Not reader("Dt_Recebimento") Is DBNull.Value Then
                    Me.DtRecebimento = reader("Dt_Recebimento")
                Else
                    Me.DtRecebimento = CType(Nothing, DateTime)
                End If
                If Not reader("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = reader("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = CType(Nothing, Boolean)
                End If
                If Not reader("Nm_IdDocumentoRec") Is DBNull.Value Then
                    Me.NmIdDocumentoRec = reader("Nm_IdDocumentoRec")
                Else
                    Me.NmIdDocumentoRec = String.Empty
                End If
                If Not reader("No_Atualizacao") Is DBNull.Value Then
                    Me.NoAtualizacao = reader("No_Atualizacao")
                Else
                    Me.NoAtualizacao = CType(Nothing, Int32)
                End If
                If Not reader("No_BDFezAtualizacao") Is DBNull.Value Then
                    Me.NoBDFezAtualizacao = reader("No_BDFezAtualizacao")
                Else
                    ' Matches the -1 empty value Limpar uses for this field rather than 0.
                    Me.NoBDFezAtualizacao = -1
                End If
                If Not reader("No_RecebimentoFiscal") Is DBNull.Value Then
                    Me.NoRecebimentoFiscal = reader("No_RecebimentoFiscal")
                Else
                    Me.NoRecebimentoFiscal = CType(Nothing, Int32)
                End If
                If Not reader("Tp_Operacao") Is DBNull.Value Then
                    Me.TpOperacao = reader("Tp_Operacao")
                Else
                    Me.TpOperacao = CType(Nothing, Byte)
                End If
                If Not reader("Tx_MoraRec") Is DBNull.Value Then
                    Me.TxMoraRec = reader("Tx_MoraRec")
                Else
                    Me.TxMoraRec = CType(Nothing, Decimal)
                End If
                If Not reader("Vl_Amortizacao") Is DBNull.Value Then
                    Me.VlAmortizacao = reader("Vl_Amortizacao")
                Else
                    Me.VlAmortizacao = CType(Nothing, Decimal)
                End If
                If Not reader("Vl_JurosRec") Is DBNull.Value Then
                    Me.VlJurosRec = reader("Vl_JurosRec")
                Else
                    Me.VlJurosRec = CType(Nothing, Decimal)
                End If
                If Not reader("Vl_Recebimento") Is DBNull.Value Then
                    Me.VlRecebimento = reader("Vl_Recebimento")
                Else
                    Me.VlRecebimento = CType(Nothing, Decimal)
                End If
                If Not reader("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = reader("No_CheckSum")
                Else
                    ' Nothing assigned to Int32 becomes 0.
                    Me.NoCheckSum = Nothing
                End If
            End If
            ' Runs even when no row was found, so after a load FoiAtualizado reports only changes
            ' made after this call.
            Me._icFoiAtualizado = False
        Catch excecao As Exception
            Throw excecao
        Finally
            ' Closing here releases the reader whether the load succeeded or threw.
            If (reader IsNot Nothing) Then
                reader.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Dispatches to _incluir or _alterar from NoEdicaoObjeto; any other mode lets the existence of
    ''' the key pair in storage decide.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.TE_INCLUSAO Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.TE_ALTERACAO Then
                _alterar()
            Else
                ' In this fallback path NoEdicaoObjeto is not TE_ALTERACAO, so the _alterar it may
                ' call runs _validar without the checksum comparison.
                Dim dal As IRecebimentoFiscalDAL = FabricaDeDados.FabricarRecebimentoFiscalDAL()
                If dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.NoRecebimentoFiscal) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub
    ''' <summary>
    ''' Validates and then hands the whole object to the DAL for insertion; no value is assigned to
    ''' the function's Int32 result.
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim dal As IRecebimentoFiscalDAL = FabricaDeDados.FabricarRecebimentoFiscalDAL()
            ' In inclusion mode _validar adds no error unless the mode is TE_ALTERACAO, so this
            ' call only matters when the mode was set otherwise.
            _validar()
            dal._incluir(Me.BDados, Me)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function
    ''' <summary>
    ''' Validates first, so a stale checksum throws even if nothing changed, and then writes only
    ''' when the stored row differs.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim dal As IRecebimentoFiscalDAL = FabricaDeDados.FabricarRecebimentoFiscalDAL()
            '-- Condição para que caso não haja nada para alterar, não dispare a rotina de alteração.
            If (_registroFoiAlterado()) Then
                ' Example: VlRecebimento was 100 when loaded and is now 150; the clone reloads
                ' 100, the comparison fails, and the DAL update runs.
                dal._alterar(Me.BDados, Me)
            End If
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function
    ''' <summary>
    ''' Deletes by the key pair alone; no validation or checksum comparison is done.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As IRecebimentoFiscalDAL = FabricaDeDados.FabricarRecebimentoFiscalDAL()
            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.NoRecebimentoFiscal)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Sub


    ''' <summary>
    ''' Decides whether an update is needed by comparing memory with a fresh read of the stored row,
    ''' not by using the _icFoiAtualizado flag.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' A copy is loaded instead of this object so that the pending in-memory values are not
        ' overwritten by _consultar.
        Dim objeto As RecebimentoFiscalBO = _clonarObjeto()
        ' Throws if either key part is 0. If no row exists, the clone keeps the copied values, so
        ' the comparison finds them equal and no update is made.
        objeto._consultar()
        ' True means at least one compared field differs from storage.
        Return Not _objetoEIgual(objeto)
    End Function


    ''' <summary>
    ''' Copies the stored-data properties and BDados into a new instance; NoCheckSum, NoEdicaoObjeto
    ''' and IcSincronizando are not copied, so the clone has default values for them.
    ''' </summary>
    Friend Function _clonarObjeto() As RecebimentoFiscalBO
        Dim novoObjeto As RecebimentoFiscalBO
        novoObjeto = New RecebimentoFiscalBO(Me.BDados)
        ' The copy goes through the setters, so the clone's own change flag ends True whenever any
        ' copied value is non-default.
        With novoObjeto
            .CdAgenciaRec = CdAgenciaRec
            .CdBancoRec = CdBancoRec
            .CdCgcCpf0 = CdCgcCpf0
            .CdCgcCpf1 = CdCgcCpf1
            .CdCmc7Rec = CdCmc7Rec
            .CdContaRec = CdContaRec
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdTipo0 = CdTipo0
            .CdTipo1 = CdTipo1
            .CdTipoRecebimento = CdTipoRecebimento
            .DtLancamento = DtLancamento
            .DtRecebimento = DtRecebimento
            .IcSincronizado = IcSincronizado
            .NmIdDocumentoRec = NmIdDocumentoRec
            .NoAtualizacao = NoAtualizacao
            .NoBDFezAtualizacao = NoBDFezAtualizacao
            .NoRecebimentoFiscal = NoRecebimentoFiscal
            .TpOperacao = TpOperacao
            .TxMoraRec = TxMoraRec
            .VlAmortizacao = VlAmortizacao
            .VlJurosRec = VlJurosRec
            .VlRecebimento = VlRecebimento
        End With
        Return novoObjeto
    End Function
    ''' <summary>
    ''' Field-by-field equality that stops at the first difference; NoAtualizacao,
    ''' NoBDFezAtualizacao and NoCheckSum are not compared.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal RecebimentoFiscalBO As RecebimentoFiscalBO) As Boolean
        Dim objeto As RecebimentoFiscalBO
        objeto = RecebimentoFiscalBO
        ' Each date, decimal and string is compared by value, and for strings Nothing equals ""
        ' under VB rules.
        If objeto.CdAgenciaRec <> Me.CdAgenciaRec Then Return False
        If objeto.CdBancoRec <> Me.CdBancoRec Then Return False
        If objeto.CdCgcCpf0 <> Me.CdCgcCpf0 Then Return False
        If objeto.CdCgcCpf1 <> Me.CdCgcCpf1 Then Return False
        If objeto.CdCmc7Rec <> Me.CdCmc7Rec Then Return False
        If objeto.CdContaRec <> Me.CdContaRec Then Return False
        If objeto.CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
        If objeto.CdTipo0 <> Me.CdTipo0 Then Return False
        If objeto.CdTipo1 <> Me.CdTipo1 Then Return False
        If objeto.CdTipoRecebimento <> Me.CdTipoRecebimento Then Return False
        If objeto.DtLancamento <> Me.DtLancamento Then Return False
        If objeto.DtRecebimento <> Me.DtRecebimento Then Return False
        If objeto.IcSincronizado <> Me.IcSincronizado Then Return False
        If objeto.NmIdDocumentoRec <> Me.NmIdDocumentoRec Then Return False
        If objeto.NoRecebimentoFiscal <> Me.NoRecebimentoFiscal Then Return False
        If objeto.TpOperacao <> Me.TpOperacao Then Return False
        If objeto.TxMoraRec <> Me.TxMoraRec Then Return False
        If objeto.VlAmortizacao <> Me.VlAmortizacao Then Return False
        If objeto.VlJurosRec <> Me.VlJurosRec Then Return False
        If objeto.VlRecebimento <> Me.VlRecebimento Then Return False
        ' Clears only the local reference; the argument object itself is left unchanged.
        objeto = Nothing
        Return True
    End Function
    ''' <summary>
    ''' Returns whatever identifier the DAL's _consultarIdentificador yields for this BancoDeDados;
    ''' nothing in this class calls it.
    ''' </summary>
    Private Function _consultarIdentificadorRecebimentoFiscal(ByRef dal As IRecebimentoFiscalDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function
    ''' <summary>
    ''' Collects validation failures in a list and throws one ErroValidacaoException carrying all of
    ''' them; at present the stale-checksum rule is the only rule checked.
    ''' </summary>
    Private Sub _validar()
        Dim dal As IRecebimentoFiscalDAL = FabricaDeDados.FabricarRecebimentoFiscalDAL()
        Dim errosValidacao As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim erroNaValidacao As Boolean = False
        Dim checkSumAtual As Int32
        ' Returns before the DAL is consulted, so data written while IcSincronizando is set
        ' bypasses the checksum comparison.
        If Me.IcSincronizando Then
            Exit Sub
        End If

        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.TE_ALTERACAO Then
            ' Reads the checksum stored now for the key pair, to detect whether another save
            ' happened since this object was loaded.
            checkSumAtual = dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.NoRecebimentoFiscal)
            ' Example: the object was loaded with NoCheckSum 7, another save changed the stored
            ' value to 8, and the mismatch makes this update fail.
            If checkSumAtual <> Me.NoCheckSum Then
                errosValidacao.Add(New ExceptionValidacaoVO("CdRecebimentoFiscal", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erroNaValidacao = True
            End If
        End If
        If erroNaValidacao Then
            ' The message is built from CdPessoaUsuaria and the inner exception is Nothing; the
            ' detailed reasons travel in errosValidacao.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaUsuaria.ToString), Nothing, errosValidacao)
        End If

    End Sub
#End Region

End Class' Fim da classe pública RecebimentoFiscal
