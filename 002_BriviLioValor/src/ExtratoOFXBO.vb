' Holds one transaction record (bank, agency, account, user, date, value, document number and
' descriptions), records whether any data property changed, and saves it through an IExtratoOFXDAL
' that FabricaDeDados builds anew for each operation. _consultar fills the fields from the row
' found by CdExtratoOFX and CdPessoaUsuaria. _salvar inserts only when the DAL reports no matching
' row. _alterar writes only when a fresh reload differs from the values in memory. _incluir and
' _alterar first run _validar, which in Alteracao mode rejects stale checksums unless
' IcSincronizando is set. All calls share the BancoDeDados held in _BDados.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common

Public Class ExtratoOFXBO

#Region "Propriedades"
	Private _conexao As DbConnection
	Private _cdAgencia As Integer
    Private _cdBanco As Integer
    Private _cdConta As Integer
    Private _cdExtratoOFX As Integer
    Private _cdPessoaUsuaria As Integer
    Private _dsHistorico As String
    Private _dsIdentificacaoTransacao As String
    Private _dsTipoTransacao As String
    Private _dtTransacao As DateTime
    Private _noDocumento As Long
    Private _vlTransacao As Decimal
    Private _cdConciliacaoOFX As Integer
	''' <summary>
	''' Checksum read from No_CheckSum; _validar compares it with the value the DAL currently
	''' reports, to reject edits made from an outdated read.
	''' </summary>
	Private _noCheckSum As Integer
	''' <summary>
	''' Only the Alteracao value makes _validar run the checksum check; other modes skip it.
	''' </summary>
	Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
	''' <summary>
	''' When True, _validar returns at once and no check runs.
	''' </summary>
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
	''' <summary>
	''' Set to True by the setters of the twelve data properties, only when the new value differs;
	''' NoCheckSum, NoEdicaoObjeto and IcSincronizando never touch it, and _consultar resets it.
	''' Nothing here means False.
	''' </summary>
	Private _icFoiAtualizado As Boolean = Nothing

	''' <summary>
	''' Friend, so only code in this assembly can create instances; the BancoDeDados is only stored,
	''' never reassigned, despite ByRef.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub
	Public Property CdAgencia() As Integer
        Get
            Return _cdAgencia
        End Get
        Set(value As Integer)
            ' The inequality guard means assigning the same value again does not mark the object
            ' as updated.
            If _cdAgencia <> value Then
                _cdAgencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdBanco() As Integer
        Get
            Return _cdBanco
        End Get
        Set(value As Integer)
            If _cdBanco <> value Then
                _cdBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdConta() As Integer
        Get
            Return _cdConta
        End Get
        Set(value As Integer)
            If _cdConta <> value Then
                _cdConta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdExtratoOFX() As Integer
        Get
            Return _cdExtratoOFX
        End Get
        Set(value As Integer)
            If _cdExtratoOFX <> value Then
                _cdExtratoOFX = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsHistorico() As String
        Get
            Return _dsHistorico
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so changing one to
            ' the other does not set the updated flag.
            If _dsHistorico <> value Then
                _dsHistorico = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsIdentificacaoTransacao() As String
        Get
            Return _dsIdentificacaoTransacao
        End Get
        Set(value As String)
            If _dsIdentificacaoTransacao <> value Then
                _dsIdentificacaoTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsTipoTransacao() As String
        Get
            Return _dsTipoTransacao
        End Get
        Set(value As String)
            If _dsTipoTransacao <> value Then
                _dsTipoTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtTransacao() As DateTime
        Get
            Return _dtTransacao
        End Get
        Set(value As DateTime)
            If _dtTransacao <> value Then
                _dtTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoDocumento() As Long
        Get
            Return _noDocumento
        End Get
        Set(value As Long)
            If _noDocumento <> value Then
                _noDocumento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlTransacao() As Decimal
        Get
            Return _vlTransacao
        End Get
        Set(value As Decimal)
            If _vlTransacao <> value Then
                _vlTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdConciliacaoOFX() As Integer
        Get
            Return _cdConciliacaoOFX
        End Get
        Set(value As Integer)
            If _cdConciliacaoOFX <> value Then
                _cdConciliacaoOFX = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	''' <summary>
	''' Unlike the data properties, assigning the checksum never marks the object as updated.
	''' </summary>
	Public Property NoCheckSum() As Integer
		Get
			Return _noCheckSum
		End Get
		Set(value As Integer)
			_noCheckSum = value
		End Set
	End Property
	Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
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
	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property
#End Region

#Region "Metodos Públicos"
	''' <summary>
	''' Writes the backing fields directly, bypassing the setters, so FoiAtualizado, NoEdicaoObjeto,
	''' IcSincronizando and BDados keep their values; numbers become 0, strings empty, and the date
	''' DateTime.MinValue.
	''' </summary>
	Public Sub Limpar()
        _cdAgencia = Nothing
        _cdBanco = Nothing
        _cdConta = Nothing
        _cdExtratoOFX = Nothing
        _cdPessoaUsuaria = Nothing
        _dsHistorico = String.Empty
        _dsIdentificacaoTransacao = String.Empty
        _dsTipoTransacao = String.Empty
        _dtTransacao = Nothing
        _noDocumento = Nothing
        _vlTransacao = Nothing
        _cdConciliacaoOFX = Nothing
		_noCheckSum = Nothing
	End Sub
	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function
	''' <summary>
	''' All later persistence calls, and clones made after this point, use the new BancoDeDados.
	''' </summary>
	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub
#End Region

#Region "Metodos de Persistencia"
	Friend Sub _consultar()
		' Nothing on an Integer is 0, so a key or user of 0 counts as missing and raises this
		' error.
		If (Me.CdExtratoOFX = Nothing OrElse Me.CdPessoaUsuaria = Nothing) Then
			Throw New Exception("Erro na consulta da ExtratoOFX, não foi informado o código para pesquisa")
		End If

		Dim ExtratoOFXDAL As IExtratoOFXDAL = FabricaDeDados.FabricarExtratoOFXDAL
		Dim dr As DbDataReader = Nothing

		Try
			' Only the record key and user are passed; every other argument is Nothing or an empty
			' string.
			dr = ExtratoOFXDAL._consultar(Me.BDados, Nothing, Nothing, Nothing, Me.CdExtratoOFX, Me.CdPessoaUsuaria, "", Nothing, Nothing)

			' Only the first row is read; if none comes back, the fields keep their current values
			' and no error is raised.
			If (dr.Read) Then

				' Each column follows the same pattern: DBNull becomes the type default (0, empty
				' string, DateTime.MinValue), and values go through the setters, so the flag may
				' be set here.
				If (dr("Cd_Agencia") IsNot DBNull.Value) Then
					Me.CdAgencia = dr("Cd_Agencia")
				Else
					Me.CdAgencia = Nothing
				End If

				If (dr("Cd_Banco") IsNot DBNull.Value) Then
					Me.CdBanco = dr("Cd_Banco")
				Else
					Me.CdBanco = Nothing
				End If

				If (dr("Cd_Conta") IsNot DBNull.Value) Then
					Me.CdConta = dr("Cd_Conta")
				Else
					Me.CdConta = Nothing
				End If

				If (dr("Cd_ExtratoOFX") IsNot DBNull.Value) Then
					Me.CdExtratoOFX = dr("Cd_ExtratoOFX")
				Else
					Me.CdExtratoOFX = Nothing
				End If

				If (dr("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
					Me.CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
				Else
					Me.CdPessoaUsuaria = Nothing
				End If

				If (dr("Ds_Historico") IsNot DBNull.Value) Then
					Me.DsHistorico = dr("Ds_Historico")
				Else
					Me.DsHistorico = String.Empty
				End If

				If (dr("Ds_IdentificacaoTransacao") IsNot DBNull.Value) Then
					Me.DsIdentificacaoTransacao = dr("Ds_IdentificacaoTransacao")
				Else
					Me.DsIdentificacaoTransacao = String.Empty
				End If

				If (dr("Ds_TipoTransacao") IsNot DBNull.Value) Then
					Me.DsTipoTransacao = dr("Ds_TipoTransacao")
				Else
					Me.DsTipoTransacao = String.Empty
				End If

				If (dr("Dt_Transacao") IsNot DBNull.Value) Then
					Me.DtTransacao = dr("Dt_Transacao")
				Else
					Me.DtTransacao = Nothing
				End If

				If (dr("No_Documento") IsNot DBNull.Value) Then
					Me.NoDocumento = dr("No_Documento")
				Else
					Me.NoDocumento = Nothing
				End If

				If (dr("Vl_Transacao") IsNot DBNull.Value) Then
					Me.VlTransacao = dr("Vl_Transacao")
				Else
					Me.VlTransacao = Nothing
				End If

				If (dr("Cd_ConciliacaoOFX") IsNot DBNull.Value) Then
					Me.CdConciliacaoOFX = dr("Cd_ConciliacaoOFX")
				Else
					Me.CdConciliacaoOFX = Nothing
				End If

				If (dr("No_CheckSum") IsNot DBNull.Value) Then
					Me.NoCheckSum = dr("No_CheckSum")
				Else
					Me.NoCheckSum = Nothing
				End If

			End If
			' Clears the flag set by the setters above, so freshly loaded data counts as
			' unchanged; this runs even when no row was found.
			Me._icFoiAtualizado = Nothing

		Catch ex As Exception
			Throw ex
		Finally
			' The reader is closed whether loading succeeded or threw.
			If dr IsNot Nothing Then
				dr.Close()
			End If
		End Try
	End Sub

	Friend Sub _salvar()
		Try
			Dim ExtratoOFXDAL As IExtratoOFXDAL = FabricaDeDados.FabricarExtratoOFXDAL

			' Duplicates are judged on user, bank, agency, account, value, date and document
			' number only; importing the same transaction twice makes the second call a no-op,
			' even when its description or key differ.
			If ExtratoOFXDAL._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdBanco, Me.CdAgencia, Me.CdConta, Me.VlTransacao, Me.DtTransacao, Me.NoDocumento) = False Then
				_incluir()
			End If
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	Friend Function _incluir() As Integer
        Try
            Dim lExtratoOFXDAL As IExtratoOFXDAL = FabricaDeDados.FabricarExtratoOFXDAL

			' A key of 0 gets a new identifier from the DAL before validation, so both the
			' validation message and the insert see the final key.
			If (Me.CdExtratoOFX = Nothing) Then
                Me.CdExtratoOFX = _consultarIdentificadorExtratoOFX(lExtratoOFXDAL)
            End If

            ' Runs the checksum check only if NoEdicaoObjeto is Alteracao, which inserts usually
            ' are not.
            _validar()
			lExtratoOFXDAL._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

	Friend Function _alterar()
        Try
            ' Validation (and its checksum query) runs before the comparison, so a stale record
            ' fails even when nothing changed.
            _validar()
            Dim ExtratoOFXDAL As IExtratoOFXDAL = FabricaDeDados.FabricarExtratoOFXDAL
			' Costs one extra database read: the row is reloaded into a clone and compared field
			' by field.
			If (_registroFoiAlterado()) Then
				ExtratoOFXDAL._alterar(Me.BDados, Me)
			End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim ExtratoOFXDAL As IExtratoOFXDAL = FabricaDeDados.FabricarExtratoOFXDAL
			' Deletes by key and user only; no validation or checksum check is made.
			ExtratoOFXDAL._excluir(Me.BDados, Me.CdExtratoOFX, Me.CdPessoaUsuaria)
		Catch ex As Exception
            Throw ex
        End Try
    End Sub

	''' <summary>
	''' Because _consultar leaves fields untouched when no row exists, a missing row makes the clone
	''' equal to this object and the result False; a key or user of 0 makes _consultar throw.
	''' </summary>
	Friend Function _registroFoiAlterado() As Boolean
		Dim ExtratoOFXBO2 As ExtratoOFXBO = Me._clonarObjeto()
		ExtratoOFXBO2._consultar()
		Return (Me._objetoEIgual(ExtratoOFXBO2) = False)
	End Function

	''' <summary>
	''' Copies BDados and the twelve data fields through the setters; the clone starts with default
	''' NoCheckSum, NoEdicaoObjeto and IcSincronizando.
	''' </summary>
	Friend Function _clonarObjeto() As ExtratoOFXBO
		Dim ExtratoOFXBO2 As New ExtratoOFXBO(Me.BDados)
		With ExtratoOFXBO2
			.CdAgencia = CdAgencia
			.CdBanco = CdBanco
			.CdConta = CdConta
			.CdExtratoOFX = CdExtratoOFX
			.CdPessoaUsuaria = CdPessoaUsuaria
			.DsHistorico = DsHistorico
			.DsIdentificacaoTransacao = DsIdentificacaoTransacao
			.DsTipoTransacao = DsTipoTransacao
			.DtTransacao = DtTransacao
			.NoDocumento = NoDocumento
			.VlTransacao = VlTransacao
			.CdConciliacaoOFX = CdConciliacaoOFX
		End With
		Return ExtratoOFXBO2
	End Function

	''' <summary>
	''' Returns False at the first differing field among the same twelve fields the clone copies;
	''' checksum, edit mode and sync flag are not compared.
	''' </summary>
	Friend Function _objetoEIgual(ExtratoOFXBO As ExtratoOFXBO) As Boolean
		With ExtratoOFXBO
			If .CdAgencia <> Me.CdAgencia Then
				Return False
			End If
			If .CdBanco <> Me.CdBanco Then
				Return False
			End If
			If .CdConta <> Me.CdConta Then
				Return False
			End If
			If .CdExtratoOFX <> Me.CdExtratoOFX Then
				Return False
			End If
			If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
				Return False
			End If
			If .DsHistorico <> Me.DsHistorico Then
				Return False
			End If
			If .DsIdentificacaoTransacao <> Me.DsIdentificacaoTransacao Then
				Return False
			End If
			If .DsTipoTransacao <> Me.DsTipoTransacao Then
				Return False
			End If
			If .DtTransacao <> Me.DtTransacao Then
				Return False
			End If
			If .NoDocumento <> Me.NoDocumento Then
				Return False
			End If
			If .VlTransacao <> Me.VlTransacao Then
				Return False
			End If
			If .CdConciliacaoOFX <> Me.CdConciliacaoOFX Then
				Return False
			End If
		End With
		Return True
	End Function

	Private Function _consultarIdentificadorExtratoOFX(ByRef dal As IExtratoOFXDAL) As Integer
		' Separate helper so _incluir can ask the DAL for the next key with the DAL instance it
		' already holds.
		Return dal._consultarIdentificador(Me.BDados)
	End Function

	Private Sub _validar()
		Dim dal As IExtratoOFXDAL = FabricaDeDados.FabricarExtratoOFXDAL
		Dim lsExceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
		Dim hasError As Boolean = Nothing
		' Sync mode skips every check, including the stale-checksum test below.
		If Me.IcSincronizando Then
			Exit Sub
		End If

		If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
			' Example: the object was loaded with NoCheckSum 17 and the DAL now returns 18 for the
			' same key and user, so 18 <> 17 adds an error and the update is refused.
			If dal._obterNoCheckSum(Me.BDados, Me.CdExtratoOFX, Me.CdPessoaUsuaria) <> Me.NoCheckSum Then
				lsExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdExtratoOFX", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
				hasError = True
			End If
		End If
		' Errors are gathered in the list and thrown together as one ErroValidacaoException whose
		' message carries CdExtratoOFX.
		If hasError Then
			Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdExtratoOFX.ToString()), Nothing, lsExceptionValidacaoVO)
		End If
	End Sub
#End Region

End Class
