' Holds one CT-e correction letter record: it loads the record from the data layer, chooses
' between insert and update when saving, and sends the correction as an event, then prints and
' emails the result. Property setters raise a change flag, and _consultar clears it after loading.
' Updates first pass _validar's checksum check, then a reload-and-compare step so an unchanged row
' is not rewritten. The related CTeBO and CondicaoDeUsoCorrecaoCteBO are cached per connection id
' and are queried again only when their keys change or a refresh is requested. Sending needs the
' CTe keys (CdPessoaUsuaria, CdTipoCTe, CdPessoaEmitente, NoCTe) because the access key comes from
' that cache.
Imports BriviLio.Valor.Comum

Public Class CorrecaoCteBO
     Private _conexao As Data.Common.DbConnection
     Private _cdCondecaoDeUsoCorrecaoCte As Integer
     Private _cdCorrecaoCte As Integer
     Private _cdPessoaEmitente As Integer
     Private _cdPessoaUsuaria As Integer
     Private _cdTipoCTe As Integer
     Private _dsAlteracao As String
     Private _dsCorrecao As String
     Private _dsEvento As String
     Private _dsGrupoAlterado As String
     Private _dsMotivoRejeicao As String
     Private _dsProtocolo As String
     Private _dsProtocoloCancelamento As String
     Private _dtEnvio As DateTime
     Private _icSincronizado As Boolean
     Private _nmCampoAlterado As String
     Private _noCTe As Integer
     Private _noSequencialCorrecao As Integer
     Private _noCheckSum As Integer
     ''' <summary>
     ''' Edit mode that steers _salvar between insert and update and turns on the checksum check in
     ''' _validar when it is Alterar.
     ''' </summary>
     Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
     Private _icSincronizando As Boolean
     Private _BDados As BancoDeDados
     ''' <summary>
     ''' Change flag: set by the tracked setters when a value differs, cleared at the end of a
     ''' successful _consultar, and read through FoiAtualizado.
     ''' </summary>
     Dim _icFoiAtualizado As Boolean = Nothing
     Private _idConexaoCarregada As Integer
     Private _idConexaoCarregadaCondicao As Integer

     ''' <summary>
     ''' Only the connection wrapper is stored; DefinirBDados can replace it later, and clones made
     ''' by _clonarObjeto share the same instance.
     ''' </summary>
     Friend Sub New(ByRef BDados As BancoDeDados)
          _BDados = BDados
     End Sub

