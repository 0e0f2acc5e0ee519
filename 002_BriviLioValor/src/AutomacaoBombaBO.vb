' Business object for one pump-automation configuration row, keyed by CdAutomacaoBomba plus
' CdPessoaUsuaria, that loads, validates and saves itself through an IAutomacaoBombaDAL from
' FabricaDeDados, and that also fronts a hardware driver for the bicos. Property setters raise
' _icFoiAtualizado, _consultar fills every field from a DbDataReader and then clears that flag,
' and _salvar routes to _incluir or _alterar from NoEdicaoObjeto; _alterar writes only when a
' freshly read copy differs. Every hardware call goes through ObterHardware, which builds and
' caches one IAutomacaoHO from CdModeloAutomacaoBombas, so the model code must be loaded before
' the first such call. Communication-loss tracking opens and closes PerdaComunicacaoBicoBO records
' per bico and reports each step through the Andamento event.
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Enumerador

Public Class AutomacaoBombaBO

    ''' <summary>
    ''' Together with _cdPessoaUsuaria this is the key that _consultar, _excluir, _validar and the
    ''' DAL existence check pass to the data layer; both must be non-zero for a lookup or a save.
    ''' </summary>
    Private _cdAutomacaoBomba As Integer
    ''' <summary>
    ''' Holds the model code that ObterHardware matches against the ModeloAutomacaoBombas
    ''' enumeration to pick the hardware class, and that the identificador and lista-negra methods
    ''' test before delegating.
    ''' </summary>
    Private _cdModeloAutomacaoBombas As Integer
    Private _cdPessoaUsuaria As Integer
    ''' <summary>
    ''' Loaded from the row; when the column is null it is set to Nothing, which for a Date is the
    ''' default value, so a null column and an untouched object compare equal.
    ''' </summary>
    Private _dtUltimoVerificacaoSemAbastecimento As Date
    Private _icBloquearBicoQuandoFecharCaixa As Boolean
    Private _icConfirmarPrecoNaAlteracao As Boolean
    Private _icGerarAbastecimentoDasDiferencasDeEncerrante As Boolean
    Private _icGerarErroNasDiferencasNegativasDeEncerrante As Boolean
    Private _icSincronizado As Boolean
    Private _icVerificarGabAntesFecharCaixa As Boolean
    Private _nmComputadorAutomacao As String
    Private _noCompativelPreset As Integer
    Private _noContadorAutomacaoBombas As Integer
    Private _noIP As String
    Private _noModoEncontrarQuantidade As Integer
    Private _noPortaAutomacao As Integer
    Private _qtAbastecimentosPerdidos As Integer
    Private _qtTempoVerificarAbastecimentosPerdidos As Integer
    Private _icExcluirCartaoFechamentoCaixa As Boolean
    Private _noPorta As Integer

    ''' <summary>
    ''' Version stamp read by _consultar and compared by _validar with the value now in the database
    ''' before an Alterar save; its setter does not flag a change, and it is neither copied by
    ''' _clonarObjeto nor compared by _objetoEIgual.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Tells _salvar whether to insert, update or decide by an existence check, and tells _validar
    ''' whether to run the checksum comparison.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so neither the checksum test nor the required-key
    ''' checks run for that save.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag set by the tracked property setters when a value really changes; _consultar sets
    ''' it back to False after loading, and Limpar does not touch it because it writes the fields
    ''' directly.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    ''' <summary>
    ''' Start time of the current communication-loss episode, shared across calls to
    ''' _incluirPerdaComunicacaoBico; it is set on the first call that finds bicos and cleared only
    ''' when a call finds none.
    ''' </summary>
    Public DtInicioOcorrenciaPerda As Date
    Private _idConexaoCarregada As Integer

    ''' <summary>
    ''' Reused for each bico in _fecharPerdaComunicacaoBico; that method calls DefinirBDados on it
    ''' before every _consultar, so it reads through this object's current connection.
    ''' </summary>
    Private _bicoBO As BicoBO


    ''' <summary>
    ''' Keeps the caller's BancoDeDados reference; no database work happens here, and the hardware
    ''' driver is not created until ObterHardware is first called.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _bicoBO = New BicoBO(Me.BDados)
        _BDados = BDados
    End Sub

    Public Property CdAutomacaoBomba() As Integer
        Get
            Return _cdAutomacaoBomba
        End Get
        Set(ByVal value As Integer)
            If Not _cdAutomacaoBomba = value Then
                _cdAutomacaoBomba = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdModeloAutomacaoBombas() As Integer
        Get
            Return _cdModeloAutomacaoBombas
        End Get
        Set(ByVal value As Integer)
            If Not _cdModeloAutomacaoBombas = value Then
                _cdModeloAutomacaoBombas = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtUltimoVerificacaoSemAbastecimento() As Date
        Get
            Return _dtUltimoVerificacaoSemAbastecimento
        End Get
        Set(ByVal value As Date)
            If Not _dtUltimoVerificacaoSemAbastecimento = value Then
                _dtUltimoVerificacaoSemAbastecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcBloquearBicoQuandoFecharCaixa() As Boolean
        Get
            Return _icBloquearBicoQuandoFecharCaixa
        End Get
        Set(ByVal value As Boolean)
            If Not _icBloquearBicoQuandoFecharCaixa = value Then
                _icBloquearBicoQuandoFecharCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcConfirmarPrecoNaAlteracao() As Boolean
        Get
            Return _icConfirmarPrecoNaAlteracao
        End Get
        Set(ByVal value As Boolean)
            If Not _icConfirmarPrecoNaAlteracao = value Then
                _icConfirmarPrecoNaAlteracao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcGerarAbastecimentoDasDiferencasDeEncerrante() As Boolean
        Get
            Return _icGerarAbastecimentoDasDiferencasDeEncerrante
        End Get
        Set(ByVal value As Boolean)
            If Not _icGerarAbastecimentoDasDiferencasDeEncerrante = value Then
                _icGerarAbastecimentoDasDiferencasDeEncerrante = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcGerarErroNasDiferencasNegativasDeEncerrante() As Boolean
        Get
            Return _icGerarErroNasDiferencasNegativasDeEncerrante
        End Get
        Set(ByVal value As Boolean)
            If Not _icGerarErroNasDiferencasNegativasDeEncerrante = value Then
                _icGerarErroNasDiferencasNegativasDeEncerrante = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcVerificarGabAntesFecharCaixa() As Boolean
        Get
            Return _icVerificarGabAntesFecharCaixa
        End Get
        Set(ByVal value As Boolean)
            If Not _icVerificarGabAntesFecharCaixa = value Then
                _icVerificarGabAntesFecharCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmComputadorAutomacao() As String
        Get
            Return _nmComputadorAutomacao
        End Get
        Set(ByVal value As String)
            ' For strings the comparison uses VB's = operator, under which Nothing and
            ' String.Empty are equal, so replacing one with the other does not mark the object
            ' dirty.
            If Not _nmComputadorAutomacao = value Then
                _nmComputadorAutomacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCompativelPreset() As Integer
        Get
            Return _noCompativelPreset
        End Get
        Set(ByVal value As Integer)
            If Not _noCompativelPreset = value Then
                _noCompativelPreset = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoContadorAutomacaoBombas() As Integer
        Get
            Return _noContadorAutomacaoBombas
        End Get
        Set(ByVal value As Integer)
            If Not _noContadorAutomacaoBombas = value Then
                _noContadorAutomacaoBombas = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoIP() As String
        Get
            Return _noIP
        End Get
        Set(ByVal value As String)
            If Not _noIP = value Then
                _noIP = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoModoEncontrarQuantidade() As Integer
        Get
            Return _noModoEncontrarQuantidade
        End Get
        Set(ByVal value As Integer)
            If Not _noModoEncontrarQuantidade = value Then
                _noModoEncontrarQuantidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoPortaAutomacao() As Integer
        Get
            Return _noPortaAutomacao
        End Get
        Set(ByVal value As Integer)
            If Not _noPortaAutomacao = value Then
                _noPortaAutomacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAbastecimentosPerdidos() As Integer
        Get
            Return _qtAbastecimentosPerdidos
        End Get
        Set(ByVal value As Integer)
            If Not _qtAbastecimentosPerdidos = value Then
                _qtAbastecimentosPerdidos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtTempoVerificarAbastecimentosPerdidos() As Integer
        Get
            Return _qtTempoVerificarAbastecimentosPerdidos
        End Get
        Set(ByVal value As Integer)
            If Not _qtTempoVerificarAbastecimentosPerdidos = value Then
                _qtTempoVerificarAbastecimentosPerdidos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcExcluirCartaoFechamentoCaixa() As Boolean
        Get
            Return _icExcluirCartaoFechamentoCaixa
        End Get
        Set(ByVal value As Boolean)
            If Not _icExcluirCartaoFechamentoCaixa = value Then
                _icExcluirCartaoFechamentoCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoPorta() As Integer
        Get
            Return _noPorta
        End Get
        Set(ByVal value As Integer)
            If Not _noPorta = value Then
                _noPorta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the tracked properties, this setter and the two that follow never set
    ''' _icFoiAtualizado, so changing them alone does not make FoiAtualizado return True.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As TipoEdicao)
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
    ''' Read-only; the connection is replaced only through the constructor or DefinirBDados.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets the persisted fields to their defaults by writing the backing fields directly, so the
    ''' dirty flag, NoEdicaoObjeto, IcSincronizando, DtInicioOcorrenciaPerda and the cached hardware
    ''' driver are left as they were.
    ''' </summary>
    Public Sub Limpar()
        _cdAutomacaoBomba = 0
        _cdModeloAutomacaoBombas = 0
        _cdPessoaUsuaria = 0
        _dtUltimoVerificacaoSemAbastecimento = Nothing
        ' Assigning Nothing to a Boolean field stores False, so after Limpar every Ic flag reads
        ' False.
        _icBloquearBicoQuandoFecharCaixa = Nothing
        _icConfirmarPrecoNaAlteracao = Nothing
        _icGerarAbastecimentoDasDiferencasDeEncerrante = Nothing
        _icGerarErroNasDiferencasNegativasDeEncerrante = Nothing
        _icSincronizado = Nothing
        _icVerificarGabAntesFecharCaixa = Nothing
        _nmComputadorAutomacao = String.Empty
        _noCompativelPreset = 0
        _noContadorAutomacaoBombas = 0
        _noIP = String.Empty
        _noModoEncontrarQuantidade = 0
        _noPortaAutomacao = 0
        _qtAbastecimentosPerdidos = 0
        _qtTempoVerificarAbastecimentosPerdidos = 0
        _icExcluirCartaoFechamentoCaixa = Nothing
        _noPorta = 0

        _noCheckSum = 0

    End Sub

    ''' <summary>
    ''' True once any tracked setter has changed a value since construction or since the last
    ''' _consultar, which resets the flag.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Lets an owner swap the connection after construction; the cached hardware driver and
    ''' EmpresaUsuariaBO keep the reference they were built with.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads the row whose key is the current CdAutomacaoBomba and CdPessoaUsuaria; both must be
    ''' set first, otherwise the method throws before touching the database.
    ''' </summary>
    Friend Sub _consultar()
        If CdAutomacaoBomba = 0 OrElse CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da AutomacaoBomba, não foi informado o código para pesquisa")
        End If

        Dim _iAutomacaoBomba As IAutomacaoBombaDAL
        _iAutomacaoBomba = FabricaDeDados.FabricarAutomacaoBombaDAL
        Dim _drConsultaAutomacaoBomba As DbDataReader = Nothing
        Try

            With _iAutomacaoBomba
                ' The reader comes from the DAL and is closed in the Finally block whether the
                ' read succeeds or throws.
                _drConsultaAutomacaoBomba = ._consultar(BDados, CdAutomacaoBomba, CdPessoaUsuaria)
                ' When no row matches, Read returns False, every field keeps the value it had
                ' before the call, and the method still clears the dirty flag below.
                If _drConsultaAutomacaoBomba.Read Then

                    ' Each column is read by name and null-checked the same way: a DBNull becomes
                    ' 0, String.Empty or Nothing (False for flags, the default Date for dates)
                    ' rather than raising a conversion error.
                    If Not _drConsultaAutomacaoBomba("Cd_AutomacaoBomba") Is System.DBNull.Value Then
                        ' Assigning through the property here marks the object dirty when a value
                        ' changes, which is why the flag is reset once all columns are read.
                        CdAutomacaoBomba = CInt(_drConsultaAutomacaoBomba("Cd_AutomacaoBomba"))
                    Else
                        CdAutomacaoBomba = 0
                    End If

                    If Not _drConsultaAutomacaoBomba("Cd_ModeloAutomacaoBombas") Is System.DBNull.Value Then
                        CdModeloAutomacaoBombas = CInt(_drConsultaAutomacaoBomba("Cd_ModeloAutomacaoBombas"))
                    Else
                        CdModeloAutomacaoBombas = 0
                    End If

                    If Not _drConsultaAutomacaoBomba("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        CdPessoaUsuaria = CInt(_drConsultaAutomacaoBomba("Cd_PessoaUsuaria"))
                    Else
                        CdPessoaUsuaria = 0
                    End If

                    If Not _drConsultaAutomacaoBomba("Dt_UltimoVerificacaoSemAbastecimento") Is System.DBNull.Value Then
                        DtUltimoVerificacaoSemAbastecimento = CDate(_drConsultaAutomacaoBomba("Dt_UltimoVerificacaoSemAbastecimento"))
                    Else
                        DtUltimoVerificacaoSemAbastecimento = Nothing
                    End If

                    If Not _drConsultaAutomacaoBomba("Ic_BloquearBicoQuandoFecharCaixa") Is System.DBNull.Value Then
                        IcBloquearBicoQuandoFecharCaixa = CBool(_drConsultaAutomacaoBomba("Ic_BloquearBicoQuandoFecharCaixa"))
                    Else
                        IcBloquearBicoQuandoFecharCaixa = Nothing
                    End If

                    If Not _drConsultaAutomacaoBomba("Ic_ConfirmarPrecoNaAlteracao") Is System.DBNull.Value Then
                        IcConfirmarPrecoNaAlteracao = CBool(_drConsultaAutomacaoBomba("Ic_ConfirmarPrecoNaAlteracao"))
                    Else
                        IcConfirmarPrecoNaAlteracao = Nothing
                    End If

                    If Not _drConsultaAutomacaoBomba("Ic_GerarAbastecimentoDasDiferencasDeEncerrante") Is System.DBNull.Value Then
                        IcGerarAbastecimentoDasDiferencasDeEncerrante = CBool(_drConsultaAutomacaoBomba("Ic_GerarAbastecimentoDasDiferencasDeEncerrante"))
                    Else
                        IcGerarAbastecimentoDasDiferencasDeEncerrante = Nothing
                    End If

                    If Not _drConsultaAutomacaoBomba("Ic_GerarErroNasDiferencasNegativasDeEncerrante") Is System.DBNull.Value Then
                        IcGerarErroNasDiferencasNegativasDeEncerrante = CBool(_drConsultaAutomacaoBomba("Ic_GerarErroNasDiferencasNegativasDeEncerrante"))
                    Else
                        IcGerarErroNasDiferencasNegativasDeEncerrante = Nothing
                    End If

                    If Not _drConsultaAutomacaoBomba("Ic_Sincronizado") Is System.DBNull.Value Then
                        IcSincronizado = CBool(_drConsultaAutomacaoBomba("Ic_Sincronizado"))
                    Else
                        IcSincronizado = Nothing
                    End If

                    If Not _drConsultaAutomacaoBomba("Ic_VerificarGabAntesFecharCaixa") Is System.DBNull.Value Then
                        IcVerificarGabAntesFecharCaixa = CBool(_drConsultaAutomacaoBomba("Ic_VerificarGabAntesFecharCaixa"))
                    Else
                        IcVerificarGabAntesFecharCaixa = Nothing
                    End If

                    If Not _drConsultaAutomacaoBomba("Nm_ComputadorAutomacao") Is System.DBNull.Value Then
                        NmComputadorAutomacao = CStr(_drConsultaAutomacaoBomba("Nm_ComputadorAutomacao"))
                    Else
                        NmComputadorAutomacao = String.Empty
                    End If

                    If Not _drConsultaAutomacaoBomba("No_CompativelPreset") Is System.DBNull.Value Then
                        NoCompativelPreset = CInt(_drConsultaAutomacaoBomba("No_CompativelPreset"))
                    Else
                        NoCompativelPreset = 0
                    End If

                    If Not _drConsultaAutomacaoBomba("No_ContadorAutomacaoBombas") Is System.DBNull.Value Then
                        NoContadorAutomacaoBombas = CInt(_drConsultaAutomacaoBomba("No_ContadorAutomacaoBombas"))
                    Else
                        NoContadorAutomacaoBombas = 0
                    End If

                    If Not _drConsultaAutomacaoBomba("No_IP") Is System.DBNull.Value Then
                        NoIP = CStr(_drConsultaAutomacaoBomba("No_IP"))
                    Else
                        NoIP = String.Empty
                    End If

                    If Not _drConsultaAutomacaoBomba("No_ModoEncontrarQuantidade") Is System.DBNull.Value Then
                        NoModoEncontrarQuantidade = CInt(_drConsultaAutomacaoBomba("No_ModoEncontrarQuantidade"))
                    Else
                        NoModoEncontrarQuantidade = 0
                    End If

                    If Not _drConsultaAutomacaoBomba("No_PortaAutomacao") Is System.DBNull.Value Then
                        NoPortaAutomacao = CInt(_drConsultaAutomacaoBomba("No_PortaAutomacao"))
                    Else
                        NoPortaAutomacao = 0
                    End If

                    If Not _drConsultaAutomacaoBomba("Qt_AbastecimentosPerdidos") Is System.DBNull.Value Then
                        QtAbastecimentosPerdidos = CInt(_drConsultaAutomacaoBomba("Qt_AbastecimentosPerdidos"))
                    Else
                        QtAbastecimentosPerdidos = 0
                    End If

                    If Not _drConsultaAutomacaoBomba("Qt_TempoVerificarAbastecimentosPerdidos") Is System.DBNull.Value Then
                        QtTempoVerificarAbastecimentosPerdidos = CInt(_drConsultaAutomacaoBomba("Qt_TempoVerificarAbastecimentosPerdidos"))
                    Else
                        QtTempoVerificarAbastecimentosPerdidos = 0
                    End If

                    If Not _drConsultaAutomacaoBomba("Ic_ExcluirCartaoFechamentoCaixa") Is System.DBNull.Value Then
                        IcExcluirCartaoFechamentoCaixa = CBool(_drConsultaAutomacaoBomba("Ic_ExcluirCartaoFechamentoCaixa"))
                    Else
                        IcExcluirCartaoFechamentoCaixa = Nothing
                    End If

                    If Not _drConsultaAutomacaoBomba("No_Porta") Is System.DBNull.Value Then
                        NoPorta = CInt(_drConsultaAutomacaoBomba("No_Porta"))
                    Else
                        NoPorta = 0
                    End If



                    ' NoCheckSum is loaded last and kept for _validar, which compares it with the
                    ' database value before an Alterar save.
                    If Not _drConsultaAutomacaoBomba("No_CheckSum") Is System.DBNull.Value Then
                        NoCheckSum = CInt(_drConsultaAutomacaoBomba("No_CheckSum"))
                    Else
                        NoCheckSum = 0
                    End If

                End If
                ' Loading counts as a clean state, so FoiAtualizado returns False right after a
                ' successful read, including the case where no row was found.
                _icFoiAtualizado = False
            End With

        Catch excecao As Exception
            Throw excecao
        Finally
            ' The reader stays Nothing if the DAL call throws, so it is closed only when it was
            ' actually obtained.
            If Not _drConsultaAutomacaoBomba Is Nothing Then
                _drConsultaAutomacaoBomba.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Routes the save by NoEdicaoObjeto: Incluir always inserts, Alterar always updates, and any
    ''' other value asks the DAL whether the key pair exists and updates or inserts accordingly.
    ''' </summary>
    Friend Sub _salvar()

        Try
            If Me.NoEdicaoObjeto = TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim _iAutomacaoBomba As IAutomacaoBombaDAL
                _iAutomacaoBomba = FabricaDeDados.FabricarAutomacaoBombaDAL
                ' The existence test uses the same CdAutomacaoBomba and CdPessoaUsuaria pair that
                ' _consultar and _excluir use as the key.
                If _iAutomacaoBomba._existe(BDados, CdAutomacaoBomba, CdPessoaUsuaria) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If

        Catch excecao As Exception
            Throw excecao
        End Try

    End Sub

    ''' <summary>
    ''' Validates and then inserts unconditionally; the declared Integer result is set to Nothing,
    ''' so callers receive 0.
    ''' </summary>
    Friend Function _incluir() As Integer
        _incluir = Nothing
        Try

            Dim _iAutomacaoBomba As IAutomacaoBombaDAL
            _iAutomacaoBomba = FabricaDeDados.FabricarAutomacaoBombaDAL
            ' Validation runs before the DAL is called, so a validation error leaves the database
            ' untouched.
            _validar()
            _iAutomacaoBomba._incluir(BDados, Me)
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' Validates, then writes only when _registroFoiAlterado finds a difference from the stored
    ''' row, so saving an unchanged object costs a read but no update.
    ''' </summary>
    Friend Function _alterar()
        _alterar = Nothing
        Try
            _validar()
            Dim _iAutomacaoBomba As IAutomacaoBombaDAL
            _iAutomacaoBomba = FabricaDeDados.FabricarAutomacaoBombaDAL
            If _registroFoiAlterado() = True Then
                _iAutomacaoBomba._alterar(BDados, Me)
            End If
        Catch excecao As Exception
            Throw excecao
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the key pair only; the other field values play no part and are not validated.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim _iAutomacaoBomba As IAutomacaoBombaDAL
            _iAutomacaoBomba = FabricaDeDados.FabricarAutomacaoBombaDAL
            _iAutomacaoBomba._excluir(BDados, CdAutomacaoBomba, CdPessoaUsuaria)

        Catch excecao As Exception
            Throw excecao
        End Try

    End Sub

    ''' <summary>
    ''' Builds a copy of this object, reloads that copy from the database by the key pair, and
    ''' reports True when any compared field differs. If the row is missing, the copy keeps the
    ''' values it was cloned with, the comparison succeeds, and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        Dim _AutomacaoBomba As AutomacaoBombaBO
        ' Reloading a clone rather than this object keeps the caller's pending values intact while
        ' the stored values are fetched.
        _AutomacaoBomba = _clonarObjeto()
        _AutomacaoBomba._consultar()

        Dim objetosSaoIguais As Boolean

        objetosSaoIguais = _objetoEIgual(_AutomacaoBomba)

        Return Not (objetosSaoIguais)

    End Function

    ''' <summary>
    ''' Creates a new instance on the same connection and copies the persisted fields through their
    ''' setters; NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied, and the copy starts
    ''' dirty because its setters ran.
    ''' </summary>
    Friend Function _clonarObjeto() As AutomacaoBombaBO
        Dim _AutomacaoBomba As AutomacaoBombaBO = New AutomacaoBombaBO(BDados)
        With _AutomacaoBomba
            .CdAutomacaoBomba = Me.CdAutomacaoBomba
            .CdModeloAutomacaoBombas = Me.CdModeloAutomacaoBombas
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DtUltimoVerificacaoSemAbastecimento = Me.DtUltimoVerificacaoSemAbastecimento
            .IcBloquearBicoQuandoFecharCaixa = Me.IcBloquearBicoQuandoFecharCaixa
            .IcConfirmarPrecoNaAlteracao = Me.IcConfirmarPrecoNaAlteracao
            .IcGerarAbastecimentoDasDiferencasDeEncerrante = Me.IcGerarAbastecimentoDasDiferencasDeEncerrante
            .IcGerarErroNasDiferencasNegativasDeEncerrante = Me.IcGerarErroNasDiferencasNegativasDeEncerrante
            .IcSincronizado = Me.IcSincronizado
            .IcVerificarGabAntesFecharCaixa = Me.IcVerificarGabAntesFecharCaixa
            .NmComputadorAutomacao = Me.NmComputadorAutomacao
            .NoCompativelPreset = Me.NoCompativelPreset
            .NoContadorAutomacaoBombas = Me.NoContadorAutomacaoBombas
            .NoIP = Me.NoIP
            .NoModoEncontrarQuantidade = Me.NoModoEncontrarQuantidade
            .NoPortaAutomacao = Me.NoPortaAutomacao
            .QtAbastecimentosPerdidos = Me.QtAbastecimentosPerdidos
            .QtTempoVerificarAbastecimentosPerdidos = Me.QtTempoVerificarAbastecimentosPerdidos
            .IcExcluirCartaoFechamentoCaixa = Me.IcExcluirCartaoFechamentoCaixa
            .NoPorta = Me.NoPorta
        End With
        Return _AutomacaoBomba
    End Function

    ''' <summary>
    ''' Field-by-field equality over the same set that _clonarObjeto copies; NoCheckSum is not part
    ''' of it, so a differing version stamp alone does not make two objects unequal.
    ''' </summary>
    Friend Function _objetoEIgual(AutomacaoBombaBO As AutomacaoBombaBO) As Boolean
        'Compara todos os elementos do AutomacaoBomba passado como parametro, se algum deles possui valor diferente
        'retorna false.
        With AutomacaoBombaBO
            If Not .CdAutomacaoBomba = CdAutomacaoBomba Then Return False
            If Not .CdModeloAutomacaoBombas = CdModeloAutomacaoBombas Then Return False
            If Not .CdPessoaUsuaria = CdPessoaUsuaria Then Return False
            ' Date equality compares the full value; a column loaded as null compares equal to a
            ' Date that was never assigned.
            If Not .DtUltimoVerificacaoSemAbastecimento = DtUltimoVerificacaoSemAbastecimento Then Return False
            If Not .IcBloquearBicoQuandoFecharCaixa = IcBloquearBicoQuandoFecharCaixa Then Return False
            If Not .IcConfirmarPrecoNaAlteracao = IcConfirmarPrecoNaAlteracao Then Return False
            If Not .IcGerarAbastecimentoDasDiferencasDeEncerrante = IcGerarAbastecimentoDasDiferencasDeEncerrante Then Return False
            If Not .IcGerarErroNasDiferencasNegativasDeEncerrante = IcGerarErroNasDiferencasNegativasDeEncerrante Then Return False
            If Not .IcSincronizado = IcSincronizado Then Return False
            If Not .IcVerificarGabAntesFecharCaixa = IcVerificarGabAntesFecharCaixa Then Return False
            If Not .NmComputadorAutomacao = NmComputadorAutomacao Then Return False
            If Not .NoCompativelPreset = NoCompativelPreset Then Return False
            If Not .NoContadorAutomacaoBombas = NoContadorAutomacaoBombas Then Return False
            If Not .NoIP = NoIP Then Return False
            If Not .NoModoEncontrarQuantidade = NoModoEncontrarQuantidade Then Return False
            If Not .NoPortaAutomacao = NoPortaAutomacao Then Return False
            If Not .QtAbastecimentosPerdidos = QtAbastecimentosPerdidos Then Return False
            If Not .QtTempoVerificarAbastecimentosPerdidos = QtTempoVerificarAbastecimentosPerdidos Then Return False
            If Not .IcExcluirCartaoFechamentoCaixa = IcExcluirCartaoFechamentoCaixa Then Return False
            If Not .NoPorta = NoPorta Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' Asks the DAL for an identifier over this object's connection and returns it unchanged.
    ''' </summary>
    Private Function _consultarIdentificadorAutomacaoBomba(ByRef dal As IAutomacaoBombaDAL) As Integer
        With dal
            _consultarIdentificadorAutomacaoBomba = ._consultarIdentificador(BDados)
        End With
    End Function

    ''' <summary>
    ''' Returns a brand-new PerdaComunicacaoBicoBO on this connection on every call, so each caller
    ''' gets its own instance and no state carries over between calls.
    ''' </summary>
    Private Function _perdaComunicacaoBicoBO() As PerdaComunicacaoBicoBO
        _perdaComunicacaoBicoBO = New PerdaComunicacaoBicoBO(BDados)
        With _perdaComunicacaoBicoBO

        End With
    End Function

    ' Definição do evento
    Public Event Andamento(ByVal DsAndamento As String)

    ''' <summary>
    ''' Public entry point that opens the connection around the lookup and closes it in Finally, so
    ''' the connection is released whether the lookup succeeds or throws.
    ''' </summary>
    Public Function EmpresaUsuariaBO(Optional IcRefresh As Boolean = False) As EmpresaUsuariaBO
        Try
            BDados.AbrirConexao()
            Return _ObterEmpresaUsuariaBO(IcRefresh)
        Catch excecao As Exception
            Throw excecao
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Cached EmpresaUsuariaBO for the current CdPessoaUsuaria, created lazily by
    ''' _ObterEmpresaUsuariaBO and set back to Nothing when a load fails.
    ''' </summary>
    Friend _empresaUsuariaBO As EmpresaUsuariaBO
    ''' <summary>
    ''' Expects an already open connection, unlike EmpresaUsuariaBO. With IcRefresh False and a
    ''' cache already loaded for the same CdPessoaUsuaria it returns the cache without a query;
    ''' otherwise it sets the key and reloads.
    ''' </summary>
    Friend Function _ObterEmpresaUsuariaBO(Optional IcRefresh As Boolean = False) As EmpresaUsuariaBO

        If _empresaUsuariaBO Is Nothing Then
            _empresaUsuariaBO = New EmpresaUsuariaBO(BDados)
        End If

        ' A zero key is rejected before any query; the message names the missing code in the text
        ' it builds.
        If (CdPessoaUsuaria = 0) Then
            Dim noCodigosNaoFornecido As String = String.Empty
            If Me.CdPessoaUsuaria = 0 Then noCodigosNaoFornecido = "CdPessoaUsuaria"
            Throw New Exception(" 'Na AutomacaoBomba' quando foi pesquisar empresaUsuaria não foi informado o código " + noCodigosNaoFornecido)
        End If


        If IcRefresh = False Then
            ' A fresh EmpresaUsuariaBO has a CdPessoaUsuaria of its own, so this match is what
            ' decides whether the object was already loaded for this key; a key change forces a
            ' reload.
            If CdPessoaUsuaria = _empresaUsuariaBO.CdPessoaUsuaria Then
                Return _empresaUsuariaBO
            End If
        End If

        Try
            With _empresaUsuariaBO
                .CdPessoaUsuaria = CdPessoaUsuaria
                ._consultar()
            End With
        Catch exception As Exception
            ' Dropping the cache on failure means the next call builds a new object instead of
            ' returning one left partly loaded.
            _empresaUsuariaBO = Nothing
            Throw exception
        End Try

        Return _empresaUsuariaBO
    End Function


    ''' <summary>
    ''' Collects every failed rule into one list and throws a single ErroValidacaoException carrying
    ''' them all, so a caller sees, for example, both a missing CdPessoaUsuaria and a missing
    ''' CdAutomacaoBomba at once.
    ''' </summary>
    Private Sub _validar()
        Dim _iAutomacaoBomba As IAutomacaoBombaDAL
        _iAutomacaoBomba = FabricaDeDados.FabricarAutomacaoBombaDAL
        Dim erros As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = False

        ' Skipping happens after the DAL instance is built but before any query, so a
        ' synchronising save performs no checksum read at all.
        If Me.IcSincronizando Then Exit Sub


        If Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
            ' Optimistic-concurrency check: the stamp stored now must equal the one loaded by
            ' _consultar. If the row was loaded with stamp 5 and another save changed it to 6,
            ' this comparison fails and the update is refused until the object is reloaded.
            Dim noCheckSumDB As Integer = _iAutomacaoBomba._obterNoCheckSum(Me.BDados, Me.CdAutomacaoBomba, Me.CdPessoaUsuaria)
            If Not noCheckSumDB = Me.NoCheckSum Then
                erros.Add(New ExceptionValidacaoVO("CdAbastecimento", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If

        If Me.CdPessoaUsuaria = 0 Then
            erros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria na tabela AutomacaoBomba"))
            erro = True
        End If

        If Me.CdAutomacaoBomba = 0 Then
            erros.Add(New ExceptionValidacaoVO("CdAutomacaoBomba", "Obrigatório CdAutomacaoBomba na tabela AutomacaoBomba"))
            erro = True
        End If


        ' The message carries the CdAutomacaoBomba being saved; with a zero code it reads with 0
        ' in place of the code.
        If erro = True Then Throw New ErroValidacaoException(String.Format("Erro na validação da Automação Bomba {0}", Me.CdAutomacaoBomba.ToString), Nothing, erros)

    End Sub

    ''' <summary>
    ''' The parameter shadows the CdPessoaUsuaria property, so the query and each new record use the
    ''' value the caller passes rather than this object's own.
    ''' </summary>
    Private Sub _incluirPerdaComunicacaoBico(ByRef CdPessoaUsuaria As Integer)
        Dim _colecaoBico As New List(Of BicoBO)
        Dim _perdaComunicacao As PerdaComunicacaoBicoBO = _perdaComunicacaoBicoBO()
        ' The returned list is the set of bicos for which a loss record should be opened; an empty
        ' list ends the current episode.
        _colecaoBico = _perdaComunicacao.ConsultarIncluirPerdaDeComunicacao(BDados, CdPessoaUsuaria)

        If _colecaoBico.Count = 0 Then
            DtInicioOcorrenciaPerda = Nothing
        Else
            ' A Date field compared with Nothing tests for the default value, so the episode start
            ' is recorded on the first poll that finds bicos and kept on later polls.
            If Me.DtInicioOcorrenciaPerda = Nothing Then
                Me.DtInicioOcorrenciaPerda = Now
            End If
            ' Records are written only once the episode is at least 30 seconds old. Example: the
            ' first poll at t=0 records Now and exits, a poll at t=20 s exits, and a poll at t=31
            ' s writes one record per bico; Math.Abs keeps a clock moved backwards from counting
            ' as elapsed time.
            If Math.Abs(DateDiff(DateInterval.Second, Me.DtInicioOcorrenciaPerda, Now)) < 30 Then
                Exit Sub
            End If
            For Each itemColecao As BicoBO In _colecaoBico
                RaiseEvent Andamento("Incluindo perda de comumnicação para o bico :" & itemColecao.CdBico)
                ' Each iteration calls _perdaComunicacaoBicoBO again, so every bico gets its own
                ' new object and Limpar acts on that fresh instance.
                With _perdaComunicacaoBicoBO()
                    .Limpar()
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdBico = itemColecao.CdBico
                    ' A new record starts at registration step 1 and print step 0;
                    ' _fecharPerdaComunicacaoBico moves the registration step to 2 when
                    ' communication returns.
                    .NoAndamentoRegistro = 1
                    .NoAndamentoImpressao = 0
                    ' Every record in one pass shares the same start time, the moment the episode
                    ' was first detected, not the moment each record is written.
                    .DtInicioPerda = Me.DtInicioOcorrenciaPerda
                    'passado encerrantes pois são usados na impressão
                    .NoEncerrantePerda = itemColecao.NoUltEncerrante
                    .DefinirBDados(BDados)
                    ._incluir()
                End With
                RaiseEvent Andamento("Concluido perda de comumnicação para o bico :" & itemColecao.CdBico)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Closes each open loss record returned for the given CdPessoaUsuaria, which again shadows the
    ''' property: it reloads the bico, asks the hardware for its reading, then reloads the loss
    ''' record and saves it with the return time and reading.
    ''' </summary>
    Private Sub _fecharPerdaComunicacaoBico(ByRef CdPessoaUsuaria As Integer)
        Dim _colecaoPerdaComunicacaoBico As New List(Of PerdaComunicacaoBicoBO)
        Dim _perdaComunicacao As PerdaComunicacaoBicoBO = _perdaComunicacaoBicoBO()
        _colecaoPerdaComunicacaoBico = _perdaComunicacao.ConsultarFecharPerdaDeComunicacao(BDados, CdPessoaUsuaria)

        For Each itemColecao As PerdaComunicacaoBicoBO In _colecaoPerdaComunicacaoBico
            RaiseEvent Andamento("Incluindo fechamento de comumnicação para o bico :" & itemColecao.CdBico)
            With _bicoBO
                .Limpar()
                .CdPessoaUsuaria = CdPessoaUsuaria
                .CdBico = itemColecao.CdBico
                .DefinirBDados(BDados)
                ' Loading the bico by CdBico gives _lerEncerrante the stored details it needs to
                ' address the nozzle on the hardware.
                ._consultar()
            End With
            ' The ResultadoDecimalVO returned here is discarded; the closing reading below is
            ' taken from _bicoBO.NoUltEncerrante after this call.
            _lerEncerrante(_bicoBO)
            With _perdaComunicacaoBicoBO()
                .Limpar()
                .CdPessoaUsuaria = CdPessoaUsuaria
                .CdBico = itemColecao.CdBico
                .CdPerdaComunicacaoBico = itemColecao.CdPerdaComunicacaoBico
                .DefinirBDados(BDados)
                ' The stored record is reloaded by its CdPerdaComunicacaoBico before editing, so
                ' fields not set below keep their saved values when _alterar writes the record
                ' back.
                ._consultar()

                .NoAndamentoRegistro = 2
                .DtRetornoComunicacao = Now
                .NoEncerranteRetono = _bicoBO.NoUltEncerrante
                ' Only a print step of 5 is moved to 3; any other print step is saved as it was.
                If .NoAndamentoImpressao = 5 Then
                    .NoAndamentoImpressao = 3
                End If
                .DefinirBDados(BDados)
                ._alterar()
            End With
            RaiseEvent Andamento("Concluido fechamento de comumnicação para o bico :" & itemColecao.CdBico)
        Next

    End Sub


    ''' <summary>
    ''' Polls the hardware for bico statuses and writes each one through the bico DAL, matching
    ''' bicos by logical address under this object's CdPessoaUsuaria. The result is set to False and
    ''' never changed, so every normal return yields False.
    ''' </summary>
    Private Function _atualizarStatusDosBico(ByRef BDados As BancoDeDados) As Boolean

        Dim _iBicoDAL As IBicoDAL
        _iBicoDAL = FabricaDeDados.FabricarBicoDAL
        _atualizarStatusDosBico = False
        ' The hardware call sits outside the Try, so a failure building the driver or reading
        ' statuses propagates straight to the caller; a Nothing list means no updates are written.
        Dim _colecaoResultadoAtualizarStatusBico As List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico) = ObterHardware.ObterStatus(BDados)
        Try

            If Not (_colecaoResultadoAtualizarStatusBico Is Nothing) Then
                For Each resultadoAtualizarStatusBico As AutomacaoBombaBP.ResultadoAtualizarStatusBico In _colecaoResultadoAtualizarStatusBico
                    _iBicoDAL._atualizarStatusDoBico(BDados, CdPessoaUsuaria, resultadoAtualizarStatusBico.DeEnderecoLogicoBico, resultadoAtualizarStatusBico.DeStatus)
                Next resultadoAtualizarStatusBico
            End If

        Catch excecao As Exception
            Throw excecao
        End Try

    End Function

    ''' <summary>
    ''' Lazily builds the driver for the loaded model and caches it in _hardware; later changes to
    ''' CdModeloAutomacaoBombas do not replace a driver already built. Two enumeration values map to
    ''' the same Fusion class, and an unmatched model throws ErroGenericoException.
    ''' </summary>
    Private Function ObterHardware() As IAutomacaoHO

        If _hardware Is Nothing Then
            If Me.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.CBC04 Then 'CBC-04
                ' Each driver receives both the connection and this object, so it can read this
                ' configuration, such as port, IP or counters, when it talks to the device.
                _hardware = New AutomacaoCBC04(Me.BDados, Me)
            ElseIf Me.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.CBC06 Then 'CBC-06
                _hardware = New AutomacaoCBC06(Me.BDados, Me)
            ElseIf Me.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.CBC06Identifid Then 'CBC-06 IDENTIFID
                _hardware = New AutomacaoCBC06Identifid(BDados, Me)
            ElseIf Me.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.FusionUsandoDLLSemIdentifid Or Me.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.FusionUsandoDLLComIdentifid Then 'FUSION
                _hardware = New AutomacaoFusion(Me.BDados, Me)
            ElseIf Me.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.HorustechIdentifid Then 'Horustech
                _hardware = New AutomacaoHorustechIdentifid(Me.BDados, Me)
            ElseIf Me.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.HorustechTWC Then 'Horustech
                _hardware = New AutomacaoHorustechTWC(Me.BDados, Me)
            ElseIf Me.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.CESNA Then 'CESNA
                _hardware = New AutomacaoCESNAIdentifid(Me.BDados, Me)
            Else
                Throw New ErroGenericoException("Não foi implementado classe de hardware para o modelo de automação: " & Me.CdModeloAutomacaoBombas.ToString)
            End If
        End If

        Return _hardware
    End Function

    ''' <summary>
    ''' Opening and closing the port go straight to the driver with no IcAtivo check, since they
    ''' concern the whole automation rather than one bico.
    ''' </summary>
    Friend Function _abrirPorta() As Boolean
        Return ObterHardware().AbrirPorta()
    End Function

    Friend Function _fecharPorta() As Boolean
        Return ObterHardware().FecharPorta
    End Function

    ''' <summary>
    ''' The BDados and CdPessoaUsuaria parameters shadow the members of the same name and are passed
    ''' through to the driver as given.
    ''' </summary>
    Friend Function _obterAbastecimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, UsuarioVO As Comum.UsuarioVO) As AbastecimentoBO
        _obterAbastecimento = Nothing

        _obterAbastecimento = ObterHardware().ObterAbastecimento(BDados, CdPessoaUsuaria, UsuarioVO)

    End Function

    Friend Function _incrementarContadorNaAutomacao() As Comum.ResultadoIntegerVO
        Return ObterHardware().IncrementarContadorNaAutomacao
    End Function

    ''' <summary>
    ''' No IcAtivo check here, unlike the price and blocking operations, so the driver is asked for
    ''' a reading even for an inactive bico.
    ''' </summary>
    Friend Function _lerEncerrante(Bico As BicoBO) As Comum.ResultadoDecimalVO
        Return ObterHardware().LerEncerrante(Bico)
    End Function

    ''' <summary>
    ''' Inactive bicos never reach the hardware: the method returns a result whose NoResultado is 0,
    ''' so callers see a price of 0 rather than an error.
    ''' </summary>
    Friend Function _consultarPrecoDoBico(Bico As BicoBO) As Comum.ResultadoDecimalVO
        If Bico.IcAtivo = True Then
            Return ObterHardware().ConsultarPrecoDoBico(Bico)
        End If
        Dim _resultadoDecimalVO As Comum.ResultadoDecimalVO
        _resultadoDecimalVO = New Comum.ResultadoDecimalVO
        _resultadoDecimalVO.NoResultado = 0D
        Return _resultadoDecimalVO
    End Function


    ''' <summary>
    ''' For an inactive bico the price change is reported as successful without touching the device.
    ''' </summary>
    Friend Function _alterarPreco(Bico As BicoBO) As Comum.ResultadoBooleanVO
        If Bico.IcAtivo = True Then
            Return ObterHardware().AlterarPreco(Bico)
        End If
        Dim _resultadoDecimalVO As Comum.ResultadoBooleanVO
        _resultadoDecimalVO = New Comum.ResultadoBooleanVO
        _resultadoDecimalVO.IcResultado = True
        Return _resultadoDecimalVO
    End Function


    ''' <summary>
    ''' This overload gates on the logical address instead of IcAtivo: a bico whose
    ''' DeEnderecoLogicoBico is exactly "BI" gets an immediate success result, and every other bico
    ''' is authorised through the driver.
    ''' </summary>
    Friend Function _autorizarAbastecimento(Bico As BicoBO) As Comum.ResultadoBooleanVO

        If Not Bico.DeEnderecoLogicoBico = "BI" Then
            Return ObterHardware().AutorizarAbastecimento(Bico)
        End If
        Dim _resultadoBooleanVO As Comum.ResultadoBooleanVO
        _resultadoBooleanVO = New Comum.ResultadoBooleanVO
        _resultadoBooleanVO.IcResultado = True
        Return _resultadoBooleanVO
    End Function

    ''' <summary>
    ''' The value-limited overload gates on IcAtivo like the other per-bico operations, passing
    ''' VlAbastecimento to the driver only for active bicos.
    ''' </summary>
    Friend Function _autorizarAbastecimento(Bico As BicoBO, VlAbastecimento As Decimal) As Comum.ResultadoBooleanVO
        If Bico.IcAtivo = True Then
            Return ObterHardware().AutorizarAbastecimento(Bico, VlAbastecimento)
        End If

        Dim _resultadoDecimalVO As Comum.ResultadoBooleanVO

        _resultadoDecimalVO = New Comum.ResultadoBooleanVO
        _resultadoDecimalVO.IcResultado = True
        Return _resultadoDecimalVO

    End Function

    ''' <summary>
    ''' Blocking, unblocking, stopping and releasing all follow the same rule: active bicos go to
    ''' the driver, inactive ones get a success result without any hardware call.
    ''' </summary>
    Friend Function _bloquearBico(Bico As BicoBO) As Comum.ResultadoBooleanVO
        If Bico.IcAtivo = True Then
            Return ObterHardware().BloquearBico(Bico)
        End If
        Dim _resultadoDecimalVO As Comum.ResultadoBooleanVO
        _resultadoDecimalVO = New Comum.ResultadoBooleanVO
        _resultadoDecimalVO.IcResultado = True
        Return _resultadoDecimalVO
    End Function

    Friend Function _desbloquearBico(Bico As BicoBO) As Comum.ResultadoBooleanVO
        If Bico.IcAtivo = True Then
            ' Unblocking calls the driver's LiberarBico, the same driver call _liberarBico makes.
            Return ObterHardware().LiberarBico(Bico)
        End If
        Dim _resultadoDecimalVO As Comum.ResultadoBooleanVO
        _resultadoDecimalVO = New Comum.ResultadoBooleanVO
        _resultadoDecimalVO.IcResultado = True
        Return _resultadoDecimalVO
    End Function


    Friend Function _pararBico(Bico As BicoBO) As Comum.ResultadoBooleanVO
        If Bico.IcAtivo = True Then
            Return ObterHardware().PararBico(Bico)
        End If
        Dim _resultadoDecimalVO As Comum.ResultadoBooleanVO
        _resultadoDecimalVO = New Comum.ResultadoBooleanVO
        _resultadoDecimalVO.IcResultado = True
        Return _resultadoDecimalVO
    End Function


    Friend Function _liberarBico(Bico As BicoBO) As Comum.ResultadoBooleanVO
        If Bico.IcAtivo = True Then
            Return ObterHardware().LiberarBico(Bico)
        End If
        Dim _resultadoDecimalVO As Comum.ResultadoBooleanVO
        _resultadoDecimalVO = New Comum.ResultadoBooleanVO
        _resultadoDecimalVO.IcResultado = True
        Return _resultadoDecimalVO

    End Function

    ''' <summary>
    ''' Sends the date-and-time update to the driver with no model check.
    ''' </summary>
    Friend Function _alterarDataEHora() As Comum.ResultadoBooleanVO
        Return ObterHardware().AlterarDataEHora
    End Function

    ''' <summary>
    ''' Friend wrapper that exposes the private status refresh with the caller's connection.
    ''' </summary>
    Friend Function _atualizarStatus(ByRef BDados As BancoDeDados) As Boolean
        Return _atualizarStatusDosBico(BDados)
    End Function

    ''' <summary>
    ''' The guard passes only for models named in the condition. For any other model every &lt;&gt;
    ''' test is True, the AndAlso chain is True, Not makes it False and the CESNA test is False, so
    ''' it throws; for one of the four listed models the Not turns True, and CESNA passes through
    ''' the OrElse arm.
    ''' </summary>
    Friend Function _incluirIdentificadorDeFrentista(CartaoRFId As CartaoRfIdBO) As Comum.ResultadoIntegerVO
        If Not ((Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.CBC06Identifid) AndAlso (Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.FusionUsandoDLLComIdentifid) AndAlso (Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.HorustechIdentifid) AndAlso (Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.HorustechTWC)) OrElse Me.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.CESNA Then
            Return ObterHardware().IncluirIdentificadorDeFrentista(CartaoRFId)
        Else
            Throw New Exception("Este modelo de automação não tem Identificador : " & Me.CdModeloAutomacaoBombas)
        End If

    End Function


    ''' <summary>
    ''' Uses the same model guard as _incluirIdentificadorDeFrentista, so the same set of models can
    ''' add and remove identifiers.
    ''' </summary>
    Friend Function _excluirIdentificadorDeFrentista(CartaoRFId As CartaoRfIdBO) As Comum.ResultadoBooleanVO
        If Not ((Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.CBC06Identifid) AndAlso (Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.FusionUsandoDLLComIdentifid) AndAlso (Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.HorustechIdentifid) AndAlso (Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.HorustechTWC)) OrElse Me.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.CESNA Then
            Return ObterHardware().ExcluirIdentificadorDeFrentista(CartaoRFId)
        Else
            Throw New Exception("Este modelo de automação não tem Identificador : " & Me.CdModeloAutomacaoBombas)
        End If

    End Function

    ''' <summary>
    ''' Clears every identifier through the driver under the same model guard; other models throw
    ''' before the driver is built.
    ''' </summary>
    Friend Function _limparTodosIdentificadoresDeFrentista() As Comum.ResultadoBooleanVO
        If Not ((Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.CBC06Identifid) AndAlso (Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.FusionUsandoDLLComIdentifid) AndAlso (Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.HorustechIdentifid) AndAlso (Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.HorustechTWC)) OrElse Me.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.CESNA Then
            Return ObterHardware().LimparTodosIdentificadoresDeFrentista()
        Else
            Throw New Exception("Este modelo de automação não tem Identificador : " & Me.CdModeloAutomacaoBombas)
        End If

    End Function

    ''' <summary>
    ''' Friend wrapper that starts or advances loss tracking for the given user code; it must be
    ''' called repeatedly, since records are written only after the 30-second delay.
    ''' </summary>
    Friend Sub _incluirPerdaComunicacao(ByRef CdPessoaUsuaria As Integer)
        _incluirPerdaComunicacaoBico(CdPessoaUsuaria)
    End Sub

    ''' <summary>
    ''' Friend wrapper that closes the open loss records for the given user code.
    ''' </summary>
    Friend Sub _fecharPerdaComunicacao(ByRef CdPessoaUsuaria As Integer)
        _fecharPerdaComunicacaoBico(CdPessoaUsuaria)
    End Sub

    ''' <summary>
    ''' Passes the given object, not necessarily this one, to the DAL over this object's connection
    ''' and returns the DAL's text unchanged.
    ''' </summary>
    Friend Function _obterComputadorDaAutomacao(ByRef AutomacaoBombaBO As AutomacaoBombaBO) As String
        Dim _iAutomacaoBomba As IAutomacaoBombaDAL
        _iAutomacaoBomba = FabricaDeDados.FabricarAutomacaoBombaDAL

        With _iAutomacaoBomba
            Return ._obterComputadorDaAutomacao(BDados, AutomacaoBombaBO)
        End With
    End Function
    ''' <summary>
    ''' Sensor control follows the per-bico rule: active bicos go to the driver, inactive ones
    ''' return success without any device call.
    ''' </summary>
    Friend Function _desabilitaSensorDeIdentificacao(Bico As BicoBO) As Comum.ResultadoBooleanVO
        If Bico.IcAtivo = True Then
            Return ObterHardware().DesabilitaSensorDeIdentificacao(Bico)
        End If
        Dim _resultadoDecimalVO As Comum.ResultadoBooleanVO
        _resultadoDecimalVO = New Comum.ResultadoBooleanVO
        _resultadoDecimalVO.IcResultado = True
        Return _resultadoDecimalVO
    End Function
    Friend Function _habilitaSensorDeIdentificao(Bico As BicoBO) As Comum.ResultadoBooleanVO
        If Bico.IcAtivo = True Then
            Return ObterHardware().HabilitaSensorDeIdentificao(Bico)
        End If
        Dim _resultadoDecimalVO As Comum.ResultadoBooleanVO
        _resultadoDecimalVO = New Comum.ResultadoBooleanVO
        _resultadoDecimalVO.IcResultado = True
        Return _resultadoDecimalVO
    End Function

    ''' <summary>
    ''' Lista-negra operations share the identificador model guard, so they are available to exactly
    ''' the same models and throw for all others.
    ''' </summary>
    Friend Function _incluirIdentificadorNaListaNegra(CartaoRfIdBO As CartaoRfIdBO) As Comum.ResultadoBooleanVO
        If Not ((Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.CBC06Identifid) AndAlso (Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.FusionUsandoDLLComIdentifid) AndAlso (Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.HorustechIdentifid) AndAlso (Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.HorustechTWC)) OrElse Me.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.CESNA Then
            Return ObterHardware().IncluirIdentificadorNaListaNegra(CartaoRfIdBO)
        Else
            Throw New Exception("Este modelo de automação não tem Identificador : " & Me.CdModeloAutomacaoBombas)
        End If

    End Function
    Friend Function _excluirIdentificadorDaListaNegra(CartaoRfIdBO As CartaoRfIdBO) As Comum.ResultadoBooleanVO
        If Not ((Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.CBC06Identifid) AndAlso (Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.FusionUsandoDLLComIdentifid) AndAlso (Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.HorustechIdentifid) AndAlso (Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.HorustechTWC)) OrElse Me.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.CESNA Then
            Return ObterHardware().ExcluirIdentificadorDaListaNegra(CartaoRfIdBO)
        Else
            Throw New Exception("Este modelo de automação não tem Identificador : " & Me.CdModeloAutomacaoBombas)
        End If
    End Function
    Friend Function _limparListaNegra() As Comum.ResultadoBooleanVO
        If Not ((Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.CBC06Identifid) AndAlso (Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.FusionUsandoDLLComIdentifid) AndAlso (Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.HorustechIdentifid) AndAlso (Me.CdModeloAutomacaoBombas <> Enumerador.ModeloAutomacaoBombas.HorustechTWC)) OrElse Me.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.CESNA Then
            Return ObterHardware().LimparListaNegra()
        Else
            Throw New Exception("Este modelo de automação não tem Identificador : " & Me.CdModeloAutomacaoBombas)
        End If
    End Function

    ''' <summary>
    ''' Driver built on first use by ObterHardware and kept for the object's lifetime; it is Nothing
    ''' until then and Limpar does not reset it.
    ''' </summary>
    Private _hardware As IAutomacaoHO

End Class
