' Represents one imported NF-e item row, identified by CdPessoaUsuaria, DsChaveNfe and NoItem, and
' carries XML-side fiscal values in separate properties. Changes to the persisted setters raise
' _icFoiAtualizado, and _consultar fills the object through the DAL from FabricaDeDados and then
' clears that flag. _salvar sends the object to _incluir or _alterar based on NoEdicaoObjeto, or
' on an existence check by key when neither mode is set. _alterar writes only when
' _registroFoiAlterado finds a difference, which it does by cloning the object, reloading the
' clone from the database and comparing the two. The BancoDeDados object given to the constructor
' or to DefinirBDados goes to every DAL call and is shared with clones; the XML region properties
' are not loaded by _consultar, copied by _clonarObjeto or compared by _objetoEIgual.
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common

Public Class ImportacaoXMLItemBO

    ' Variáveis Privadas
    Private _cdCfop As Integer
    Private _cdOperacao As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdProduto As Integer
    Private _cdProdutoFornecedor As String
    Private _dsChaveNfe As String
    Private _icSincronizado As Boolean
    Private _noItem As Integer
    Private _txConversao As Decimal
    Private _txIcms As Decimal
    Private _vlBCIcms As Decimal
    Private _vlPrecoVenda As Decimal
    ''' <summary>
    ''' Loaded by _consultar and zeroed by Limpar, but its setter never raises the change flag, and
    ''' neither _clonarObjeto nor _objetoEIgual uses it.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Read by _salvar to choose between insert, update, or an existence check.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' While True, _validar returns at once without checking anything.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Nothing on a Boolean gives False; any persisted setter that changes a value sets it True,
    ''' and only _consultar sets it back to False.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

    ' construtor 
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    ' propriedades públicas
#Region "Propriedades Públicas"
    Public Property CdCfop As Integer
        Get
            Return Me._cdCfop
        End Get
        Set(ByVal pValor As Integer)
            ' The equality guard keeps the change flag as it is when the same value is assigned
            ' again, so setting 10 over 10 changes nothing, while setting 20 over 10 marks the
            ' object as updated.
            If Me._cdCfop = pValor Then Exit Property
            Me._cdCfop = pValor
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property CdOperacao As Integer
        Get
            Return Me._cdOperacao
        End Get
        Set(ByVal pValor As Integer)
            If Me._cdOperacao = pValor Then Exit Property
            Me._cdOperacao = pValor
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property CdPessoaUsuaria As Integer
        Get
            Return Me._cdPessoaUsuaria
        End Get
        Set(ByVal pValor As Integer)
            If Me._cdPessoaUsuaria = pValor Then Exit Property
            Me._cdPessoaUsuaria = pValor
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property CdProduto As Integer
        Get
            Return Me._cdProduto
        End Get
        Set(ByVal pValor As Integer)
            If Me._cdProduto = pValor Then Exit Property
            Me._cdProduto = pValor
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property CdProdutoFornecedor As String
        Get
            Return Me._cdProdutoFornecedor
        End Get
        Set(ByVal pValor As String)
            ' VB string equality treats Nothing and String.Empty as equal, so replacing one with
            ' the other does not count as a change.
            If Me._cdProdutoFornecedor = pValor Then Exit Property
            Me._cdProdutoFornecedor = pValor
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property DsChaveNfe As String
        Get
            Return Me._dsChaveNfe
        End Get
        Set(ByVal pValor As String)
            If Me._dsChaveNfe = pValor Then Exit Property
            Me._dsChaveNfe = pValor
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return Me._icSincronizado
        End Get
        Set(ByVal pValor As Boolean)
            If Me._icSincronizado = pValor Then Exit Property
            Me._icSincronizado = pValor
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property NoItem As Integer
        Get
            Return Me._noItem
        End Get
        Set(ByVal pValor As Integer)
            If Me._noItem = pValor Then Exit Property
            Me._noItem = pValor
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property TxConversao As Decimal
        Get
            Return Me._txConversao
        End Get
        Set(ByVal pValor As Decimal)
            If Me._txConversao = pValor Then Exit Property
            Me._txConversao = pValor
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property TxIcms As Decimal
        Get
            Return Me._txIcms
        End Get
        Set(ByVal pValor As Decimal)
            If Me._txIcms = pValor Then Exit Property
            Me._txIcms = pValor
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property VlBCIcms As Decimal
        Get
            Return Me._vlBCIcms
        End Get
        Set(ByVal pValor As Decimal)
            If Me._vlBCIcms = pValor Then Exit Property
            Me._vlBCIcms = pValor
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property VlPrecoVenda As Decimal
        Get
            Return Me._vlPrecoVenda
        End Get
        Set(ByVal pValor As Decimal)
            If Me._vlPrecoVenda = pValor Then Exit Property
            Me._vlPrecoVenda = pValor
            Me._icFoiAtualizado = True
        End Set
    End Property

    Public Property NoCheckSum As Integer
        Get
            Return Me._noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Unlike the persisted properties, there is no equality guard here and the change flag
            ' is never touched.
            Me._noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property
