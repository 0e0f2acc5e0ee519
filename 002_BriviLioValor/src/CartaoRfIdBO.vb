' Represents one RFID card record, identified by the pair CdPessoaUsuaria and
' DsIdentificadorCartao, and moves it between memory and the database through a DAL obtained from
' FabricaDeDados. Most property setters raise a dirty flag only when the value really changes, and
' loading clears that flag afterwards. Saving picks an insert or an update from NoEdicaoObjeto;
' when that is neither mode, it asks the DAL whether the key pair already exists. Updates are
' validated first, including a checksum match against the stored row. The write only happens when
' a freshly loaded copy of the stored record differs from this object.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common

Public Class CartaoRfIdBO
Private _cdPessoa As Integer
Private _cdVeiculo As String
Private _cdFuncionario As Integer
Private _cdPessoaUsuaria As Integer
Private _dsEtiqueta As String
Private _dsIdentificadorCartao As String
Private _dsTipoAtualizacaoAutomacao As String
Private _icSincronizado As Boolean
Private _noPosicaoRegistro As Integer
Private _nmFuncionario As String
Private _NmPessoa As String
Private _cdGrupoCliente As Integer
Private _imEtiqueta() As Byte
Private _imVeiculo() As Byte
Private _noCheckSum As Integer
Private _noTipoIdentificacao As Integer
Private _dsTipoIdentificacao As String
''' <summary>
''' Selects the save path in _salvar and turns on the checksum check in _validar when set to
''' Alterar; its setter does not raise the dirty flag.
''' </summary>
Private _noEdicaoObjeto As TipoEdicao
''' <summary>
''' When true, _validar returns at once, so an insert or update runs with no key or checksum checks
''' at all.
''' </summary>
Private _icSincronizando As Boolean
Private _BDados As BancoDeDados
''' <summary>
''' Dirty flag raised by the change-checking setters and cleared at the end of each load; it is read
''' only through FoiAtualizado.
''' </summary>
Private _icFoiAtualizado As Boolean = False
Private _idConexaoCarregada As Integer
Public Property CdPessoa() As Integer
Get
Return Me._cdPessoa
End Get
Set
If Me._cdPessoa <> Value Then
	Me._cdPessoa = Value
	Me._icFoiAtualizado = True
End If
End Set
End Property
Public Property CdVeiculo() As String
Get
Return Me._cdVeiculo
End Get
Set
' VB string comparison treats Nothing and an empty string as equal, so replacing "" with Nothing
' (or the reverse) does not raise the dirty flag.
If Me._cdVeiculo <> Value Then
	Me._cdVeiculo = Value
	Me._icFoiAtualizado = True
End If
End Set
End Property
Public Property CdFuncionario() As Integer
Get
Return Me._cdFuncionario
End Get
Set
If Me._cdFuncionario <> Value Then
	Me._cdFuncionario = Value
	Me._icFoiAtualizado = True
End If
End Set
End Property
Public Property CdPessoaUsuaria() As Integer
Get
Return Me._cdPessoaUsuaria
End Get
Set
If Me._cdPessoaUsuaria <> Value Then
	Me._cdPessoaUsuaria = Value
	Me._icFoiAtualizado = True
End If
End Set
End Property
Public Property DsEtiqueta() As String
Get
Return Me._dsEtiqueta
End Get
Set
If Me._dsEtiqueta <> Value Then
	Me._dsEtiqueta = Value
	Me._icFoiAtualizado = True
End If
End Set
End Property
Public Property DsIdentificadorCartao() As String
Get
Return Me._dsIdentificadorCartao
End Get
Set
If Me._dsIdentificadorCartao <> Value Then
	Me._dsIdentificadorCartao = Value
	Me._icFoiAtualizado = True
End If
End Set
End Property
Public Property DsTipoAtualizacaoAutomacao() As String
Get
Return Me._dsTipoAtualizacaoAutomacao
End Get
Set
If Me._dsTipoAtualizacaoAutomacao <> Value Then
	Me._dsTipoAtualizacaoAutomacao = Value
	Me._icFoiAtualizado = True
End If
End Set
End Property
Public Property IcSincronizado() As Boolean
Get
Return Me._icSincronizado
End Get
Set
If Me._icSincronizado <> Value Then
	Me._icSincronizado = Value
	Me._icFoiAtualizado = True
