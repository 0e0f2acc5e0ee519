' Holds one CTRC record in memory, tracks edits to it, and moves it to and from the database
' through the ICTRCDAL built by FabricaDeDados, using the BancoDeDados handle given at
' construction. A row is identified by four values: CdFornecedor, CdPessoaUsuaria, CdTipoCtrc and
' NoCtrc. Loading, existence checks, checksum lookups, updates and deletes all pass that same
' tuple. Saving goes through _salvar, which chooses insert or update from NoEdicaoObjeto or,
' failing that, from whether the row exists; both paths run _validar first. Updates reload a clone
' from the database and compare it field by field so unchanged records are not written, and the
' stored checksum rejects updates to a row that changed after it was loaded.
Imports BriviLio.Valor.Comum

''' <summary>
''' Instances can only be created inside this assembly, since the only constructor is Friend; a
''' caller sets the four key properties, then calls _consultar to load or _salvar to persist.
''' </summary>
Public Class CTRCBO

    ' ______________________________________________________________________________________________________'
    '|                                                                                                      |'
    '|                                Declaração das variáveis de instâncias                                |'
    '|______________________________________________________________________________________________________|'

    Private _cdCfop As Int32
    ''' <summary>
    ''' _cdFornecedor, _cdPessoaUsuaria, _cdTipoCtrc and _noCtrc together form the key passed to
    ''' every DAL lookup, existence check, checksum read and delete.
    ''' </summary>
    Private _cdFornecedor As Int32
    Private _cdFornecedorNF As Int32
    Private _cdPessoaUsuaria As Int32
    Private _cdTipoCtrc As Int32
    Private _cdTipoNF As Byte
    Private _dsChaveCte As String
    Private _dtEmissaoCtrc As Date
    Private _dtEmissaoNF As Date
    Private _icSincronizado As Boolean
    Private _noCtrc As Int32
    Private _noModalidadeFrete As Int32
    Private _noNf As Int32
    Private _vlBaseCalculoIcms As Decimal
    Private _vlFrete As Decimal
    Private _vlIcms As Decimal
    Private _vlIsenta As Decimal
    Private _vlNf As Decimal
    Private _vlOutras As Decimal
    ''' <summary>
    ''' _dsTipoNF, _nmFornecedor and _nmFornecedorNF are filled by _consultar but are neither copied
    ''' by _clonarObjeto nor compared by _objetoEIgual, so changing only them never makes _alterar
    ''' write.
    ''' </summary>
    Private _dsTipoNF As String
    Private _nmFornecedor As String
    Private _nmFornecedorNF As String
    Private _dsChaveNfe As String
    Private _noDespesa As Int32
    ''' <summary>
    ''' Read from the row by _consultar; before an update, _validar compares it with the value now
    ''' stored to detect that the row no longer matches what was loaded.
    ''' </summary>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Tells _salvar whether to insert, update or decide by existence, and tells _validar whether
    ''' to run the checksum test.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, skipping every required-field and checksum check.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Assigning Nothing to a Boolean gives False. Raised by any tracked setter that receives a
    ''' different value and reset to False at the end of _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Int32

    ''' <summary>
    ''' Cria uma instância da classe.</summary>
    ''' <param name="BDados">Objeto do tipo BancoDeDados Para ser utilizado pela classe.</param>
    Friend Sub New(ByRef BDados As BancoDeDados)

        ' Clones made by _clonarObjeto receive this same handle, so they query the same database.
        _BDados = BDados

    End Sub

    ''' <summary>
    ''' Tracked properties share one pattern: the setter stores the value and raises
    ''' _icFoiAtualizado only when it differs, so reassigning the same value leaves FoiAtualizado
    ''' unchanged.
    ''' </summary>
    Public Property CdCfop() As Int32
        Get
            Return _cdCfop
        End Get
        Set(value As Int32)
            If _cdCfop <> value Then
                _cdCfop = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdFornecedor() As Int32
        Get
            Return _cdFornecedor
        End Get
        Set(value As Int32)
            If _cdFornecedor <> value Then
                _cdFornecedor = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdFornecedorNF() As Int32
        Get
            Return _cdFornecedorNF
        End Get
        Set(value As Int32)
            If _cdFornecedorNF <> value Then
                _cdFornecedorNF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria() As Int32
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
    Public Property CdTipoCtrc() As Int32
        Get
            Return _cdTipoCtrc
        End Get
        Set(value As Int32)
            If _cdTipoCtrc <> value Then
                _cdTipoCtrc = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdTipoNF() As Byte
        Get
            Return _cdTipoNF
        End Get
        Set(value As Byte)
            If _cdTipoNF <> value Then
                _cdTipoNF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsChaveCte() As String
        Get
            Return _dsChaveCte
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so replacing
            ' String.Empty with Nothing neither stores the new value nor flags a change.
            If _dsChaveCte <> value Then
                _dsChaveCte = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtEmissaoCtrc() As Date
        Get
            Return _dtEmissaoCtrc
        End Get
        Set(value As Date)
            If _dtEmissaoCtrc <> value Then
                _dtEmissaoCtrc = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtEmissaoNF() As Date
        Get
            Return _dtEmissaoNF
        End Get
        Set(value As Date)
            If _dtEmissaoNF <> value Then
                _dtEmissaoNF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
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
    Public Property NoCtrc() As Int32
        Get
            Return _noCtrc
        End Get
        Set(value As Int32)
            If _noCtrc <> value Then
                _noCtrc = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoModalidadeFrete() As Int32
        Get
            Return _noModalidadeFrete
        End Get
        Set(value As Int32)
            If _noModalidadeFrete <> value Then
                _noModalidadeFrete = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoNf() As Int32
        Get
            Return _noNf
        End Get
        Set(value As Int32)
            If _noNf <> value Then
                _noNf = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlBaseCalculoIcms() As Decimal
        Get
            Return _vlBaseCalculoIcms
        End Get
        Set(value As Decimal)
            If _vlBaseCalculoIcms <> value Then
                _vlBaseCalculoIcms = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlFrete() As Decimal
        Get
            Return _vlFrete
        End Get
        Set(value As Decimal)
            If _vlFrete <> value Then
                _vlFrete = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlIcms() As Decimal
        Get
            Return _vlIcms
        End Get
        Set(value As Decimal)
            If _vlIcms <> value Then
                _vlIcms = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlIsenta() As Decimal
        Get
            Return _vlIsenta
        End Get
        Set(value As Decimal)
            If _vlIsenta <> value Then
                _vlIsenta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlNf() As Decimal
        Get
            Return _vlNf
        End Get
        Set(value As Decimal)
            If _vlNf <> value Then
                _vlNf = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlOutras() As Decimal
        Get
            Return _vlOutras
        End Get
        Set(value As Decimal)
            If _vlOutras <> value Then
                _vlOutras = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsTipoNF() As String
        Get
            Return _dsTipoNF
        End Get
        Set(value As String)
            If _dsTipoNF <> value Then
                _dsTipoNF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmFornecedor() As String
        Get
            Return _nmFornecedor
        End Get
        Set(value As String)
            If _nmFornecedor <> value Then
                _nmFornecedor = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmFornecedorNF() As String
        Get
            Return _nmFornecedorNF
        End Get
        Set(value As String)
            If _nmFornecedorNF <> value Then
                _nmFornecedorNF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsChaveNfe() As String
        Get
            Return _dsChaveNfe
        End Get
        Set(value As String)
            If _dsChaveNfe <> value Then
                _dsChaveNfe = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoDespesa() As Int32
        Get
            Return _noDespesa
        End Get
        Set(value As Int32)
            If _noDespesa <> value Then
                _noDespesa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike the tracked properties above, this setter and the next two never touch
    ''' _icFoiAtualizado, so setting the checksum, edit mode or sync flag does not count as a
    ''' change.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(value As Int32)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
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

    ''' <summary>
    ''' Limpar os dados dos atributos do objeto.
    ''' </summary>
    Public Sub Limpar()
        ' Fields are reset directly rather than through the setters, so _icFoiAtualizado keeps its
        ' current value; edit mode, sync flag and database handle are also left as they were.
        ' Strings become String.Empty and other fields their default: 0, False or Date.MinValue.
        _cdCfop = Nothing
        _cdFornecedor = Nothing
        _cdFornecedorNF = Nothing
        _cdPessoaUsuaria = Nothing
        _cdTipoCtrc = Nothing
        _cdTipoNF = Nothing
        _dsChaveCte = String.Empty
        _dtEmissaoCtrc = Nothing
        _dtEmissaoNF = Nothing
        _icSincronizado = Nothing
        _noCtrc = Nothing
        _noModalidadeFrete = Nothing
        _noNf = Nothing
        _vlBaseCalculoIcms = Nothing
        _vlFrete = Nothing
        _vlIcms = Nothing
        _vlIsenta = Nothing
        _vlNf = Nothing
        _vlOutras = Nothing
        _dsTipoNF = String.Empty
        _nmFornecedor = String.Empty
        _nmFornecedorNF = String.Empty
        _dsChaveNfe = String.Empty
        _noDespesa = Nothing
        _noCheckSum = Nothing

    End Sub

    ''' <summary>
    ''' Informa se o objeto teve alguma alteração nos valores de seus atributos.
    ''' </summary>
    ''' <returns>TRUE – caso tenha ocorrido alguma alteração. FALSE – caso não tenha ocorrido alteração.</returns>
    Public Function FoiAtualizado() As Boolean
        ' True once any tracked setter changed a value since construction or since the last
        ' _consultar; Limpar does not clear it.
        Return _icFoiAtualizado

    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' Swaps the handle used by later DAL calls on this instance; clones made earlier keep the
        ' handle they were given.
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Consulta uma CTRC no banco de dados.
    ''' </summary>
    Friend Sub _consultar()
        ' All four key parts must be non-zero; for example NoCtrc = 0 throws here before any
        ' database access.
        If CdFornecedor = 0 OrElse CdPessoaUsuaria = 0 OrElse CdTipoCtrc = 0 OrElse NoCtrc = 0 Then _
            Throw New Exception("Erro na consulta da CTRC, não foi informado o código para pesquisa")
        ' A new DAL is obtained from the factory on every call; the instance keeps no DAL
        ' reference between calls.
        Dim dal As ICTRCDAL = FabricaDeDados.FabricarCTRCDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim ex As Exception = Nothing
        Try
            ' Only the key values are meaningful here; the remaining arguments are sent as 0,
            ' empty strings or Nothing.
            dr = dal._consultar(BDados, CdFornecedor, 0, "", "", CdPessoaUsuaria, CdTipoCtrc, "", _
                                Nothing, Nothing, Nothing, Nothing, NoCtrc, Nothing, Nothing)
            ' Only the first row is read. When none is found every property keeps its previous
            ' value, yet the change flag below is still cleared.
            If dr.Read Then
                ' Each column is assigned through its property setter, which raises the change
                ' flag; DBNull becomes Nothing, the type's default, or String.Empty for strings,
                ' matching what Limpar uses.
                If dr("Cd_Cfop") IsNot DBNull.Value Then CdCfop = dr("Cd_Cfop") Else CdCfop = Nothing
                If dr("Cd_Fornecedor") IsNot DBNull.Value Then CdFornecedor = dr("Cd_Fornecedor") Else CdFornecedor = Nothing
                If dr("Cd_FornecedorNF") IsNot DBNull.Value Then CdFornecedorNF = dr("Cd_FornecedorNF") Else CdFornecedorNF = Nothing
                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else CdPessoaUsuaria = Nothing
                If dr("Cd_TipoCtrc") IsNot DBNull.Value Then CdTipoCtrc = dr("Cd_TipoCtrc") Else CdTipoCtrc = Nothing
                If dr("Cd_TipoNF") IsNot DBNull.Value Then CdTipoNF = dr("Cd_TipoNF") Else CdTipoNF = Nothing
                If dr("Ds_ChaveCte") IsNot DBNull.Value Then DsChaveCte = dr("Ds_ChaveCte") Else DsChaveCte = String.Empty
                If dr("Dt_EmissaoCtrc") IsNot DBNull.Value Then DtEmissaoCtrc = dr("Dt_EmissaoCtrc") Else DtEmissaoCtrc = Nothing
                If dr("Dt_EmissaoNF") IsNot DBNull.Value Then DtEmissaoNF = dr("Dt_EmissaoNF") Else DtEmissaoNF = Nothing
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then IcSincronizado = dr("Ic_Sincronizado") Else IcSincronizado = Nothing
                If dr("No_Ctrc") IsNot DBNull.Value Then NoCtrc = dr("No_Ctrc") Else NoCtrc = Nothing
                If dr("No_ModalidadeFrete") IsNot DBNull.Value Then NoModalidadeFrete = dr("No_ModalidadeFrete") Else NoModalidadeFrete = Nothing
                If dr("No_Nf") IsNot DBNull.Value Then NoNf = dr("No_Nf") Else NoNf = Nothing
                If dr("Vl_BaseCalculoIcms") IsNot DBNull.Value Then VlBaseCalculoIcms = dr("Vl_BaseCalculoIcms") Else VlBaseCalculoIcms = Nothing
                If dr("Vl_Frete") IsNot DBNull.Value Then VlFrete = dr("Vl_Frete") Else VlFrete = Nothing
                If dr("Vl_Icms") IsNot DBNull.Value Then VlIcms = dr("Vl_Icms") Else VlIcms = Nothing
                If dr("Vl_Isenta") IsNot DBNull.Value Then VlIsenta = dr("Vl_Isenta") Else VlIsenta = Nothing
                If dr("Vl_Nf") IsNot DBNull.Value Then VlNf = dr("Vl_Nf") Else VlNf = Nothing
                If dr("Vl_Outras") IsNot DBNull.Value Then VlOutras = dr("Vl_Outras") Else VlOutras = Nothing
                If dr("Ds_TipoNF") IsNot DBNull.Value Then DsTipoNF = dr("Ds_TipoNF") Else DsTipoNF = String.Empty
                If dr("Nm_Fornecedor") IsNot DBNull.Value Then NmFornecedor = dr("Nm_Fornecedor") Else NmFornecedor = String.Empty
                If dr("Nm_FornecedorNF") IsNot DBNull.Value Then NmFornecedorNF = dr("Nm_FornecedorNF") Else NmFornecedorNF = String.Empty
                If dr("Ds_ChaveNfe") IsNot DBNull.Value Then DsChaveNfe = dr("Ds_ChaveNfe") Else DsChaveNfe = String.Empty
                If dr("No_Despesa") IsNot DBNull.Value Then NoDespesa = dr("No_Despesa") Else NoDespesa = Nothing
                ' The checksum captured here is what _validar later compares against the database
                ' during an update.
                If dr("No_CheckSum") IsNot DBNull.Value Then NoCheckSum = dr("No_CheckSum") Else NoCheckSum = Nothing

            End If
            ' Clearing the flag after loading makes a freshly read record report FoiAtualizado =
            ' False even though the setters above raised it.
            _icFoiAtualizado = Nothing
        Catch ex
            Throw ex
        Finally
            ' The reader is closed whether the read succeeded or threw.
            If dr IsNot Nothing Then dr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Salva a CTRC no banco de dados.
    ''' Verifica se o registro já existe. Caso exista o registro é alterado caso contrário é incluído um novo registro.
    ''' </summary>
    Friend Sub _salvar()
        Try
            ' An explicit edit mode decides the path; any other mode falls through to an existence
            ' check on the four keys.
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
                _alterar()
            Else
                ' On this path NoEdicaoObjeto is neither Inclusao nor Alteracao, so _validar skips
                ' its checksum test when the row exists and _alterar runs.
                Dim CtrcDAL As ICTRCDAL = FabricaDeDados.FabricarCTRCDAL
                If CtrcDAL._existe(BDados, CdFornecedor, CdPessoaUsuaria, CdTipoCtrc, NoCtrc) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If


        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Inclui uma CTRC no banco de dados.
    ''' </summary>
    ''' <returns>Identificador do Banco de Dados.</returns>
    Friend Function _incluir() As Int32
        Try
            Dim CtrcDAL As ICTRCDAL = FabricaDeDados.FabricarCTRCDAL

            ' Field checks run before the DAL inclusion check, so a record with missing required
            ' fields fails with ErroValidacaoException before the database is asked whether it may
            ' be included.
            _validar()
            _validarInclusao()

            CtrcDAL._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Altera uma CTRC no banco de dados.
    ''' </summary>
    Friend Function _alterar()

        Try
            ' _validar throws on any invalid field or, in Alteracao mode, on a checksum mismatch,
            ' so nothing below runs in that case.
            _validar()

            Dim CtrcDAL As ICTRCDAL = FabricaDeDados.FabricarCTRCDAL
            ' Costs an extra database read: the row is reloaded into a clone and compared, and the
            ' update is skipped when every compared field already matches.
            If _registroFoiAlterado() Then
                CtrcDAL._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Exclui uma CTRC no banco de dados.
    ''' </summary>
    Friend Sub _excluir()

        Try
            Dim dal As ICTRCDAL = FabricaDeDados.FabricarCTRCDAL
            ' Deletes by the four key values only, without running _validar or any checksum test.
            dal._excluir(BDados, CdFornecedor, CdPessoaUsuaria, CdTipoCtrc, NoCtrc)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries the same key values, so its _consultar loads the stored row for this
        ' record while this instance stays untouched. If the row is not found, the clone keeps the
        ' copied values, compares equal, and no update is sent.
        Dim obj As CTRCBO = _clonarObjeto()
        obj._consultar()
        Return Not _objetoEIgual(obj)
    End Function

    ''' <summary>
    ''' Clona uma CTRC. Criando uma nova instância com os mesmos valores dos atributos.
    ''' </summary>
    ''' <returns>Um novo objeto da classe com os mesmos valores dos atributos.</returns>
    Friend Function _clonarObjeto() As CTRCBO
        ' Values are assigned through the setters, so the clone's change flag is raised until its
        ' own _consultar clears it.
        Dim obj As CTRCBO = New CTRCBO(BDados)
        With obj
            ' Copies 21 properties; DsTipoNF, NmFornecedor, NmFornecedorNF, NoCheckSum,
            ' NoEdicaoObjeto and IcSincronizando are not copied.
            .CdCfop = CdCfop
            .CdFornecedor = CdFornecedor
            .CdFornecedorNF = CdFornecedorNF
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdTipoCtrc = CdTipoCtrc
            .CdTipoNF = CdTipoNF
            .DsChaveCte = DsChaveCte
            .DtEmissaoCtrc = DtEmissaoCtrc
            .DtEmissaoNF = DtEmissaoNF
            .IcSincronizado = IcSincronizado
            .NoCtrc = NoCtrc
            .NoModalidadeFrete = NoModalidadeFrete
            .NoNf = NoNf
            .VlBaseCalculoIcms = VlBaseCalculoIcms
            .VlFrete = VlFrete
            .VlIcms = VlIcms
            .VlIsenta = VlIsenta
            .VlNf = VlNf
            .VlOutras = VlOutras
            .DsChaveNfe = DsChaveNfe
            .NoDespesa = NoDespesa

        End With
        Return obj
    End Function

    ''' <summary>
    ''' Verifica se uma Objeto CTRC é o mesmo do corrente objeto da instância.
    ''' Somente verifica os atributos que pertencem a classe base.
    ''' </summary>
    ''' <param name="CTRCBO">Objeto para realizar a comparação com a instância corrente.</param>
    ''' <returns>TRUE caso o objeto informado seja o mesmo da CTRC corrente da instância.</returns>
    ''' <remarks>
    ''' Obs ao adicionar um novo atributo na classe e necessário alterar esta função.
    ''' </remarks>
    Friend Function _objetoEIgual(ByVal CTRCBO As CTRCBO) As Boolean

        ' Compares the same 21 properties that _clonarObjeto copies and returns False at the first
        ' difference; a property left out here is ignored when _alterar decides whether to write.
        With CTRCBO
            If .CdCfop <> CdCfop Then Return False
            If .CdFornecedor <> CdFornecedor Then Return False
            If .CdFornecedorNF <> CdFornecedorNF Then Return False
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
            If .CdTipoCtrc <> CdTipoCtrc Then Return False
            If .CdTipoNF <> CdTipoNF Then Return False
            ' Nothing and String.Empty compare equal here, so a null column loaded as String.Empty
            ' matches a string property that was never set.
            If .DsChaveCte <> DsChaveCte Then Return False
            If .DtEmissaoCtrc <> DtEmissaoCtrc Then Return False
            If .DtEmissaoNF <> DtEmissaoNF Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .NoCtrc <> NoCtrc Then Return False
            If .NoModalidadeFrete <> NoModalidadeFrete Then Return False
            If .NoNf <> NoNf Then Return False
            If .VlBaseCalculoIcms <> VlBaseCalculoIcms Then Return False
            If .VlFrete <> VlFrete Then Return False
            If .VlIcms <> VlIcms Then Return False
            If .VlIsenta <> VlIsenta Then Return False
            If .VlNf <> VlNf Then Return False
            If .VlOutras <> VlOutras Then Return False
            If .DsChaveNfe <> DsChaveNfe Then Return False
            If .NoDespesa <> NoDespesa Then Return False

        End With
        Return True
    End Function

    Private Function _consultarIdentificadorCTRC(ByRef dal As ICTRCDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ' ______________________________________________________________________________________________________'
    '|                                                                                                      |'
    '|            Funções e subrotina relacionada a validação do registro.                                  |'
    '|______________________________________________________________________________________________________|'

    ''' <summary>
    ''' Validar os dados da classe para o banco de dados.
    ''' </summary>
    Private Sub _validar()
        Dim dal As ICTRCDAL = FabricaDeDados.FabricarCTRCDAL
        Dim ListaExceptionValidacaoVO As _
          Collections.Generic.List(Of ExceptionValidacaoVO) = New Collections.Generic.List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False
        Dim noCheckSumBanco As Int32 = Nothing
        ' Returns before any check, including the checksum test, when IcSincronizando is True.
        If IcSincronizando Then Exit Sub

        ' Only updates check concurrency: if NoCheckSum loaded by _consultar is 5 and the row now
        ' holds 6, the update is rejected, with the error filed under CdTipoCtrc.
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
            noCheckSumBanco = dal._obterNoCheckSum(BDados, CdFornecedor, CdPessoaUsuaria, CdTipoCtrc, NoCtrc)
            If noCheckSumBanco <> NoCheckSum Then
                ListaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdTipoCtrc", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True
            End If
        End If

        ' Comparing with Nothing tests for the type's default, so 0 counts as missing for the
        ' numeric fields below and Date.MinValue counts as missing for DtEmissaoCtrc.
        If CdPessoaUsuaria = Nothing Then
            ListaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            icErro = True
        End If

        If CdFornecedor = Nothing Then
            ListaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdFornecedor", "Obrigatório"))
            icErro = True
        End If

        If CdTipoCtrc = Nothing Then
            ListaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdTipoCtrc", "Obrigatório"))
            icErro = True
        End If

        If NoCtrc = Nothing Then
            ListaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("NoCtrc", "Obrigatório"))
            icErro = True
        End If

        If DtEmissaoCtrc = Nothing Then
            ListaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("DtEmissaoCtrc", "Obrigatório"))
            icErro = True
        End If

        If CdCfop = Nothing Then
            ListaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdCfop", "Obrigatório"))
            icErro = True
        End If

        If NoModalidadeFrete = Nothing Then
            ListaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("NoModalidadeFrete", "Obrigatório"))
            icErro = True
        End If

        ' A VlFrete of exactly 0 is rejected the same way as an unset value.
        If VlFrete = Nothing Then
            ListaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("VlFrete", "Obrigatório"))
            icErro = True
        End If

        ' DsChaveCte is required only when CdTipoCtrc is 2; Nothing also compares equal to
        ' String.Empty, so an unset key fails here as well.
        If CdTipoCtrc = 2 AndAlso DsChaveCte = String.Empty Then
            ListaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("DsChaveCte", "Obrigatório"))
            icErro = True
        End If

        If NoNf = Nothing Then
            ListaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("NoNf", "Obrigatório"))
            icErro = True

        End If

        ' All failures are collected first, so a single exception reports every problem, with the
        ' field names carried in its list.
        If icErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da CTRC {0}", NoCtrc.ToString), Nothing, ListaExceptionValidacaoVO)
        End If

    End Sub

    Friend Function _validarInclusao() As String
        ' The DAL returns a message saying why inclusion is refused; an empty string lets the
        ' insert proceed, any other text is wrapped in an exception.
        Dim dal As ICTRCDAL = FabricaDeDados.FabricarCTRCDAL
        Dim ds As String = dal._validarInclusao(BDados, CdPessoaUsuaria, CdFornecedor, CdTipoCtrc, NoCtrc)
        If ds <> String.Empty Then Throw New Exception("Erro na Inclusão do CTRC : " & ds)
        Return String.Empty
    End Function

End Class