#End Region

#Region "Propriedades de Acesso ao Banco de Dados"

    ''' <summary>
    ''' Read-only here; the handle can only be replaced through DefinirBDados or the constructor.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Limpa a classe de objetos. Essa rotina não foi escrita pensando no construtor da classe. 
    ''' Limpa apenas todas as propriedades setando seus valores de retorno nulo e posteriormente reatribuindo os
    ''' valores padrões quando for o caso.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Limpar()
        Me._cdCfop = 0
        Me._cdOperacao = 0
        Me._cdPessoaUsuaria = 0
        Me._cdProduto = 0
        Me._cdProdutoFornecedor = String.Empty
        Me._dsChaveNfe = String.Empty
        Me._icSincronizado = False
        Me._noItem = 0
        Me._txConversao = 0
        Me._txIcms = 0
        Me._vlBCIcms = 0
        Me._vlPrecoVenda = 0
        Me._noCheckSum = 0
    End Sub

    ''' <summary>
    ''' Retorna se o Objeto sofreu alguma alteração em seu conteúdo
    ''' </summary>
    ''' <returns>
    ''' True  = Conteúdo foi alterado
    ''' False = Conteúdo continua o mesmo
    ''' </returns>
    ''' <remarks></remarks>
    Public Function FoiAtualizado() As Boolean
        ' True after any setter changed a persisted value since construction or since the last
        ' _consultar.
        Return Me._icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' Lets a caller change the database handle after construction; clones made afterwards use
        ' the new handle.
        Me._BDados = BDados
    End Sub

#End Region

