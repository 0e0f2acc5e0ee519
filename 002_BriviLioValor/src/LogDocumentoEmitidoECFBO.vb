''' <summary>
''' Log of one document printed by an ECF (fiscal printer), keyed by CdPessoaUsuaria, DtEmissao, NoCOO and
''' NoImpressora together. Written from its callers (LogDocumentoEmitidoECFBP, AtualizacaoBP) in the pattern
''' of LogPrecoProdutoBO.
''' </summary>
Public Class LogDocumentoEmitidoECFBO

#Region "Atributos"

    ''' <summary>
    ''' A value of 0 here, or Date.MinValue in _dtEmissao, counts as "not set": _consultar and
    ''' _validar compare these fields with Nothing, which for Integer and Date means the type's
    ''' default. This holds for _cdPessoaUsuaria, _dtEmissao and _noCOO.
    ''' </summary>
    Private _cdPessoaUsuaria As Integer
    Private _dsTipoDocumento As String
    Private _dtEmissao As Date
    Private _dtFim As Date
    Private _dtInicio As Date
    Private _icSangria As Boolean
    Private _icSincronizado As Boolean
    Private _icSuprimento As Boolean
    Private _noChecksumPAF As Integer
    Private _noContadorCDC As Integer
    Private _noContadorGNF As Integer
    Private _noContadorGRG As Integer
    Private _noCOO As Integer
    ''' <summary>
    ''' As a Byte this holds only 0 to 255. CByte in _consultar throws an OverflowException for a
    ''' stored value outside that range.
    ''' </summary>
    Private _noImpressora As Byte
    Private _vlDocumento As Decimal
    ''' <summary>
    ''' This is the checksum loaded by _consultar, which _validar compares with the stored one
    ''' before an update. Its setter does not mark the object as changed, and _clonarObjeto and
    ''' _objetoEIgual leave it out.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' This chooses the path in _salvar. Only the Alterar value also switches on the checksum
    ''' comparison in _validar.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once and skips both the checksum comparison and the
    ''' required-field checks.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Nothing for a Boolean is False. Data setters set it to True only when a value really
    ''' changes, and _consultar sets it back to False, so after a load it reports only later edits.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

#End Region

#Region "Construtores"

    ''' <summary>
    ''' The connection is kept for every DAL call. _clonarObjeto hands the same connection to the
    ''' clone, so the comparison read in _registroFoiAlterado runs on it too.
    ''' </summary>
    Public Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            ' Assigning the value already held leaves both the field and _icFoiAtualizado as they
            ' are, so writing back identical values is not an update. Every data property down to
            ' VlDocumento follows this pattern.
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsTipoDocumento As String
        Get
            Return _dsTipoDocumento
        End Get
        Set(value As String)
            ' VB's string <> treats Nothing and "" as equal. Switching between them neither stores
            ' the new value nor raises the change flag.
            If _dsTipoDocumento <> value Then
                _dsTipoDocumento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtEmissao As Date
        Get
            Return _dtEmissao
        End Get
        Set(value As Date)
            If _dtEmissao <> value Then
                _dtEmissao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtFim As Date
        Get
            Return _dtFim
        End Get
        Set(value As Date)
            If _dtFim <> value Then
                _dtFim = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtInicio As Date
        Get
            Return _dtInicio
        End Get
        Set(value As Date)
            If _dtInicio <> value Then
                _dtInicio = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSangria As Boolean
        Get
            Return _icSangria
        End Get
        Set(value As Boolean)
            If _icSangria <> value Then
                _icSangria = value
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

    Public Property IcSuprimento As Boolean
        Get
            Return _icSuprimento
        End Get
        Set(value As Boolean)
            If _icSuprimento <> value Then
                _icSuprimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoChecksumPAF As Integer
        Get
            Return _noChecksumPAF
        End Get
        Set(value As Integer)
            If _noChecksumPAF <> value Then
                _noChecksumPAF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoContadorCDC As Integer
        Get
            Return _noContadorCDC
        End Get
        Set(value As Integer)
            If _noContadorCDC <> value Then
                _noContadorCDC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoContadorGNF As Integer
        Get
            Return _noContadorGNF
        End Get
        Set(value As Integer)
            If _noContadorGNF <> value Then
                _noContadorGNF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoContadorGRG As Integer
        Get
            Return _noContadorGRG
        End Get
        Set(value As Integer)
            If _noContadorGRG <> value Then
                _noContadorGRG = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCOO As Integer
        Get
            Return _noCOO
        End Get
        Set(value As Integer)
            If _noCOO <> value Then
                _noCOO = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoImpressora As Byte
        Get
            Return _noImpressora
        End Get
        Set(value As Byte)
            If _noImpressora <> value Then
                _noImpressora = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlDocumento As Decimal
        Get
            Return _vlDocumento
        End Get
        Set(value As Decimal)
            If _vlDocumento <> value Then
                _vlDocumento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            ' Unlike the data properties, there is no comparison and no change flag here, so
            ' loading or setting a checksum never makes FoiAtualizado return True.
            _noCheckSum = value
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

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Métodos públicos"

    ''' <summary>
    ''' This resets the data fields and the checksum to their type defaults (0, Nothing,
    ''' Date.MinValue, False). It leaves _icFoiAtualizado, the edit mode, IcSincronizando and the
    ''' connection unchanged. After it, the key counts as unset, so _consultar throws.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = Nothing
        _dsTipoDocumento = Nothing
        _dtEmissao = Nothing
        _dtFim = Nothing
        _dtInicio = Nothing
        _icSangria = Nothing
        _icSincronizado = Nothing
        _icSuprimento = Nothing
        _noChecksumPAF = Nothing
        _noContadorCDC = Nothing
        _noContadorGNF = Nothing
        _noContadorGRG = Nothing
        _noCOO = Nothing
        _noImpressora = Nothing
        _vlDocumento = Nothing
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' This is True after any real change to a data property since construction or the last
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Later DAL calls, and clones made after this call, use the new connection.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos internos"

    ''' <summary>
    ''' Método responsável por consultar um LogDocumentoEmitidoECF pela chave
    ''' </summary>
    Friend Sub _consultar()

        ' Zero and Date.MinValue count as missing here. NoImpressora is not checked, so printer 0
        ' is a valid lookup value and is passed to the DAL unchanged.
        If CdPessoaUsuaria = Nothing OrElse
            DtEmissao = Nothing OrElse
            NoCOO = Nothing Then
            Throw New Exception("Erro na consulta da LogDocumentoEmitidoECF, não foi informado o código para pesquisa")
        End If

        Dim _dal As ILogDocumentoEmitidoECFDAL = FabricaDeDados.FabricarLogDocumentoEmitidoECFDAL()
        Dim rd As Common.DbDataReader = Nothing

        Try

            rd = _dal._obter(BDados, CdPessoaUsuaria, DtEmissao, NoCOO, NoImpressora)

            ' Only the first row is read. When no row matches, every property keeps its value, no
            ' error is raised, and the change flag is still reset below. _registroFoiAlterado
            ' depends on this behaviour.
            If rd.Read Then

                ' Each column goes through its property setter, and DBNull becomes the type
                ' default. A setter may therefore raise the change flag during the load, which is
                ' why the flag is cleared after all columns.
                If rd("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = CInt(rd("Cd_PessoaUsuaria"))
                Else
                    CdPessoaUsuaria = Nothing
                End If

                If rd("Ds_TipoDocumento") IsNot DBNull.Value Then
                    DsTipoDocumento = CStr(rd("Ds_TipoDocumento"))
                Else
                    DsTipoDocumento = Nothing
                End If

                If rd("Dt_Emissao") IsNot DBNull.Value Then
                    DtEmissao = CDate(rd("Dt_Emissao"))
                Else
                    DtEmissao = Nothing
                End If

                If rd("Dt_Fim") IsNot DBNull.Value Then
                    DtFim = CDate(rd("Dt_Fim"))
                Else
                    DtFim = Nothing
                End If

                If rd("Dt_Inicio") IsNot DBNull.Value Then
                    DtInicio = CDate(rd("Dt_Inicio"))
                Else
                    DtInicio = Nothing
                End If

                If rd("Ic_Sangria") IsNot DBNull.Value Then
                    IcSangria = CBool(rd("Ic_Sangria"))
                Else
                    IcSangria = Nothing
                End If

                If rd("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = CBool(rd("Ic_Sincronizado"))
                Else
                    IcSincronizado = Nothing
                End If

                If rd("Ic_Suprimento") IsNot DBNull.Value Then
                    IcSuprimento = CBool(rd("Ic_Suprimento"))
                Else
                    IcSuprimento = Nothing
                End If

                If rd("No_ChecksumPAF") IsNot DBNull.Value Then
                    NoChecksumPAF = CInt(rd("No_ChecksumPAF"))
                Else
                    NoChecksumPAF = Nothing
                End If

                If rd("No_ContadorCDC") IsNot DBNull.Value Then
                    NoContadorCDC = CInt(rd("No_ContadorCDC"))
                Else
                    NoContadorCDC = Nothing
                End If

                If rd("No_ContadorGNF") IsNot DBNull.Value Then
                    NoContadorGNF = CInt(rd("No_ContadorGNF"))
                Else
                    NoContadorGNF = Nothing
                End If

                If rd("No_ContadorGRG") IsNot DBNull.Value Then
                    NoContadorGRG = CInt(rd("No_ContadorGRG"))
                Else
                    NoContadorGRG = Nothing
                End If

                If rd("No_COO") IsNot DBNull.Value Then
                    NoCOO = CInt(rd("No_COO"))
                Else
                    NoCOO = Nothing
                End If

                If rd("No_Impressora") IsNot DBNull.Value Then
                    ' A stored printer number above 255 makes CByte throw. The Finally block still
                    ' closes the reader.
                    NoImpressora = CByte(rd("No_Impressora"))
                Else
                    NoImpressora = Nothing
                End If

                If rd("Vl_Documento") IsNot DBNull.Value Then
                    VlDocumento = CDec(rd("Vl_Documento"))
                Else
                    VlDocumento = Nothing
                End If

                ' This is the value that _validar later compares with _obterNoCheckSum before it
                ' allows an update.
                If rd("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = CInt(rd("No_CheckSum"))
                Else
                    NoCheckSum = Nothing
                End If

            End If

            ' This also runs when no row was found, so a failed lookup looks like a clean load to
            ' FoiAtualizado.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on both success and failure, because the DAL hands it over
            ' open.
            If rd IsNot Nothing Then rd.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Método resposável por incluir ou alterar um LogDocumentoEmitidoECF, utilizando como parâmetro o indicador da edição
    ''' </summary>
    Friend Sub _salvar()
        Try
            ' When the mode is neither Incluir nor Alterar, the DAL decides from the stored key.
            ' For example, if the key already exists, _alterar runs. Because the mode is not
            ' Alterar, _validar then skips the checksum comparison on that path.
            If _noEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf _noEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim _dal As ILogDocumentoEmitidoECFDAL = FabricaDeDados.FabricarLogDocumentoEmitidoECFDAL()

                ' The existence test uses all four key values, so the same COO on another printer
                ' is a different record.
                If _dal._existe(BDados, CdPessoaUsuaria, DtEmissao, NoCOO, NoImpressora) Then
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
    ''' Método responsável por incluir um LogDocumentoEmitidoECF
    ''' </summary>
    Friend Function _incluir() As Integer
        Try

            Dim _dal As ILogDocumentoEmitidoECFDAL = FabricaDeDados.FabricarLogDocumentoEmitidoECFDAL()

            ' Validation runs before the insert. A failure throws ErroValidacaoException and
            ' nothing is written. No checksum comparison happens on insert.
            _validar()

            _dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Método responsável por alterar um LogDocumentoEmitidoECF
    ''' </summary>
    Friend Sub _alterar()

        Try

            ' Validation comes first, so a stale checksum or a missing key stops the update before
            ' the comparison read.
            _validar()

            Dim _dal As ILogDocumentoEmitidoECFDAL = FabricaDeDados.FabricarLogDocumentoEmitidoECFDAL()

            ' The DAL update runs only when the stored row differs from memory. Identical data
            ' causes no write at all.
            If _registroFoiAlterado() Then
                _dal._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Friend Sub _excluir()

        Try
            Dim _dal As ILogDocumentoEmitidoECFDAL = FabricaDeDados.FabricarLogDocumentoEmitidoECFDAL()

            ' The delete runs without validation, using the key values exactly as they are, zeros
            ' included.
            _dal._excluir(BDados, CdPessoaUsuaria, DtEmissao, NoCOO, NoImpressora)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Método responsável por verificar se houve modificação entre os dados do objeto em memória com os gravados no banco de dados
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        ' The clone carries the key. Its _consultar then overwrites the clone with the stored row
        ' and leaves Me unchanged.
        Dim _objetoTemp As LogDocumentoEmitidoECFBO = Me._clonarObjeto()
        _objetoTemp._consultar()

        ' For example, if DtFim is 10:30 in memory and 10:00 in the database, the reloaded clone
        ' has 10:00, the objects are not equal, and the result is True. With no stored row, the
        ' clone keeps the copied values, so the result is False and _alterar writes nothing.
        Return Not Me._objetoEIgual(_objetoTemp)

    End Function

    Friend Function _clonarObjeto() As LogDocumentoEmitidoECFBO

        ' The clone shares the connection. NoCheckSum, the edit mode and IcSincronizando are not
        ' copied, so the clone's checksum comes only from the database.
        Dim _objetoClonado As New LogDocumentoEmitidoECFBO(BDados)
        _objetoClonado.CdPessoaUsuaria = CdPessoaUsuaria
        _objetoClonado.DsTipoDocumento = DsTipoDocumento
        _objetoClonado.DtEmissao = DtEmissao
        _objetoClonado.DtFim = DtFim
        _objetoClonado.DtInicio = DtInicio
        _objetoClonado.IcSangria = IcSangria
        _objetoClonado.IcSincronizado = IcSincronizado
        _objetoClonado.IcSuprimento = IcSuprimento
        _objetoClonado.NoChecksumPAF = NoChecksumPAF
        _objetoClonado.NoContadorCDC = NoContadorCDC
        _objetoClonado.NoContadorGNF = NoContadorGNF
        _objetoClonado.NoContadorGRG = NoContadorGRG
        _objetoClonado.NoCOO = NoCOO
        _objetoClonado.NoImpressora = NoImpressora
        _objetoClonado.VlDocumento = VlDocumento

        Return _objetoClonado

    End Function

    ''' <summary>
    ''' The 15 data fields are compared, and the method returns False at the first difference.
    ''' NoCheckSum is not compared, so two rows that differ only in checksum count as equal. Strings
    ''' follow VB rules, where Nothing equals "". Dates must match to the tick.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal LogDocumentoEmitidoECFBO As LogDocumentoEmitidoECFBO) As Boolean

        With LogDocumentoEmitidoECFBO
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .DsTipoDocumento <> Me.DsTipoDocumento Then Return False
            If .DtEmissao <> Me.DtEmissao Then Return False
            If .DtFim <> Me.DtFim Then Return False
            If .DtInicio <> Me.DtInicio Then Return False
            If .IcSangria <> Me.IcSangria Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .IcSuprimento <> Me.IcSuprimento Then Return False
            If .NoChecksumPAF <> Me.NoChecksumPAF Then Return False
            If .NoContadorCDC <> Me.NoContadorCDC Then Return False
            If .NoContadorGNF <> Me.NoContadorGNF Then Return False
            If .NoContadorGRG <> Me.NoContadorGRG Then Return False
            If .NoCOO <> Me.NoCOO Then Return False
            If .NoImpressora <> Me.NoImpressora Then Return False
            If .VlDocumento <> Me.VlDocumento Then Return False
        End With

        Return True

    End Function

    Private Sub _validar()

        Dim _baseDalLocal As ILogDocumentoEmitidoECFDAL = FabricaDeDados.FabricarLogDocumentoEmitidoECFDAL
        Dim _listaErros As New List(Of ExceptionValidacaoVO)
        Dim _existeErro As Boolean = False
        Dim _noCheckSumAtual As Integer

        ' During synchronisation, records are saved without the stale-data check or the
        ' required-field checks.
        If (IcSincronizando) Then Return

        'Validação de Update
        If _noEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' This is an optimistic concurrency check that runs only in Alterar mode. For example,
            ' if _consultar loaded checksum 5 and the stored row now returns 6, the update is
            ' refused. The caller must load again to get the current checksum.
            _noCheckSumAtual = _baseDalLocal._obterNoCheckSum(BDados, CdPessoaUsuaria, DtEmissao, NoCOO, NoImpressora)
            If Not _noCheckSumAtual = Me.NoCheckSum Then
                ' The stale-record error is filed under the field name CdPessoaUsuaria, not under
                ' a checksum field.
                _listaErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria",
                                                         "Esta alteração não é permitido pois o registro esta desatualizado '" &
                                                         "Obtenha uma nova pesquisa antes de alteralo" & "'"))
                _existeErro = True
            End If
        End If

        'Validações comuns
        If _cdPessoaUsuaria = Nothing Then
            ' The required checks read the backing fields, where 0 or Date.MinValue means missing.
            ' NoImpressora has no such check, so printer 0 passes.
            _listaErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria no LogDocumentoEmitidoECF"))
            _existeErro = True
        End If

        If _dtEmissao = Nothing Then
            _listaErros.Add(New ExceptionValidacaoVO("DtEmissao", "Obrigatório DtEmissao no LogDocumentoEmitidoECF"))
            _existeErro = True
        End If

        If _noCOO = Nothing Then
            _listaErros.Add(New ExceptionValidacaoVO("NoCOO", "Obrigatório NoCOO no LogDocumentoEmitidoECF"))
            _existeErro = True
        End If

        ' All errors are collected first and thrown together as one exception with the full list.
        ' The message shows _cdPessoaUsuaria, so a missing code reads "Erro na validação da 0".
        If _existeErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", _cdPessoaUsuaria.ToString), Nothing, _listaErros)
        End If

    End Sub

#End Region

End Class
