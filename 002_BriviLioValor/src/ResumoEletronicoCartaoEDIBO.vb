''' <summary>
''' Holds one card sales summary record read from an EDI file, with change tracking and the steps
''' that load, insert, update and delete it through a data-access object obtained from
''' FabricaDeDados. Each data property setter raises a shared dirty flag only when the new value
''' differs, and _consultar clears that flag after loading, so FoiAtualizado reports edits made
''' since the last load. Saving goes through _salvar, which picks insert or update from
''' NoEdicaoObjeto or, failing that, from whether the key already exists. An update first passes
''' _validar, where the stored checksum must match NoCheckSum. It is then sent only when a fresh
''' copy read from the database differs from this instance. CdPessoaUsuaria and
''' IdResumoEletronicoCartaoEDI together form the key used by the lookup, existence, checksum and
''' delete calls.
''' </summary>
Public Class ResumoEletronicoCartaoEDIBO
    Private _conexao As System.Data.Common.DbConnection
    Private _cdPessoaUsuaria As Integer
    Private _dsTipoResumoVenda As String
    Private _dtCapturaTransacao As DateTime
    Private _dtCredito As DateTime
    Private _dtEmissaoArquivo As DateTime
    Private _dtResumoVenda As DateTime
    Private _icSincronizado As Boolean
    Private _idArquivoEDI As Integer
    ''' <summary>
    ''' Together with _cdPessoaUsuaria, this Long id forms the key passed to every data-access call
    ''' that targets a single row.
    ''' </summary>
    Private _idResumoEletronicoCartaoEDI As Long
    Private _nmAdministradoraCartao As String
    Private _cdBandeiraCartaoEDI As Integer
    Private _nmBandeira As String
    Private _noAgencia As Integer
    Private _noBanco As Integer
    Private _noConta As Long
    Private _noEstabelecimento As Integer
    Private _noLanCcBancaria As Integer
    Private _noResumoDeVenda As Long
    Private _noSequenciaArquivo As Integer
    Private _noTipoResumoVenda As Integer
    Private _qtComprovanteVendaAceito As Integer
    Private _qtComprovanteVendaRejeitado As Integer
    Private _txComissao As Decimal
    Private _txGarantia As Decimal
    Private _vlBruto As Decimal
    Private _vlDesconto As Decimal
    Private _vlLiquido As Decimal
    Private _vlRejeitado As Decimal
    Private _IcDuplicado As Integer

    ''' <summary>
    ''' Loaded with the row and compared in _validar against the checksum stored in the database; it
    ''' takes no part in _objetoEIgual and is not copied by _clonarObjeto.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Selects insert or update in _salvar, and turns on the checksum check in _validar only when
    ''' it equals Alterar.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once and skips every check.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Database context handed to every DAL call; it is set by the constructor or by DefinirBDados
    ''' and is never created here.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag shared by all data setters; it starts False, becomes True on the first real
    ''' change, and is reset to False only at the end of _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
