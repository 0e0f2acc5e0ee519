Public Class FecDiarioBO

'<summary>
'Atributo que armazena a chave primaria CdPessoaUsuaria.
'</summary>
	Private _cdPessoaUsuaria As Integer
'<summary>
'Atributo que armazena o valor de DsResultado.
'</summary>
	Private _dsResultado As String
'<summary>
'Atributo que armazena a chave primaria DtFecDiario.
'</summary>
	Private _dtFecDiario As Date
'<summary>
'Atributo que armazena o valor de IcSincronizado.
'</summary>
	Private _icSincronizado As Boolean
'<summary>
'Atributo que armazena o valor de VlAcrFat.
'</summary>
	Private _vlAcrFat As Decimal
'<summary>
'Atributo que armazena o valor de VlCobDig.
'</summary>
	Private _vlCobDig As Decimal
'<summary>
'Atributo que armazena o valor de VlCobFat.
'</summary>
	Private _vlCobFat As Decimal
'<summary>
'Atributo que armazena o valor de VlCupomDig.
'</summary>
	Private _vlCupomDig As Decimal
'<summary>
'Atributo que armazena o valor de VlCupomFat.
'</summary>
	Private _vlCupomFat As Decimal
'<summary>
'Atributo que armazena o valor de VlDesFat.
'</summary>
	Private _vlDesFat As Decimal
'<summary>
'Atributo que armazena o valor de VlInsRecDia.
'</summary>
	Private _vlInsRecDia As Decimal
'<summary>
'Atributo que armazena o valor de VlJurosRec.
'</summary>
	Private _vlJurosRec As Decimal
'<summary>
'Atributo que armazena o valor de VlNovInsDia.
'</summary>
	Private _vlNovInsDia As Decimal
'<summary>
'Atributo que armazena o valor de VlPagCob.
'</summary>
	Private _vlPagCob As Decimal
'<summary>
'Atributo que armazena o valor de VlProvInsDia.
'</summary>
	Private _vlProvInsDia As Decimal
'<summary>
'Atributo que armazena o valor de VlSalAntCob.
'</summary>
	Private _vlSalAntCob As Decimal
'<summary>
'Atributo que armazena o valor de VlSalAntCupom.
'</summary>
	Private _vlSalAntCupom As Decimal
'<summary>
'Atributo que armazena o valor de VlSalAntProIns.
'</summary>
	Private _vlSalAntProIns As Decimal
'<summary>
'Atributo que armazena o valor de VlSalAtuProIns.
'</summary>
	Private _vlSalAtuProIns As Decimal
'<summary>
'Atributo que armazena o valor de NoCheckSum.
'</summary>
   Private _noCheckSum As Integer
'<summary>
'Atributo que armazena o valor de NoEdicaoObjeto.
'</summary>
   Private _noEdicaoObjeto As _
 BriviLio.Valor.Comum.Enumerador.TipoEdicao
'<summary>
'Atributo que armazena o valor de IcSincronizando.
'</summary>
   Private _icSincronizando As Boolean
'<summary>
'Atributo que armazena o valor de BDados.
'</summary>
   Private _BDados As BancoDeDados
'<summary>
'Atributo que armazena o valor de icFoiAtualizado.
'</summary>
   Private _icFoiAtualizado As New Boolean