#Region "Métodos Friend - DAL/BO & Controlador BO/BO"

    Friend Sub _consultar()
        ' Throws unless CdPessoaUsuaria is nonzero, DsChaveNfe is non-empty and NoItem is nonzero.
        ' For example, CdPessoaUsuaria 7, DsChaveNfe empty and NoItem 3 throws, and so does
        ' CdPessoaUsuaria 7 with a filled key and NoItem 0. A Nothing key counts as empty under VB
        ' comparison.
        If Not (Me.CdPessoaUsuaria <> 0 AndAlso Not Me.DsChaveNfe = String.Empty) OrElse Me.NoItem = 0 Then
            Throw New Exception("Erro na consulta da ImportacaoXMLItem, não foi informado o código para pesquisa")
        End If
        Dim dal As IImportacaoXMLItemDAL = FabricaDeDados.FabricarImportacaoXMLItemDAL()
        Dim reader As DbDataReader = Nothing
        Try
            ' The lookup passes fixed 0 and empty values for the two middle arguments, so only the
            ' person, key and item fields narrow the query.
            reader = dal._consultar(Me.BDados, Me.CdPessoaUsuaria, 0, "", Me.DsChaveNfe, Me.NoItem)
            ' Only the first row is read; if there is none, every property keeps the value it had
            ' before the call.
            If reader.Read() Then
                ' DBNull becomes 0, empty or False; non-null values are converted implicitly from
                ' Object to each property's type, so a column whose type cannot convert throws
                ' here.
                If reader("Cd_Cfop") IsNot DBNull.Value Then Me.CdCfop = reader("Cd_Cfop") Else Me.CdCfop = 0
                If reader("Cd_Operacao") IsNot DBNull.Value Then Me.CdOperacao = reader("Cd_Operacao") Else Me.CdOperacao = 0
                If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then Me.CdPessoaUsuaria = reader("Cd_PessoaUsuaria") Else Me.CdPessoaUsuaria = 0
                If reader("Cd_Produto") IsNot DBNull.Value Then Me.CdProduto = reader("Cd_Produto") Else Me.CdProduto = 0
                If reader("Cd_ProdutoFornecedor") IsNot DBNull.Value Then Me.CdProdutoFornecedor = reader("Cd_ProdutoFornecedor") Else Me.CdProdutoFornecedor = String.Empty
                If reader("Ds_ChaveNfe") IsNot DBNull.Value Then Me.DsChaveNfe = reader("Ds_ChaveNfe") Else Me.DsChaveNfe = String.Empty
                If reader("Ic_Sincronizado") IsNot DBNull.Value Then Me.IcSincronizado = reader("Ic_Sincronizado") Else Me.IcSincronizado = False
                If reader("No_Item") IsNot DBNull.Value Then Me.NoItem = reader("No_Item") Else Me.NoItem = 0
                If reader("Tx_Conversao") IsNot DBNull.Value Then Me.TxConversao = reader("Tx_Conversao") Else Me.TxConversao = Decimal.Zero
                If reader("Tx_Icms") IsNot DBNull.Value Then Me.TxIcms = reader("Tx_Icms") Else Me.TxIcms = Decimal.Zero
                If reader("Vl_BCIcms") IsNot DBNull.Value Then Me.VlBCIcms = reader("Vl_BCIcms") Else Me.VlBCIcms = Decimal.Zero
                If reader("Vl_PrecoVenda") IsNot DBNull.Value Then Me.VlPrecoVenda = reader("Vl_PrecoVenda") Else Me.VlPrecoVenda = Decimal.Zero
                If reader("No_CheckSum") IsNot DBNull.Value Then Me.NoCheckSum = reader("No_CheckSum") Else Me.NoCheckSum = 0
            End If
            ' The flag is reset after loading because the setters above raised it while assigning
            ' the database values; it is also reset when no row was found.
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader on both success and failure; it stays Nothing when the DAL call
            ' itself threw.
            If Not reader Is Nothing Then reader.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Incluir always inserts and Alterar always updates; for any other mode, whether a row already
    ''' exists decides.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
                Me._alterar()
            Else
                Dim dal As IImportacaoXMLItemDAL = FabricaDeDados.FabricarImportacaoXMLItemDAL()
                ' The existence check uses the same three-part key as _consultar and _excluir.
                If dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.DsChaveNfe, Me.NoItem) Then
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
    ''' _validar runs before the DAL insert, so a validation exception prevents any write.
    ''' </summary>
    Friend Function _incluir() As Integer
        Dim rowCount As Integer

        Try
            Dim dal As IImportacaoXMLItemDAL = FabricaDeDados.FabricarImportacaoXMLItemDAL()
            Me._validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return (rowCount)
    End Function


    ''' <summary>
    ''' Validates first, then compares the object with the stored row before writing.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()
            Dim dal As IImportacaoXMLItemDAL = FabricaDeDados.FabricarImportacaoXMLItemDAL()
            ' Skips the DAL update when nothing differs; because the comparison calls _consultar,
            ' a missing key throws here instead of reaching the update.
            If Not Me._registroFoiAlterado() Then Exit Function
            dal._alterar(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the three-part key alone; the other property values play no part.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As IImportacaoXMLItemDAL = FabricaDeDados.FabricarImportacaoXMLItemDAL()
            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.DsChaveNfe, Me.NoItem)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The clone copies this object's key, _consultar replaces its fields with the stored row, and
    ''' then the two are compared. For example, VlPrecoVenda 12.50 here against 10.00 stored returns
    ''' True. If no row exists, the clone keeps the copied values, compares equal, and the result is
    ''' False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objImportacaoXMLItem As ImportacaoXMLItemBO = Me._clonarObjeto()
        objImportacaoXMLItem._consultar()
        Return Not Me._objetoEIgual(objImportacaoXMLItem)
    End Function

    ''' <summary>
    ''' Copies the twelve properties that _objetoEIgual compares, through the setters; NoCheckSum,
    ''' NoEdicaoObjeto, IcSincronizando and the XML region stay at their defaults in the clone.
    ''' </summary>
    Friend Function _clonarObjeto() As ImportacaoXMLItemBO
        Dim objImportacaoXMLItem As New ImportacaoXMLItemBO(Me.BDados)
        With objImportacaoXMLItem
            .CdCfop = Me.CdCfop
            .CdOperacao = Me.CdOperacao
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProduto = Me.CdProduto
            .CdProdutoFornecedor = Me.CdProdutoFornecedor
            .DsChaveNfe = Me.DsChaveNfe
            .IcSincronizado = Me.IcSincronizado
            .NoItem = Me.NoItem
            .TxConversao = Me.TxConversao
            .TxIcms = Me.TxIcms
            .VlBCIcms = Me.VlBCIcms
            .VlPrecoVenda = Me.VlPrecoVenda
        End With
        Return (objImportacaoXMLItem)
    End Function

    ''' <summary>
    ''' Returns False at the first field that differs; Decimal equality is by value, so 10.0 and
    ''' 10.00 count as equal.
    ''' </summary>
    Friend Function _objetoEIgual(ImportacaoXMLItemBO As ImportacaoXMLItemBO) As Boolean
        With ImportacaoXMLItemBO
            If Not (.CdCfop = Me.CdCfop) Then Return (False)
            If Not (.CdOperacao = Me.CdOperacao) Then Return (False)
            If Not (.CdPessoaUsuaria = Me.CdPessoaUsuaria) Then Return (False)
            If Not (.CdProduto = Me.CdProduto) Then Return (False)
            If Not (.CdProdutoFornecedor = Me.CdProdutoFornecedor) Then Return (False)
            If Not (.DsChaveNfe = Me.DsChaveNfe) Then Return (False)
            If Not (.IcSincronizado = Me.IcSincronizado) Then Return (False)
            If Not (.NoItem = Me.NoItem) Then Return (False)
            If Not (.TxConversao = Me.TxConversao) Then Return (False)
            If Not (.TxIcms = Me.TxIcms) Then Return (False)
            If Not (.VlBCIcms = Me.VlBCIcms) Then Return (False)
            If Not (.VlPrecoVenda = Me.VlPrecoVenda) Then Return (False)
        End With
        Return (True)
    End Function

    Private Function _consultarIdentificadorImportacaoXMLItem(ByRef dal As IImportacaoXMLItemDAL) As Integer
        ' Delegates to the DAL with the current database handle and returns its result unchanged.
        Return (dal._consultarIdentificador(Me.BDados))
    End Function