#Region "PROPRIEDADES"

    ''' <summary>
    ''' Every data property follows this pattern: the setter writes the field and raises
    ''' _icFoiAtualizado only when the value actually differs, so assigning an equal value leaves
    ''' the flag as it was.
    ''' </summary>
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsTipoResumoVenda() As String
        Get
            Return _dsTipoResumoVenda
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so switching between
            ' them does not count as a change, while any other differing text does.
            If _dsTipoResumoVenda <> value Then
                _dsTipoResumoVenda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' An unset date holds DateTime.MinValue, which is what assigning Nothing produces here, in
    ''' Limpar and in _consultar for a DBNull column.
    ''' </summary>
    Public Property DtCapturaTransacao() As DateTime
        Get
            Return _dtCapturaTransacao
        End Get
        Set(ByVal value As DateTime)
            If _dtCapturaTransacao <> value Then
                _dtCapturaTransacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtCredito() As DateTime
        Get
            Return _dtCredito
        End Get
        Set(ByVal value As DateTime)
            If _dtCredito <> value Then
                _dtCredito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtEmissaoArquivo() As DateTime
        Get
            Return _dtEmissaoArquivo
        End Get
        Set(ByVal value As DateTime)
            If _dtEmissaoArquivo <> value Then
                _dtEmissaoArquivo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtResumoVenda() As DateTime
        Get
            Return _dtResumoVenda
        End Get
        Set(ByVal value As DateTime)
            If _dtResumoVenda <> value Then
                _dtResumoVenda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored flag from the row, separate from the IcSincronizando control property that disables
    ''' validation.
    ''' </summary>
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IdArquivoEDI() As Integer
        Get
            Return _idArquivoEDI
        End Get
        Set(ByVal value As Integer)
            If _idArquivoEDI <> value Then
                _idArquivoEDI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Long key; _consultar narrows it with CInt, so a value above Integer.MaxValue raises an
    ''' OverflowException there before any query runs.
    ''' </summary>
    Public Property IdResumoEletronicoCartaoEDI() As Long
        Get
            Return _idResumoEletronicoCartaoEDI
        End Get
        Set(ByVal value As Long)
            If _idResumoEletronicoCartaoEDI <> value Then
                _idResumoEletronicoCartaoEDI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmAdministradoraCartao() As String
        Get
            Return _nmAdministradoraCartao
        End Get
        Set(ByVal value As String)
            If _nmAdministradoraCartao <> value Then
                _nmAdministradoraCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdBandeiraCartaoEDI() As Integer
        Get
            Return _cdBandeiraCartaoEDI
        End Get
        Set(ByVal value As Integer)
            If _cdBandeiraCartaoEDI <> value Then
                _cdBandeiraCartaoEDI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmBandeira() As String
        Get
            Return _nmBandeira
        End Get
        Set(ByVal value As String)
            If _nmBandeira <> value Then
                _nmBandeira = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoAgencia() As Integer
        Get
            Return _noAgencia
        End Get
        Set(ByVal value As Integer)
            If _noAgencia <> value Then
                _noAgencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoBanco() As Integer
        Get
            Return _noBanco
        End Get
        Set(ByVal value As Integer)
            If _noBanco <> value Then
                _noBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoConta() As Long
        Get
            Return _noConta
        End Get
        Set(ByVal value As Long)
            If _noConta <> value Then
                _noConta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoEstabelecimento() As Integer
        Get
            Return _noEstabelecimento
        End Get
        Set(ByVal value As Integer)
            If _noEstabelecimento <> value Then
                _noEstabelecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoLanCcBancaria() As Integer
        Get
            Return _noLanCcBancaria
        End Get
        Set(ByVal value As Integer)
            If _noLanCcBancaria <> value Then
                _noLanCcBancaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoResumoDeVenda() As Long
        Get
            Return _noResumoDeVenda
        End Get
        Set(ByVal value As Long)
            If _noResumoDeVenda <> value Then
                _noResumoDeVenda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoSequenciaArquivo() As Integer
        Get
            Return _noSequenciaArquivo
        End Get
        Set(ByVal value As Integer)
            If _noSequenciaArquivo <> value Then
                _noSequenciaArquivo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoTipoResumoVenda() As Integer
        Get
            Return _noTipoResumoVenda
        End Get
        Set(ByVal value As Integer)
            If _noTipoResumoVenda <> value Then
                _noTipoResumoVenda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property QtComprovanteVendaAceito() As Integer
        Get
            Return _qtComprovanteVendaAceito
        End Get
        Set(ByVal value As Integer)
            If _qtComprovanteVendaAceito <> value Then
                _qtComprovanteVendaAceito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property QtComprovanteVendaRejeitado() As Integer
        Get
            Return _qtComprovanteVendaRejeitado
        End Get
        Set(ByVal value As Integer)
            If _qtComprovanteVendaRejeitado <> value Then
                _qtComprovanteVendaRejeitado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Rates and amounts use Nothing to mean 0D, so after loading, a DBNull column and a stored
    ''' zero look the same.
    ''' </summary>
    Public Property TxComissao() As Decimal
        Get
            Return _txComissao
        End Get
        Set(ByVal value As Decimal)
            If _txComissao <> value Then
                _txComissao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property TxGarantia() As Decimal
        Get
            Return _txGarantia
        End Get
        Set(ByVal value As Decimal)
            If _txGarantia <> value Then
                _txGarantia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlBruto() As Decimal
        Get
            Return _vlBruto
        End Get
        Set(ByVal value As Decimal)
            If _vlBruto <> value Then
                _vlBruto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlDesconto() As Decimal
        Get
            Return _vlDesconto
        End Get
        Set(ByVal value As Decimal)
            If _vlDesconto <> value Then
                _vlDesconto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlLiquido() As Decimal
        Get
            Return _vlLiquido
        End Get
        Set(ByVal value As Decimal)
            If _vlLiquido <> value Then
                _vlLiquido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlRejeitado() As Decimal
        Get
            Return _vlRejeitado
        End Get
        Set(ByVal value As Decimal)
            If _vlRejeitado <> value Then
                _vlRejeitado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcDuplicado() As Integer
        Get
            Return _IcDuplicado
        End Get
        Set(ByVal value As Integer)
            If _IcDuplicado <> value Then
                _IcDuplicado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

#End Region

#Region "PROPRIEDADES DE CONTROLE"

    ''' <summary>
    ''' The control properties below write their fields directly and never touch _icFoiAtualizado,
    ''' so changing only these does not make FoiAtualizado return True.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only; the reference can be replaced only through DefinirBDados.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