'<summary>
'Atributo que armazena o valor de idConexaoCarregada.
'</summary>
	Private _idConexaoCarregada As Integer

    ''' <summary>
    ''' Keeps the reference it is given. Every data access made by this object and by any copy it
    ''' creates uses the same BDados.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#Region "Propriedades"


'<summary>
'Propriedade que retorna ou altera o valor do atributo _cdPessoaUsuaria
'</summary>
	Public Property CdPessoaUsuaria() As Integer
		Get
			Return Me._cdPessoaUsuaria
		End Get
		Set(ByVal value As Integer)
		' The change flag is set only when the value actually differs. Assigning the current value
		' again leaves the flag untouched.
		If Me._cdPessoaUsuaria <> value Then
			Me._cdPessoaUsuaria = value
			Me._icFoiAtualizado = True
		End If
		End Set
	End Property

'<summary>
'Propriedade que retorna ou altera o valor do atributo _dsResultado
'</summary>
	Public Property DsResultado() As String
		Get
			Return Me._dsResultado
		End Get
		Set(ByVal value As String)
		If Me._dsResultado <> value Then
			Me._dsResultado = value
			Me._icFoiAtualizado = True
		End If
		End Set
	End Property

'<summary>
'Propriedade que retorna ou altera o valor do atributo _dtFecDiario
'</summary>
	Public Property DtFecDiario() As Date
		Get
			Return Me._dtFecDiario
		End Get
		Set(ByVal value As Date)
		If Me._dtFecDiario <> value Then
			Me._dtFecDiario = value
			Me._icFoiAtualizado = True
		End If
		End Set
	End Property

'<summary>
'Propriedade que retorna ou altera o valor do atributo _icSincronizado
'</summary>
	Public Property IcSincronizado() As Boolean
		Get
			Return Me._icSincronizado
		End Get
		Set(ByVal value As Boolean)
		If Me._icSincronizado <> value Then
			Me._icSincronizado = value
			Me._icFoiAtualizado = True
		End If
		End Set
	End Property

'<summary>
'Propriedade que retorna ou altera o valor do atributo _vlAcrFat
'</summary>
	Public Property VlAcrFat() As Decimal
		Get
			Return Me._vlAcrFat
		End Get
		Set(ByVal value As Decimal)
		If Me._vlAcrFat <> value Then
			Me._vlAcrFat = value
			Me._icFoiAtualizado = True
		End If
		End Set
	End Property

'<summary>
'Propriedade que retorna ou altera o valor do atributo _vlCobDig
'</summary>
	Public Property VlCobDig() As Decimal
		Get
			Return Me._vlCobDig
		End Get
		Set(ByVal value As Decimal)
		If Me._vlCobDig <> value Then
			Me._vlCobDig = value
			Me._icFoiAtualizado = True
		End If
		End Set
	End Property

'<summary>
'Propriedade que retorna ou altera o valor do atributo _vlCobFat
'</summary>
	Public Property VlCobFat() As Decimal
		Get
			Return Me._vlCobFat
		End Get
		Set(ByVal value As Decimal)
		If Me._vlCobFat <> value Then
			Me._vlCobFat = value
			Me._icFoiAtualizado = True
		End If
		End Set
	End Property

'<summary>
'Propriedade que retorna ou altera o valor do atributo _vlCupomDig
'</summary>
	Public Property VlCupomDig() As Decimal
		Get
			Return Me._vlCupomDig
		End Get
		Set(ByVal value As Decimal)
		If Me._vlCupomDig <> value Then
			Me._vlCupomDig = value
			Me._icFoiAtualizado = True
		End If
		End Set
	End Property

'<summary>
'Propriedade que retorna ou altera o valor do atributo _vlCupomFat
'</summary>
	Public Property VlCupomFat() As Decimal
		Get
			Return Me._vlCupomFat
		End Get
		Set(ByVal value As Decimal)
		If Me._vlCupomFat <> value Then
			Me._vlCupomFat = value
			Me._icFoiAtualizado = True
		End If
		End Set
	End Property

'<summary>
'Propriedade que retorna ou altera o valor do atributo _vlDesFat
'</summary>
	Public Property VlDesFat() As Decimal
		Get
			Return Me._vlDesFat
		End Get
		Set(ByVal value As Decimal)
		If Me._vlDesFat <> value Then
			Me._vlDesFat = value
			Me._icFoiAtualizado = True
		End If
		End Set
	End Property

'<summary>
'Propriedade que retorna ou altera o valor do atributo _vlInsRecDia
'</summary>
	Public Property VlInsRecDia() As Decimal
		Get
			Return Me._vlInsRecDia
		End Get
		Set(ByVal value As Decimal)
		If Me._vlInsRecDia <> value Then
			Me._vlInsRecDia = value
			Me._icFoiAtualizado = True
		End If
		End Set
	End Property

'<summary>
'Propriedade que retorna ou altera o valor do atributo _vlJurosRec
'</summary>
	Public Property VlJurosRec() As Decimal
		Get
			Return Me._vlJurosRec
		End Get
		Set(ByVal value As Decimal)
		If Me._vlJurosRec <> value Then
			Me._vlJurosRec = value
			Me._icFoiAtualizado = True
		End If
		End Set
	End Property

'<summary>
'Propriedade que retorna ou altera o valor do atributo _vlNovInsDia
'</summary>
	Public Property VlNovInsDia() As Decimal
		Get
			Return Me._vlNovInsDia
		End Get
		Set(ByVal value As Decimal)
		If Me._vlNovInsDia <> value Then
			Me._vlNovInsDia = value
			Me._icFoiAtualizado = True
		End If
		End Set
	End Property

'<summary>
'Propriedade que retorna ou altera o valor do atributo _vlPagCob
'</summary>
	Public Property VlPagCob() As Decimal
		Get
			Return Me._vlPagCob
		End Get
		Set(ByVal value As Decimal)
		If Me._vlPagCob <> value Then
			Me._vlPagCob = value
			Me._icFoiAtualizado = True
		End If
		End Set
	End Property

'<summary>
'Propriedade que retorna ou altera o valor do atributo _vlProvInsDia
'</summary>
	Public Property VlProvInsDia() As Decimal
		Get
			Return Me._vlProvInsDia
		End Get
		Set(ByVal value As Decimal)
		If Me._vlProvInsDia <> value Then
			Me._vlProvInsDia = value
			Me._icFoiAtualizado = True
		End If
		End Set
	End Property

'<summary>
'Propriedade que retorna ou altera o valor do atributo _vlSalAntCob
'</summary>
	Public Property VlSalAntCob() As Decimal
		Get
			Return Me._vlSalAntCob
		End Get
		Set(ByVal value As Decimal)
		If Me._vlSalAntCob <> value Then
			Me._vlSalAntCob = value
			Me._icFoiAtualizado = True
		End If
		End Set
	End Property

'<summary>
'Propriedade que retorna ou altera o valor do atributo _vlSalAntCupom
'</summary>
	Public Property VlSalAntCupom() As Decimal
		Get
			Return Me._vlSalAntCupom
		End Get
		Set(ByVal value As Decimal)
		If Me._vlSalAntCupom <> value Then
			Me._vlSalAntCupom = value
			Me._icFoiAtualizado = True
		End If
		End Set
	End Property

'<summary>
'Propriedade que retorna ou altera o valor do atributo _vlSalAntProIns
'</summary>
	Public Property VlSalAntProIns() As Decimal
		Get
			Return Me._vlSalAntProIns
		End Get
		Set(ByVal value As Decimal)
		If Me._vlSalAntProIns <> value Then
			Me._vlSalAntProIns = value
			Me._icFoiAtualizado = True
		End If
		End Set
	End Property

'<summary>
'Propriedade que retorna ou altera o valor do atributo _vlSalAtuProIns
'</summary>
	Public Property VlSalAtuProIns() As Decimal
		Get
			Return Me._vlSalAtuProIns
		End Get
		Set(ByVal value As Decimal)
		If Me._vlSalAtuProIns <> value Then
			Me._vlSalAtuProIns = value
			Me._icFoiAtualizado = True
		End If
		End Set
	End Property

'<summary>
'Propriedade que retorna ou altera o valor do atributo _noCheckSum
'</summary>
	Public Property NoCheckSum() As Integer
		Get
			Return Me._noCheckSum
		End Get
		Set(ByVal value As Integer)
			Me._noCheckSum = value
		End Set
	End Property

'<summary>
'Propriedade que retorna ou altera o valor do atributo _noEdicaoObjeto
'</summary>
	Public Property NoEdicaoObjeto() As _
 BriviLio.Valor.Comum.Enumerador.TipoEdicao
 
		Get
			Return Me._noEdicaoObjeto
		End Get
		Set(ByVal value As _
 BriviLio.Valor.Comum.Enumerador.TipoEdicao)
			Me._noEdicaoObjeto = value
		End Set
	End Property

'<summary>
'Propriedade que retorna ou altera o valor do atributo _icSincronizando
'</summary>
	Public Property IcSincronizando() As Boolean
		Get
			Return Me._icSincronizando
		End Get
		Set(ByVal value As Boolean)
			Me._icSincronizando = value
		End Set
	End Property


'<summary>
'Propriedade que retorna o valor do atributo _BDados
'</summary>
	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return Me._BDados
		End Get
	End Property
#End Region

'<summary>
'Define todos os atributos da classe como nulo
'</summary>
	Public Sub Limpar()
		Me._cdPessoaUsuaria = 0
		Me._dsResultado = String.Empty
		Me._dtFecDiario = Nothing
		Me._icSincronizado = Nothing
		Me._vlAcrFat = Nothing
		Me._vlCobDig = Nothing
		Me._vlCobFat = Nothing
		Me._vlCupomDig = Nothing
		Me._vlCupomFat = Nothing
		Me._vlDesFat = Nothing
		Me._vlInsRecDia = Nothing
		Me._vlJurosRec = Nothing
		Me._vlNovInsDia = Nothing
		Me._vlPagCob = Nothing
		Me._vlProvInsDia = Nothing
		Me._vlSalAntCob = Nothing
		Me._vlSalAntCupom = Nothing
		Me._vlSalAntProIns = Nothing
		Me._vlSalAtuProIns = Nothing
		Me._noCheckSum = 0

	End Sub

	''' <summary>
	''' True once any tracked setter has changed a value. Only a successful or empty _consultar
	''' clears it again.
	''' </summary>
	Public Function FoiAtualizado() As Boolean
		Return Me._icFoiAtualizado
	End Function
    ''' <summary>
    ''' Replaces the BDados used for all later queries and writes. Copies made earlier keep the
    ''' reference they were given.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' In Visual Basic, comparing an Integer with Nothing tests for 0 and comparing a Date with
        ' Nothing tests for Date.MinValue. A key of 0 or an unset date is therefore treated as
        ' missing. This also means an object just reset by Limpar cannot be queried.
        If Me.CdPessoaUsuaria = Nothing OrElse Me.DtFecDiario = Nothing Then
            Throw New Exception("Erro na consulta da FecDiario, não foi informado o código para pesquisa")
        End If
        Dim DAO As IFecDiarioDAL = FabricaDeDados.FabricarFecDiarioDAL()
        Dim _retorno As Data.Common.DbDataReader = Nothing
        Try
            _retorno = DAO._consultar( _
                Me.BDados, _
                Me.CdPessoaUsuaria, _
                Me.DtFecDiario)
            If _retorno.Read Then
                ' Each column is tested for DBNull before conversion, because converting DBNull to
                ' a value type would throw. A null column falls back to the type's default value,
                ' or to String.Empty for the result text.
                If _retorno("Cd_PessoaUsuaria") IsNot _
                    System.DBNull.Value Then
                    Me.CdPessoaUsuaria = _
                        _retorno("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If _retorno("Ds_Resultado") IsNot _
                    System.DBNull.Value Then
                    Me.DsResultado = _
                        _retorno("Ds_Resultado")
                Else
                    Me.DsResultado = String.Empty
                End If
                If _retorno("Dt_FecDiario") IsNot _
                    System.DBNull.Value Then
                    Me.DtFecDiario = _
                        _retorno("Dt_FecDiario")
                Else
                    ' A null date becomes Date.MinValue, which the key check in _consultar then
                    ' treats as missing.
                    Me.DtFecDiario = Nothing
                End If
                If _retorno("Ic_Sincronizado") IsNot _
                    System.DBNull.Value Then
                    Me.IcSincronizado = _
                        _retorno("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If
                If _retorno("Vl_AcrFat") IsNot _
                    System.DBNull.Value Then
                    Me.VlAcrFat = _
                        _retorno("Vl_AcrFat")
                Else
                    Me.VlAcrFat = Nothing
                End If
                If _retorno("Vl_CobDig") IsNot _
                    System.DBNull.Value Then
                    Me.VlCobDig = _
                        _retorno("Vl_CobDig")
                Else
                    Me.VlCobDig = Nothing
                End If
                If _retorno("Vl_CobFat") IsNot _
                    System.DBNull.Value Then
                    Me.VlCobFat = _
                        _retorno("Vl_CobFat")
                Else
                    Me.VlCobFat = Nothing
                End If
                If _retorno("Vl_CupomDig") IsNot _
                    System.DBNull.Value Then
                    Me.VlCupomDig = _
                        _retorno("Vl_CupomDig")
                Else
                    Me.VlCupomDig = Nothing
                End If
                If _retorno("Vl_CupomFat") IsNot _
                    System.DBNull.Value Then
                    Me.VlCupomFat = _
                        _retorno("Vl_CupomFat")
                Else
                    Me.VlCupomFat = Nothing
                End If
                If _retorno("Vl_DesFat") IsNot _
                    System.DBNull.Value Then
                    Me.VlDesFat = _
                        _retorno("Vl_DesFat")
                Else
                    Me.VlDesFat = Nothing
                End If
                If _retorno("Vl_InsRecDia") IsNot _
                    System.DBNull.Value Then
                    Me.VlInsRecDia = _
                        _retorno("Vl_InsRecDia")
                Else
                    Me.VlInsRecDia = Nothing
                End If
                If _retorno("Vl_JurosRec") IsNot _
                    System.DBNull.Value Then
                    Me.VlJurosRec = _
                        _retorno("Vl_JurosRec")
                Else
                    Me.VlJurosRec = Nothing
                End If
                If _retorno("Vl_NovInsDia") IsNot _
                    System.DBNull.Value Then
                    Me.VlNovInsDia = _
                        _retorno("Vl_NovInsDia")
                Else
                    Me.VlNovInsDia = Nothing
                End If
                If _retorno("Vl_PagCob") IsNot _
                    System.DBNull.Value Then
                    Me.VlPagCob = _
                        _retorno("Vl_PagCob")
                Else
                    Me.VlPagCob = Nothing
                End If
                If _retorno("Vl_ProvInsDia") IsNot _
                    System.DBNull.Value Then
                    Me.VlProvInsDia = _
                        _retorno("Vl_ProvInsDia")
                Else
                    Me.VlProvInsDia = Nothing
                End If
                If _retorno("Vl_SalAntCob") IsNot _
                    System.DBNull.Value Then
                    Me.VlSalAntCob = _
                        _retorno("Vl_SalAntCob")
                Else
                    Me.VlSalAntCob = Nothing
                End If
                If _retorno("Vl_SalAntCupom") IsNot _
                    System.DBNull.Value Then
                    Me.VlSalAntCupom = _
                        _retorno("Vl_SalAntCupom")
                Else
                    Me.VlSalAntCupom = Nothing
                End If
                If _retorno("Vl_SalAntProIns") IsNot _
                    System.DBNull.Value Then
                    Me.VlSalAntProIns = _
                        _retorno("Vl_SalAntProIns")
                Else
                    Me.VlSalAntProIns = Nothing
                End If
                If _retorno("Vl_SalAtuProIns") IsNot _
                    System.DBNull.Value Then
                    Me.VlSalAtuProIns = _
                        _retorno("Vl_SalAtuProIns")
                Else
                    Me.VlSalAtuProIns = Nothing
                End If
                If _retorno("No_CheckSum") IsNot _
                    System.DBNull.Value Then
                    Me.NoCheckSum = _retorno("No_CheckSum")
                Else
                    ' A null checksum becomes 0. Because NoCheckSum's setter does not touch the
                    ' flag, this line alone would not mark the object as changed.
                    Me.NoCheckSum = 0
                End If

            End If
            ' Every assignment above goes through a property setter, and each setter sets
            ' _icFoiAtualizado. Clearing the flag here, after the assignments, makes a freshly
            ' loaded object report no pending changes. It is also cleared when no row is found,
            ' and in that case the fields keep whatever values they held before the query.
            Me._icFoiAtualizado = False
        Catch ex As Exception 
            Throw ex
        Finally
            ' The reader is closed on every path, including when the query or a column conversion
            ' throws. The reader stays Nothing if the DAL call itself fails.
            If Not _retorno Is Nothing Then
                _retorno.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Inclusao always inserts and Alteracao always updates. Any other edit mode asks the data
    ''' layer whether a row with this key exists: if it does, the record is updated; otherwise it is
    ''' inserted.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = _
                BriviLio.Valor.Comum.Enumerador.TipoEdicao.Inclusao Then

                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = _
                BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alteracao Then

                Me._alterar()

            Else
                If FabricaDeDados.FabricarFecDiarioDAL(). _
                    _existe(Me.BDados, Me.CdPessoaUsuaria, Me.DtFecDiario) Then

                    Me._alterar()
                Else
                    Me._incluir()
                End If

            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#Region "Inclusão"
    Friend Function _incluir() As Integer
        Try
            Dim DAO As IFecDiarioDAL = FabricaDeDados.FabricarFecDiarioDAL()
            ' Validation runs before the data layer is called, so an exception from _validar stops
            ' the insert. Unlike _alterar, there is no comparison with the stored row.
            Me._validar()
            DAO._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
#Region "Alteração"
    Friend Function _alterar()
        Try
            Me._validar()
            Dim DAO As IFecDiarioDAL = FabricaDeDados.FabricarFecDiarioDAL()
            ' _validar has already run, so validation happens even when the comparison below finds
            ' nothing to write.
            If Me._registroFoiAlterado Then

                DAO._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
#Region "Exclusão"
    ''' <summary>
    ''' Deletes by key only, without validation or any change check. Keys of 0 or Date.MinValue are
    ''' passed as they are.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim DAO As IFecDiarioDAL = FabricaDeDados.FabricarFecDiarioDAL()
            DAO._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.DtFecDiario)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region
#Region "Helpers"
    ''' <summary>
    ''' Re-reads the stored row into a copy of this object and compares the two, so an update goes
    ''' out only when the database differs from memory. This costs one extra query per save. If no
    ''' row exists for the key, the copy keeps the values copied from this object, compares equal,
    ''' and no update is issued.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim FecDiarioBOTemp As FecDiarioBO = Me._clonarObjeto()


        ' Only the copy is overwritten with the stored values, so this object keeps its pending
        ' changes and its change flag.
        FecDiarioBOTemp._consultar()

        Return Not Me._objetoEIgual(FecDiarioBOTemp)
    End Function

    ''' <summary>
    ''' The copy shares this object's BDados reference and gets both keys and all value fields.
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied, so the copy starts with their
    ''' defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As FecDiarioBO
        Dim FecDiarioBOTemp As _
            New FecDiarioBO(Me.BDados)

        With FecDiarioBOTemp

            .CdPessoaUsuaria = _
                Me.CdPessoaUsuaria

            .DsResultado = _
                Me.DsResultado

            .DtFecDiario = _
                Me.DtFecDiario

            .IcSincronizado = _
                Me.IcSincronizado

            .VlAcrFat = _
                Me.VlAcrFat

            .VlCobDig = _
                Me.VlCobDig

            .VlCobFat = _
                Me.VlCobFat

            .VlCupomDig = _
                Me.VlCupomDig

            .VlCupomFat = _
                Me.VlCupomFat

            .VlDesFat = _
                Me.VlDesFat

            .VlInsRecDia = _
                Me.VlInsRecDia

            .VlJurosRec = _
                Me.VlJurosRec

            .VlNovInsDia = _
                Me.VlNovInsDia

            .VlPagCob = _
                Me.VlPagCob

            .VlProvInsDia = _
                Me.VlProvInsDia

            .VlSalAntCob = _
                Me.VlSalAntCob

            .VlSalAntCupom = _
                Me.VlSalAntCupom

            .VlSalAntProIns = _
                Me.VlSalAntProIns

            .VlSalAtuProIns = _
                Me.VlSalAtuProIns

        End With
        Return FecDiarioBOTemp
    End Function

    ''' <summary>
    ''' Compares the keys and every value field. NoCheckSum, NoEdicaoObjeto and IcSincronizando are
    ''' ignored, so a difference only in those never counts as a change and never triggers an
    ''' update.
    ''' </summary>
    Friend Function _objetoEIgual( _
        ByVal FecDiarioBO As FecDiarioBO) As Boolean
        With FecDiarioBO

            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            End If

            ' The Visual Basic string <> operator treats Nothing and String.Empty as equal. A
            ' result read as Nothing therefore matches one cleared to String.Empty.
            If .DsResultado <> Me.DsResultado Then
                Return False
            End If

            If .DtFecDiario <> Me.DtFecDiario Then
                Return False
            End If

            If .IcSincronizado <> Me.IcSincronizado Then
                Return False
            End If

            If .VlAcrFat <> Me.VlAcrFat Then
                Return False
            End If

            If .VlCobDig <> Me.VlCobDig Then
                Return False
            End If

            If .VlCobFat <> Me.VlCobFat Then
                Return False
            End If

            If .VlCupomDig <> Me.VlCupomDig Then
                Return False
            End If

            If .VlCupomFat <> Me.VlCupomFat Then
                Return False
            End If

            If .VlDesFat <> Me.VlDesFat Then
                Return False
            End If

            If .VlInsRecDia <> Me.VlInsRecDia Then
                Return False
            End If

            If .VlJurosRec <> Me.VlJurosRec Then
                Return False
            End If

            If .VlNovInsDia <> Me.VlNovInsDia Then
                Return False
            End If

            If .VlPagCob <> Me.VlPagCob Then
                Return False
            End If

            If .VlProvInsDia <> Me.VlProvInsDia Then
                Return False
            End If

            If .VlSalAntCob <> Me.VlSalAntCob Then
                Return False
            End If

            If .VlSalAntCupom <> Me.VlSalAntCupom Then
                Return False
            End If

            If .VlSalAntProIns <> Me.VlSalAntProIns Then
                Return False
            End If

            If .VlSalAtuProIns <> Me.VlSalAtuProIns Then
                Return False
            End If

        End With
        Return True
    End Function

     Private Function _consultarIdentificadorFecDiario( _
        ByRef dal As IFecDiarioDAL) As Integer
        Return dal._consultarIdentificador( _
        Me.BDados)
    End Function

    Public Function _KardexBP() As KardexBP
        Return New KardexBP()
    End Function

#End Region
#Region "Validação"
    Private Sub _validar()
        Dim DAO As IFecDiarioDAL = _
            FabricaDeDados.FabricarFecDiarioDAL()


        Dim LExcecao As New List(Of ExceptionValidacaoVO)()

        Dim _Erro As Boolean = False
        ' While the object is being synchronized, every validation check is skipped.
        If Me.IcSincronizando Then
            Return
        End If


		If _Erro Then

				Throw New ErroValidacaoException(String.Format("Erro na validação da FecDiario {0}"), _
				Nothing, _
				LExcecao)
		End If


    End Sub
#End Region
End Class