#Region "Propriedades Publicas"
     Public Property CdCondecaoDeUsoCorrecaoCte() As Integer
		Get
			Return _cdCondecaoDeUsoCorrecaoCte
		End Get
		Set(ByVal Value As Integer)
               ' The early exit keeps reassigning an equal value from raising _icFoiAtualizado, so
               ' only real changes mark the object; every property down to NoSequencialCorrecao
               ' follows this pattern.
               If (_cdCondecaoDeUsoCorrecaoCte = Value) Then
                    Exit Property
               End If
			_cdCondecaoDeUsoCorrecaoCte = Value
			_icFoiAtualizado = True
		End Set
	  End Property

    Public Property CdCorrecaoCte() As Integer
		Get
			Return _cdCorrecaoCte
		End Get
		Set(ByVal Value As Integer)
               If (_cdCorrecaoCte = Value) Then
                    Exit Property
               End If
			_cdCorrecaoCte = Value
			_icFoiAtualizado = True
		End Set
	  End Property

    Public Property CdPessoaEmitente() As Integer
		Get
			Return _cdPessoaEmitente
		End Get
		Set(ByVal Value As Integer)
               If (_cdPessoaEmitente = Value) Then
                    Exit Property
               End If
			_cdPessoaEmitente = Value
			_icFoiAtualizado = True
		End Set
	  End Property

    Public Property CdPessoaUsuaria() As Integer
		Get
			Return _cdPessoaUsuaria
		End Get
		Set(ByVal Value As Integer)
               If (_cdPessoaUsuaria = Value) Then
                    Exit Property
               End If
			_cdPessoaUsuaria = Value
			_icFoiAtualizado = True
		End Set
	  End Property

    Public Property CdTipoCTe() As Integer
		Get
			Return _cdTipoCTe
		End Get
		Set(ByVal Value As Integer)
               If (_cdTipoCTe = Value) Then
                    Exit Property
               End If
			_cdTipoCTe = Value
			_icFoiAtualizado = True
		End Set
	  End Property

    Public Property DsAlteracao() As String
		Get
			Return _dsAlteracao
		End Get
		Set(ByVal Value As String)
               If (_dsAlteracao = Value) Then
                    Exit Property
               End If
			_dsAlteracao = Value
			_icFoiAtualizado = True
		End Set
	  End Property

    Public Property DsCorrecao() As String
		Get
			Return _dsCorrecao
		End Get
		Set(ByVal Value As String)
               If (_dsCorrecao = Value) Then
                    Exit Property
               End If
			_dsCorrecao = Value
			_icFoiAtualizado = True
		End Set
	  End Property

    Public Property DsEvento() As String
		Get
			Return _dsEvento
		End Get
		Set(ByVal Value As String)
               If (_dsEvento = Value) Then
                    Exit Property
               End If
			_dsEvento = Value
			_icFoiAtualizado = True
		End Set
	  End Property

    Public Property DsGrupoAlterado() As String
		Get
			Return _dsGrupoAlterado
		End Get
		Set(ByVal Value As String)
               If (_dsGrupoAlterado = Value) Then
                    Exit Property
               End If
			_dsGrupoAlterado = Value
			_icFoiAtualizado = True
		End Set
	  End Property

    Public Property DsMotivoRejeicao() As String
		Get
			Return _dsMotivoRejeicao
		End Get
		Set(ByVal Value As String)
               If (_dsMotivoRejeicao = Value) Then
                    Exit Property
               End If
			_dsMotivoRejeicao = Value
			_icFoiAtualizado = True
		End Set
	  End Property

    Public Property DsProtocolo() As String
		Get
			Return _dsProtocolo
		End Get
		Set(ByVal Value As String)
               If (_dsProtocolo = Value) Then
                    Exit Property
               End If
			_dsProtocolo = Value
			_icFoiAtualizado = True
		End Set
	  End Property

    Public Property DsProtocoloCancelamento() As String
		Get
			Return _dsProtocoloCancelamento
		End Get
		Set(ByVal Value As String)
               If (_dsProtocoloCancelamento = Value) Then
                    Exit Property
               End If
			_dsProtocoloCancelamento = Value
			_icFoiAtualizado = True
		End Set
	  End Property

    Public Property DtEnvio() As DateTime
		Get
			Return _dtEnvio
		End Get
		Set(ByVal Value As DateTime)
               If (_dtEnvio = Value) Then
                    Exit Property
               End If
			_dtEnvio = Value
			_icFoiAtualizado = True
		End Set
	  End Property

    Public Property IcSincronizado() As Boolean
		Get
			Return _icSincronizado
		End Get
		Set(ByVal Value As Boolean)
               If (_icSincronizado = Value) Then
                    Exit Property
               End If
			_icSincronizado = Value
			_icFoiAtualizado = True
		End Set
	  End Property

    Public Property NmCampoAlterado() As String
		Get
			Return _nmCampoAlterado
		End Get
		Set(ByVal Value As String)
               If (_nmCampoAlterado = Value) Then
                    Exit Property
               End If
			_nmCampoAlterado = Value
			_icFoiAtualizado = True
		End Set
	  End Property

    Public Property NoCTe() As Integer
		Get
			Return _noCTe
		End Get
		Set(ByVal Value As Integer)
               If (_noCTe = Value) Then
                    Exit Property
               End If
			_noCTe = Value
			_icFoiAtualizado = True
		End Set
	  End Property

    Public Property NoSequencialCorrecao() As Integer
		Get
			Return _noSequencialCorrecao
		End Get
		Set(ByVal Value As Integer)
               If (_noSequencialCorrecao = Value) Then
                    Exit Property
               End If
			_noSequencialCorrecao = Value
			_icFoiAtualizado = True
		End Set
	  End Property

     ''' <summary>
     ''' Unlike the tracked properties, this setter never raises _icFoiAtualizado; the checksum is
     ''' also left out of _clonarObjeto and _objetoEIgual and is only compared in _validar.
     ''' </summary>
     Public Property NoCheckSum() As Integer
		Get
			Return _noCheckSum
		End Get
		Set(ByVal Value As Integer)
			_noCheckSum = Value
		End Set
	  End Property

     ''' <summary>
     ''' Changing the edit mode does not count as a data change, so it can be set freely before
     ''' _salvar.
     ''' </summary>
     Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
          Get
               Return _noEdicaoObjeto
          End Get
          Set(ByVal Value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
               _noEdicaoObjeto = Value
          End Set
     End Property

     ''' <summary>
     ''' When True, _validar returns at once, so the checksum check is skipped for records already
     ''' validated elsewhere.
     ''' </summary>
     Public Property IcSincronizando() As Boolean
          Get
               Return _icSincronizando
          End Get
          Set(ByVal Value As Boolean)
               _icSincronizando = Value
          End Set
     End Property

     Public ReadOnly Property BDados() As BancoDeDados
          Get
               Return _BDados
          End Get
     End Property
#End Region

#Region "Metodos Publicos"

     ''' <summary>
     ''' Writes the fields directly, not through the setters, so _icFoiAtualizado keeps its value;
     ''' NoEdicaoObjeto, IcSincronizando and the cached related objects are left as they are.
     ''' </summary>
     Public Sub Limpar()
          _cdCondecaoDeUsoCorrecaoCte = 0
          _cdCorrecaoCte = 0
          _cdPessoaEmitente = 0
          _cdPessoaUsuaria = 0
          _cdTipoCTe = 0
          _dsAlteracao = String.Empty
          _dsCorrecao = String.Empty
          _dsEvento = String.Empty
          _dsGrupoAlterado = String.Empty
          _dsMotivoRejeicao = String.Empty
          _dsProtocolo = String.Empty
          _dsProtocoloCancelamento = String.Empty
          ' Assigning Nothing to a DateTime gives DateTime.MinValue, and on the next line Nothing
          ' gives False for the Boolean.
          _dtEnvio = Nothing
          _icSincronizado = Nothing
          _nmCampoAlterado = String.Empty
          _noCTe = 0
          _noSequencialCorrecao = 0
          _noCheckSum = 0
     End Sub

	 ''' <summary>
	 ''' True when a tracked setter changed a value after creation or after the last successful
	 ''' _consultar.
	 ''' </summary>
	 Public Function FoiAtualizado() As Boolean
          Return _icFoiAtualizado
     End Function

     Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
     End Sub

#End Region

#Region "Metodos Nao Publicos"

     ''' <summary>
     ''' Both key parts must be nonzero, because the data layer looks the row up by CdCorrecaoCte
     ''' and CdPessoaUsuaria.
     ''' </summary>
     Friend Sub _consultar()
          If CdCorrecaoCte = 0 OrElse _
                CdPessoaUsuaria = 0 Then
               Throw New Exception("Erro na consulta da CorrecaoCte, não foi informado o código para pesquisa")
          End If

          Dim dal As ICorrecaoCteDAL = FabricaDeDados.FabricarCorrecaoCteDAL()
          Dim dr As Data.Common.DbDataReader = Nothing
          Try
               ' The three extra arguments are passed as Nothing, and only the first row returned
               ' is read.
               dr = dal._consultar(BDados, CdCorrecaoCte, CdPessoaUsuaria, Nothing, Nothing, Nothing)
			Dim registroValido As Boolean = dr.Read()
			' When no row is found, no field is touched and the object keeps the values it already
			' had.
			If registroValido Then

                   ' Each column goes through its setter; a DBNull maps to 0, String.Empty or
                   ' Nothing depending on the type, so nulls never reach the properties.
                   If Not dr.Item("Cd_CondecaoDeUsoCorrecaoCte") Is DBNull.Value Then
                     CdCondecaoDeUsoCorrecaoCte = CType(dr.Item("Cd_CondecaoDeUsoCorrecaoCte"), Integer)
                 Else
                   CdCondecaoDeUsoCorrecaoCte = 0
                End If

                   If Not dr.Item("Cd_CorrecaoCte") Is DBNull.Value Then
                     CdCorrecaoCte = CType(dr.Item("Cd_CorrecaoCte"), Integer)
                 Else
                   CdCorrecaoCte = 0
                End If

                   If Not dr.Item("Cd_PessoaEmitente") Is DBNull.Value Then
                     CdPessoaEmitente = CType(dr.Item("Cd_PessoaEmitente"), Integer)
                 Else
                   CdPessoaEmitente = 0
                End If

                   If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                     CdPessoaUsuaria = CType(dr.Item("Cd_PessoaUsuaria"), Integer)
                 Else
                   CdPessoaUsuaria = 0
                End If

                   If Not dr.Item("Cd_TipoCTe") Is DBNull.Value Then
                     CdTipoCTe = CType(dr.Item("Cd_TipoCTe"), Integer)
                 Else
                   CdTipoCTe = 0
                End If

                   If Not dr.Item("Ds_Alteracao") Is DBNull.Value Then
                     DsAlteracao = CType(dr.Item("Ds_Alteracao"), String)
                 Else
                   DsAlteracao = String.Empty
                End If

                   If Not dr.Item("Ds_Correcao") Is DBNull.Value Then
                     DsCorrecao = CType(dr.Item("Ds_Correcao"), String)
                 Else
                   DsCorrecao = String.Empty
                End If

                   If Not dr.Item("Ds_Evento") Is DBNull.Value Then
                     DsEvento = CType(dr.Item("Ds_Evento"), String)
                 Else
                   DsEvento = String.Empty
                End If

                   If Not dr.Item("Ds_GrupoAlterado") Is DBNull.Value Then
                     DsGrupoAlterado = CType(dr.Item("Ds_GrupoAlterado"), String)
                 Else
                   DsGrupoAlterado = String.Empty
                End If

                   If Not dr.Item("Ds_MotivoRejeicao") Is DBNull.Value Then
                     DsMotivoRejeicao = CType(dr.Item("Ds_MotivoRejeicao"), String)
                 Else
                   DsMotivoRejeicao = String.Empty
                End If

                   If Not dr.Item("Ds_Protocolo") Is DBNull.Value Then
                     DsProtocolo = CType(dr.Item("Ds_Protocolo"), String)
                 Else
                   DsProtocolo = String.Empty
                End If

                   If Not dr.Item("Ds_ProtocoloCancelamento") Is DBNull.Value Then
                     DsProtocoloCancelamento = CType(dr.Item("Ds_ProtocoloCancelamento"), String)
                 Else
                   DsProtocoloCancelamento = String.Empty
                End If

                   If Not dr.Item("Dt_Envio") Is DBNull.Value Then
                     DtEnvio = CType(dr.Item("Dt_Envio"), DateTime)
                 Else
                     DtEnvio = Nothing
                End If

                   If Not dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                     IcSincronizado = CType(dr.Item("Ic_Sincronizado"), Boolean)
                 Else
                   IcSincronizado = Nothing
                End If

                   If Not dr.Item("Nm_CampoAlterado") Is DBNull.Value Then
                     NmCampoAlterado = CType(dr.Item("Nm_CampoAlterado"), String)
                 Else
                   NmCampoAlterado = String.Empty
                End If

                   If Not dr.Item("No_CTe") Is DBNull.Value Then
                     NoCTe = CType(dr.Item("No_CTe"), Integer)
                 Else
                   NoCTe = 0
                End If

                   If Not dr.Item("No_SequencialCorrecao") Is DBNull.Value Then
                     NoSequencialCorrecao = CType(dr.Item("No_SequencialCorrecao"), Integer)
                 Else
                   NoSequencialCorrecao = 0
                End If

                   ' The checksum is loaded here so a later _alterar can compare it with the
                   ' stored value in _validar.
                   If Not dr.Item("No_CheckSum") Is DBNull.Value Then
                     NoCheckSum = CType(dr.Item("No_CheckSum"), Integer)
                 Else
                   NoCheckSum = 0
                End If

            End If
			' The setters above raised the change flag, so it is cleared here and a freshly loaded
			' object reports no changes; an exception skips this reset.
			_icFoiAtualizado = False
          Catch ex As Exception
               Throw ex
          Finally
               ' The reader is closed in Finally so it is released whether the read succeeds or
               ' throws.
               If Not dr Is Nothing Then
                    dr.Close()
               End If
          End Try
     End Sub

     ''' <summary>
     ''' An explicit edit mode wins; otherwise the data layer's existence check decides, for example
     ''' a record with mode Nenhum whose keys already exist goes to _alterar.
     ''' </summary>
     Friend Sub _salvar()
          Try
			If NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluir Then
				_incluir()
			ElseIf NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterar Then
				_alterar()
			ElseIf FabricaDeDados.FabricarCorrecaoCteDAL()._existe(BDados, CdCorrecaoCte, CdPessoaUsuaria) Then
				_alterar()
			Else
				_incluir()
			End If

          Catch ex As Exception
               Throw ex
          End Try
     End Sub

     ''' <summary>
     ''' Missing keys are filled before validation and insert: a zero CdCorrecaoCte gets a new
     ''' identifier from the data layer, and a zero NoSequencialCorrecao gets the next sequence for
     ''' this user and NoCTe.
     ''' </summary>
     Friend Function _incluir() As Integer
          Try
               Dim dal As ICorrecaoCteDAL = FabricaDeDados.FabricarCorrecaoCteDAL
			 If CdCorrecaoCte = 0 Then
          CdCorrecaoCte = Me._consultarIdentificadorCorrecaoCte(dal)
     End If


     If NoSequencialCorrecao = 0 Then
          NoSequencialCorrecao = Me._obterNoSequencialCartaCorrecaoCTe(CdPessoaUsuaria, NoCTe)
     End If

			 ' With mode Incluir, _validar skips the checksum check, so in practice only
			 ' IcSincronizando and that check matter here.
			 _validar()
               dal._incluir(Me.BDados, Me)

          Catch ex As Exception
               Throw ex
          End Try
     End Function

	''' <summary>
	''' Validation runs before anything is written, so an outdated checksum blocks the update even
	''' when no field differs.
	''' </summary>
	Friend Function _alterar()
          Try
			 _validar()
               Dim dal As ICorrecaoCteDAL = FabricaDeDados.FabricarCorrecaoCteDAL()
			' The update is issued only when the stored row differs from this object in a compared
			' field.
			If _registroFoiAlterado() Then
				dal._alterar(Me.BDados, Me)
			End If
          Catch ex As Exception
               Throw ex
          End Try
     End Function

     ''' <summary>
     ''' Deletes by the same two-part key used for the lookup, with no validation first.
     ''' </summary>
     Friend Sub _excluir()
          Try
               Dim dal As ICorrecaoCteDAL = FabricaDeDados.FabricarCorrecaoCteDAL()
			 dal._excluir(BDados, CdCorrecaoCte, CdPessoaUsuaria)
          Catch ex As Exception
               Throw ex
          End Try
	End Sub

	''' <summary>
	''' Copies this object, reloads the copy from the database by its keys, and compares field by
	''' field. If no stored row exists, the copy keeps the copied values and this returns False.
	''' </summary>
	Friend Function _registroFoiAlterado() As Boolean
		Dim outraCorrecaoCteBO As CorrecaoCteBO = _clonarObjeto()
		outraCorrecaoCteBO._consultar()
		Return Not _objetoEIgual(outraCorrecaoCteBO)
	End Function

     ''' <summary>
     ''' Copies every compared field but not the checksum, edit mode or sync flag; the copy uses the
     ''' same BDados, so its _consultar runs on the same connection.
     ''' </summary>
     Friend Function _clonarObjeto() As BriviLio.Valor.CorrecaoCteBO

        Dim CorrecaoCteBO As BriviLio.Valor.CorrecaoCteBO
        CorrecaoCteBO = New BriviLio.Valor.CorrecaoCteBO(BDados)

        With CorrecaoCteBO
			.CdCondecaoDeUsoCorrecaoCte = _cdCondecaoDeUsoCorrecaoCte
			.CdCorrecaoCte = _cdCorrecaoCte
			.CdPessoaEmitente = _cdPessoaEmitente
			.CdPessoaUsuaria = _cdPessoaUsuaria
			.CdTipoCTe = _cdTipoCTe
			.DsAlteracao = _dsAlteracao
			.DsCorrecao = _dsCorrecao
			.DsEvento = _dsEvento
			.DsGrupoAlterado = _dsGrupoAlterado
			.DsMotivoRejeicao = _dsMotivoRejeicao
			.DsProtocolo = _dsProtocolo
			.DsProtocoloCancelamento = _dsProtocoloCancelamento
			.DtEnvio = _dtEnvio
			.IcSincronizado = _icSincronizado
			.NmCampoAlterado = _nmCampoAlterado
			.NoCTe = _noCTe
			.NoSequencialCorrecao = _noSequencialCorrecao

        End With

        Return CorrecaoCteBO

    End Function

	''' <summary>
	''' Returns False at the first field that differs. NoCheckSum is not compared, so a checksum
	''' change alone does not count as a change.
	''' </summary>
	Friend Function _objetoEIgual(ByVal CorrecaoCteBO As BriviLio.Valor.CorrecaoCteBO) As Boolean
        With CorrecaoCteBO

            If .CdCondecaoDeUsoCorrecaoCte <> _cdCondecaoDeUsoCorrecaoCte Then Return False
		If .CdCorrecaoCte <> _cdCorrecaoCte Then Return False
		If .CdPessoaEmitente <> _cdPessoaEmitente Then Return False
		If .CdPessoaUsuaria <> _cdPessoaUsuaria Then Return False
		If .CdTipoCTe <> _cdTipoCTe Then Return False
		If .DsAlteracao <> _dsAlteracao Then Return False
		If .DsCorrecao <> _dsCorrecao Then Return False
		If .DsEvento <> _dsEvento Then Return False
		If .DsGrupoAlterado <> _dsGrupoAlterado Then Return False
		If .DsMotivoRejeicao <> _dsMotivoRejeicao Then Return False
		If .DsProtocolo <> _dsProtocolo Then Return False
		If .DsProtocoloCancelamento <> _dsProtocoloCancelamento Then Return False
		If .DtEnvio <> _dtEnvio Then Return False
		If .IcSincronizado <> _icSincronizado Then Return False
		If .NmCampoAlterado <> _nmCampoAlterado Then Return False
		If .NoCTe <> _noCTe Then Return False
		If .NoSequencialCorrecao <> _noSequencialCorrecao Then Return False

        End With

        Return True

    End Function

     ''' <summary>
     ''' The new identifier comes from the data layer on the current connection, before the row is
     ''' inserted.
     ''' </summary>
     Private Function _consultarIdentificadorCorrecaoCte(ByRef dal As ICorrecaoCteDAL) As Integer
          Return dal._consultarIdentificador(BDados)
     End Function

#End Region

#Region "CTeBO"

     ''' <summary>
     ''' Cached CTe for this record's keys, filled by _obterCTeBO and reset to Nothing when a load
     ''' fails.
     ''' </summary>
     Friend _CTeBO As CTeBO

     ''' <summary>
     ''' Opens the connection for the lookup and closes it in Finally, so callers outside this class
     ''' need not manage it; internal code calls _obterCTeBO directly on an open connection.
     ''' </summary>
     Public Function CTe(Optional ByVal IcRefresh As Boolean = False) As CTeBO

          Try

               Me.BDados.AbrirConexao()

               Return Me._obterCTeBO(IcRefresh)

          Catch ex As Exception
               Throw ex
          Finally
               Me.BDados.FecharConexao()
          End Try

     End Function

     ''' <summary>
     ''' The cache is rebuilt when Contexto.IdConexao changes. _idConexaoCarregada belongs to this
     ''' cache only.
     ''' </summary>
     Friend Function _obterCTeBO(Optional ByVal IcRefresh As Boolean = False) As CTeBO
          ' The cache is created before the keys are checked, so a call that then throws can still
          ' leave a new, empty CTeBO cached.
          If Me._CTeBO Is Nothing Or Me._idConexaoCarregada <> Contexto.IdConexao Then
			  Me._CTeBO = New CTeBO(Me.BDados)
			Me._idConexaoCarregada = Contexto.IdConexao

          End If

          ' All four keys must be nonzero before the CTe can be looked up.
          If Me.CdPessoaUsuaria = 0 OrElse _
			  Me.CdTipoCTe = 0 OrElse _
			  Me.CdPessoaEmitente = 0 OrElse _
			        Me.NoCTe = 0 Then

			' Collects the missing key names; for example, with CdTipoCTe and NoCTe both zero the
			' message ends in " CdTipoCTe ;NoCTe".
			Dim nomeDoCampo As String = String.Empty
               If (Me.CdPessoaUsuaria = 0) Then
                    nomeDoCampo = "CdPessoaUsuaria"

          End If

               If (Me.CdTipoCTe = 0) Then
                    If nomeDoCampo = String.Empty Then
                         nomeDoCampo = " CdTipoCTe"
                    Else
                         nomeDoCampo &= " ;CdTipoCTe"
                    End If
			 End If

               If (Me.CdPessoaEmitente = 0) Then
                    If nomeDoCampo = String.Empty Then
                         nomeDoCampo = " CdPessoaEmitente"
                    Else
                         nomeDoCampo &= " ;CdPessoaEmitente"
                    End If
			 End If

               If (Me.NoCTe = 0) Then
                    If nomeDoCampo = String.Empty Then
                         nomeDoCampo = " NoCTe"
                    Else
                         nomeDoCampo &= " ;NoCTe"
                    End If
			 End If

			 Throw New Exception(" 'Na correção CTe' quando foi pesquisar CTe não foi informado o código " & nomeDoCampo)

          End If

          ' Verificar se é realmente necessario refresh
          ' Verificando se é o mesmo CTeBO ja carregado
          If Not IcRefresh AndAlso
			  Me._CTeBO.CdPessoaUsuaria = Me.CdPessoaUsuaria AndAlso
			  Me._CTeBO.CdTipoCTe = Me.CdTipoCTe AndAlso
			  Me._CTeBO.CdPessoaEmitente = Me.CdPessoaEmitente AndAlso
			        Me._CTeBO.NoCTe = Me.NoCTe Then

               ' Same keys and no refresh requested: the loaded CTe is reused without a query,
               ' which makes the repeated _obterCTeBO(False) calls in the printing and email
               ' methods cheap.
               Return Me._CTeBO

          End If

          ' The keys are copied into the cached object before its own _consultar runs, so it loads
          ' the CTe that matches this correction.
          Try
               With Me._CTeBO

                    .CdPessoaUsuaria = Me.CdPessoaUsuaria
                    .CdTipoCTe = Me.CdTipoCTe
                    .CdPessoaEmitente = Me.CdPessoaEmitente
                    .NoCTe = Me.NoCTe
					 Me._CTeBO._consultar()


          End With
          Catch ex As Exception
               ' The cache is dropped on failure so a half-loaded CTe is never returned; the next
               ' call creates a new one.
               Me._CTeBO = Nothing
               Throw ex
          End Try
          Return Me._CTeBO
     End Function


#End Region

#Region "CondicaoDeUsoCorrecaoCteBO"

     ''' <summary>
     ''' Cached usage condition for CdPessoaUsuaria and CdCondecaoDeUsoCorrecaoCte, managed like the
     ''' CTe cache above.
     ''' </summary>
     Friend _condicaoDeUsoCorrecaoCteBO As CondicaoDeUsoCorrecaoCteBO

     ''' <summary>
     ''' Opens the connection for the lookup and closes it in Finally, in the same way as CTe.
     ''' </summary>
     Public Function CondicaoDeUsoCorrecaoCte(Optional ByVal IcRefresh As Boolean = False) As CondicaoDeUsoCorrecaoCteBO

          Try

               Me.BDados.AbrirConexao()

               Return Me._obterCondicaoDeUsoCorrecaoCteBO(IcRefresh)

          Catch ex As Exception
               Throw ex
          Finally
               Me.BDados.FecharConexao()
          End Try

     End Function

     ''' <summary>
     ''' Metodo Oficial para _obter CondicaoDeUsoCorrecaoCte que deve ser usado por todas as class
     ''' </summary>
     Friend Function _obterCondicaoDeUsoCorrecaoCteBO(Optional ByVal IcRefresh As Boolean = False) As CondicaoDeUsoCorrecaoCteBO


          ' Rebuilt when Contexto.IdConexao changes, using its own marker apart from the CTeBO cache.
          If Me._condicaoDeUsoCorrecaoCteBO Is Nothing Or Me._idConexaoCarregadaCondicao <> Contexto.IdConexao Then
			  Me._condicaoDeUsoCorrecaoCteBO = New CondicaoDeUsoCorrecaoCteBO(Me.BDados)
			Me._idConexaoCarregadaCondicao = Contexto.IdConexao

          End If

          ' Both keys must be nonzero. The error text reuses the CTe wording and names only the
          ' missing fields, for example " CdCondecaoDeUsoCorrecaoCte" when that key alone is zero.
          If Me.CdPessoaUsuaria = 0 OrElse
               Me.CdCondecaoDeUsoCorrecaoCte = 0 Then

			Dim nomeDoCampo As String = String.Empty
               If (Me.CdPessoaUsuaria = 0) Then
                    nomeDoCampo = "CdPessoaUsuaria"

          End If

               If (Me.CdCondecaoDeUsoCorrecaoCte = 0) Then
                    If nomeDoCampo = String.Empty Then
                         nomeDoCampo = " CdCondecaoDeUsoCorrecaoCte"
                    Else
                         nomeDoCampo &= " ;CdCondecaoDeUsoCorrecaoCte"
                    End If
			 End If

			 Throw New Exception(" 'Na correção CTe' quando foi pesquisar CTe não foi informado o código " & nomeDoCampo)

          End If

          ' Verificar se é realmente necessario refresh
          ' Verificando se é o mesmo CondicaoDeUsoCorrecaoCteBO ja carregado
          If Not IcRefresh AndAlso
          Me._condicaoDeUsoCorrecaoCteBO.CdPessoaUsuaria = Me.CdPessoaUsuaria AndAlso
               Me._condicaoDeUsoCorrecaoCteBO.CdCondecaoDeUsoCorrecaoCte = Me.CdCondecaoDeUsoCorrecaoCte Then

               ' Reused when both keys match and no refresh was requested.
               Return Me._condicaoDeUsoCorrecaoCteBO

          End If

          Try
               With Me._condicaoDeUsoCorrecaoCteBO

                    .CdPessoaUsuaria = Me.CdPessoaUsuaria
                    .CdCondecaoDeUsoCorrecaoCte = Me.CdCondecaoDeUsoCorrecaoCte

                    ._consultar()

          End With
          Catch ex As Exception
               ' A failed load clears the cache so a partly filled object is not kept.
               Me._condicaoDeUsoCorrecaoCteBO = Nothing
               Throw ex
          End Try


          Return Me._condicaoDeUsoCorrecaoCteBO

     End Function


#End Region

     ''' <summary>
     ''' The data-layer instance is created even when IcSincronizando makes the method return early.
     ''' </summary>
     Private Sub _validar()

          Dim dal As ICorrecaoCteDAL = FabricaDeDados.FabricarCorrecaoCteDAL()

          Dim erros As New List(Of ExceptionValidacaoVO)
          Dim existeErro As Boolean = False

		 ' Se TRUE , durante o _adicionar não precisa validar pois já foi validada
          If IcSincronizando Then
               Exit Sub
		 End If

		  Dim noCheckSumAtual As Integer

          ' Optimistic check for updates only: the stored checksum is read again and must equal
          ' the one loaded by _consultar. For example, stored 6 and loaded 5 means another save
          ' came in between, so the update is refused.
          If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            noCheckSumAtual = dal._obterNoCheckSum(BDados, CdCorrecaoCte, CdPessoaUsuaria)

            If Not (noCheckSumAtual = NoCheckSum) Then
                 erros.Add(New ExceptionValidacaoVO("CdCorrecaoCte", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                 existeErro = True
            End If
          End If

          ' Errors are gathered in a list and thrown together as one ErroValidacaoException whose
          ' message contains the record's CdCorrecaoCte.
          If existeErro Then
               Throw New ErroValidacaoException(String.Format("Erro na validação da {0}",
                                                   CdCorrecaoCte.ToString()),
                                                   Nothing,
                                                   erros)
          End If

     End Sub

     ''' <summary>
     ''' The NoCTe parameter is not read; the event uses the object's own NoCTe through the CTe
     ''' cache.
     ''' </summary>
     Friend Function _enviarCartaCorrecaoCTeParaSefaz(ByVal NoCTe As Integer) As Boolean

          Dim TpAmb As BriviLio.ValorCTe.TipoAmbiente
          ' The environment is chosen by machine name: some fixed names go to Homologacao and the
          ' rest to Producao.
          If My.Computer.Name = "estacao1.example" Then
            TpAmb = BriviLio.ValorCTe.TipoAmbiente.Homologacao
          ElseIf My.Computer.Name.Length < 8 Then
            TpAmb = BriviLio.ValorCTe.TipoAmbiente.Producao
          ElseIf My.Computer.Name = "estacao2.example" OrElse My.Computer.Name = "estacao3.example" OrElse My.Computer.Name.Substring(0, 8) = "estacao4.example" OrElse My.Computer.Name = "estacao5.example" OrElse My.Computer.Name = "estacao6.example" Then
            TpAmb = BriviLio.ValorCTe.TipoAmbiente.Homologacao
          Else
            TpAmb = BriviLio.ValorCTe.TipoAmbiente.Producao
          End If

          ' The issuing company's person, city and UF must all resolve, otherwise sending stops
          ' with an exception before any event is built.
          Dim Pessoa As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)
          If Pessoa Is Nothing Then Throw New Exception("Não possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")

          Dim Cidade As CidadeBO = Pessoa._obterCidade(False)
          If Cidade Is Nothing Then Throw New Exception("Não possivel obter a Cidade na Nota de Saida")

          Dim UF As UFBO = Cidade._obterUF(False)
          If UF Is Nothing Then Throw New Exception("Não possivel obter a UF na Nota de Saida")

          ' The event carries exactly one correction item built from this record, with accents
          ' removed from the text fields and NoSequencialCorrecao as the item number.
          Dim Eventos As New List(Of BriviLio.ValorCTe.XML.evCCeCTeInfCorrecao)
          Dim EventoDaCarta As New BriviLio.ValorCTe.XML.evCCeCTeInfCorrecao
          EventoDaCarta.grupoAlterado = Comum.ValidarCampo.RemoveAcentos(Me.DsGrupoAlterado)
          EventoDaCarta.campoAlterado = Comum.ValidarCampo.RemoveAcentos(Me.NmCampoAlterado)
          EventoDaCarta.valorAlterado = Comum.ValidarCampo.RemoveAcentos(Me.DsAlteracao)
          EventoDaCarta.nroItemAlterado = Me.NoSequencialCorrecao
          Eventos.Add(EventoDaCarta)

          ' A signing certificate is required both to build the event and to send it.
          If Contexto.CertificadoBO.DsCertificado = Nothing Then
               Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
          End If

          ' The document number is stripped of dots, slashes and hyphens, so "1.2/3-4" becomes
          ' "1234". The access key comes from the cached CTe, and Producao maps to TAmb.Item1
          ' while any other environment maps to Item2.
          Dim carr As New BriviLio.ValorCTe.XML.TEvento( _
               Pessoa.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""),
               Me._obterCTeBO(False).DsChaveCTe,
               Eventos,
               IIf(TpAmb = BriviLio.ValorCTe.TipoAmbiente.Producao, BriviLio.ValorCTe.XML.TAmb.Item1, BriviLio.ValorCTe.XML.TAmb.Item2),
               Me.NoSequencialCorrecao,
               Contexto.CertificadoBO.DsCertificado)
          ' The event is saved locally before sending, so a copy exists even if the send fails.
          carr.SalvarCCeBanco(Pessoa.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""), "")

          Dim tRetEven As BriviLio.ValorCTe.XML.TRetEvento = carr.Enviar(False, Contexto.CertificadoBO.DsCertificado)
          ' When the response has no infEvento, nothing is saved or changed and the method still
          ' returns True.
          If Not IsNothing(tRetEven.infEvento) Then
               ' Status 135 is treated as accepted: the processed event is saved, the protocol is
               ' stored, the cancellation protocol and rejection reason are cleared, and the
               ' record is persisted.
               If tRetEven.infEvento.cStat = 135 Then
                    Dim carrProc As New BriviLio.ValorCTe.XML.TProcEvento
                    carrProc.eventoCTe = carr
                    carrProc.retEventoCTe = tRetEven
                    carrProc.versao = "3.00"
                    carrProc.SalvarBancoLocal(Pessoa.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""), "")

                    Me.DsProtocolo = tRetEven.infEvento.nProt
                    Me.DsProtocoloCancelamento = String.Empty
                    Me.DsMotivoRejeicao = String.Empty
                    ' _alterar writes only when the stored row differs, and still runs the
                    ' checksum check when the edit mode is Alterar.
                    Me._alterar()

                    Me._imprimirCartaCarrecaoCTe()
                    ' Called with False, so an email failure is only logged and does not undo the
                    ' accepted event.
                    Me._enviarEmailCTe(False)
               Else
                    ' Any other status is kept as text in the form "Stat  : <cStat> ,<xMotivo>"
                    ' and saved, and the method returns False.
                    Me.DsMotivoRejeicao = "Stat  : " & tRetEven.infEvento.cStat & " ," & tRetEven.infEvento.xMotivo
                    Me._alterar()
                    Return False
               End If
          End If
          Return True

     End Function

     ''' <summary>
     ''' Requires the company's person to resolve, then writes the correction PDF to the Dacte
     ''' folder under the CTe access key and opens it with the default handler for the file type.
     ''' </summary>
     Friend Function _imprimirCartaCarrecaoCTe() As Boolean

          Dim Pessoa As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)
          If Pessoa Is Nothing Then Throw New Exception("Não possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")


          Dim telerikCur As New BriviLio.ValorCTe.PDF.CartaDeCorrecao
          ' An existing file with the same name is overwritten; _enviarEmailCTe later expects this
          ' exact path.
          IO.File.WriteAllBytes(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Dacte\" & Me._obterCTeBO(False).DsChaveCTe & "-CCe.pdf", telerikCur.GetDacte(Me._obterCTeBO(False).DsChaveCTe, Me._obterCTeBO(False).DsChaveCTe, Me._obterCTeBO(False).NmPessoaDestinatario, Me.NoCTe, Me._obterCTeBO(False).HrEmissao))
          System.Diagnostics.Process.Start(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Dacte\" & Me._obterCTeBO(False).DsChaveCTe & "-CCe.pdf")

          Return True

     End Function

     ''' <summary>
     ''' The recipient comes from the CTe's recipient person. The PDF and both XML files must
     ''' already exist, so printing and the saved events must come before this call.
     ''' </summary>
     Friend Function _enviarEmailCTe(Optional ByVal IcEnviarEmailDoFormulario As Boolean = False) As Boolean

          Dim Pessoa As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)
          If Pessoa Is Nothing Then Throw New Exception("Não possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")

          Dim PessoaEmpresa As PessoaBO = Me._obterCTeBO(False)._obterPessoaDestinatario(False)
          If PessoaEmpresa Is Nothing Then Throw New Exception("Não possivel obter a Pessoa na Nota de Saida")

          Dim emailsPara As String
          ' A missing accounts-payable address stops the email. Only form mode asks the user for
          ' one, and an empty answer or Cancel returns False.
          If PessoaEmpresa.NmEMailContasPagar = Nothing Then
               If IcEnviarEmailDoFormulario Then
                    emailsPara = InputBox("Não exite email cadastrado Nota :" & Me.NoCTe.ToString & ", informe ou clique em <cancelar> para desistir.", "Enviar Email", "")
                    If emailsPara = String.Empty Then Return False
               Else
                    Return False
               End If
          ElseIf PessoaEmpresa.NmEMailContasPagar <> Nothing And PessoaEmpresa.DsEMailCliente <> Nothing Then
               emailsPara = PessoaEmpresa.NmEMailContasPagar & ";" & PessoaEmpresa.DsEMailCliente
          Else
               emailsPara = PessoaEmpresa.NmEMailContasPagar
          End If

          Dim EmailCaptionPara As String = "Conhecimento de Transporte Eletrônico; " & Contexto.NmFantasiaCliente

          Dim emailTextoBody As New Text.StringBuilder
          emailTextoBody.AppendLine("Anexo os arquivos XML e DANFE referente a CCe: " & Me.NoCTe.ToString())
          emailTextoBody.AppendLine("")
          emailTextoBody.AppendLine(", Esse é um e-mail automatico")
          ' Each required attachment is checked before sending; a missing file throws, naming that
          ' file.
          If Not IO.File.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" & Me._obterCTeBO(False).DsChaveCTe & "CCe-ret.xml") Then Throw New Exception("Não foi encontrado o " & Me._obterCTeBO(False).DsChaveCTe & "CCe-ret.xml" & " para enviar o e-mail")
          If Not IO.File.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" & Me._obterCTeBO(False).DsChaveCTe & "CCe-env.xml") Then Throw New Exception("Não foi encontrado o " & Me._obterCTeBO(False).DsChaveCTe & "CCe-env.xml" & " para enviar o e-mail")
          If Not IO.File.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Dacte\" & Me._obterCTeBO(False).DsChaveCTe & "-CCe.pdf") Then Throw New Exception("Não foi encontrado o " & Me._obterCTeBO(False).DsChaveCTe & "-CCe.pdf" & " para enviar o e-mail")
          ' The attachments are passed as one ";"-separated list in the order PDF, sent XML,
          ' return XML.
          Dim email_Anexos As String = Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Dacte\" & Me._obterCTeBO(False).DsChaveCTe & "-CCe.pdf" & ";" &
                                       Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" & Me._obterCTeBO(False).DsChaveCTe & "CCe-env.xml" & ";" &
                                       Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlCteDeContigencia\" & Me._obterCTeBO(False).DsChaveCTe & "CCe-ret.xml"

          ' In form mode a send error is logged and rethrown so the user sees it.
          If IcEnviarEmailDoFormulario Then
            Try
                 Comum.GerarEMail.EMail.EnviarEMailPeloGenerico(Comum.Constante.SERVIDORSMTP, Comum.Constante.PORTA, Comum.Constante.SSL, Comum.Constante.USUARIO, Comum.Constante.SENHA, Comum.Constante.EMAILREMETENTE, emailsPara, EmailCaptionPara, email_Anexos, emailTextoBody.ToString())
            Catch ex As Exception
                 Comum.Log.LogErros.Escrever(My.Application.Log, ex, TraceEventType.Error, Contexto.IdClienteBD)
                 Throw ex
            End Try

          Else
            ' In automatic mode a send error is only logged, and the method still returns True.
            Try
                 Comum.GerarEMail.EMail.EnviarEMailPeloGenerico(Comum.Constante.SERVIDORSMTP, Comum.Constante.PORTA, Comum.Constante.SSL, Comum.Constante.USUARIO, Comum.Constante.SENHA, Comum.Constante.EMAILREMETENTE, emailsPara, EmailCaptionPara, email_Anexos, emailTextoBody.ToString())
            Catch ex As Exception
                 Comum.Log.LogErros.Escrever(My.Application.Log, ex, TraceEventType.Error, Contexto.IdClienteBD)
            End Try

          End If
          Return True

     End Function


     ''' <summary>
     ''' Delegates to the data layer for the next correction sequence for this user and CTe number,
     ''' used when an insert has no sequence yet.
     ''' </summary>
     Private Function _obterNoSequencialCartaCorrecaoCTe(ByVal CdPessoaUsuaria As Integer, ByRef NoCTe As Integer) As Integer
          Return FabricaDeDados.FabricarCorrecaoCteDAL()._obterNoSequencialCartaCorrecaoCTe(BDados, CdPessoaUsuaria, NoCTe)
     End Function

End Class
