''' <summary>
''' Holds one row of management account settings, keyed by CdPessoaUsuaria: sixteen account codes
''' plus a sync flag and a checksum. Each persistence step goes through a data access object from
''' FabricaDeDados, and every call uses the database held in BDados. _consultar loads the row and
''' then clears the change flag. _salvar chooses between _incluir and _alterar. _alterar writes only
''' when a fresh copy read from the database differs from this object, and _validar refuses an
''' update whose NoCheckSum no longer matches the stored one, so the row should be loaded before it
''' is altered.
''' </summary>
Public Class ParametroContaGerencialBO
	#Region "--- PROPRIEDADES ---"
	Private _cdContaAPagar As Integer
	Public Property CdContaAPagar() As Integer
		Get
			Return _cdContaAPagar
		End Get
		Set(value As Integer)
			' Every tracked setter returns early on an unchanged value, so only a real change
			' raises the flag. Setting CdContaAPagar to 5 when it already holds 5 leaves
			' FoiAtualizado as it was, while setting 6 over 5 makes it True.
			If _cdContaAPagar = value Then Return
			_cdContaAPagar = value
			_icFoiAtualizado = True
		End Set
	End Property

	Private _cdContaAReceber As Integer
	Public Property CdContaAReceber() As Integer
		Get
			Return _cdContaAReceber
		End Get
		Set(value As Integer)
			If _cdContaAReceber = value Then Return
			_cdContaAReceber = value
			_icFoiAtualizado = True
		End Set
	End Property

	Private _cdContaAReceberAFaturar As Integer
	Public Property CdContaAReceberAFaturar() As Integer
		Get
			Return _cdContaAReceberAFaturar
		End Get
		Set(value As Integer)
			If _cdContaAReceberAFaturar = value Then Return
			_cdContaAReceberAFaturar = value
			_icFoiAtualizado = True
		End Set
	End Property

	Private _cdContaAtivoImobilizado As Integer
	Public Property CdContaAtivoImobilizado() As Integer
		Get
			Return _cdContaAtivoImobilizado
		End Get
		Set(value As Integer)
			If _cdContaAtivoImobilizado = value Then Return
			_cdContaAtivoImobilizado = value
			_icFoiAtualizado = True
		End Set
	End Property

	Private _cdContaCaixa As Integer
	Public Property CdContaCaixa() As Integer
		Get
			Return _cdContaCaixa
		End Get
		Set(value As Integer)
			If _cdContaCaixa = value Then Return
			_cdContaCaixa = value
			_icFoiAtualizado = True
		End Set
	End Property

	Private _cdContaCartaFreteAFaturar As Integer
	Public Property CdContaCartaFreteAFaturar() As Integer
		Get
			Return _cdContaCartaFreteAFaturar
		End Get
		Set(value As Integer)
			If _cdContaCartaFreteAFaturar = value Then Return
			_cdContaCartaFreteAFaturar = value
			_icFoiAtualizado = True
		End Set
	End Property

	Private _cdContaChequeEmCarteira As Integer
	Public Property CdContaChequeEmCarteira() As Integer
		Get
			Return _cdContaChequeEmCarteira
		End Get
		Set(value As Integer)
			If _cdContaChequeEmCarteira = value Then Return
			_cdContaChequeEmCarteira = value
			_icFoiAtualizado = True
		End Set
	End Property

	Private _cdContaChequeTrocoEmitido As Integer
	Public Property CdContaChequeTrocoEmitido() As Integer
		Get
			Return _cdContaChequeTrocoEmitido
		End Get
		Set(value As Integer)
			If _cdContaChequeTrocoEmitido = value Then Return
			_cdContaChequeTrocoEmitido = value
			_icFoiAtualizado = True
		End Set
	End Property

	Private _cdContaDespesaPerdaEstoque As Integer
	Public Property CdContaDespesaPerdaEstoque() As Integer
		Get
			Return _cdContaDespesaPerdaEstoque
		End Get
		Set(value As Integer)
			If _cdContaDespesaPerdaEstoque = value Then Return
			_cdContaDespesaPerdaEstoque = value
			_icFoiAtualizado = True
		End Set
	End Property

	Private _cdContaDiferencaCaixa As Integer
	Public Property CdContaDiferencaCaixa() As Integer
		Get
			Return _cdContaDiferencaCaixa
		End Get
		Set(value As Integer)
			If _cdContaDiferencaCaixa = value Then Return
			_cdContaDiferencaCaixa = value
			_icFoiAtualizado = True
		End Set
	End Property

	Private _cdContaEstoque As Integer
	Public Property CdContaEstoque() As Integer
		Get
			Return _cdContaEstoque
		End Get
		Set(value As Integer)
			If _cdContaEstoque = value Then Return
			_cdContaEstoque = value
			_icFoiAtualizado = True
		End Set
	End Property

	Private _cdContaHaverCliente As Integer
	Public Property CdContaHaverCliente() As Integer
		Get
			Return _cdContaHaverCliente
		End Get
		Set(value As Integer)
			If _cdContaHaverCliente = value Then Return
			_cdContaHaverCliente = value
			_icFoiAtualizado = True
		End Set
	End Property

	Private _cdContaLucroAcumulado As Integer
	Public Property CdContaLucroAcumulado() As Integer
		Get
			Return _cdContaLucroAcumulado
		End Get
		Set(value As Integer)
			If _cdContaLucroAcumulado = value Then Return
			_cdContaLucroAcumulado = value
			_icFoiAtualizado = True
		End Set
	End Property

	Private _cdContaPrejuizoAcumulado As Integer
	Public Property CdContaPrejuizoAcumulado() As Integer
		Get
			Return _cdContaPrejuizoAcumulado
		End Get
		Set(value As Integer)
			If _cdContaPrejuizoAcumulado = value Then Return
			_cdContaPrejuizoAcumulado = value
			_icFoiAtualizado = True
		End Set
	End Property

	Private _cdContaReceitaSobraEstoque As Integer
	Public Property CdContaReceitaSobraEstoque() As Integer
		Get
			Return _cdContaReceitaSobraEstoque
		End Get
		Set(value As Integer)
			If _cdContaReceitaSobraEstoque = value Then Return
			_cdContaReceitaSobraEstoque = value
			_icFoiAtualizado = True
		End Set
	End Property

	Private _cdContaValeAFaturar As Integer
	Public Property CdContaValeAFaturar() As Integer
		Get
			Return _cdContaValeAFaturar
		End Get
		Set(value As Integer)
			If _cdContaValeAFaturar = value Then Return
			_cdContaValeAFaturar = value
			_icFoiAtualizado = True
		End Set
	End Property

	''' <summary>
	''' CdPessoaUsuaria is the key passed to every DAL lookup, existence check, checksum read and
	''' delete below; _consultar treats 0 as no key given.
	''' </summary>
	Private _cdPessoaUsuaria As Integer
	Public Property CdPessoaUsuaria() As Integer
		Get
			Return _cdPessoaUsuaria
		End Get
		Set(value As Integer)
			If _cdPessoaUsuaria = value Then Return
			_cdPessoaUsuaria = value
			_icFoiAtualizado = True
		End Set
	End Property

	''' <summary>
	''' IcSincronizado is tracked like the account codes, and it also takes part in _objetoEIgual,
	''' so changing only this flag is enough to make _alterar write.
	''' </summary>
	Private _icSincronizado As Boolean
	Public Property IcSincronizado() As Boolean
		Get
			Return _icSincronizado
		End Get
		Set(value As Boolean)
			If _icSincronizado = value Then Return
			_icSincronizado = value
			_icFoiAtualizado = True
		End Set
	End Property

	''' <summary>
	''' Unlike the tracked properties, this setter never raises the change flag. The value is the
	''' checksum read by _consultar, and _validar compares it with the stored one before an update.
	''' </summary>
	Private _noCheckSum As Integer
	Public Property NoCheckSum() As Integer
		Get
			Return _noCheckSum
		End Get
		Set(value As Integer)
			_noCheckSum = value
		End Set
	End Property

	''' <summary>
	''' Raised by the tracked setters and cleared only at the end of _consultar; FoiAtualizado
	''' exposes it.
	''' </summary>
	Private _icFoiAtualizado As Boolean

	''' <summary>
	''' Decides which branch _salvar takes and whether _validar runs the checksum check; setting it
	''' does not count as a change.
	''' </summary>
	Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
	Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(value As Comum.Enumerador.TipoEdicao)
			_noEdicaoObjeto = value
		End Set
	End Property

	''' <summary>
	''' While True, _validar returns at once, so no checksum check happens on any save path.
	''' </summary>
	Private _icSincronizando As Boolean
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
	''' <summary>
	''' Set by the constructor or DefinirBDados and handed to every DAL call and to every clone made
	''' by _clonarObjeto.
	''' </summary>
	Private _BDados As BancoDeDados
	#End Region

	#Region "--- MÉTODOS ---"
	''' <summary>
	''' Writes the fields directly instead of through the setters, so the change flag keeps its
	''' current value. NoEdicaoObjeto, IcSincronizando and BDados are not reset.
	''' </summary>
	Public Sub Limpar()
		_cdContaAPagar = 0
		_cdContaAReceber = 0
		_cdContaAReceberAFaturar = 0
		_cdContaAtivoImobilizado = 0
		_cdContaCaixa = 0
		_cdContaCartaFreteAFaturar = 0
		_cdContaChequeEmCarteira = 0
		_cdContaChequeTrocoEmitido = 0
		_cdContaDespesaPerdaEstoque = 0
		_cdContaDiferencaCaixa = 0
		_cdContaEstoque = 0
		_cdContaHaverCliente = 0
		_cdContaLucroAcumulado = 0
		_cdContaPrejuizoAcumulado = 0
		_cdContaReceitaSobraEstoque = 0
		_cdContaValeAFaturar = 0
		_cdPessoaUsuaria = 0
		_icSincronizado = False
		_noCheckSum = 0

	End Sub

	''' <summary>
	''' True once any tracked setter has changed a value since construction or since the last
	''' _consultar.
	''' </summary>
	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function

	''' <summary>
	''' Only code in the same assembly can construct the object, and it must supply the database it
	''' will use.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

	''' <summary>
	''' Rebinding affects every later DAL call, and clones made afterwards share the new database.
	''' </summary>
	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

   ''' <summary>
   ''' Loads the stored row for CdPessoaUsuaria into this object's properties, going through the
   ''' setters.
   ''' </summary>
   Friend Sub _consultar()
      ' A zero key is rejected before any DAL object is created or any query runs.
      If Me.CdPessoaUsuaria = 0 Then
         Throw New Exception("Erro na consulta da ParametroContaGerencial, não foi informado o código para pesquisa")
      End If


      Dim dalParametroContaGerencial As IParametroContaGerencialDAL
      dalParametroContaGerencial = FabricaDeDados.FabricarParametroContaGerencialDAL
      Dim drParametroContaGerencial As Common.DbDataReader = Nothing

      Try
         With dalParametroContaGerencial
            ' Only the first row of the reader is used; any further rows are ignored.
            drParametroContaGerencial = ._consultar(Me.BDados, Me.CdPessoaUsuaria)
            ' When no row matches, every property keeps its current value, yet the change flag is
            ' still cleared below.
            If drParametroContaGerencial.Read Then
               ' Each DBNull column maps to 0 or False, so a null column and a stored zero look
               ' the same after loading.
               If Not drParametroContaGerencial("Cd_ContaAPagar") Is DBNull.Value Then
                  Me.CdContaAPagar = drParametroContaGerencial("Cd_ContaAPagar")
               Else
                  Me.CdContaAPagar = 0
               End If
               If Not drParametroContaGerencial("Cd_ContaAReceber") Is DBNull.Value Then
                  Me.CdContaAReceber = drParametroContaGerencial("Cd_ContaAReceber")
               Else
                  Me.CdContaAReceber = 0
               End If
               If Not drParametroContaGerencial("Cd_ContaAReceberAFaturar") Is DBNull.Value Then
                  Me.CdContaAReceberAFaturar = drParametroContaGerencial("Cd_ContaAReceberAFaturar")
               Else
                  Me.CdContaAReceberAFaturar = 0
               End If
               If Not drParametroContaGerencial("Cd_ContaAtivoImobilizado") Is DBNull.Value Then
                  Me.CdContaAtivoImobilizado = drParametroContaGerencial("Cd_ContaAtivoImobilizado")
               Else
                  Me.CdContaAtivoImobilizado = 0
               End If
               If Not drParametroContaGerencial("Cd_ContaCaixa") Is DBNull.Value Then
                  Me.CdContaCaixa = drParametroContaGerencial("Cd_ContaCaixa")
               Else
                  Me.CdContaCaixa = 0
               End If
               If Not drParametroContaGerencial("Cd_ContaCartaFreteAFaturar") Is DBNull.Value Then
                  Me.CdContaCartaFreteAFaturar = drParametroContaGerencial("Cd_ContaCartaFreteAFaturar")
               Else
                  Me.CdContaCartaFreteAFaturar = 0
               End If
               If Not drParametroContaGerencial("Cd_ContaChequeEmCarteira") Is DBNull.Value Then
                  Me.CdContaChequeEmCarteira = drParametroContaGerencial("Cd_ContaChequeEmCarteira")
               Else
                  Me.CdContaChequeEmCarteira = 0
               End If
               If Not drParametroContaGerencial("Cd_ContaChequeTrocoEmitido") Is DBNull.Value Then
                  Me.CdContaChequeTrocoEmitido = drParametroContaGerencial("Cd_ContaChequeTrocoEmitido")
               Else
                  Me.CdContaChequeTrocoEmitido = 0
               End If
               If Not drParametroContaGerencial("Cd_ContaDespesaPerdaEstoque") Is DBNull.Value Then
                  Me.CdContaDespesaPerdaEstoque = drParametroContaGerencial("Cd_ContaDespesaPerdaEstoque")
               Else
                  Me.CdContaDespesaPerdaEstoque = 0
               End If
               If Not drParametroContaGerencial("Cd_ContaDiferencaCaixa") Is DBNull.Value Then
                  Me.CdContaDiferencaCaixa = drParametroContaGerencial("Cd_ContaDiferencaCaixa")
               Else
                  Me.CdContaDiferencaCaixa = 0
               End If
               If Not drParametroContaGerencial("Cd_ContaEstoque") Is DBNull.Value Then
                  Me.CdContaEstoque = drParametroContaGerencial("Cd_ContaEstoque")
               Else
                  Me.CdContaEstoque = 0
               End If
               If Not drParametroContaGerencial("Cd_ContaHaverCliente") Is DBNull.Value Then
                  Me.CdContaHaverCliente = drParametroContaGerencial("Cd_ContaHaverCliente")
               Else
                  Me.CdContaHaverCliente = 0
               End If
               If Not drParametroContaGerencial("Cd_ContaLucroAcumulado") Is DBNull.Value Then
                  Me.CdContaLucroAcumulado = drParametroContaGerencial("Cd_ContaLucroAcumulado")
               Else
                  Me.CdContaLucroAcumulado = 0
               End If
               If Not drParametroContaGerencial("Cd_ContaPrejuizoAcumulado") Is DBNull.Value Then
                  Me.CdContaPrejuizoAcumulado = drParametroContaGerencial("Cd_ContaPrejuizoAcumulado")
               Else
                  Me.CdContaPrejuizoAcumulado = 0
               End If
               If Not drParametroContaGerencial("Cd_ContaReceitaSobraEstoque") Is DBNull.Value Then
                  Me.CdContaReceitaSobraEstoque = drParametroContaGerencial("Cd_ContaReceitaSobraEstoque")
               Else
                  Me.CdContaReceitaSobraEstoque = 0
               End If
               If Not drParametroContaGerencial("Cd_ContaValeAFaturar") Is DBNull.Value Then
                  Me.CdContaValeAFaturar = drParametroContaGerencial("Cd_ContaValeAFaturar")
               Else
                  Me.CdContaValeAFaturar = 0
               End If
               If Not drParametroContaGerencial("Cd_PessoaUsuaria") Is DBNull.Value Then
                  ' The key is reassigned from the row; since the row was found by this same key,
                  ' the value normally stays the same.
                  Me.CdPessoaUsuaria = drParametroContaGerencial("Cd_PessoaUsuaria")
               Else
                  Me.CdPessoaUsuaria = 0
               End If
               If Not drParametroContaGerencial("Ic_Sincronizado") Is DBNull.Value Then
                  Me.IcSincronizado = drParametroContaGerencial("Ic_Sincronizado")
               Else
                  Me.IcSincronizado = False
               End If
               If Not drParametroContaGerencial("No_CheckSum") Is DBNull.Value Then
                  ' Keeps the stored checksum so that a later update can be checked against it in
                  ' _validar.
                  Me.NoCheckSum = drParametroContaGerencial("No_CheckSum")
               Else
                  Me.NoCheckSum = 0
               End If
            End If
            ' The setters above raise the flag for every column that differed, so it is cleared
            ' here and the freshly loaded object counts as unchanged.
            Me._icFoiAtualizado = False
         End With

      Catch ex As Exception
         Throw ex
      Finally
         ' The reader is closed whether loading succeeds or throws. The null test covers a failure
         ' before the reader was assigned.
         If Not drParametroContaGerencial Is Nothing Then
            drParametroContaGerencial.Close()
         End If
      End Try
   End Sub

   ''' <summary>
   ''' Salva o DAL controlando as transações
   ''' </summary>
   Friend Sub _salvar()
      Try
         ' An explicit mode set by the caller always wins over the database check below.
         If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
            Me._incluir()
         ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            Me._alterar()
         Else
            ' Caso o usuário não tenha definido se é inserção ou alteração
            ' verifica se a chave já existe na base e assume uma edição caso já exista ou uma inserção
            Dim dalParametroContaGerencial As IParametroContaGerencialDAL
            dalParametroContaGerencial = FabricaDeDados.FabricarParametroContaGerencialDAL
            ' On this fallback path NoEdicaoObjeto is not Alterar, so the _alterar chosen here
            ' runs _validar without the checksum comparison.
            If dalParametroContaGerencial._existe(Me.BDados, Me.CdPessoaUsuaria) Then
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
   ''' Inclui o objeto no DAL, não controla as transações
   ''' </summary>
   Friend Function _incluir() As Integer
      Try
         'Instanciar camada de dados
         Dim dalParametroContaGerencial As IParametroContaGerencialDAL = FabricaDeDados.FabricarParametroContaGerencialDAL

         ' _validar can only raise an error in Alterar mode, so on an insert it finds nothing to
         ' report unless that mode was set.
         Me._validar()

         With dalParametroContaGerencial
            ' The whole object is passed, and the DAL reads the values to insert from its
            ' properties.
            ._incluir(Me.BDados, Me)
         End With


      Catch ex As Exception
         Throw ex
      End Try

   End Function

   ''' <summary>
   ''' Altera o objeto no DAL, não controla as transações
   ''' </summary>
   Friend Function _alterar()
      Try

         ' Validation runs before the comparison, so a stale checksum stops the update before the
         ' extra read made by _registroFoiAlterado.
         Me._validar()

         ' Verifica se houve mudanca no registro antes de realizar a alteracao
         ' comparando o objeto atual com o objeto no banco
         Dim dalParametroContaGerencial As IParametroContaGerencialDAL = FabricaDeDados.FabricarParametroContaGerencialDAL
         ' Skips the write when the stored row already equals this object; checking costs one
         ' extra query through a clone.
         If _registroFoiAlterado() Then
            With dalParametroContaGerencial
               ._alterar(Me.BDados, Me)
            End With
         End If
      Catch ex As Exception
         Throw ex
      End Try

   End Function

   ''' <summary>
   ''' Exclui o objeto no DAL, não controla as transações
   ''' </summary>
   Friend Sub _excluir()
      Try
         Dim dalParametroContaGerencial As IParametroContaGerencialDAL = FabricaDeDados.FabricarParametroContaGerencialDAL
         With dalParametroContaGerencial
         ' Deletion uses only the key. The in-memory values and the change flag are left as they
         ' are.
         ._excluir(Me.BDados, Me.CdPessoaUsuaria)
         End With

      Catch ex As Exception
         Throw ex
      End Try
   End Sub

   Friend Function _registroFoiAlterado() As Boolean
      ' Reads into a clone so that loading from the database cannot overwrite the values this
      ' object is about to save.
      Dim objetoBase As ParametroContaGerencialBO = Me._clonarObjeto
      ' If no row exists for the key, the clone keeps the copied values, the comparison finds them
      ' equal, and _alterar issues no update.
      objetoBase._consultar()
      Return Not Me._objetoEIgual(objetoBase)
   End Function

   Friend Function _clonarObjeto() As ParametroContaGerencialBO
      ' The clone shares this object's database. NoCheckSum, NoEdicaoObjeto and IcSincronizando
      ' are not copied, so they keep their defaults on the clone.
      Dim objetoClone As New ParametroContaGerencialBO(BDados)
      With objetoClone
         .CdContaAPagar = Me.CdContaAPagar
         .CdContaAReceber = Me.CdContaAReceber
         .CdContaAReceberAFaturar = Me.CdContaAReceberAFaturar
         .CdContaAtivoImobilizado = Me.CdContaAtivoImobilizado
         .CdContaCaixa = Me.CdContaCaixa
         .CdContaCartaFreteAFaturar = Me.CdContaCartaFreteAFaturar
         .CdContaChequeEmCarteira = Me.CdContaChequeEmCarteira
         .CdContaChequeTrocoEmitido = Me.CdContaChequeTrocoEmitido
         .CdContaDespesaPerdaEstoque = Me.CdContaDespesaPerdaEstoque
         .CdContaDiferencaCaixa = Me.CdContaDiferencaCaixa
         .CdContaEstoque = Me.CdContaEstoque
         .CdContaHaverCliente = Me.CdContaHaverCliente
         .CdContaLucroAcumulado = Me.CdContaLucroAcumulado
         .CdContaPrejuizoAcumulado = Me.CdContaPrejuizoAcumulado
         .CdContaReceitaSobraEstoque = Me.CdContaReceitaSobraEstoque
         .CdContaValeAFaturar = Me.CdContaValeAFaturar
         .CdPessoaUsuaria = Me.CdPessoaUsuaria
         .IcSincronizado = Me.IcSincronizado
      End With
      Return objetoClone
   End Function

   ''' <summary>
   ''' Compares the sixteen account codes, the key and IcSincronizado, and returns False at the
   ''' first difference. NoCheckSum is not compared, so a changed checksum alone does not count as a
   ''' change.
   ''' </summary>
   Friend Function _objetoEIgual(ParametroContaGerencialBO As ParametroContaGerencialBO) As Boolean
      With ParametroContaGerencialBO
         If Not .CdContaAPagar = Me.CdContaAPagar Then Return False
         If Not .CdContaAReceber = Me.CdContaAReceber Then Return False
         If Not .CdContaAReceberAFaturar = Me.CdContaAReceberAFaturar Then Return False
         If Not .CdContaAtivoImobilizado = Me.CdContaAtivoImobilizado Then Return False
         If Not .CdContaCaixa = Me.CdContaCaixa Then Return False
         If Not .CdContaCartaFreteAFaturar = Me.CdContaCartaFreteAFaturar Then Return False
         If Not .CdContaChequeEmCarteira = Me.CdContaChequeEmCarteira Then Return False
         If Not .CdContaChequeTrocoEmitido = Me.CdContaChequeTrocoEmitido Then Return False
         If Not .CdContaDespesaPerdaEstoque = Me.CdContaDespesaPerdaEstoque Then Return False
         If Not .CdContaDiferencaCaixa = Me.CdContaDiferencaCaixa Then Return False
         If Not .CdContaEstoque = Me.CdContaEstoque Then Return False
         If Not .CdContaHaverCliente = Me.CdContaHaverCliente Then Return False
         If Not .CdContaLucroAcumulado = Me.CdContaLucroAcumulado Then Return False
         If Not .CdContaPrejuizoAcumulado = Me.CdContaPrejuizoAcumulado Then Return False
         If Not .CdContaReceitaSobraEstoque = Me.CdContaReceitaSobraEstoque Then Return False
         If Not .CdContaValeAFaturar = Me.CdContaValeAFaturar Then Return False
         If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
         If Not .IcSincronizado = Me.IcSincronizado Then Return False
      End With
      Return True
   End Function

   Private Function _consultarIdentificadorParametroContaGerencial(ByRef dal As IParametroContaGerencialDAL) As Integer
      ' Passes only the current database to the DAL; no property of this object takes part in the
      ' lookup.
      Return dal._consultarIdentificador(Me.BDados)
   End Function

   ''' <summary>
   ''' Realiza a validação da classe antes de persistir. 
   '''     Caso tenha erro de validação é exibida a ErroValidacaoException
   ''' </summary>
   Private Sub _validar()
      Dim dalParametroContaGerencial As IParametroContaGerencialDAL = FabricaDeDados.FabricarParametroContaGerencialDAL
      Dim lista As New List(Of ExceptionValidacaoVO)
      Dim temProblemaValidacao As Boolean = False

      ' Returns before any check, so a save made while syncing is never rejected here.
      If Me.IcSincronizando = True Then Return

      ' This is an optimistic concurrency check: the checksum taken when the row was loaded must
      ' still match the one in the database.
      If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
         Dim NoCheckSum As Integer
         With dalParametroContaGerencial
            ' Reads the checksum currently stored for this key.
            NoCheckSum = ._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria)
         End With
         ' If the object was loaded with checksum 7 and the row now holds 8, the update is
         ' rejected as out of date. A NoCheckSum of 0 on an object that was never loaded fails
         ' against any stored nonzero value.
         If Not NoCheckSum = Me.NoCheckSum Then
            lista.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
            temProblemaValidacao = True
         End If
      End If

      If temProblemaValidacao = True Then
         ' The message carries the key, and the list carries each field-tagged error for the
         ' caller to show.
         Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaUsuaria.ToString), Nothing, lista)
      End If

   End Sub
	#End Region
End Class
