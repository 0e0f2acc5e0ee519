Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' Business object for one freight-letter type row, made up of a code, a name, six Digitar
''' flags and the sync flag. Saving validates, checks the stored checksum in Alterar mode and
''' sends an update only when a compared field differs from the database.
''' </summary>
Public Class TipoCartaFreteBO

    ''' <summary>
    ''' Representa o valor de Cd_TipoCartaFrete definido no banco de dados,
    ''' Este Código é único no banco de dados.
    ''' DbType: Int32
    ''' </summary>
    Private _cdTipoCartaFrete As Int32

    ''' <summary>
    ''' Representa o valor de Ic_DigitarAdiantamento definido no banco de dados,
    ''' DbType: Boolean
    ''' </summary>
    Private _icDigitarAdiantamento As Boolean

    ''' <summary>
    ''' Representa o valor de Ic_DigitarCustoMercadoria definido no banco de dados,
    ''' DbType: Boolean
    ''' </summary>
    Private _icDigitarCustoMercadoria As Boolean

    ''' <summary>
    ''' Representa o valor de Ic_DigitarDescontoQuebra definido no banco de dados,
    ''' DbType: Boolean
    ''' </summary>
    Private _icDigitarDescontoQuebra As Boolean

    ''' <summary>
    ''' Representa o valor de Ic_DigitarDescontos definido no banco de dados,
    ''' DbType: Boolean
    ''' </summary>
    Private _icDigitarDescontos As Boolean

    ''' <summary>
    ''' Representa o valor de Ic_DigitarPeso definido no banco de dados,
    ''' DbType: Boolean
    ''' </summary>
    Private _icDigitarPeso As Boolean

    ''' <summary>
    ''' Representa o valor de Ic_DigitarValorMercadoria definido no banco de dados,
    ''' DbType: Boolean
    ''' </summary>
    Private _icDigitarValorMercadoria As Boolean

    ''' <summary>
    ''' Representa o valor de Ic_Sincronizado definido no banco de dados,
    ''' DbType: Boolean
    ''' </summary>
    Private _icSincronizado As Boolean

    ''' <summary>
    ''' Representa o valor de Nm_TipoCartaFrete definido no banco de dados,
    ''' DbType: String
    ''' </summary>
    Private _nmTipoCartaFrete As String

