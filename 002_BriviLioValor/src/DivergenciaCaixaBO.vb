' Loads, validates and persists one cash-divergence record identified by the pair CdCaixa and
' CdTipoDivergenciaCaixa, handing all database work to the IDivergenciaCaixaDAL that
' FabricaDeDados creates. Each data property setter raises a shared modified flag that _consultar
' clears after loading. _salvar picks insert or update from NoEdicaoObjeto, and asks the DAL
' whether the key exists when the mode is neither. Both write paths run _validar first. The update
' path also reloads a clone from the database and writes only when the values differ.
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Enumerador

Public Class DivergenciaCaixaBO

#Region "Atributos"


    'Variáveis comuns
	Private _cdCaixa As Int32
	Private _cdTipoDivergenciaCaixa As Int32
	Private _dsDivergencia As String
	Private _icSincronizado As Boolean
	Private _vlDivergencia As Decimal
	Private _cdCaixaOrigem As Int32

#End Region

#Region "Propriedades"

    
    'Propriedades comuns
	Public Property CdCaixa As Int32
        Get
            Return _cdCaixa
        End Get
        Set(value As Int32)
            ' The field and the _icFoiAtualizado flag change only when the new value differs, so
            ' assigning the current value again leaves FoiAtualizado untouched; every data
            ' property in this region follows the same pattern.
            If _cdCaixa <> value Then
                _cdCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    
	Public Property CdTipoDivergenciaCaixa As Int32
        Get
            Return _cdTipoDivergenciaCaixa
        End Get
        Set(value As Int32)
            If _cdTipoDivergenciaCaixa <> value Then
                _cdTipoDivergenciaCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    
	Public Property DsDivergencia As String
        Get
            Return _dsDivergencia
        End Get
        Set(value As String)
            ' Visual Basic string comparison treats Nothing and String.Empty as equal, so
            ' switching between those two does not mark the object as updated.
            If _dsDivergencia <> value Then
                _dsDivergencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    
	Public Property IcSincronizado As Boolean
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

    
	Public Property VlDivergencia As Decimal
        Get
            Return _vlDivergencia
        End Get
        Set(value As Decimal)
            If _vlDivergencia <> value Then
                _vlDivergencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    
	Public Property CdCaixaOrigem As Int32
        Get
            Return _cdCaixaOrigem
        End Get
        Set(value As Int32)
            If _cdCaixaOrigem <> value Then
                _cdCaixaOrigem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    'variáveis de controle
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Holds the checksum read by _consultar; during an Alteracao, _validar compares it with the
    ''' value currently stored. Unlike the data properties, setting it never raises the modified
    ''' flag.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)
            _noCheckSum = value
        End Set
    End Property
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' Chooses the branch taken by _salvar and turns on the stale-record check in _validar; it is
    ''' not copied by _clonarObjeto.
    ''' </summary>
    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' When True, _validar returns at once, so no required-field or checksum check runs.
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    'Propriedades Herdadas
    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property


#End Region


#Region "Construtores"

    ''' <summary>
    ''' Construtor padrão, cria a conexão necessaria para acesso a camada de dados
    ''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
        ' Only the reference is stored; all later DAL calls go through this BancoDeDados until
        ' DefinirBDados replaces it.
        _BDados = BDados
    End Sub


#End Region

