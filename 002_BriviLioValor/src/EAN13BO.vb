' Loads, validates and persists a barcode record that ties CdCodBarras to a product (CdProduto)
' for a user (CdPessoaUsuaria), with every database call handled by the IEAN13DAL that
' FabricaDeDados builds. Data setters raise a modified flag, which _consultar clears after filling
' the object from a reader. _salvar routes to insert or update by NoEdicaoObjeto, or by a DAL
' existence check. Both routes validate first, and the update writes only when a reloaded clone
' differs. Validation also rejects a barcode already linked to a different product for the same
' user. Two lookup helpers map user and product to GTIN, and user and barcode to product.
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Enumerador

Public Class EAN13BO

#Region "Atributos"

	Private _conexao As DbConnection

    'Variáveis comuns
	Private _cdCodBarras As String
	Private _cdPessoaUsuaria As Int32
	Private _cdProduto As Int32
	Private _icSincronizado As Boolean

#End Region

#Region "Propriedades"

    
    'Propriedades comuns
	Public Property CdCodBarras As String
        Get
            Return _cdCodBarras
        End Get
        Set(value As String)
            ' A change in value is required before the field is written and FoiAtualizado turns
            ' True. Because VB treats Nothing and String.Empty as equal here, swapping one for the
            ' other counts as no change.
            If _cdCodBarras <> value Then
                _cdCodBarras = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    
	Public Property CdPessoaUsuaria As Int32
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

    
	Public Property CdProduto As Int32
        Get
            Return _cdProduto
        End Get
        Set(value As Int32)
            If _cdProduto <> value Then
                _cdProduto = value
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


    'variáveis de controle
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Set from No_CheckSum by _consultar and compared with the stored checksum by _validar in
    ''' Alteracao mode; its setter does not touch the modified flag.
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
    ''' Drives the branch in _salvar and enables the stale-record check in _validar.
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
    ''' While True, _validar exits before any check, including the barcode uniqueness test.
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
        ' Keeps the given BancoDeDados for every later DAL call; DefinirBDados can replace it.
        _BDados = BDados
    End Sub


#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Assigns fields directly, so the modified flag stays as it was, and edit mode, sync flag and
    ''' BDados are not reset.
    ''' </summary>
    Public Sub Limpar()
		_cdCodBarras = String.Empty
		_cdPessoaUsuaria = 0
		_cdProduto = 0
		_icSincronizado = False
		_noCheckSum = 0
    End Sub

    Private _icFoiAtualizado As Boolean = False
    ''' <summary>
    ''' Reports whether a data property changed since construction or since the last _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Redirects all later DAL calls of this object to another database.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos Privados"

    Friend Sub _consultar()
		' A lookup needs either a barcode, or both user and product: an empty barcode with user 5
		' and product 0 throws, while a non-empty barcode passes even with both codes at zero. A
		' barcode of Nothing counts as empty.
		If CdCodBarras = String.Empty AndAlso (CdPessoaUsuaria = 0 OrElse CdProduto = 0) Then
			Throw New Exception("Erro na consulta da EAN13, não foi informado o código para pesquisa")
		End If

		Dim dal As IEAN13DAL = FabricaDeDados.FabricarEAN13DAL()
		Dim dr As DbDataReader = Nothing
		Try
			' All three values are passed as they are, including empty or zero ones.
			dr = dal._consultar(BDados, CdCodBarras, CdPessoaUsuaria, CdProduto)
			' If nothing is read, the object keeps its current values without an error.
			If dr.Read Then
				' DBNull columns are mapped through the setters to String.Empty, 0 or False.
				If dr.Item("Cd_CodBarras") IsNot DBNull.Value Then
					CdCodBarras = CStr(dr.Item("Cd_CodBarras"))
				Else
					CdCodBarras = String.Empty
				End If
				If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
					CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria"))
				Else
					CdPessoaUsuaria = 0
				End If
				If dr.Item("Cd_Produto") IsNot DBNull.Value Then
					CdProduto = CInt(dr.Item("Cd_Produto"))
				Else
					CdProduto = 0
				End If
				If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
					IcSincronizado = CBool(dr.Item("Ic_Sincronizado"))
				Else
					IcSincronizado = False
				End If
				'Variáveis de controle
				If dr.Item("No_CheckSum") IsNot DBNull.Value Then
					NoCheckSum = CInt(dr.Item("No_CheckSum"))
				Else
					NoCheckSum = 0
				End If
			End If
			' Loading went through the setters and raised the flag, so it is cleared here, even
			' when no row was found.
			_icFoiAtualizado = False
		Catch ex As Exception
			Throw ex
		Finally
			' Closes the reader on both success and failure.
			If dr IsNot Nothing Then
				dr.Close()
			End If
		End Try
	End Sub

	Friend Sub _salvar()
        Try
            If (NoEdicaoObjeto = TipoEdicao.Inclusao) Then
                _incluir()
            ElseIf (NoEdicaoObjeto = TipoEdicao.Alteracao) Then
                _alterar()
            Else
            Dim dal As IEAN13DAL = FabricaDeDados.FabricarEAN13DAL()
                ' Outside Inclusao and Alteracao, existence under the three-part key decides
                ' whether to update or insert.
                If dal._existe(BDados, CdCodBarras, CdPessoaUsuaria, CdProduto) Then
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
            Dim dal As IEAN13DAL = FabricaDeDados.FabricarEAN13DAL()
            ' The insert is reached only after _validar returns without throwing.
            _validar()
            dal._incluir(BDados, Me)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Friend Function _alterar()
        Try
            _validar()
            Dim dal As IEAN13DAL = FabricaDeDados.FabricarEAN13DAL()
            ' Avoids an update when the stored row already matches the object.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
	End Function

	Friend Sub _excluir()
        Try
            Dim dal As IEAN13DAL = FabricaDeDados.FabricarEAN13DAL()
            ' Removal uses the three keys directly, with no validation or checksum comparison.
            dal._excluir(BDados, CdCodBarras, CdPessoaUsuaria, CdProduto)
        Catch ex As Exception
            Throw ex
        End Try
	End Sub

	Friend Function _registroFoiAlterado() As Boolean
        ' Reloads a clone by Me's keys and compares it with Me. When no stored row matches, the
        ' clone keeps Me's values, so this returns False and no update happens.
        Dim objCopia As EAN13BO = _clonarObjeto()
        objCopia._consultar()
        Return Not _objetoEIgual(objCopia)
	End Function

	Friend Function _clonarObjeto() As EAN13BO
        ' The clone shares BDados but not NoCheckSum or the edit mode, which the reload and
        ' comparison do not need.
        Dim copia As New EAN13BO(BDados)
        With copia
            .CdCodBarras = Me.CdCodBarras
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProduto = Me.CdProduto
            .IcSincronizado = Me.IcSincronizado
        End With
        Return copia
    End Function

    Friend Function _objetoEIgual(ByVal EAN13BO As EAN13BO) As Boolean
        With EAN13BO
            ' Checks the four data fields and stops at the first difference; the checksum is not
            ' compared.
            If Not (.CdCodBarras = Me.CdCodBarras) Then
                Return False
            End If
            If Not (.CdPessoaUsuaria = Me.CdPessoaUsuaria) Then
                Return False
            End If
            If Not (.CdProduto = Me.CdProduto) Then
                Return False
            End If
            If Not (.IcSincronizado = Me.IcSincronizado) Then
                Return False
            End If
        End With
        Return True
    End Function

    '***************************************************************************************
    'trecho de consulta para montar as foreign Keys
    '***************************************************************************************

    Private Function _consultarIdentificadorEAN13(ByRef dal As IEAN13DAL) As Int32
        ' Delegates the identifier query to the DAL with the current BDados.
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim dal As IEAN13DAL = FabricaDeDados.FabricarEAN13DAL()
        Dim listaErros As New List(Of ExceptionValidacaoVO)
        Dim noCheckSumLocal As Int32
        Dim IcTemErro As Boolean = False
        If IcSincronizando Then
            Exit Sub
        End If

        If NoEdicaoObjeto = TipoEdicao.Alteracao Then
            ' The stored checksum is read by the three-part key and must equal the one loaded
            ' earlier, or the update is refused as stale.
            noCheckSumLocal = dal._obterNoCheckSum(BDados, Me.CdCodBarras, Me.CdPessoaUsuaria, Me.CdProduto)
            If noCheckSumLocal <> Me.NoCheckSum Then
                listaErros.Add(New ExceptionValidacaoVO("CdEAN13", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                IcTemErro = True
            End If
        End If
        ' Each missing field adds its own entry, so one exception can list all of them.
        If Me.CdPessoaUsuaria = 0 Then
            listaErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            IcTemErro = True
        End If
        If Me.CdCodBarras = String.Empty Then
            listaErros.Add(New ExceptionValidacaoVO("CdCodBarras", "Obrigatório"))
            IcTemErro = True
        End If
        If Me.CdProduto = 0 Then
            listaErros.Add(New ExceptionValidacaoVO("CdProduto", "Obrigatório"))
            IcTemErro = True
        End If

        ' Uniqueness per user: if the DAL reports product 42 for this barcode while CdProduto is
        ' 17, an error naming 42 is added. A result of 0, or 17 itself, passes.
        If Me.CdCodBarras <> String.Empty Then
            Dim idCodBarras As Int32 = dal._verificarSeCodBarrasJaEstaCadastrado(BDados, CdPessoaUsuaria, CdCodBarras)
            If idCodBarras > 0 AndAlso Me.CdProduto <> idCodBarras Then
                listaErros.Add(New ExceptionValidacaoVO("CdCodBarras", "O produto de Código : " & idCodBarras.ToString & " já está cadastrado com esse código de Barras "))
                IcTemErro = True
            End If
        End If


        If IcTemErro Then
            ' All collected entries, from the checksum, required-field and uniqueness checks,
            ' travel in one ErroValidacaoException.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdCodBarras), Nothing, listaErros)
        End If
    End Sub


    Friend Function _obterGTIN(CdPessoaUsuaria As Int32, CdProduto As Int32) As String
        ' Both codes must be non-zero. The lookup uses the parameters, which shadow the properties
        ' of the same name, so the object's own fields are ignored.
        If CdPessoaUsuaria = 0 OrElse CdProduto = 0 Then
            Throw New Exception("Erro na consulta da EAN13, não foi informado o código para pesquisa")
        End If

        Dim dal As IEAN13DAL = FabricaDeDados.FabricarEAN13DAL()
        Return dal._obterGTIN(BDados, CdPessoaUsuaria, CdProduto)
    End Function
    Friend Function _obterProduto(CdPessoaUsuaria As Int32, CdCodBarras As String) As Int32
        ' Each missing argument gets its own message; the arguments, not the object's properties,
        ' are checked and passed on.
        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da EAN13, não foi informado o código CdPessoaUsuaria para pesquisa")
        End If

        If CdCodBarras = String.Empty Then
            Throw New Exception("Erro na consulta da EAN13, não foi informado o código CdCodBarras para pesquisa")
        End If

        Dim dal As IEAN13DAL = FabricaDeDados.FabricarEAN13DAL()
        Return dal._obterProduto(BDados, CdPessoaUsuaria, CdCodBarras)
    End Function


#End Region

End Class
