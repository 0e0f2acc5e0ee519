' Holds one ICMS output register row in memory and moves it between the caller and a data-access
' object made by FabricaDeDados. The row is identified by a composite key of eight values: CdCfop,
' CdPessoaUsuaria, CdTipoNF, DtEscrituracao, NoAno, NoDocumentoFiscalInicial, NoMes and TxIcms.
' _consultar fills the properties from the stored row and resets the change flag. _salvar then
' picks insert or update from NoEdicaoObjeto, or from an existence check when that value is
' neither; both paths run _validar first, and updates are written only when a fresh copy read from
' the database differs from this object. The BancoDeDados given at construction or through
' DefinirBDados is passed to every data-access call, so it must be set before any of them run.
Imports BriviLio.Valor.Comum
Imports System.Data.Common

Public Class RegistroDeSaidaICMSBO

    Private _cdCfop as Integer
    Private _cdPessoaUsuaria as Integer
    Private _cdTipoNF as Byte
    Private _cdUFDestino as Integer
    Private _dsObservacaoSistema as String
    Private _dsObservacaoUsuario as String
    Private _dtEscrituracao as DateTime
    Private _dtMovimento as DateTime
    Private _icCancelada as Boolean
    Private _icSincronizado as Boolean
    Private _noAno as Integer
    Private _noDocumentoFiscalFinal as Integer
    Private _noDocumentoFiscalInicial as Integer
    Private _noImpressora as Byte
    Private _noMes as Integer
    Private _qtContReducoes as Integer
    Private _txIcms as Decimal
    Private _vlBaseCalculoICMS as Decimal
    Private _vlContabil as Decimal
    Private _vlIcms as Decimal
    Private _vlIsentasOuNaoTributada as Decimal
    Private _vlOutras as Decimal
    Private _nmUFDestino as String
    ''' <summary>
    ''' Filled by _consultar from No_CheckSum; _validar compares it with the value stored for the
    ''' same key before an update, so an object loaded before the stored checksum changed fails
    ''' validation.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Decides the path taken in _salvar and whether _validar runs the checksum check; only
    ''' Inclusao and Alteracao are tested by name, any other value falls to the existence check.
    ''' </summary>
    Private _noEdicaoObjeto as Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns before any rule, so neither required fields nor the checksum are
    ''' verified.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Connection context handed to every DAL call and to each clone made by _clonarObjeto.
    ''' </summary>
    Private _BDados as BancoDeDados
    
    ''' <summary>
    ''' Set True by a data setter only when its value changes, and reset to False at the end of
    ''' _consultar; Limpar leaves it as it is.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False'Atributo que indica se o objeto foi atualizado
    Private _idConexaoCarregada As Integer'Atributo que indica o identificador do conjunto de atributos sobre a conexão

    ''' <summary>
    ''' Friend, so only code in the same assembly creates instances; the reference is only stored,
    ''' no query runs here, and every field starts at its type default.
    ''' </summary>
    Friend Sub New(ByRef BDados as BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Every data property from here through NmUFDestino follows the same pattern: the setter
    ''' writes and sets _icFoiAtualizado only when the new value differs, so assigning the current
    ''' value again leaves FoiAtualizado unchanged.
    ''' </summary>
    Public Property CdCfop as Integer
        Get
            Return _cdCfop
        End Get
        Set(ByVal value as Integer)
            If Not _cdCfop = value Then
                _cdCfop = value
                _icFoiAtualizado = True
            End If 
        End Set
    End Property

    Public Property CdPessoaUsuaria as Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value as Integer)
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If 
        End Set
    End Property

    Public Property CdTipoNF as Byte
        Get
            Return _cdTipoNF
        End Get
        Set(ByVal value as Byte)
            If Not _cdTipoNF = value Then
                _cdTipoNF = value
                _icFoiAtualizado = True
            End If 
        End Set
    End Property

    Public Property CdUFDestino as Integer
        Get
            Return _cdUFDestino
        End Get
        Set(ByVal value as Integer)
            If Not _cdUFDestino = value Then
                _cdUFDestino = value
                _icFoiAtualizado = True
            End If 
        End Set
    End Property

    ''' <summary>
    ''' For strings, the VB = operator treats Nothing and String.Empty as equal, so switching
    ''' between them does not mark the object as updated.
    ''' </summary>
    Public Property DsObservacaoSistema as String
        Get
            Return _dsObservacaoSistema
        End Get
        Set(ByVal value as String)
            If Not _dsObservacaoSistema = value Then
                _dsObservacaoSistema = value
                _icFoiAtualizado = True
            End If 
        End Set
    End Property

    Public Property DsObservacaoUsuario as String
        Get
            Return _dsObservacaoUsuario
        End Get
        Set(ByVal value as String)
            If Not _dsObservacaoUsuario = value Then
                _dsObservacaoUsuario = value
                _icFoiAtualizado = True
            End If 
        End Set
    End Property

    Public Property DtEscrituracao as DateTime
        Get
            Return _dtEscrituracao
        End Get
        Set(ByVal value as DateTime)
            If Not _dtEscrituracao = value Then
                _dtEscrituracao = value
                _icFoiAtualizado = True
            End If 
        End Set
    End Property

    Public Property DtMovimento as DateTime
        Get
            Return _dtMovimento
        End Get
        Set(ByVal value as DateTime)
            If Not _dtMovimento = value Then
                _dtMovimento = value
                _icFoiAtualizado = True
            End If 
        End Set
    End Property

    Public Property IcCancelada as Boolean
        Get
            Return _icCancelada
        End Get
        Set(ByVal value as Boolean)
            If Not _icCancelada = value Then
                _icCancelada = value
                _icFoiAtualizado = True
            End If 
        End Set
    End Property

    Public Property IcSincronizado as Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value as Boolean)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If 
        End Set
    End Property

    Public Property NoAno as Integer
        Get
            Return _noAno
        End Get
        Set(ByVal value as Integer)
            If Not _noAno = value Then
                _noAno = value
                _icFoiAtualizado = True
            End If 
        End Set
    End Property

    Public Property NoDocumentoFiscalFinal as Integer
        Get
            Return _noDocumentoFiscalFinal
        End Get
        Set(ByVal value as Integer)
            If Not _noDocumentoFiscalFinal = value Then
                _noDocumentoFiscalFinal = value
                _icFoiAtualizado = True
            End If 
        End Set
    End Property

    Public Property NoDocumentoFiscalInicial as Integer
        Get
            Return _noDocumentoFiscalInicial
        End Get
        Set(ByVal value as Integer)
            If Not _noDocumentoFiscalInicial = value Then
                _noDocumentoFiscalInicial = value
                _icFoiAtualizado = True
            End If 
        End Set
    End Property

    Public Property NoImpressora as Byte
        Get
            Return _noImpressora
        End Get
        Set(ByVal value as Byte)
            If Not _noImpressora = value Then
                _noImpressora = value
                _icFoiAtualizado = True
            End If 
        End Set
    End Property

    Public Property NoMes as Integer
        Get
            Return _noMes
        End Get
        Set(ByVal value as Integer)
            If Not _noMes = value Then
                _noMes = value
                _icFoiAtualizado = True
            End If 
        End Set
    End Property

    Public Property QtContReducoes as Integer
        Get
            Return _qtContReducoes
        End Get
        Set(ByVal value as Integer)
            If Not _qtContReducoes = value Then
                _qtContReducoes = value
                _icFoiAtualizado = True
            End If 
        End Set
    End Property

    Public Property TxIcms as Decimal
        Get
            Return _txIcms
        End Get
        Set(ByVal value as Decimal)
            If Not _txIcms = value Then
                _txIcms = value
                _icFoiAtualizado = True
            End If 
        End Set
    End Property

    Public Property VlBaseCalculoICMS as Decimal
        Get
            Return _vlBaseCalculoICMS
        End Get
        Set(ByVal value as Decimal)
            If Not _vlBaseCalculoICMS = value Then
                _vlBaseCalculoICMS = value
                _icFoiAtualizado = True
            End If 
        End Set
    End Property

    Public Property VlContabil as Decimal
        Get
            Return _vlContabil
        End Get
        Set(ByVal value as Decimal)
            If Not _vlContabil = value Then
                _vlContabil = value
                _icFoiAtualizado = True
            End If 
        End Set
    End Property

    Public Property VlIcms as Decimal
        Get
            Return _vlIcms
        End Get
        Set(ByVal value as Decimal)
            If Not _vlIcms = value Then
                _vlIcms = value
                _icFoiAtualizado = True
            End If 
        End Set
    End Property

    Public Property VlIsentasOuNaoTributada as Decimal
        Get
            Return _vlIsentasOuNaoTributada
        End Get
        Set(ByVal value as Decimal)
            If Not _vlIsentasOuNaoTributada = value Then
                _vlIsentasOuNaoTributada = value
                _icFoiAtualizado = True
            End If 
        End Set
    End Property

    Public Property VlOutras as Decimal
        Get
            Return _vlOutras
        End Get
        Set(ByVal value as Decimal)
            If Not _vlOutras = value Then
                _vlOutras = value
                _icFoiAtualizado = True
            End If 
        End Set
    End Property

    Public Property NmUFDestino as String
        Get
            Return _nmUFDestino
        End Get
        Set(ByVal value as String)
            If Not _nmUFDestino = value Then
                _nmUFDestino = value
                _icFoiAtualizado = True
            End If 
        End Set
    End Property

    ''' <summary>
    ''' This setter and the two below store the value unconditionally and never touch
    ''' _icFoiAtualizado, so changing them does not show in FoiAtualizado.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto as Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value as Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only view of the connection; it is replaced through DefinirBDados.
    ''' </summary>
    Public ReadOnly Property BDados() as BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    
    ''' <summary>
    ''' Writes the backing fields directly, bypassing the setters, so _icFoiAtualizado,
    ''' NoEdicaoObjeto, IcSincronizando and BDados keep their current values; numbers become 0,
    ''' strings empty and dates DateTime.MinValue.
    ''' </summary>
    Public Sub Limpar()
            _cdCfop = 0
            _cdPessoaUsuaria = 0
            _cdTipoNF = 0
            _cdUFDestino = 0
            _dsObservacaoSistema = String.Empty
            _dsObservacaoUsuario = String.Empty
            _dtEscrituracao = DateTime.MinValue
            _dtMovimento = DateTime.MinValue
            _icCancelada = False
            _icSincronizado = False
            _noAno = 0
            _noDocumentoFiscalFinal = 0
            _noDocumentoFiscalInicial = 0
            _noImpressora = 0
            _noMes = 0
            _qtContReducoes = 0
            ' Nothing assigned to a Decimal is 0D, the same value the required-field check in
            ' _validar treats as missing.
            _txIcms = Nothing
            _vlBaseCalculoICMS = Nothing
            _vlContabil = Nothing
            _vlIcms = Nothing
            _vlIsentasOuNaoTributada = Nothing
            _vlOutras = Nothing
            _nmUFDestino = String.Empty
            _noCheckSum = 0

    End Sub

    ''' <summary>
    ''' True after any tracked setter changed a value since the object was built or since the last
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the connection used by later DAL calls; clones already made by _clonarObjeto keep
    ''' the connection they were built with.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados as BancoDeDados)

        _BDados = BDados

    End Sub

    ''' <summary>
    ''' Loads the first row matching the eight key values into this object. The guard throws only
    ''' when all eight are at their defaults (0 or DateTime.MinValue); if even one is set the query
    ''' runs, e.g. NoAno = 2020 with the rest at 0 passes the guard and the DAL receives those zeros
    ''' as key values.
    ''' </summary>
    Friend Sub _consultar()

        If (Me.CdCfop = Nothing AndAlso Me.CdPessoaUsuaria = Nothing AndAlso Me.CdTipoNF = Nothing AndAlso Me.DtEscrituracao = Nothing AndAlso Me.NoAno = Nothing AndAlso Me.NoDocumentoFiscalInicial = Nothing AndAlso Me.NoMes = Nothing AndAlso Me.TxIcms = Nothing) Then
            Throw New Exception("Erro na consulta da RegistroDeSaidaICMS, não foi informado o código para pesquisa")
        End If
        ' A new DAL instance is made on each call from the factory; nothing is kept between
        ' methods.
        Dim _Dal As IRegistroDeSaidaICMSDAL = FabricaDeDados.FabricarRegistroDeSaidaICMSDAL()
        Dim dr As DbDataReader = Nothing

        Try

            dr = _Dal._consultar(Me.BDados, Me.CdCfop, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.DtEscrituracao, Me.NoAno, Me.NoDocumentoFiscalInicial, Me.NoMes, Me.TxIcms)
            ' Only one row is read. When no row matches, the properties keep what they held
            ' before, yet the change flag is still reset after this block, so FoiAtualizado
            ' reports False for an object that was not found.
            If dr.Read = True Then
                ' Each column is tested for DBNull first: a null maps to the property default (0,
                ' False, DateTime.MinValue or String.Empty), and a non-null value is converted
                ' implicitly from the reader's Object to the property type.
                If dr("Cd_Cfop") IsNot DBNull.Value Then
                    Me.CdCfop = dr("Cd_Cfop")

                Else
                    Me.CdCfop = Nothing
                End If

                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = dr("Cd_PessoaUsuaria")

                Else
                    Me.CdPessoaUsuaria = Nothing
                End If

                If dr("Cd_TipoNF") IsNot DBNull.Value Then
                    Me.CdTipoNF = dr("Cd_TipoNF")

                Else
                    Me.CdTipoNF = Nothing
                End If

                If dr("Cd_UFDestino") IsNot DBNull.Value Then
                    Me.CdUFDestino = dr("Cd_UFDestino")

                Else
                    Me.CdUFDestino = Nothing
                End If

                If dr("Ds_ObservacaoSistema") IsNot DBNull.Value Then
                    Me.DsObservacaoSistema = dr("Ds_ObservacaoSistema")

                Else
                    Me.DsObservacaoSistema = String.Empty
                End If

                If dr("Ds_ObservacaoUsuario") IsNot DBNull.Value Then
                    Me.DsObservacaoUsuario = dr("Ds_ObservacaoUsuario")

                Else
                    Me.DsObservacaoUsuario = String.Empty
                End If

                If dr("Dt_Escrituracao") IsNot DBNull.Value Then
                    Me.DtEscrituracao = dr("Dt_Escrituracao")

                Else
                    Me.DtEscrituracao = Nothing
                End If

                If dr("Dt_Movimento") IsNot DBNull.Value Then
                    Me.DtMovimento = dr("Dt_Movimento")

                Else
                    Me.DtMovimento = Nothing
                End If

                If dr("Ic_Cancelada") IsNot DBNull.Value Then
                    Me.IcCancelada = dr("Ic_Cancelada")

                Else
                    ' Nothing for a Boolean is False, so a null Ic_Cancelada reads the same as a
                    ' stored False.
                    Me.IcCancelada = Nothing
                End If

                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = dr("Ic_Sincronizado")

                Else
                    Me.IcSincronizado = Nothing
                End If

                If dr("No_Ano") IsNot DBNull.Value Then
                    Me.NoAno = dr("No_Ano")

                Else
                    Me.NoAno = Nothing
                End If

                If dr("No_DocumentoFiscalFinal") IsNot DBNull.Value Then
                    Me.NoDocumentoFiscalFinal = dr("No_DocumentoFiscalFinal")

                Else
                    Me.NoDocumentoFiscalFinal = Nothing
                End If

                If dr("No_DocumentoFiscalInicial") IsNot DBNull.Value Then
                    Me.NoDocumentoFiscalInicial = dr("No_DocumentoFiscalInicial")

                Else
                    Me.NoDocumentoFiscalInicial = Nothing
                End If

                If dr("No_Impressora") IsNot DBNull.Value Then
                    Me.NoImpressora = dr("No_Impressora")

                Else
                    Me.NoImpressora = Nothing
                End If

                If dr("No_Mes") IsNot DBNull.Value Then
                    Me.NoMes = dr("No_Mes")

                Else
                    Me.NoMes = Nothing
                End If

                If dr("Qt_ContReducoes") IsNot DBNull.Value Then
                    Me.QtContReducoes = dr("Qt_ContReducoes")

                Else
                    Me.QtContReducoes = Nothing
                End If

                If dr("Tx_Icms") IsNot DBNull.Value Then
                    Me.TxIcms = dr("Tx_Icms")

                Else
                    Me.TxIcms = Nothing
                End If

                If dr("Vl_BaseCalculoICMS") IsNot DBNull.Value Then
                    Me.VlBaseCalculoICMS = dr("Vl_BaseCalculoICMS")

                Else
                    Me.VlBaseCalculoICMS = Nothing
                End If

                If dr("Vl_Contabil") IsNot DBNull.Value Then
                    Me.VlContabil = dr("Vl_Contabil")

                Else
                    Me.VlContabil = Nothing
                End If

                If dr("Vl_Icms") IsNot DBNull.Value Then
                    Me.VlIcms = dr("Vl_Icms")

                Else
                    Me.VlIcms = Nothing
                End If

                If dr("Vl_IsentasOuNaoTributada") IsNot DBNull.Value Then
                    Me.VlIsentasOuNaoTributada = dr("Vl_IsentasOuNaoTributada")

                Else
                    Me.VlIsentasOuNaoTributada = Nothing
                End If

                If dr("Vl_Outras") IsNot DBNull.Value Then
                    Me.VlOutras = dr("Vl_Outras")

                Else
                    Me.VlOutras = Nothing
                End If

                If dr("Nm_UFDestino") IsNot DBNull.Value Then
                    Me.NmUFDestino = dr("Nm_UFDestino")

                Else
                    Me.NmUFDestino = String.Empty
                End If

                ' NoCheckSum is the value _validar later compares with the database before an
                ' update; its setter does not touch the change flag.
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = dr("No_CheckSum")

                Else
                    Me.NoCheckSum = Nothing
                End If

            End If

            'Define que o objeto não foi atualizado
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally

            ' Runs on success and on failure, so the reader is closed whether or not a column read
            ' threw.
            If Not dr Is Nothing Then dr.Close()

        End Try

    End Sub

    ''' <summary>
    ''' Chooses the write path: Inclusao always inserts, Alteracao always updates, and any other
    ''' NoEdicaoObjeto value asks the DAL whether the key already exists, updating when it does and
    ''' inserting when it does not.
    ''' </summary>
    Friend Sub _salvar()

        Try

            If (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao) Then
                Me._incluir()

            ElseIf (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao) Then
                Me._alterar()

            Else
                Dim _Dal as IRegistroDeSaidaICMSDAL = FabricaDeDados.FabricarRegistroDeSaidaICMSDAL()

                ' In this branch NoEdicaoObjeto is not Alteracao, so the checksum check in
                ' _validar is skipped even when the existing row ends up being updated.
                If (_Dal._existe(Me.BDados, Me.CdCfop, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.DtEscrituracao, Me.NoAno, Me.NoDocumentoFiscalInicial, Me.NoMes, Me.TxIcms)) Then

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
    ''' Validates first, so a missing key value throws ErroValidacaoException before the DAL insert
    ''' runs.
    ''' </summary>
    Friend Function _incluir() As Integer

        Try

            Dim _Dal As IRegistroDeSaidaICMSDAL = FabricaDeDados.FabricarRegistroDeSaidaICMSDAL()
            'Efetua a validação do objeto antes de incluir
            Me._validar()
            _Dal._incluir(Me.BDados, Me)


        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Validation runs before the comparison, so a stale checksum throws even when nothing else
    ''' changed; the DAL update is issued only when _registroFoiAlterado finds a difference from the
    ''' stored row.
    ''' </summary>
    Friend Function _alterar()

        Try

            'Efetua a validação do objeto antes de alterar
            Me._validar()
            Dim _Dal As IRegistroDeSaidaICMSDAL = FabricaDeDados.FabricarRegistroDeSaidaICMSDAL()

            ' Costs an extra query, since the clone re-reads the row by key; when every compared
            ' field matches the stored values, no write happens.
            If (Me._registroFoiAlterado()) Then
                _Dal._alterar(Me.BDados, Me)

            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Deletes by the same eight-value key used for lookups; no validation runs, so key values left
    ''' at 0 are passed to the DAL as they are.
    ''' </summary>
    Friend Sub _excluir()

        Try

            Dim _Dal As IRegistroDeSaidaICMSDAL = FabricaDeDados.FabricarRegistroDeSaidaICMSDAL()
            _Dal._excluir(Me.BDados, Me.CdCfop, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.DtEscrituracao, Me.NoAno, Me.NoDocumentoFiscalInicial, Me.NoMes, Me.TxIcms)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Copies this object, overwrites the copy from the database by the same key, then compares. If
    ''' no row matches, the copy keeps the in-memory values, the comparison finds them equal and the
    ''' result is False. Example: with stored VlIcms 10 and this object holding 12, the copy reads
    ''' 10, the VlIcms check fails and the method returns True.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        Dim objTmp As RegistroDeSaidaICMSBO = Me._clonarObjeto()
        objTmp._consultar()
        Return Not Me._objetoEIgual(objTmp) 'Se os objetos forem diferentes, significa que o registo foi alterado

    End Function

    ''' <summary>
    ''' Copies the key and value fields through the setters; NmUFDestino, NoCheckSum, NoEdicaoObjeto
    ''' and IcSincronizando are not copied and stay at their defaults in the clone, which shares
    ''' this object's BDados.
    ''' </summary>
    Friend Function _clonarObjeto() As RegistroDeSaidaICMSBO

        'Cria um novo objeto
        Dim _Bo = New RegistroDeSaidaICMSBO(Me.BDados)
        With _Bo
            .CdCfop = Me.CdCfop
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdTipoNF = Me.CdTipoNF
            .CdUFDestino = Me.CdUFDestino
            .DsObservacaoSistema = Me.DsObservacaoSistema
            .DsObservacaoUsuario = Me.DsObservacaoUsuario
            .DtEscrituracao = Me.DtEscrituracao
            .DtMovimento = Me.DtMovimento
            .IcCancelada = Me.IcCancelada
            .IcSincronizado = Me.IcSincronizado
            .NoAno = Me.NoAno
            .NoDocumentoFiscalFinal = Me.NoDocumentoFiscalFinal
            .NoDocumentoFiscalInicial = Me.NoDocumentoFiscalInicial
            .NoImpressora = Me.NoImpressora
            .NoMes = Me.NoMes
            .QtContReducoes = Me.QtContReducoes
            .TxIcms = Me.TxIcms
            .VlBaseCalculoICMS = Me.VlBaseCalculoICMS
            .VlContabil = Me.VlContabil
            .VlIcms = Me.VlIcms
            .VlIsentasOuNaoTributada = Me.VlIsentasOuNaoTributada
            .VlOutras = Me.VlOutras
        End With
        Return _Bo

    End Function

    ''' <summary>
    ''' Compares field by field and returns False at the first difference; NmUFDestino and
    ''' NoCheckSum are not compared, so a difference only in those does not count as a change.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal RegistroDeSaidaICMSBO As RegistroDeSaidaICMSBO) As Boolean

        With RegistroDeSaidaICMSBO
            If Not .CdCfop = Me.CdCfop Then Return False
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
            If Not .CdTipoNF = Me.CdTipoNF Then Return False
            If Not .CdUFDestino = Me.CdUFDestino Then Return False
            If Not .DsObservacaoSistema = Me.DsObservacaoSistema Then Return False
            If Not .DsObservacaoUsuario = Me.DsObservacaoUsuario Then Return False
            If Not .DtEscrituracao = Me.DtEscrituracao Then Return False
            If Not .DtMovimento = Me.DtMovimento Then Return False
            If Not .IcCancelada = Me.IcCancelada Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
            If Not .NoAno = Me.NoAno Then Return False
            If Not .NoDocumentoFiscalFinal = Me.NoDocumentoFiscalFinal Then Return False
            If Not .NoDocumentoFiscalInicial = Me.NoDocumentoFiscalInicial Then Return False
            If Not .NoImpressora = Me.NoImpressora Then Return False
            If Not .NoMes = Me.NoMes Then Return False
            If Not .QtContReducoes = Me.QtContReducoes Then Return False
            If Not .TxIcms = Me.TxIcms Then Return False
            If Not .VlBaseCalculoICMS = Me.VlBaseCalculoICMS Then Return False
            If Not .VlContabil = Me.VlContabil Then Return False
            If Not .VlIcms = Me.VlIcms Then Return False
            If Not .VlIsentasOuNaoTributada = Me.VlIsentasOuNaoTributada Then Return False
            If Not .VlOutras = Me.VlOutras Then Return False
        End With
        Return True

    End Function

    ''' <summary>
    ''' Asks the DAL for an identifier on the current connection; no key values are passed.
    ''' </summary>
    Private Function _consultarIdentificadorRegistroDeSaidaICMS(ByRef dal as IRegistroDeSaidaICMSDAL) As integer

        Return dal._consultarIdentificador(Me.BDados)

    End Function

    ''' <summary>
    ''' Collects every failed rule into Erros and throws once at the end, so the caller receives all
    ''' missing fields together rather than only the first.
    ''' </summary>
    Private Sub _validar()

        Dim _Dal as IRegistroDeSaidaICMSDAL = FabricaDeDados.FabricarRegistroDeSaidaICMSDAL()

        Dim Erros As New List(Of ExceptionValidacaoVO)
        Dim Erro As Boolean = False

        ' Returning here leaves the list empty and throws nothing, whatever the field values are.
        If IcSincronizando Then
            Return
        End If

        ' Concurrency check: reads the checksum stored for this key and compares it with the one
        ' loaded by _consultar. Example: loaded 100, stored now 101, so the error is added. An
        ' object never loaded carries 0 here and fails unless the stored checksum is also 0.
        If (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao) Then
            Dim _noCheckSumBd As Integer = _Dal._obterNoCheckSum(Me.BDados, Me.CdCfop, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.DtEscrituracao, Me.NoAno, Me.NoDocumentoFiscalInicial, Me.NoMes, Me.TxIcms)
            If Not _noCheckSumBd = Me.NoCheckSum Then
                ' The checksum error is reported under the CdPessoaUsuaria field name.
                Erros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                Erro = True
            End If
        End If

        ' Required checks compare with Nothing, which for these types means 0 or
        ' DateTime.MinValue, so a zero such as TxIcms 0 or CdTipoNF 0 is reported as Obrigatório.
        If Me.CdPessoaUsuaria = Nothing Then
            Erros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            Erro = True
        End If
        If Me.CdCfop = Nothing Then
            Erros.Add(New ExceptionValidacaoVO("CdCfop", "Obrigatório"))
            Erro = True
        End If
        If Me.CdTipoNF = Nothing Then
            Erros.Add(New ExceptionValidacaoVO("CdTipoNF", "Obrigatório"))
            Erro = True
        End If
        If Me.DtEscrituracao = Nothing Then
            Erros.Add(New ExceptionValidacaoVO("DtEscrituracao", "Obrigatório"))
            Erro = True
        End If
        If Me.NoAno = Nothing Then
            Erros.Add(New ExceptionValidacaoVO("NoAno", "Obrigatório"))
            Erro = True
        End If
        If Me.NoDocumentoFiscalInicial = Nothing Then
            Erros.Add(New ExceptionValidacaoVO("NoDocumentoFiscalInicial", "Obrigatório"))
            Erro = True
        End If
        If Me.NoMes = Nothing Then
            Erros.Add(New ExceptionValidacaoVO("NoMes", "Obrigatório"))
            Erro = True
        End If
        If Me.TxIcms = Nothing Then
            Erros.Add(New ExceptionValidacaoVO("TxIcms", "Obrigatório"))
            Erro = True
        End If

        ' The message includes CdPessoaUsuaria, which is 0 when that field was the one missing;
        ' the inner exception is Nothing and the Erros list carries the details per field.
        If Erro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Registro De Saída ICMS {0}", Me.CdPessoaUsuaria.ToString()), Nothing, Erros)
        End If

    End Sub

End Class