#End Region

#Region "Objeto ImportacaoXmlItem"

    ''' <summary>
    ''' Backing fields for the XML properties below that round on read; setters store the raw value,
    ''' so the full precision is kept and rounding happens on every get.
    ''' </summary>
    Private _qCom As Decimal
    Private _vUnCom As Decimal
    Private _vProd As Decimal
    Private _vBC As Decimal
    Private _vBCICMS As Decimal
    Private _vBCST As Decimal
    Private _pICMSST As Decimal
    Private _vICMSST As Decimal
    Private _pICMS As Decimal
    Private _vICMS As Decimal
    Private _vIPI As Decimal
    Private _pIPI As Decimal
    Private _vBCIPI As Decimal
    Private _vPIS As Decimal
    Private _pPIS As Decimal
    Private _vBCPIS As Decimal
    Private _COFINS As Decimal
    Private _vCOFINS As Decimal
    Private _pCOFINS As Decimal
    Private _vBCCOFINS As Decimal

    ''' <summary>
    ''' Auto-properties in this region return exactly what was assigned, with no rounding.
    ''' </summary>
    Public Property cProd As String

    Public Property cEAN As String

    Public Property xProd As String

    Public Property cProdANP As Integer

    Public Property NCM As String

    Public Property CEST As String

    Public Property CFOP As Decimal

    Public Property uCom As String

    Public Property qCom As Decimal
        Get
            ' Math.Round without a mode rounds a midpoint to the even digit, so 1.2345 reads as
            ' 1.234 and 1.2355 reads as 1.236.
            Return Math.Round(_qCom, 3)
        End Get
        Set(value As Decimal)
            _qCom = value
        End Set
    End Property

    Public Property vUnCom As Decimal
        Get
            Return Math.Round(_vUnCom, 3)
        End Get
        Set(value As Decimal)
            _vUnCom = value
        End Set
    End Property

    Public Property vProd As Decimal
        Get
            Return Math.Round(_vProd, 3)
        End Get
        Set(value As Decimal)
            _vProd = value
        End Set
    End Property

    Public Property vDesc As Decimal

    Public Property vOutro As Decimal

    Public Property vFrete As Decimal

    Public Property DsCST As String

    Public Property vBC As Decimal
        Get
            Return Math.Round(_vBC, 3)
        End Get
        Set(value As Decimal)
            _vBC = value
        End Set
    End Property

    Public Property vBCICMS As Decimal
        Get
            Return Math.Round(_vBCICMS, 3)
        End Get
        Set(value As Decimal)
            _vBCICMS = value
        End Set
    End Property

    Public Property vBCST As Decimal
        Get
            Return Math.Round(_vBCST, 3)
        End Get
        Set(value As Decimal)
            _vBCST = value
        End Set
    End Property

    Public Property vBCSTRet As Decimal

    Public Property pICMSST As Decimal
        Get
            ' Rounds to two places instead of three, so 18.125 reads as 18.12 and 18.135 reads as
            ' 18.14.
            Return Math.Round(_pICMSST, 2)
        End Get
        Set(value As Decimal)
            _pICMSST = value
        End Set
    End Property

    Public Property vICMSST As Decimal
        Get
            Return Math.Round(_vICMSST, 3)
        End Get
        Set(value As Decimal)
            _vICMSST = value
        End Set
    End Property

    Public Property vICMSSubstituto As Decimal

    Public Property vICMSSTRet As Decimal

    Public Property pICMS As Decimal
        Get
            ' pICMS, vICMS and the IPI values round to two places, while the base amounts, PIS and
            ' COFINS round to three.
            Return Math.Round(_pICMS, 2)
        End Get
        Set(value As Decimal)
            _pICMS = value
        End Set
    End Property

    Public Property vICMS As Decimal
        Get
            Return Math.Round(_vICMS, 2)
        End Get
        Set(value As Decimal)
            _vICMS = value
        End Set
    End Property

    Public Property IPI As String

    Public Property vIPI As Decimal
        Get
            Return Math.Round(_vIPI, 2)
        End Get
        Set(value As Decimal)
            _vIPI = value
        End Set
    End Property

    Public Property pIPI As Decimal
        Get
            Return Math.Round(_pIPI, 2)
        End Get
        Set(value As Decimal)
            _pIPI = value
        End Set
    End Property

    Public Property vBCIPI As Decimal
        Get
            Return Math.Round(_vBCIPI, 2)
        End Get
        Set(value As Decimal)
            _vBCIPI = value
        End Set
    End Property

    Public Property PIS As String

    Public Property vPIS As Decimal
        Get
            ' A stored 0.0165 reads as 0.016 under the same midpoint-to-even rounding.
            Return Math.Round(_vPIS, 3)
        End Get
        Set(value As Decimal)
            _vPIS = value
        End Set
    End Property

    Public Property pPIS As Decimal
        Get
            Return Math.Round(_pPIS, 3)
        End Get
        Set(value As Decimal)
            _pPIS = value
        End Set
    End Property

    Public Property vBCPIS As Decimal
        Get
            Return Math.Round(_vBCPIS, 3)
        End Get
        Set(value As Decimal)
            _vBCPIS = value
        End Set
    End Property

    Public Property COFINS As Decimal
        Get
            Return Math.Round(_COFINS, 3)
        End Get
        Set(value As Decimal)
            _COFINS = value
        End Set
    End Property

    Public Property vCOFINS As Decimal
        Get
            Return Math.Round(_vCOFINS, 3)
        End Get
        Set(value As Decimal)
            _vCOFINS = value
        End Set
    End Property

    Public Property pCOFINS As Decimal
        Get
            Return Math.Round(_pCOFINS, 3)
        End Get
        Set(value As Decimal)
            _pCOFINS = value
        End Set
    End Property

    Public Property vBCCOFINS As Decimal
        Get
            Return Math.Round(_vBCCOFINS, 3)
        End Get
        Set(value As Decimal)
            _vBCCOFINS = value
        End Set
    End Property

    Public Property orig As Decimal

    Public Property vTotTrib As Decimal

    Public Property NmProdutoCadastro As String

    Public Property NmProduto As String

    Public Property vBCFCPST As Decimal

    Public Property pFCPST As Decimal

    Public Property vFCPST As Decimal


#End Region


#Region "Validação"
    ''' <summary>
    ''' Validar se os dados informados para a inclusão/atualização estão corretos. Usado como rotina comum 
    ''' para os métodos InserirTODO e AtualizarTODO
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub _validar()
        ' Called by _incluir and _alterar before any write, so an exception thrown here stops the
        ' DAL call.
        Dim oDAL As IImportacaoXMLItemDAL = FabricaDeDados.FabricarImportacaoXMLItemDAL()
        Dim lstErrosValidacao As New List(Of ExceptionValidacaoVO)

        Dim icExisteErroValidacao As Boolean = False
        ' During synchronization the checks are skipped and no validation exception can be raised.
        If Me.IcSincronizando Then Exit Sub

        If icExisteErroValidacao Then
            ' The exception carries the collected ExceptionValidacaoVO list, and its message
            ' includes DsChaveNfe.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", DsChaveNfe.ToString), Nothing, lstErrosValidacao)
        End If
    End Sub

#End Region

End Class
