' Holds one product group record, with its expense rate, margin rate, expense value and image
' bytes, and persists it through an IGrupoProdutoDAL taken from FabricaDeDados for each operation.
' _consultar fills the fields from the row for CdGrupoProduto and then clears the dirty flag.
' _salvar chooses insert or update from NoEdicaoObjeto, or from whether the key exists. An insert
' with key 0 first asks the DAL for a new identifier. Both paths pass through _validar. An update
' is sent only when a freshly reloaded clone differs, and only while the stored checksum still
' matches the loaded one.
Option Explicit On
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum.Tipos
Imports BriviLio.Valor.Comum.Tipos.Extensao

Partial Public Class GrupoProdutoBO

	Private _cdGrupoProduto As Integer
	Private _icSincronizado As Boolean

	Private _nmGrupoProduto As String

	Private _txDespesa As Decimal

	Private _txMargem As Decimal

	Private _vlDespesa As Decimal

    ''' <summary>
    ''' Like the other data setters, TxDespesa, TxMargem and VlDespesa ignore an unchanged value and
    ''' otherwise raise the dirty flag.
    ''' </summary>
    Public Property TxDespesa() As Decimal
        Get
            Return _txDespesa
        End Get
        Set(ByVal value As Decimal)
            If _txDespesa = value Then Exit Property
            _txDespesa = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property TxMargem() As Decimal
        Get
            Return _txMargem
        End Get
        Set(ByVal value As Decimal)
            If _txMargem = value Then Exit Property
            _txMargem = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlDespesa() As Decimal
        Get
            Return _vlDespesa
        End Get
        Set(ByVal value As Decimal)
            If _vlDespesa = value Then Exit Property
            _vlDespesa = value
            _icFoiAtualizado = True
        End Set
    End Property

	Private _imGrupoProduto As Byte()

	Private _noCheckSum As Integer
	Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
	''' <summary>
	''' Dirty flag. The setters of the key, IcSincronizado, name, rates, expense value and image
	''' raise it on a real change. NoCheckSum, NoEdicaoObjeto and IcSincronizando never do, and
	''' _consultar resets it to False at the end.
	''' </summary>
	Private _icFoiAtualizado As Boolean = False
	Private _idConexaoCarregada As Integer

	Friend Sub New(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

    Public Property CdGrupoProduto() As Integer
        Get
            Return _cdGrupoProduto
        End Get
        Set(ByVal value As Integer)
            If _cdGrupoProduto = value Then Exit Property
            _cdGrupoProduto = value
            _icFoiAtualizado = True
        End Set
    End Property
	Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado = value Then Exit Property
            _icSincronizado = value
            _icFoiAtualizado = True
        End Set
    End Property

	Public Property NmGrupoProduto() As String
        Get
            Return _nmGrupoProduto
        End Get
        Set(ByVal value As String)
            If _nmGrupoProduto = value Then Exit Property
            _nmGrupoProduto = value
            _icFoiAtualizado = True
        End Set
    End Property

	Public Property ImGrupoProduto() As Byte()
        Get
            Return _imGrupoProduto
        End Get
        Set(ByVal value As Byte())
            ' Arrays are compared by reference, so assigning a different array with identical
            ' bytes still counts as a change, while editing bytes inside the current array does
            ' not.
            If Object.ReferenceEquals(_imGrupoProduto, value) Then Exit Property
            _imGrupoProduto = value
            _icFoiAtualizado = True
        End Set
    End Property

	Public Property NoCheckSum() As Integer
		Get
			Return _noCheckSum
		End Get
		Set(ByVal Value As Integer)
			_noCheckSum = Value
		End Set
	End Property

	Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(ByVal Value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
			_noEdicaoObjeto = Value
		End Set
	End Property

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

	''' <summary>
	''' Resets through the backing fields, so the dirty flag, edit mode and IcSincronizando are
	''' untouched. Numbers become 0, the name becomes empty and the image becomes Nothing.
	''' </summary>
	Public Sub Limpar()

		_cdGrupoProduto = Nothing

		_icSincronizado = Nothing

		_nmGrupoProduto = String.Empty

		_txDespesa = Nothing

		_txMargem = Nothing

		_vlDespesa = Nothing

		_imGrupoProduto = Nothing

		_noCheckSum = Nothing

	End Sub

	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function

	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

    Friend Sub _consultar()

        ' An Integer key compared with Nothing tests for 0, so a key of 0 cannot be looked up.
        If CdGrupoProduto = Nothing Then _
        Throw New System.Exception("Erro na consulta da GrupoProduto, não foi informado o código para pesquisa")

        Dim dal As IGrupoProdutoDAL
        dal = FabricaDeDados.FabricarGrupoProdutoDAL

        Dim dr As System.Data.Common.DbDataReader = Nothing

        Try

            dr = dal._consultar(BDados, CdGrupoProduto, "", "")

            ' Only the first row is used. With no matching row every field keeps its prior value
            ' and no error is raised.
            If dr.Read Then

                If Not dr("Cd_GrupoProduto") Is System.DBNull.Value Then
                    CdGrupoProduto = CType(dr("Cd_GrupoProduto"), Integer)
                Else
                    CdGrupoProduto = Nothing
                End If

                If Not dr("Ic_Sincronizado") Is System.DBNull.Value Then
                    IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                Else
                    IcSincronizado = Nothing
                End If

                If Not dr("Nm_GrupoProduto") Is System.DBNull.Value Then
                    NmGrupoProduto = CType(dr("Nm_GrupoProduto"), String)
                Else
                    NmGrupoProduto = String.Empty
                End If

                ' Null decimal columns become 0 and a null image becomes Nothing, so a stored 0
                ' and a stored null load the same way.
                If Not dr("Tx_Despesa") Is System.DBNull.Value Then
                    TxDespesa = CType(dr("Tx_Despesa"), Decimal)
                Else
                    TxDespesa = Nothing
                End If

                If Not dr("Tx_Margem") Is System.DBNull.Value Then
                    TxMargem = CType(dr("Tx_Margem"), Decimal)
                Else
                    TxMargem = Nothing
                End If

                If Not dr("Vl_Despesa") Is System.DBNull.Value Then
                    VlDespesa = CType(dr("Vl_Despesa"), Decimal)
                Else
                    VlDespesa = Nothing
                End If

                If Not dr("Im_GrupoProduto") Is System.DBNull.Value Then
                    ImGrupoProduto = CType(dr("Im_GrupoProduto"), Byte())
                Else
                    ImGrupoProduto = Nothing
                End If

                If Not dr("No_CheckSum") Is System.DBNull.Value Then
                    NoCheckSum = CType(dr("No_CheckSum"), Integer)
                Else
                    NoCheckSum = Nothing
                End If
            End If

            ' Cleared after the assignments, since each setter above raises the flag when a loaded
            ' value differs.
            _icFoiAtualizado = False

        Catch ex As System.Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

	Friend Sub _salvar()

		Try

			' Explicit Incluir or Alterar modes are obeyed as given. Any other mode decides by
			' asking the DAL whether CdGrupoProduto already exists. The checksum test in _validar
			' then does not run, because it needs Alterar mode.
			If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
				_incluir()
			ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
				_alterar()
			Else
				Dim dal As IGrupoProdutoDAL
				dal = FabricaDeDados.FabricarGrupoProdutoDAL()
				If dal._existe(BDados, CdGrupoProduto) Then
					_alterar()
				Else
					_incluir()
				End If
			End If

		Catch ex As System.Exception
			Throw ex
		End Try

	End Sub

	Friend Function _incluir() As Integer

		Try

			Dim dal As IGrupoProdutoDAL
			dal = FabricaDeDados.FabricarGrupoProdutoDAL

			' A key of 0 is replaced with an identifier from the DAL before validation. The setter
			' marks the object as changed, and the required-key check then passes.
			If (CdGrupoProduto = Nothing) Then CdGrupoProduto = _consultarIdentificadorGrupoProduto(dal)

			_validar()

			dal._incluir(BDados, Me)

		Catch ex As System.Exception
			Throw ex
		End Try

	End Function

	Friend Function _alterar() As Object

		Try

			_validar()

			Dim dal As IGrupoProdutoDAL
			dal = FabricaDeDados.FabricarGrupoProdutoDAL

			' Nothing is written unless the stored row differs in one of the compared fields.
			' NoCheckSum is not among them.
			If _registroFoiAlterado() = True Then dal._alterar(BDados, Me)

		Catch ex As System.Exception
			Throw ex
		End Try

	End Function

	Friend Sub _excluir()

		Try

			Dim dal As IGrupoProdutoDAL
			dal = FabricaDeDados.FabricarGrupoProdutoDAL

			dal._excluir(BDados, CdGrupoProduto)

		Catch ex As System.Exception
			Throw ex
		End Try

	End Sub

	Friend Function _registroFoiAlterado() As Boolean

        ' The clone keeps the current key, so _consultar replaces its fields with the stored
        ' values. If the row is missing, the clone stays equal to this object and no update is
        ' sent.
        Dim GrupoProdutoBOOriginal As GrupoProdutoBO = _clonarObjeto()
        GrupoProdutoBOOriginal._consultar()

        Dim isModificado As Boolean = _objetoEIgual(GrupoProdutoBOOriginal)

        Return (Not isModificado)

    End Function

	Friend Function _clonarObjeto() As GrupoProdutoBO

		Dim ObjetoClonado As GrupoProdutoBO
		ObjetoClonado = New GrupoProdutoBO(Me.BDados)

		With ObjetoClonado
			.CdGrupoProduto = Me.CdGrupoProduto
			.IcSincronizado = Me.IcSincronizado
			.NmGrupoProduto = Me.NmGrupoProduto
			.TxDespesa = Me.TxDespesa
			.TxMargem = Me.TxMargem
			.VlDespesa = Me.VlDespesa
			.ImGrupoProduto = Me.ImGrupoProduto
		End With

		Return ObjetoClonado

	End Function

	Friend Function _objetoEIgual(GrupoProdutoBO As GrupoProdutoBO) As Boolean

		With GrupoProdutoBO

			If .CdGrupoProduto <> Me.CdGrupoProduto Then Return False
			If .IcSincronizado <> Me.IcSincronizado Then Return False
			If .NmGrupoProduto <> Me.NmGrupoProduto Then Return False
			If .TxDespesa <> Me.TxDespesa Then Return False
			If .TxMargem <> Me.TxMargem Then Return False
			If .VlDespesa <> Me.VlDespesa Then Return False
			' Reference comparison means an image array read from the database is equal only if it
			' is the same instance as this object's array. Matching bytes in another instance
			' count as a difference.
			If Not Object.ReferenceEquals(.ImGrupoProduto, Me.ImGrupoProduto) Then Return False

		End With

		Return True
	End Function

	Private Function _consultarIdentificadorGrupoProduto(ByRef dal As IGrupoProdutoDAL) As Integer

		Return dal._consultarIdentificador(BDados)

	End Function

	Private Sub _validar()

		Dim dal As IGrupoProdutoDAL
		dal = FabricaDeDados.FabricarGrupoProdutoDAL

		Dim msgValidacao As System.Collections.Generic.List(Of ExceptionValidacaoVO)
        msgValidacao = New System.Collections.Generic.List(Of ExceptionValidacaoVO)

        Dim erro As Boolean = False

        ' During synchronisation all checks, the checksum test included, are skipped.
        If IcSincronizando Then Exit Sub

        ' Concurrency check: the checksum stored now must match the one loaded. For example,
        ' loaded 12 and stored 13 refuses the update as stale.
        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            Dim NoCheckSumTemp As Integer = dal._obterNoCheckSum(BDados, CdGrupoProduto)
            If (NoCheckSumTemp <> Me.NoCheckSum) Then
                msgValidacao.Add(New ExceptionValidacaoVO("CdGrupoProduto", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If

        If CdGrupoProduto = Nothing Then
            msgValidacao.Add(New ExceptionValidacaoVO("CdGrupoProduto", "Obrigatório"))
            erro = True
        End If

        ' VB string equality treats Nothing as empty, so both a null and an empty name fail this
        ' check.
        If NmGrupoProduto = String.Empty Then
            msgValidacao.Add(New ExceptionValidacaoVO("NmGrupoProduto", "Obrigatório"))
            erro = True
        End If

		' Every failed check is collected before one exception is thrown. Key 0 with an empty name
		' in Alterar mode and a stale checksum gives three messages.
		If erro Then
			Throw New ErroValidacaoException(String.Format("Erro na validação da cidade {0}", CdGrupoProduto.ToString), Nothing, msgValidacao)
		End If

    End Sub

End Class