End If
End Set
End Property
Public Property NoPosicaoRegistro() As Integer
Get
Return Me._noPosicaoRegistro
End Get
Set
If Me._noPosicaoRegistro <> Value Then
	Me._noPosicaoRegistro = Value
	Me._icFoiAtualizado = True
End If
End Set
End Property
Public Property NmFuncionario() As String
Get
Return Me._nmFuncionario
End Get
Set
If Me._nmFuncionario <> Value Then
	Me._nmFuncionario = Value
	Me._icFoiAtualizado = True
End If
End Set
End Property
Public Property NmPessoa() As String
Get
Return Me._NmPessoa
End Get
Set
If Me._NmPessoa <> Value Then
	Me._NmPessoa = Value
	Me._icFoiAtualizado = True
End If
End Set
End Property
Public Property CdGrupoCliente() As Integer
Get
Return Me._cdGrupoCliente
End Get
Set
If Me._cdGrupoCliente <> Value Then
	Me._cdGrupoCliente = Value
	Me._icFoiAtualizado = True
End If
End Set
End Property
Public Property ImEtiqueta() As Byte()
Get
Return Me._imEtiqueta
End Get
Set
' Arrays are compared by reference, so assigning a different array with identical bytes still
' counts as a change.
If Me._imEtiqueta IsNot Value Then
	Me._imEtiqueta = Value
	Me._icFoiAtualizado = True
End If
End Set
End Property
Public Property ImVeiculo() As Byte()
Get
Return Me._imVeiculo
End Get
Set
If Me._imVeiculo IsNot Value Then
	Me._imVeiculo = Value
	Me._icFoiAtualizado = True
End If
End Set
End Property
Public Property NoCheckSum() As Integer
Get
Return Me._noCheckSum
End Get
Set
' Unlike most setters, this one never raises the dirty flag; the checksum is bookkeeping for the
' concurrency check in _validar, not record data.
Me._noCheckSum = Value
End Set
End Property
Public Property NoTipoIdentificacao() As Integer
Get
Return Me._noTipoIdentificacao
End Get
Set
If Me._noTipoIdentificacao <> Value Then
	Me._noTipoIdentificacao = Value
	Me._icFoiAtualizado = True