#Region " Properties "

    ''' <summary>
    ''' Representa o valor de No_CheckSum definido no banco de dados,
    ''' DbType: Int32
    ''' </summary>
    Private _noCheckSum As Int32

    ''' <summary>
    ''' Representa o valor de No_EdicaoObjeto definido no banco de dados,
    ''' DbType: Int32
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao

    ''' <summary>
    ''' Retorna o estado da utilização do objeto para saber se está sendo sincronizado ou não.
    ''' </summary>
    Private _icSincronizando As Boolean

    ''' <summary>
    ''' Retorna o banco de dados que este objeto esta utilizando para buscar informações
    ''' </summary>
    ''' <returns>Um BancoDeDados utilizado por este objeto</returns>
    ''' <remarks>Esta propriedade é aplicada quando um objeto é carregado através de um carregar</remarks>
    Private _BDados As BancoDeDados

#End Region ' Fim - Properties

#Region " Member variables "
    ''' <summary> 
    ''' Identifica se o valor da propriedade foi atualizado em alguma atribuição,
    ''' Esta propriedade é interna ao sistema e é utilizada para os cadastros e consultas assincronas em WebService
    ''' </summary>
    Private _icFoiAtualizado As Boolean
    Private _idConexaoCarregada As Int32
#End Region ' Fim - Member variables

    ''' <summary>
    ''' Cria uma nova instância da TipoCartaFreteBO, dados os valores default 
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        ' The reference is stored as passed. DAL calls and clones made by this object use it
        ' until DefinirBDados swaps it.
        Me._BDados = BDados
    End Sub

#Region " Properties "
    ''' <summary>
    ''' Representa o valor de Cd_TipoCartaFrete definido no banco de dados,
    ''' Este Código é único no banco de dados.
    ''' DbType: Int32
    ''' </summary>
    Public Property CdTipoCartaFrete() As Int32
        Get
            Return _cdTipoCartaFrete
        End Get
        Set(ByVal value As Int32)
            ' The update flag is raised only on a real change, so writing the same code back
            ' leaves FoiAtualizado as it was.
            If Not (_cdTipoCartaFrete = value) Then
                _cdTipoCartaFrete = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Representa o valor de Ic_DigitarAdiantamento definido no banco de dados,
    ''' DbType: Boolean
    ''' </summary>
    Public Property IcDigitarAdiantamento() As Boolean
        Get
            Return _icDigitarAdiantamento
        End Get
        Set(ByVal value As Boolean)
            ' Each Digitar flag follows the same rule: only a change raises the update flag.
            ' All six are read by _consultar, copied by _clonarObjeto and compared by
            ' _objetoEIgual, so a new flag must be added in all three places.
            If Not (_icDigitarAdiantamento = value) Then
                _icDigitarAdiantamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Representa o valor de Ic_DigitarCustoMercadoria definido no banco de dados,
    ''' DbType: Boolean
    ''' </summary>
    Public Property IcDigitarCustoMercadoria() As Boolean
        Get
            Return _icDigitarCustoMercadoria
        End Get
        Set(ByVal value As Boolean)
            If Not (_icDigitarCustoMercadoria = value) Then
                _icDigitarCustoMercadoria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Representa o valor de Ic_DigitarDescontoQuebra definido no banco de dados,
    ''' DbType: Boolean
    ''' </summary>
    Public Property IcDigitarDescontoQuebra() As Boolean
        Get
            Return _icDigitarDescontoQuebra
        End Get
        Set(ByVal value As Boolean)
            If Not (_icDigitarDescontoQuebra = value) Then
                _icDigitarDescontoQuebra = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Representa o valor de Ic_DigitarDescontos definido no banco de dados,
    ''' DbType: Boolean
    ''' </summary>
    Public Property IcDigitarDescontos() As Boolean
        Get
            Return _icDigitarDescontos
        End Get
        Set(ByVal value As Boolean)
            If Not (_icDigitarDescontos = value) Then
                _icDigitarDescontos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Representa o valor de Ic_DigitarPeso definido no banco de dados,
    ''' DbType: Boolean
    ''' </summary>
    Public Property IcDigitarPeso() As Boolean
        Get
            Return _icDigitarPeso
        End Get
        Set(ByVal value As Boolean)
            If Not (_icDigitarPeso = value) Then
                _icDigitarPeso = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Representa o valor de Ic_DigitarValorMercadoria definido no banco de dados,
    ''' DbType: Boolean
    ''' </summary>
    Public Property IcDigitarValorMercadoria() As Boolean
        Get
            Return _icDigitarValorMercadoria
        End Get
        Set(ByVal value As Boolean)
            If Not (_icDigitarValorMercadoria = value) Then
                _icDigitarValorMercadoria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Representa o valor de Ic_Sincronizado definido no banco de dados,
    ''' DbType: Boolean
    ''' </summary>
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Not (_icSincronizado = value) Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Representa o valor de Nm_TipoCartaFrete definido no banco de dados,
    ''' DbType: String
    ''' </summary>
    Public Property NmTipoCartaFrete() As String
        Get
            Return _nmTipoCartaFrete
        End Get
        Set(ByVal value As String)
            ' VB string equality treats Nothing and an empty string as the same. Moving
            ' between them does not raise the update flag and does not count as a difference
            ' in _objetoEIgual.
            If Not (_nmTipoCartaFrete = value) Then
                _nmTipoCartaFrete = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Representa o valor de No_CheckSum definido no banco de dados,
    ''' DbType: Int32
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)
            ' NoCheckSum, NoEdicaoObjeto and IcSincronizando are plain fields, so setting them
            ' never raises the update flag.
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Representa o valor de No_EdicaoObjeto definido no banco de dados,
    ''' DbType: Int32
    ''' </summary>
    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' Retorna o estado da utilização do objeto para saber se está sendo sincronizado ou não.
    ''' </summary>
    ''' <remarks>Propriedade utilizada internamente pelo sistema</remarks>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Retorna o banco de dados que este objeto esta utilizando para buscar informações
    ''' </summary>
    ''' <returns>Um BancoDeDados utilizado por este objeto</returns>
    ''' <remarks>Esta propriedade é aplicada quando um objeto é carregado através de um carregar</remarks>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region ' Fim - Properties

    ''' <summary>
    ''' Limpar as propriedades da TipoCartaFreteBO , trazendo os dados default 
    ''' </summary>
    Public Sub Limpar()
        ' Fields are assigned directly and the setters are skipped, so the update flag, edit
        ' mode, sync flag and database survive the reset. The code becomes 0, which later
        ' counts as missing.
        _cdTipoCartaFrete = Nothing
        _icDigitarAdiantamento = Nothing
        _icDigitarCustoMercadoria = Nothing
        _icDigitarDescontoQuebra = Nothing
        _icDigitarDescontos = Nothing
        _icDigitarPeso = Nothing
        _icDigitarValorMercadoria = Nothing
        _icSincronizado = Nothing
        _nmTipoCartaFrete = String.Empty
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' Retorna se algum atributo sofreu alteração no valor enquanto utilizado,
    ''' Esta propriedade é interna ao sistema e é utilizada para os cadastros e consultas ASSINCRONAS em WebService
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    ''' <summary>
    ''' Define um novo banco de dados a ser utilizado
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#Region " Metodos de Persistencia "

    Friend Sub _consultar()
        ' Nothing on an Int32 is 0, so code 0 is treated as not informed and cannot be looked
        ' up.
        If Me.CdTipoCartaFrete = Nothing Then
            Throw New Exception("Erro na consulta da TipoCartaFrete, não foi informado o código para pesquisa")
        End If
        Dim dal As ITipoCartaFreteDAL = FabricaDeDados.FabricarTipoCartaFreteDAL()
        Dim dr As Data.Common.DbDataReader = Nothing

        Try
            dr = dal._consultar(Me.BDados, Me.CdTipoCartaFrete)
            ' If no row matches, every field keeps its current value, and the update flag is
            ' still cleared below.
            If dr.Read Then
                ' Each NULL column falls back to the type default: 0 for the code and
                ' checksum, False for the flags and an empty string for the name.
                If Not dr("Cd_TipoCartaFrete") Is DBNull.Value Then Me.CdTipoCartaFrete = CType(dr("Cd_TipoCartaFrete"), Int32) Else Me.CdTipoCartaFrete = Nothing
                If Not dr("Ic_DigitarAdiantamento") Is DBNull.Value Then Me.IcDigitarAdiantamento = CType(dr("Ic_DigitarAdiantamento"), Boolean) Else Me.IcDigitarAdiantamento = Nothing
                If Not dr("Ic_DigitarCustoMercadoria") Is DBNull.Value Then Me.IcDigitarCustoMercadoria = CType(dr("Ic_DigitarCustoMercadoria"), Boolean) Else Me.IcDigitarCustoMercadoria = Nothing
                If Not dr("Ic_DigitarDescontoQuebra") Is DBNull.Value Then Me.IcDigitarDescontoQuebra = CType(dr("Ic_DigitarDescontoQuebra"), Boolean) Else Me.IcDigitarDescontoQuebra = Nothing
                If Not dr("Ic_DigitarDescontos") Is DBNull.Value Then Me.IcDigitarDescontos = CType(dr("Ic_DigitarDescontos"), Boolean) Else Me.IcDigitarDescontos = Nothing
                If Not dr("Ic_DigitarPeso") Is DBNull.Value Then Me.IcDigitarPeso = CType(dr("Ic_DigitarPeso"), Boolean) Else Me.IcDigitarPeso = Nothing
                If Not dr("Ic_DigitarValorMercadoria") Is DBNull.Value Then Me.IcDigitarValorMercadoria = CType(dr("Ic_DigitarValorMercadoria"), Boolean) Else Me.IcDigitarValorMercadoria = Nothing
                If Not dr("Ic_Sincronizado") Is DBNull.Value Then Me.IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean) Else Me.IcSincronizado = Nothing
                If Not dr("Nm_TipoCartaFrete") Is DBNull.Value Then Me.NmTipoCartaFrete = CType(dr("Nm_TipoCartaFrete"), String) Else Me.NmTipoCartaFrete = String.Empty
                If Not dr("No_CheckSum") Is DBNull.Value Then Me.NoCheckSum = CType(dr("No_CheckSum"), Int32) Else Me.NoCheckSum = CType(Nothing, Int32)
            End If
            ' The setters above raise the update flag for any loaded value that differs, so
            ' the flag is cleared only after the whole row has been read.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether reading succeeds or a conversion throws.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' Incluir and Alterar are followed as given. Any other mode decides by asking the
            ' DAL whether the code exists.
            If NoEdicaoObjeto = TipoEdicao.Incluir Then
                Call _incluir()
            ElseIf NoEdicaoObjeto = TipoEdicao.Alterar Then
                Call _alterar()
            Else
                ' On this path NoEdicaoObjeto is not Alterar, so the update reached through
                ' _alterar skips the checksum comparison in _validar.
                Dim dal As ITipoCartaFreteDAL = FabricaDeDados.FabricarTipoCartaFreteDAL()
                If dal._existe(Me.BDados, Me.CdTipoCartaFrete) Then
                    Call _alterar()
                Else
                    Call _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Int32
        Try
            Dim TipoCartaFreteDal As ITipoCartaFreteDAL = FabricaDeDados.FabricarTipoCartaFreteDAL()
            ' Validation comes before the insert. A failure throws ErroValidacaoException, and
            ' the DAL is never called.
            Me._validar()

            TipoCartaFreteDal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' Validation runs first, so a stale checksum or a missing code stops the update
            ' before the stored row is read for comparison.
            Me._validar()
            Dim TipoCartaFreteDal As ITipoCartaFreteDAL = FabricaDeDados.FabricarTipoCartaFreteDAL()

            ' Como o sistema utiliza muito recurso de colaboração, foi feita a validação que verifica se o objeto foi alterado desde o inicio de sua utilização
            If Me._registroFoiAlterado Then
                ' The update is sent only when a compared field differs from the stored row.
                ' If the row has been deleted, the clone keeps the copied values and compares
                ' equal, so no update goes out.
                TipoCartaFreteDal._alterar(Me.BDados, Me)
            End If

            Return Nothing
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim TipoCartaFreteDal As ITipoCartaFreteDAL = FabricaDeDados.FabricarTipoCartaFreteDAL()

            ' Removal uses the code alone, with no validation and no checksum comparison.
            TipoCartaFreteDal._excluir(Me.BDados, Me.CdTipoCartaFrete)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Verifica se o objeto e igual no banco de dados
    ''' </summary>
    ''' <remarks>Utilizado para verificar colaboração no sistema</remarks>
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone starts from this object's values, and _consultar overwrites them with the
        ' stored row, leaving pending edits on this object untouched. If IcSincronizando
        ' skipped validation and the code is 0, _consultar throws here.
        Dim novoTipoCartaFreteBO As TipoCartaFreteBO = Me._clonarObjeto
        novoTipoCartaFreteBO._consultar()
        Dim configuracaoEIgual As Boolean = Me._objetoEIgual(novoTipoCartaFreteBO)
        Return Not (configuracaoEIgual)
    End Function

    Friend Function _clonarObjeto() As TipoCartaFreteBO
        Dim novoTipoCartaFreteBO As New TipoCartaFreteBO(Me.BDados)
        With novoTipoCartaFreteBO
            .CdTipoCartaFrete = Me.CdTipoCartaFrete
            .IcDigitarAdiantamento = Me.IcDigitarAdiantamento
            .IcDigitarCustoMercadoria = Me.IcDigitarCustoMercadoria
            .IcDigitarDescontoQuebra = Me.IcDigitarDescontoQuebra
            .IcDigitarDescontos = Me.IcDigitarDescontos
            .IcDigitarPeso = Me.IcDigitarPeso
            .IcDigitarValorMercadoria = Me.IcDigitarValorMercadoria
            .IcSincronizado = Me.IcSincronizado
            .NmTipoCartaFrete = Me.NmTipoCartaFrete
        End With
        Return novoTipoCartaFreteBO
    End Function

    ''' <summary>
    ''' NoCheckSum is neither copied nor compared, so a checksum difference alone never makes
    ''' the record count as changed.
    ''' </summary>
    Friend Function _objetoEIgual(TipoCartaFreteBO As TipoCartaFreteBO) As Boolean
        With TipoCartaFreteBO
            If .CdTipoCartaFrete <> Me.CdTipoCartaFrete Then Return False
            If .IcDigitarAdiantamento <> Me.IcDigitarAdiantamento Then Return False
            If .IcDigitarCustoMercadoria <> Me.IcDigitarCustoMercadoria Then Return False
            If .IcDigitarDescontoQuebra <> Me.IcDigitarDescontoQuebra Then Return False
            If .IcDigitarDescontos <> Me.IcDigitarDescontos Then Return False
            If .IcDigitarPeso <> Me.IcDigitarPeso Then Return False
            If .IcDigitarValorMercadoria <> Me.IcDigitarValorMercadoria Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NmTipoCartaFrete <> Me.NmTipoCartaFrete Then Return False
        End With
        Return True
    End Function


    Private Function _consultarIdentificadorTipoCartaFrete(ByRef dal As ITipoCartaFreteDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' All failures are gathered first and thrown together, so the caller gets the complete
    ''' list in one ErroValidacaoException.
    ''' </summary>
    Private Sub _validar()
        Dim dal As ITipoCartaFreteDAL = FabricaDeDados.FabricarTipoCartaFreteDAL()
        Dim erros As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False

        ' esta propriedade esta informando se a classe esta sendo manipulada por outro sistema, portanto vamos ignorar as demais validações
        If IcSincronizando Then Exit Sub

        ' Obtem o hash do objeto para ver se já existe, se for diferente -> erro, se for o mesmo esta ok
        If Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
            ' Optimistic concurrency: NoCheckSum must still hold the value read at load time.
            ' Example: the record is loaded with 1500, another user saves, and the stored
            ' value becomes 1620. Because 1620 differs from 1500, the edit is rejected and the
            ' record must be read again.
            Dim hashCode As Int32 = dal._obterNoCheckSum(Me.BDados, Me.CdTipoCartaFrete)
            If Not hashCode = Me.NoCheckSum Then
                erros.Add(New ExceptionValidacaoVO("CdTipoCartaFrete", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If
        ' Code 0 is reported as missing because Nothing on an Int32 is 0. Negative codes pass
        ' this check.
        If Me.CdTipoCartaFrete = Nothing Then
            erros.Add(New ExceptionValidacaoVO("CdTipoCartaFrete", "Obrigatório"))
            existeErro = True
        End If
        If existeErro Then
            ' The message carries the code as given, so a missing code appears as 0.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Tipo Carta Frete {0}", Me.CdTipoCartaFrete.ToString()), Nothing, erros)
        End If
    End Sub

#End Region

End Class