#Region "Métodos Publico"

    ''' <summary>
    ''' Resets the data through the backing fields, so the dirty flag keeps its current value:
    ''' strings become String.Empty, dates MinValue, numbers 0 and decimals 0D. NoEdicaoObjeto,
    ''' IcSincronizando, BDados and IdResumoDeVenda are left unchanged.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = 0
        _dsTipoResumoVenda = String.Empty
        _dtCapturaTransacao = Nothing
        _dtCredito = Nothing
        _dtEmissaoArquivo = Nothing
        _dtResumoVenda = Nothing
        _icSincronizado = False
        _idArquivoEDI = 0
        _idResumoEletronicoCartaoEDI = 0
        _nmAdministradoraCartao = String.Empty
        _nmBandeira = String.Empty
        _cdBandeiraCartaoEDI = 0
        ' Auto-implemented property assigned directly; it has no dirty-flag logic.
        CdAdministradoraCartaoEDI = 0
        _IcDuplicado = 0
        _noAgencia = 0
        _noBanco = 0
        _noConta = 0
        _noEstabelecimento = 0
        _noLanCcBancaria = 0
        _noResumoDeVenda = 0
        _noSequenciaArquivo = 0
        _noTipoResumoVenda = 0
        _qtComprovanteVendaAceito = 0
        _qtComprovanteVendaRejeitado = 0
        _txComissao = Nothing
        _txGarantia = Nothing
        _vlBruto = Nothing
        _vlDesconto = Nothing
        _vlLiquido = Nothing
        _vlRejeitado = Nothing
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' True when any data setter changed a value since construction or since the last _consultar;
    ''' none of the save or delete methods reset it.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Stores the reference only; although the parameter is ByRef, the caller's variable is not
    ''' reassigned.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "METODOS INTERNOS"
    ''' <summary>
    ''' Friend constructor, so only code in the same assembly creates instances, each tied to the
    ''' given BancoDeDados.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads the row for the current key into this instance through the property setters, then
    ''' clears the dirty flag. Both CdPessoaUsuaria and IdResumoEletronicoCartaoEDI must be
    ''' non-zero, otherwise an exception is thrown before any database access.
    ''' </summary>
    Friend Sub _consultar()
        If CdPessoaUsuaria = 0 OrElse IdResumoEletronicoCartaoEDI = 0 Then
            Throw New Exception("Erro na consulta da ResumoEletronicoCartaoEDI, não foi informado o código para pesquisa")
        End If

        ' A DAL instance is obtained from the factory on each call; none is cached in a field.
        Dim daoInterface As IResumoEletronicoCartaoEDIDAL = FabricaDeDados.FabricarResumoEletronicoCartaoEDIDAL()
        Dim reader As System.Data.Common.DbDataReader = Nothing
        Try
            ' Only the user code and the id come from this object; the other arguments are fixed
            ' at 0 or empty strings.
            reader = daoInterface._consultar(BDados _
                                               , CdPessoaUsuaria _
                                               , 0 _
                                               , CInt(IdResumoEletronicoCartaoEDI) _
                                               , "" _
                                               , "" _
                                               , 0 _
                                               , 0 _
                                               , 0 _
                                               , 0)

            ' Only the first row is read. When no row matches, every field keeps its previous
            ' value, yet the dirty flag is still cleared below.
            If reader.Read Then
                ' Each column follows the same rule: DBNull maps to the property type's default
                ' (0, String.Empty, False, MinValue or 0D); otherwise the value is converted
                ' implicitly to the property type.
                If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = reader("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = 0
                End If
                If reader("Ds_TipoResumoVenda") IsNot DBNull.Value Then
                    DsTipoResumoVenda = reader("Ds_TipoResumoVenda")
                Else
                    DsTipoResumoVenda = String.Empty
                End If
                If reader("Dt_CapturaTransacao") IsNot DBNull.Value Then
                    DtCapturaTransacao = reader("Dt_CapturaTransacao")
                Else
                    DtCapturaTransacao = Nothing
                End If
                If reader("Dt_Credito") IsNot DBNull.Value Then
                    DtCredito = reader("Dt_Credito")
                Else
                    DtCredito = Nothing
                End If
                If reader("Dt_EmissaoArquivo") IsNot DBNull.Value Then
                    DtEmissaoArquivo = reader("Dt_EmissaoArquivo")
                Else
                    DtEmissaoArquivo = Nothing
                End If
                If reader("Dt_ResumoVenda") IsNot DBNull.Value Then
                    DtResumoVenda = reader("Dt_ResumoVenda")
                Else
                    DtResumoVenda = Nothing
                End If
                If reader("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = reader("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If
                If reader("Id_ArquivoEDI") IsNot DBNull.Value Then
                    IdArquivoEDI = reader("Id_ArquivoEDI")
                Else
                    IdArquivoEDI = 0
                End If
                If reader("Id_ResumoEletronicoCartaoEDI") IsNot DBNull.Value Then
                    IdResumoEletronicoCartaoEDI = reader("Id_ResumoEletronicoCartaoEDI")
                Else
                    IdResumoEletronicoCartaoEDI = 0
                End If
                If reader("Nm_AdministradoraCartaoEDI") IsNot DBNull.Value Then
                    NmAdministradoraCartao = reader("Nm_AdministradoraCartaoEDI")
                Else
                    NmAdministradoraCartao = String.Empty
                End If
                If reader("Nm_BandeiraCartaoEDI") IsNot DBNull.Value Then
                    NmBandeira = reader("Nm_BandeiraCartaoEDI")
                Else
                    NmBandeira = String.Empty
                End If
                If reader("Cd_BandeiraCartaoEDI") IsNot DBNull.Value Then
                    CdBandeiraCartaoEDI = reader("Cd_BandeiraCartaoEDI")
                Else
                    CdBandeiraCartaoEDI = 0
                End If
                ' CdAdministradoraCartaoEDI is auto-implemented, so this assignment never affects
                ' the dirty flag.
                If reader("Cd_AdministradoraCartaoEDI") IsNot DBNull.Value Then
                    CdAdministradoraCartaoEDI = reader("Cd_AdministradoraCartaoEDI")
                Else
                    CdAdministradoraCartaoEDI = 0
                End If
                If reader("Ic_Duplicado") IsNot DBNull.Value Then
                    IcDuplicado = reader("Ic_Duplicado")
                Else
                    IcDuplicado = 0
                End If
                If reader("No_Agencia") IsNot DBNull.Value Then
                    NoAgencia = reader("No_Agencia")
                Else
                    NoAgencia = 0
                End If
                If reader("No_Banco") IsNot DBNull.Value Then
                    NoBanco = reader("No_Banco")
                Else
                    NoBanco = 0
                End If
                If reader("No_Conta") IsNot DBNull.Value Then
                    NoConta = reader("No_Conta")
                Else
                    NoConta = 0
                End If
                If reader("No_Estabelecimento") IsNot DBNull.Value Then
                    NoEstabelecimento = reader("No_Estabelecimento")
                Else
                    NoEstabelecimento = 0
                End If
                If reader("No_LanCcBancaria") IsNot DBNull.Value Then
                    NoLanCcBancaria = reader("No_LanCcBancaria")
                Else
                    NoLanCcBancaria = 0
                End If
                If reader("No_ResumoDeVenda") IsNot DBNull.Value Then
                    NoResumoDeVenda = reader("No_ResumoDeVenda")
                Else
                    NoResumoDeVenda = 0
                End If
                If reader("No_SequenciaArquivo") IsNot DBNull.Value Then
                    NoSequenciaArquivo = reader("No_SequenciaArquivo")
                Else
                    NoSequenciaArquivo = 0
                End If
                If reader("No_TipoResumoVenda") IsNot DBNull.Value Then
                    NoTipoResumoVenda = reader("No_TipoResumoVenda")
                Else
                    NoTipoResumoVenda = 0
                End If
                If reader("Qt_ComprovanteVendaAceito") IsNot DBNull.Value Then
                    QtComprovanteVendaAceito = reader("Qt_ComprovanteVendaAceito")
                Else
                    QtComprovanteVendaAceito = 0
                End If
                If reader("Qt_ComprovanteVendaRejeitado") IsNot DBNull.Value Then
                    QtComprovanteVendaRejeitado = reader("Qt_ComprovanteVendaRejeitado")
                Else
                    QtComprovanteVendaRejeitado = 0
                End If
                If reader("Tx_Comissao") IsNot DBNull.Value Then
                    TxComissao = reader("Tx_Comissao")
                Else
                    TxComissao = Nothing
                End If
                If reader("Tx_Garantia") IsNot DBNull.Value Then
                    TxGarantia = reader("Tx_Garantia")
                Else
                    TxGarantia = Nothing
                End If
                If reader("Vl_Bruto") IsNot DBNull.Value Then
                    VlBruto = reader("Vl_Bruto")
                Else
                    VlBruto = Nothing
                End If
                If reader("Vl_Desconto") IsNot DBNull.Value Then
                    VlDesconto = reader("Vl_Desconto")
                Else
                    VlDesconto = Nothing
                End If
                If reader("Vl_Liquido") IsNot DBNull.Value Then
                    VlLiquido = reader("Vl_Liquido")
                Else
                    VlLiquido = Nothing
                End If
                If reader("Vl_Rejeitado") IsNot DBNull.Value Then
                    VlRejeitado = reader("Vl_Rejeitado")
                Else
                    VlRejeitado = Nothing
                End If
                ' The checksum loaded here is the value _validar later compares with the database
                ' when saving in Alterar mode.
                If reader("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = reader("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If
                If reader("Ic_Duplicado") IsNot DBNull.Value Then
                    IcDuplicado = reader("Ic_Duplicado")
                Else
                    IcDuplicado = 0
                End If
            End If

            ' Reset after the setters above so that values just loaded are not reported as user
            ' edits.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Closed in Finally, so the reader is released whether reading succeeds or a column
            ' conversion throws.
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Chooses the write: Novo inserts, Alterar updates, and any other edit state asks the DAL
    ''' whether the key exists, then updates or inserts. Exceptions from any path reach the caller.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Novo Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim daoInterface As IResumoEletronicoCartaoEDIDAL = FabricaDeDados.FabricarResumoEletronicoCartaoEDIDAL()
                ' In this branch NoEdicaoObjeto is neither Novo nor Alterar, so _validar performs
                ' no checksum comparison on either path.
                If daoInterface._existe(BDados, CdPessoaUsuaria, IdResumoEletronicoCartaoEDI) Then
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
    ''' Validates, then passes the whole object to the DAL insert.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim daoInterface As IResumoEletronicoCartaoEDIDAL = FabricaDeDados.FabricarResumoEletronicoCartaoEDIDAL()
            ' For a Novo object the checksum comparison does not apply, so this call can raise no
            ' validation error.
            _validar()
            daoInterface._incluir(BDados, Me)


        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Validates first, so a checksum mismatch raises ErroValidacaoException before any write, then
    ''' calls the DAL update only when the database row differs from this object.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim daoInterface As IResumoEletronicoCartaoEDIDAL = FabricaDeDados.FabricarResumoEletronicoCartaoEDIDAL()
            ' Example: if VlBruto was changed from 100 to 120, the reloaded copy still holds 100,
            ' _objetoEIgual returns False and the update runs; if every field matches, the DAL
            ' update is not called.
            If _registroFoiAlterado() Then
                daoInterface._alterar(BDados, Me)
            End If


        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Deletes by key alone; no validation or checksum check runs first, and the in-memory fields
    ''' are left as they were.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim daoInterface As IResumoEletronicoCartaoEDIDAL = FabricaDeDados.FabricarResumoEletronicoCartaoEDIDAL()
            daoInterface._excluir(BDados, CdPessoaUsuaria, IdResumoEletronicoCartaoEDI)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Clones this object, reloads the clone from the database by the same key and compares the
    ''' two, which costs one extra read per update. If no row is found, the clone keeps the copied
    ''' values, compares equal, and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objetoASerComparado As ResumoEletronicoCartaoEDIBO = Me._clonarObjeto()
        objetoASerComparado._consultar()
        Return Not Me._objetoEIgual(objetoASerComparado)
    End Function

    ''' <summary>
    ''' Builds a new instance on the same BancoDeDados and copies the data properties through their
    ''' setters; NoCheckSum, the control properties and IdResumoDeVenda are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As ResumoEletronicoCartaoEDIBO
        Dim objetoCopia As New ResumoEletronicoCartaoEDIBO(BDados)
        With objetoCopia
            .CdPessoaUsuaria = CdPessoaUsuaria
            .DsTipoResumoVenda = DsTipoResumoVenda
            .DtCapturaTransacao = DtCapturaTransacao
            .DtCredito = DtCredito
            .DtEmissaoArquivo = DtEmissaoArquivo
            .DtResumoVenda = DtResumoVenda
            .IcSincronizado = IcSincronizado
            .IdArquivoEDI = IdArquivoEDI
            .IdResumoEletronicoCartaoEDI = IdResumoEletronicoCartaoEDI
            .NmAdministradoraCartao = NmAdministradoraCartao
            .NmBandeira = NmBandeira
            .CdBandeiraCartaoEDI = CdBandeiraCartaoEDI
            .CdAdministradoraCartaoEDI = CdAdministradoraCartaoEDI
            .IcDuplicado = IcDuplicado
            .NoAgencia = NoAgencia
            .NoBanco = NoBanco
            .NoConta = NoConta
            .NoEstabelecimento = NoEstabelecimento
            .NoLanCcBancaria = NoLanCcBancaria
            .NoResumoDeVenda = NoResumoDeVenda
            .NoSequenciaArquivo = NoSequenciaArquivo
            .NoTipoResumoVenda = NoTipoResumoVenda
            .QtComprovanteVendaAceito = QtComprovanteVendaAceito
            .QtComprovanteVendaRejeitado = QtComprovanteVendaRejeitado
            .TxComissao = TxComissao
            .TxGarantia = TxGarantia
            .VlBruto = VlBruto
            .VlDesconto = VlDesconto
            .VlLiquido = VlLiquido
            .VlRejeitado = VlRejeitado
            .IcDuplicado = IcDuplicado
        End With
        Return objetoCopia
    End Function

    ''' <summary>
    ''' Compares all data properties one by one; the control properties, NoCheckSum and
    ''' IdResumoDeVenda are ignored. Dates and decimals must match exactly, and strings use VB
    ''' comparison, so Nothing equals String.Empty.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ResumoEletronicoCartaoEDIBO As ResumoEletronicoCartaoEDIBO) As Boolean
        With ResumoEletronicoCartaoEDIBO
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
            If .DsTipoResumoVenda <> DsTipoResumoVenda Then Return False
            If .DtCapturaTransacao <> DtCapturaTransacao Then Return False
            If .DtCredito <> DtCredito Then Return False
            If .DtEmissaoArquivo <> DtEmissaoArquivo Then Return False
            If .DtResumoVenda <> DtResumoVenda Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .IcDuplicado <> IcDuplicado Then Return False
            If .IdArquivoEDI <> IdArquivoEDI Then Return False
            If .IdResumoEletronicoCartaoEDI <> IdResumoEletronicoCartaoEDI Then Return False
            If .NmAdministradoraCartao <> NmAdministradoraCartao Then Return False
            If .NmBandeira <> NmBandeira Then Return False
            If .CdBandeiraCartaoEDI <> CdBandeiraCartaoEDI Then Return False
            If .CdAdministradoraCartaoEDI <> CdAdministradoraCartaoEDI Then Return False
            If .IcDuplicado <> IcDuplicado Then Return False
            If .NoAgencia <> NoAgencia Then Return False
            If .NoBanco <> NoBanco Then Return False
            If .NoConta <> NoConta Then Return False
            If .NoEstabelecimento <> NoEstabelecimento Then Return False
            If .NoLanCcBancaria <> NoLanCcBancaria Then Return False
            If .NoResumoDeVenda <> NoResumoDeVenda Then Return False
            If .NoSequenciaArquivo <> NoSequenciaArquivo Then Return False
            If .NoTipoResumoVenda <> NoTipoResumoVenda Then Return False
            If .QtComprovanteVendaAceito <> QtComprovanteVendaAceito Then Return False
            If .QtComprovanteVendaRejeitado <> QtComprovanteVendaRejeitado Then Return False
            If .TxComissao <> TxComissao Then Return False
            If .TxGarantia <> TxGarantia Then Return False
            If .VlBruto <> VlBruto Then Return False
            If .VlDesconto <> VlDesconto Then Return False
            If .VlLiquido <> VlLiquido Then Return False
            If .VlRejeitado <> VlRejeitado Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' Returns whatever identifier the DAL reports for the current database context; no key from
    ''' this object is passed.
    ''' </summary>
    Private Function _consultarIdentificadorResumoEletronicoCartaoEDI(ByRef dal As IResumoEletronicoCartaoEDIDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

#End Region


    ''' <summary>
    ''' Auto-implemented, unlike the data properties above, so changes here never set
    ''' _icFoiAtualizado, although Limpar, _consultar, _clonarObjeto and _objetoEIgual all handle
    ''' it.
    ''' </summary>
    Public Property CdAdministradoraCartaoEDI As Integer

    ''' <summary>
    ''' No method in this class loads, resets, copies or compares this value.
    ''' </summary>
    Public Property IdResumoDeVenda As Integer

#Region "BO Validacao"
    ''' <summary>
    ''' Collects validation errors and throws a single ErroValidacaoException if there are any. The
    ''' only check guards concurrent edits in Alterar mode: the checksum stored for the key must
    ''' equal the NoCheckSum that _consultar loaded.
    ''' </summary>
    Private Sub _validar()
        Dim daoInterface As IResumoEletronicoCartaoEDIDAL = FabricaDeDados.FabricarResumoEletronicoCartaoEDIDAL()
        Dim listaExceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
        Dim erroNaValidade As Boolean = False

        ' During synchronisation all validation is skipped, including the checksum check.
        If IcSincronizando Then
            Return
        End If

        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' Example: the record was loaded with checksum 5; if the stored value is now 6, then 6
            ' differs from 5 and the save is rejected until the record is read again.
            If daoInterface._obterNoCheckSum(BDados, CdPessoaUsuaria, IdResumoEletronicoCartaoEDI) <> NoCheckSum Then
                listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdResumoEletronicoCartaoEDI", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erroNaValidade = True
            End If
        End If

        If erroNaValidade Then
            ' The message carries only the summary id; the collected items hold the detail for
            ' each field.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", IdResumoEletronicoCartaoEDI.ToString()), Nothing, listaExceptionValidacaoVO)
        End If
    End Sub
#End Region

End Class