End If
End Set
End Property
Public Property DsTipoIdentificacao() As String
Get
Return Me._dsTipoIdentificacao
End Get
Set
Me._dsTipoIdentificacao = Value
End Set
End Property
Public Property NoEdicaoObjeto() As TipoEdicao
Get
Return Me._noEdicaoObjeto
End Get
Set
Me._noEdicaoObjeto = Value
End Set
End Property
Public Property IcSincronizando() As Boolean
Get
Return Me._icSincronizando
End Get
Set
Me._icSincronizando = Value
End Set
End Property
Public ReadOnly Property BDados() As BancoDeDados
Get
Return Me._BDados
End Get
End Property
''' <summary>
''' Friend constructor, so instances come from inside this assembly; the database handle is required
''' for every DAL call the object makes.
''' </summary>
Friend Sub New(ByRef BDados As BancoDeDados)
Me._BDados = BDados
End Sub
''' <summary>
''' Resets the record fields to empty values, but leaves the dirty flag, NoEdicaoObjeto,
''' IcSincronizando and the database handle as they were.
''' </summary>
Public Sub Limpar()
Me._cdPessoa = 0
Me._cdVeiculo = String.Empty
Me._cdFuncionario = 0
Me._cdPessoaUsuaria = 0
Me._dsEtiqueta = String.Empty
Me._dsIdentificadorCartao = String.Empty
Me._dsTipoAtualizacaoAutomacao = String.Empty
Me._icSincronizado = False
Me._noPosicaoRegistro = 0
Me._nmFuncionario = String.Empty
Me._NmPessoa = String.Empty
Me._cdGrupoCliente = 0
Me._imEtiqueta = Nothing
Me._imVeiculo = Nothing
Me._noTipoIdentificacao = 0
Me._dsTipoIdentificacao = String.Empty
Me._noCheckSum = 0
End Sub
Public Function FoiAtualizado() As Boolean
Return Me._icFoiAtualizado
End Function
''' <summary>
''' Replaces the database handle after construction, for example to run the same object against
''' another connection or transaction.
''' </summary>
Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
Me._BDados = BDados
End Sub
''' <summary>
''' Loads the record by its key pair and needs both CdPessoaUsuaria (non-zero) and
''' DsIdentificadorCartao (non-empty) set before the call.
''' </summary>
Friend Sub _consultar()
If Me.CdPessoaUsuaria = 0 OrElse Me.DsIdentificadorCartao = String.Empty Then
Throw New Exception("Erro na consulta da CartaoRfId, não foi informado o código para pesquisa")
End If
Dim dal = FabricaDeDados.FabricarCartaoRfIdDAL()
Dim reader As DbDataReader = Nothing
Try
' Only the user code and card identifier filter the query; the other arguments are passed as
' Nothing, empty strings or 0. Only the first returned row is read.
reader = dal._consultar(Me.BDados, Nothing, Me.CdPessoaUsuaria, Nothing, "", Me.DsIdentificadorCartao, "", "", 0)
' If no row matches, every field keeps its previous value, and the dirty flag is still cleared
' below.
If reader.Read() Then
	If Not (reader("Cd_Pessoa") Is System.DBNull.Value) Then
		Me.CdPessoa = CInt(reader("Cd_Pessoa"))
	Else
		' Assigning Nothing to an Integer property stores 0, so a null column reads back as 0, not
		' as a missing value.
		Me.CdPessoa = Nothing
	End If
	If Not (reader("Cd_Veiculo") Is System.DBNull.Value) Then
		Me.CdVeiculo = CStr(reader("Cd_Veiculo"))
	Else
		Me.CdVeiculo = String.Empty
	End If
	If Not (reader("Cd_Funcionario") Is System.DBNull.Value) Then
		Me.CdFuncionario = CInt(reader("Cd_Funcionario"))
	Else
		Me.CdFuncionario = Nothing
	End If
	If Not (reader("Cd_PessoaUsuaria") Is System.DBNull.Value) Then
		Me.CdPessoaUsuaria = CInt(reader("Cd_PessoaUsuaria"))
	Else
		Me.CdPessoaUsuaria = Nothing
	End If
	If Not (reader("Ds_Etiqueta") Is System.DBNull.Value) Then
		Me.DsEtiqueta = CStr(reader("Ds_Etiqueta"))
	Else
		Me.DsEtiqueta = String.Empty
	End If
	If Not (reader("Ds_IdentificadorCartao") Is System.DBNull.Value) Then
		Me.DsIdentificadorCartao = CStr(reader("Ds_IdentificadorCartao"))
	Else
		Me.DsIdentificadorCartao = String.Empty
	End If
	If Not (reader("Ds_TipoAtualizacaoAutomacao") Is System.DBNull.Value) Then
		Me.DsTipoAtualizacaoAutomacao = CStr(reader("Ds_TipoAtualizacaoAutomacao"))
	Else
		Me.DsTipoAtualizacaoAutomacao = String.Empty
	End If
	If Not (reader("Ic_Sincronizado") Is System.DBNull.Value) Then
		Me.IcSincronizado = CBool(reader("Ic_Sincronizado"))
	Else
		' Nothing assigned to a Boolean becomes False, so a null column means not synchronized.
		Me.IcSincronizado = Nothing
	End If
	If Not (reader("No_PosicaoRegistro") Is System.DBNull.Value) Then
		Me.NoPosicaoRegistro = CInt(reader("No_PosicaoRegistro"))
	Else
		Me.NoPosicaoRegistro = Nothing
	End If
	If Not (reader("Nm_Funcionario") Is System.DBNull.Value) Then
		Me.NmFuncionario = CStr(reader("Nm_Funcionario"))
	Else
		Me.NmFuncionario = String.Empty
	End If
	If Not (reader("Nm_Pessoa") Is System.DBNull.Value) Then
		Me.NmPessoa = CStr(reader("Nm_Pessoa"))
	Else
		Me.NmPessoa = String.Empty
	End If
	If Not (reader("Im_Etiqueta") Is System.DBNull.Value) Then
		Me.ImEtiqueta = CType(reader("Im_Etiqueta"), Byte())
	Else
		Me.ImEtiqueta = Nothing
	End If
	If Not (reader("Im_Veiculo") Is System.DBNull.Value) Then
		Me.ImVeiculo = CType(reader("Im_Veiculo"), Byte())
	Else
		Me.ImVeiculo = Nothing
	End If
	If Not (reader("No_TipoIdentificacao") Is System.DBNull.Value) Then
		Me.NoTipoIdentificacao = CInt(reader("No_TipoIdentificacao"))
	Else
		Me.NoTipoIdentificacao = Nothing
	End If
	If Not (reader("Ds_TipoIdentificacao") Is System.DBNull.Value) Then
		Me.DsTipoIdentificacao = CStr(reader("Ds_TipoIdentificacao"))
	Else
		Me.DsTipoIdentificacao = String.Empty
	End If
	If Not (reader("No_CheckSum") Is System.DBNull.Value) Then
		Me.NoCheckSum = CInt(reader("No_CheckSum"))
	Else
		Me.NoCheckSum = 0
	End If