#Region "Métodos Públicos"


    ''' <summary>
    ''' Writes the fields directly, bypassing the setters, so the modified flag is neither raised
    ''' nor cleared; edit mode, sync flag and BDados keep their values.
    ''' </summary>
    Public Sub Limpar()
		_cdCaixa = 0
		_cdTipoDivergenciaCaixa = 0
		_dsDivergencia = String.Empty
		_icSincronizado = False
		_vlDivergencia = 0
		_cdCaixaOrigem = 0
		_noCheckSum = 0
    End Sub

    Private _icFoiAtualizado As Boolean = False
    ''' <summary>
    ''' True once any data property has changed since construction or since the last _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Private _idConexaoCarregada As Int32
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos Privados"

    Friend Sub _consultar()
		' Both key parts are required and zero means not given, so CdCaixa 3 with
		' CdTipoDivergenciaCaixa 0 throws before the DAL is created.
		If CdCaixa = 0 OrElse CdTipoDivergenciaCaixa = 0 Then
			Throw New Exception("Erro na consulta da DivergenciaCaixa, não foi informado o código para pesquisa")
		End If

		Dim dal As IDivergenciaCaixaDAL = FabricaDeDados.FabricarDivergenciaCaixaDAL()
		Dim dr As DbDataReader = Nothing
		Try
			dr = dal._consultar(BDados, CdCaixa, CdTipoDivergenciaCaixa)
			' When no row matches, every property keeps its current value and no error is raised.
			If dr.Read Then
				' Each column is assigned through its property, and DBNull becomes 0, String.Empty
				' or False rather than being left as it was.
				If dr.Item("Cd_Caixa") IsNot DBNull.Value Then
					CdCaixa = CInt(dr.Item("Cd_Caixa"))
				Else
					CdCaixa = 0
				End If
				If dr.Item("Cd_TipoDivergenciaCaixa") IsNot DBNull.Value Then
					CdTipoDivergenciaCaixa = CInt(dr.Item("Cd_TipoDivergenciaCaixa"))
				Else
					CdTipoDivergenciaCaixa = 0
				End If
				If dr.Item("Ds_Divergencia") IsNot DBNull.Value Then
					DsDivergencia = CStr(dr.Item("Ds_Divergencia"))
				Else
					DsDivergencia = String.Empty
				End If
				If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
					IcSincronizado = CBool(dr.Item("Ic_Sincronizado"))
				Else
					IcSincronizado = False
				End If
				If dr.Item("Vl_Divergencia") IsNot DBNull.Value Then
					VlDivergencia = CDec(dr.Item("Vl_Divergencia"))
				Else
					VlDivergencia = 0
				End If
				If dr.Item("Cd_CaixaOrigem") IsNot DBNull.Value Then
					CdCaixaOrigem = CInt(dr.Item("Cd_CaixaOrigem"))
				Else
					CdCaixaOrigem = 0
				End If
				'Variáveis de controle
				If dr.Item("No_CheckSum") IsNot DBNull.Value Then
					NoCheckSum = CInt(dr.Item("No_CheckSum"))
				Else
					NoCheckSum = 0
				End If
			End If
			' The setters above raised the flag while loading, so it is cleared to make loaded
			' values count as unmodified; this also runs when no row was read.
			_icFoiAtualizado = False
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
            ' Inclusao and Alteracao go straight to their paths; for any other mode, the DAL's
            ' existence check on the composite key decides between update and insert.
            If (NoEdicaoObjeto = TipoEdicao.Inclusao) Then
                _incluir()
            ElseIf (NoEdicaoObjeto = TipoEdicao.Alteracao) Then
                _alterar()
            Else
                Dim dal As IDivergenciaCaixaDAL = FabricaDeDados.FabricarDivergenciaCaixaDAL()
                If dal._existe(BDados, CdCaixa, CdTipoDivergenciaCaixa) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Int32
        Try
            Dim dal As IDivergenciaCaixaDAL = FabricaDeDados.FabricarDivergenciaCaixaDAL()
            ' Validation runs before the insert, so the DAL is reached only if _validar returns
            ' without throwing.
            _validar()
            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            _validar()
            Dim dal As IDivergenciaCaixaDAL = FabricaDeDados.FabricarDivergenciaCaixaDAL()
            ' Skips the database write when the stored row already holds the same values.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As IDivergenciaCaixaDAL = FabricaDeDados.FabricarDivergenciaCaixaDAL()
            ' Deletes by the composite key alone, without validation or a checksum check.
            dal._excluir(BDados, CdCaixa, CdTipoDivergenciaCaixa)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries Me's keys, so _consultar reloads the stored row into it. If no row
        ' exists, the clone keeps Me's values, the comparison reports equal, and _alterar writes
        ' nothing.
        Dim objCopia As DivergenciaCaixaBO = _clonarObjeto()
        objCopia._consultar()
        Return Not _objetoEIgual(objCopia)
    End Function

    Friend Function _clonarObjeto() As DivergenciaCaixaBO
        ' Passing the shared BDados makes the reload use the same database; NoCheckSum and the
        ' edit mode are left out because _consultar refills the checksum and _objetoEIgual ignores
        ' it.
        Dim copia As New DivergenciaCaixaBO(BDados)
        With copia
			.CdCaixa = Me.CdCaixa
			.CdTipoDivergenciaCaixa = Me.CdTipoDivergenciaCaixa
			.DsDivergencia = Me.DsDivergencia
			.IcSincronizado = Me.IcSincronizado
			.VlDivergencia = Me.VlDivergencia
			.CdCaixaOrigem = Me.CdCaixaOrigem
		End With
        Return copia
    End Function

    Friend Function _objetoEIgual(ByVal DivergenciaCaixaBO As DivergenciaCaixaBO) As Boolean
        With DivergenciaCaixaBO
			' Compares the six data fields in turn and returns False at the first mismatch;
			' NoCheckSum plays no part.
			If Not (.CdCaixa = CdCaixa) Then
				Return False
			End If
			If Not (.CdTipoDivergenciaCaixa = CdTipoDivergenciaCaixa) Then
				Return False
			End If
			If Not (.DsDivergencia = DsDivergencia) Then
				Return False
			End If
			If Not (.IcSincronizado = IcSincronizado) Then
				Return False
			End If
			If Not (.VlDivergencia = VlDivergencia) Then
				Return False
			End If
			If Not (.CdCaixaOrigem = CdCaixaOrigem) Then
				Return False
			End If
		End With
        Return True
    End Function

    '***************************************************************************************
    'trecho de consulta para montar as foreign Keys
    '***************************************************************************************

    Private Function _consultarIdentificadorDivergenciaCaixa(ByRef dal As IDivergenciaCaixaDAL) As Int32
        ' Delegates to the DAL's identifier query using the current BDados.
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim dal As IDivergenciaCaixaDAL = FabricaDeDados.FabricarDivergenciaCaixaDAL()
        Dim listaErros As New List(Of ExceptionValidacaoVO)
        Dim noCheckSumLocal As Int32
        Dim IcTemErro As Boolean = False
        If IcSincronizando Then
            Exit Sub
        End If

        If NoEdicaoObjeto = TipoEdicao.Alteracao Then
            ' Optimistic concurrency check: if _consultar loaded checksum 7 and the stored value
            ' is now 8, the update is rejected until the record is read again.
            noCheckSumLocal = dal._obterNoCheckSum(BDados, CdCaixa, CdTipoDivergenciaCaixa)
            If noCheckSumLocal <> Me.NoCheckSum Then
                listaErros.Add(New ExceptionValidacaoVO("CdCaixa", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                IcTemErro = True
            End If
        End If

        ' Errors are collected rather than thrown one at a time, so a single exception can report
        ' a stale checksum and both missing keys together.
        If CdTipoDivergenciaCaixa = 0 Then
            listaErros.Add(New ExceptionValidacaoVO("CdTipoDivergenciaCaixa", "Obrigatório"))
            IcTemErro = True
        End If
        If CdCaixa = 0 Then
            listaErros.Add(New ExceptionValidacaoVO("CdCaixa", "Obrigatório"))
            IcTemErro = True
        End If
        If IcTemErro Then
            ' The ErroValidacaoException carries every collected ExceptionValidacaoVO, each naming
            ' the field concerned.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Divergencia Caixa {0}", CdCaixa.ToString()), Nothing, listaErros)
        End If
    End Sub

#End Region
End Class