End If
' Loading goes through the setters, which raise the dirty flag; clearing it here makes a freshly
' loaded object count as unchanged.
Me._icFoiAtualizado = False
Catch ex As Exception
Throw ex
Finally
' The Finally block closes the reader whether reading succeeds or throws.
If reader IsNot Nothing Then
	reader.Close()
End If
End Try
End Sub
Friend Sub _salvar()
Try
' Example: with NoEdicaoObjeto neither Incluir nor Alterar, an existing key pair leads to _alterar
' and a new one to _incluir. In that path _validar skips the checksum check, because it only runs
' for Alterar.
If (Me.NoEdicaoObjeto = TipoEdicao.Incluir) Then
	Me._incluir()
ElseIf (Me.NoEdicaoObjeto = TipoEdicao.Alterar) Then
	Me._alterar()
Else
	Dim dal = FabricaDeDados.FabricarCartaoRfIdDAL()
	If (dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.DsIdentificadorCartao)) Then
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
''' Validates and then inserts the whole object through the DAL; a validation error stops the
''' insert. The declared Integer result is never assigned, so callers get 0.
''' </summary>
Friend Function _incluir() As Integer
Try
Dim dal = FabricaDeDados.FabricarCartaoRfIdDAL()
Me._validar()
dal._incluir(Me.BDados, Me)
         Catch ex As Exception
            Throw ex
        End Try
End Function
''' <summary>
''' Validation comes first, so a stale checksum or missing key throws before the database is
''' compared or written.
''' </summary>
Friend Function _alterar()
Try
            Me._validar()
            Dim dal = FabricaDeDados.FabricarCartaoRfIdDAL()
            ' This costs an extra database read: the stored row is loaded and compared field by
            ' field, and the update is skipped when nothing differs.
            If (Me._registroFoiAlterado()) Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
End Function
Friend Sub _excluir()
        Try
            Dim dal = FabricaDeDados.FabricarCartaoRfIdDAL()
            ' Deletes by the key pair only; no validation or checksum check happens before the
            ' delete.
            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.DsIdentificadorCartao)
        Catch ex As Exception
            Throw ex
        End Try
End Sub
    ''' <summary>
    ''' Builds a copy that carries this object's keys, reloads that copy from the database, and
    ''' reports a change when any compared field differs from the stored values.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim cartaoRfIdBOOriginal As CartaoRfIdBO = Me._clonarObjeto()
        cartaoRfIdBOOriginal._consultar()
        Return Not Me._objetoEIgual(cartaoRfIdBOOriginal)
    End Function
Friend Function _clonarObjeto() As CartaoRfIdBO
' The copy shares this object's database handle, so its reload runs on the same connection
' context.
Dim novoCartaoRfIdBO As New CartaoRfIdBO(Me.BDados)
With novoCartaoRfIdBO
' The copied keys drive the reload in _consultar; the other copied fields are overwritten there
' whenever a row is found.
.CdPessoaUsuaria = Me.CdPessoaUsuaria
.DsIdentificadorCartao = Me.DsIdentificadorCartao
.CdFuncionario = Me.CdFuncionario
.DsTipoAtualizacaoAutomacao = Me.DsTipoAtualizacaoAutomacao
.NoPosicaoRegistro = Me.NoPosicaoRegistro
.DsEtiqueta = Me.DsEtiqueta
.IcSincronizado = Me.IcSincronizado
.CdPessoa = Me.CdPessoa
.CdVeiculo = Me.CdVeiculo
.ImEtiqueta = Me.ImEtiqueta
.ImVeiculo = Me.ImVeiculo
.NoTipoIdentificacao = Me.NoTipoIdentificacao
End With
Return novoCartaoRfIdBO
End Function
''' <summary>
''' NmFuncionario, NmPessoa, DsTipoIdentificacao, CdGrupoCliente and NoCheckSum are not compared, so
''' differences only in those fields do not trigger an update.
''' </summary>
Friend Function _objetoEIgual(ByVal CartaoRfIdBO As CartaoRfIdBO) As Boolean
With CartaoRfIdBO
If Not (.CdPessoaUsuaria = Me.CdPessoaUsuaria) Then
	Return False
End If
If Not (.DsIdentificadorCartao = Me.DsIdentificadorCartao) Then
	Return False
End If
If Not (.CdFuncionario = Me.CdFuncionario) Then
	Return False
End If
If Not (.DsTipoAtualizacaoAutomacao = Me.DsTipoAtualizacaoAutomacao) Then
	Return False
End If
If Not (.NoPosicaoRegistro = Me.NoPosicaoRegistro) Then
	Return False
End If
If Not (.DsEtiqueta = Me.DsEtiqueta) Then
	Return False
End If
If Not (.IcSincronizado = Me.IcSincronizado) Then
	Return False
End If
If Not (.CdPessoa = Me.CdPessoa) Then
	Return False
End If
If Not (.CdVeiculo = Me.CdVeiculo) Then
	Return False
End If
If Not (.NoTipoIdentificacao = Me.NoTipoIdentificacao) Then
	Return False
End If
' Is checks reference identity, so two separately loaded arrays with the same bytes count as
' different, and the reloaded copy holds arrays read separately from the database.
If Not (.ImEtiqueta Is Me.ImEtiqueta) Then
	Return False
End If
If Not (.ImVeiculo Is Me.ImVeiculo) Then
	Return False
End If
End With
Return True
End Function
Private Function _consultarIdentificadorCartaoRfId(ByRef dal As ICartaoRfIdDAL) As Integer
Return dal._consultarIdentificador(Me.BDados)
End Function
Private Sub _validar()
Dim dal = FabricaDeDados.FabricarCartaoRfIdDAL()
Dim _ExceptionValidacaoVOColl As New System.Collections.Generic.List(Of ExceptionValidacaoVO)
Dim _validacaoComErro As Boolean = False
' The exit happens before any error is collected, so synchronizing objects bypass both the
' required-field checks and the checksum check.
If (Me.IcSincronizando) Then
Return
End If
If (Me.NoEdicaoObjeto = TipoEdicao.Alterar) Then
' The stored checksum must equal the one this object was loaded with. Example: loaded with 7,
' database now holds 8, so a validation error is recorded because the row changed after it was
' read.
Dim _NoCheckSum As Integer = dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.DsIdentificadorCartao)
If (_NoCheckSum <> Me.NoCheckSum) Then
	_ExceptionValidacaoVOColl.Add(New ExceptionValidacaoVO("DsIdentificadorCartao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
	_validacaoComErro = True
End If
End If
' Comparing an Integer with Nothing compares it with 0, so a user code of 0 counts as missing.
If (Me.CdPessoaUsuaria = Nothing) Then
_ExceptionValidacaoVOColl.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria"))
_validacaoComErro = True
End If
If (Me.DsIdentificadorCartao = String.Empty) Then
_ExceptionValidacaoVOColl.Add(New ExceptionValidacaoVO("DsIdentificadorCartao", "Obrigatório DsIdentificadorCartao na tabela 'CartaoRfId'"))
_validacaoComErro = True
End If
' All collected errors travel together in the exception; the main message is about the empty
' identifier when that is missing, and otherwise it names the user code.
If (_validacaoComErro) Then
If (Me.DsIdentificadorCartao = String.Empty) Then
	Throw New ErroValidacaoException("Na tabela CartaoRfId o campo DsIdentificadorCartao não pode ser vazio", Nothing, _ExceptionValidacaoVOColl)
Else
	Throw New ErroValidacaoException(String.Format("Erro na validação da Cartão Rfid {0}", Me.CdPessoaUsuaria.ToString()), Nothing, _ExceptionValidacaoVOColl)
End If
End If
End Sub
    ''' <summary>
    ''' Loads the first card matching CdFuncionario and CdPessoaUsuaria without using the card
    ''' identifier, which is filled from the row. The image arrays, identification type fields and
    ''' group code are not read here, so they keep their earlier values.
    ''' </summary>
    Friend Sub _obterCartaoRfid()
        Dim dal = FabricaDeDados.FabricarCartaoRfIdDAL()
        Dim reader As DbDataReader = Nothing
        Try
            reader = dal._consultar(Me.BDados, Me.CdFuncionario, Me.CdPessoaUsuaria, Nothing, "", "", "", "", 0)
            If reader.Read() Then
                If Not (reader("Cd_Pessoa") Is System.DBNull.Value) Then
                    Me.CdPessoa = CInt(reader("Cd_Pessoa"))
                Else
                    Me.CdPessoa = Nothing
                End If
                If Not (reader("Cd_Veiculo") Is System.DBNull.Value) Then
                    Me.CdVeiculo = CStr(reader("Cd_Veiculo"))
                Else
                    Me.CdVeiculo = String.Empty
                End If
                If Not (reader("Cd_Funcionario") Is System.DBNull.Value) Then
                    Me.CdFuncionario = CInt(reader("Cd_Funcionario"))
                Else
                    Me.CdFuncionario = Nothing
                End If
                If Not (reader("Cd_PessoaUsuaria") Is System.DBNull.Value) Then
                    Me.CdPessoaUsuaria = CInt(reader("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If Not (reader("Ds_Etiqueta") Is System.DBNull.Value) Then
                    Me.DsEtiqueta = CStr(reader("Ds_Etiqueta"))
                Else
                    Me.DsEtiqueta = String.Empty
                End If
                If Not (reader("Ds_IdentificadorCartao") Is System.DBNull.Value) Then
                    Me.DsIdentificadorCartao = CStr(reader("Ds_IdentificadorCartao"))
                Else
                    Me.DsIdentificadorCartao = String.Empty
                End If
                If Not (reader("Ds_TipoAtualizacaoAutomacao") Is System.DBNull.Value) Then
                    Me.DsTipoAtualizacaoAutomacao = CStr(reader("Ds_TipoAtualizacaoAutomacao"))
                Else
                    Me.DsTipoAtualizacaoAutomacao = String.Empty
                End If
                If Not (reader("Ic_Sincronizado") Is System.DBNull.Value) Then
                    Me.IcSincronizado = CBool(reader("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = Nothing
                End If
                If Not (reader("No_PosicaoRegistro") Is System.DBNull.Value) Then
                    Me.NoPosicaoRegistro = CInt(reader("No_PosicaoRegistro"))
                Else
                    Me.NoPosicaoRegistro = Nothing
                End If
                If Not (reader("Nm_Funcionario") Is System.DBNull.Value) Then
                    Me.NmFuncionario = CStr(reader("Nm_Funcionario"))
                Else
                    Me.NmFuncionario = String.Empty
                End If
                If Not (reader("Nm_Pessoa") Is System.DBNull.Value) Then
                    Me.NmPessoa = CStr(reader("Nm_Pessoa"))
                Else
                    Me.NmPessoa = String.Empty
                End If
                If Not (reader("No_CheckSum") Is System.DBNull.Value) Then
                    Me.NoCheckSum = CInt(reader("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' Cleared for the same reason as in _consultar: the loading setters raised the flag.
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Uses the arguments instead of this object's fields, so it can check any user and employee
    ''' pair through this object's database handle.
    ''' </summary>
    Friend Function _existeCartaoRfIdParaOFuncionario(ByVal CdPessoaUsuaria As Integer, ByVal CdFuncionario As Integer) As Boolean
        Dim dal As ICartaoRfIdDAL = FabricaDeDados.FabricarCartaoRfIdDAL()
        Return dal._existeCartaoRfIdParaOFuncionario(Me.BDados, CdPessoaUsuaria, CdFuncionario)
    End Function
    ''' <summary>
    ''' Takes its own database handle as an argument instead of using BDados, and only passes the
    ''' count returned by the DAL back to the caller.
    ''' </summary>
    Friend Function ConsultarQtCaixaAberto(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdFuncionario As Integer) As Integer
        Dim dal As ICartaoRfIdDAL = FabricaDeDados.FabricarCartaoRfIdDAL()
        Return dal._consultarQtCaixaAberto(BDados, CdPessoaUsuaria, CdFuncionario)
    End Function
End Class
