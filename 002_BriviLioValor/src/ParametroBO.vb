' Holds a database's parameter record in memory and moves it to and from storage through an
' IParametroDAL obtained from FabricaDeDados. _consultar fills the properties from the first row
' of the reader the DAL returns. _salvar chooses insert or update from NoEdicaoObjeto, and asks
' the DAL whether the record exists when neither is set. An update is sent only when a copy
' reloaded from the database differs from the current values, and _validar rejects an edit whose
' NoCheckSum no longer matches the stored one. Each persisted setter raises a shared dirty flag
' only on a real change; FoiAtualizado reports that flag and _consultar clears it.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.DAL.DAO
Imports BriviLio.Valor.Controlador

''' <summary>
''' Every data access goes through a DAL created on demand from FabricaDeDados and receives the
''' BancoDeDados held in _BDados, so that handle must be set before any load or save is called.
''' </summary>
Public Class ParametroBO
    ''' <summary>
    ''' Persisted values: each one is read in _consultar, copied in _clonarObjeto and compared in
    ''' _objetoEIgual, so a new column has to be added in all three places and in Limpar.
    ''' </summary>
    Private _icUtilizaSinconizacaoDoBancoDeDados As Boolean
    Private _noBD As Integer
    Private _noUltimaAtualizacao As Integer
    Private _noUltimaAtualizacaoEnviada As Integer
    Private _noUltimaAtualizacaoRecebida As Integer
    Private _noUltimaCorrecaoAplicada As Integer
    Private _noUltimaExclusaoLidaLocalProcessadaServidor As Integer
    Private _noUltimaExclusaoLidaServidorProcessadaLocal As Integer
    Private _noVersaoBD As Integer
    Private _noVersaoMinimaNfe As Integer
    Private _noVersaoMinimaPermitidaPDV As Integer
    Private _noVersaoMinimaPermitidaRetFiscal As Integer
    Private _noVersaoMinimaPermitidaRetGerencial As Integer
    Private _noVersaoMinimaPermitidaSincronizador As Integer
    Private _noVersaoMinimaPermitidaPDV5 As Integer
    Private _noVersaoMinimaPermitidaRetGerencial5 As Integer
    Private _icPermitirSomenteCaixaSequencial1 As Boolean
    Private _icUtilizaGatecash As Boolean
    Private _noVersaoMinimaPermitidaGAB As Integer
    Private _icUtilizaSincronizacaoAdministradoraFidelidade As Boolean


    ''' <summary>
    ''' Stored checksum of the record as loaded; _validar compares it with the database before an
    ''' edit, and it is neither cloned nor compared, so changing it alone never triggers an update.
    ''' </summary>
    Dim _noCheckSum As Integer
    ''' <summary>
    ''' Decides in _salvar whether to insert or update, and in _validar whether the checksum check
    ''' runs.
    ''' </summary>
    Dim _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once and no checksum check is made.
    ''' </summary>
    Dim _icSincronizando As Boolean
    ''' <summary>
    ''' Database handle passed to every DAL call; the constructor or DefinirBDados replaces it.
    ''' </summary>
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag raised by the persisted setters on a real change and cleared at the end of
    ''' _consultar.
    ''' </summary>
    Dim _icFoiAtualizado As Boolean = False
    Dim _idConexaoCarregada As Integer

    ''' <summary>
    ''' Friend, so instances are created within this assembly; the ByRef parameter is only stored,
    ''' and the caller's variable is never reassigned.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region "Propriedades"

    Public Property IcUtilizaSinconizacaoDoBancoDeDados() As Boolean
        Get
            Return _icUtilizaSinconizacaoDoBancoDeDados
        End Get
        Set(ByVal Value As Boolean)
            ' VB evaluates this as (field = Value) = False, so the field is written and the dirty
            ' flag raised only when the value differs; for example, setting True over True leaves
            ' _icFoiAtualizado as it was. Every persisted property below uses the same test.
            If _icUtilizaSinconizacaoDoBancoDeDados = Value = False Then
                _icUtilizaSinconizacaoDoBancoDeDados = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBD() As Integer
        Get
            Return _noBD
        End Get
        Set(ByVal Value As Integer)
            If _noBD = Value = False Then
                _noBD = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoUltimaAtualizacao() As Integer
        Get
            Return _noUltimaAtualizacao
        End Get
        Set(ByVal Value As Integer)
            If _noUltimaAtualizacao = Value = False Then
                _noUltimaAtualizacao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoUltimaAtualizacaoEnviada() As Integer
        Get
            Return _noUltimaAtualizacaoEnviada
        End Get
        Set(ByVal Value As Integer)
            If _noUltimaAtualizacaoEnviada = Value = False Then
                _noUltimaAtualizacaoEnviada = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoUltimaAtualizacaoRecebida() As Integer
        Get
            Return _noUltimaAtualizacaoRecebida
        End Get
        Set(ByVal Value As Integer)
            If _noUltimaAtualizacaoRecebida = Value = False Then
                _noUltimaAtualizacaoRecebida = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoUltimaCorrecaoAplicada() As Integer
        Get
            Return _noUltimaCorrecaoAplicada
        End Get
        Set(ByVal Value As Integer)
            If _noUltimaCorrecaoAplicada = Value = False Then
                _noUltimaCorrecaoAplicada = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoUltimaExclusaoLidaLocalProcessadaServidor() As Integer
        Get
            Return _noUltimaExclusaoLidaLocalProcessadaServidor
        End Get
        Set(ByVal Value As Integer)
            If _noUltimaExclusaoLidaLocalProcessadaServidor = Value = False Then
                _noUltimaExclusaoLidaLocalProcessadaServidor = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoUltimaExclusaoLidaServidorProcessadaLocal() As Integer
        Get
            Return _noUltimaExclusaoLidaServidorProcessadaLocal
        End Get
        Set(ByVal Value As Integer)
            If _noUltimaExclusaoLidaServidorProcessadaLocal = Value = False Then
                _noUltimaExclusaoLidaServidorProcessadaLocal = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoVersaoBD() As Integer
        Get
            Return _noVersaoBD
        End Get
        Set(ByVal Value As Integer)
            If _noVersaoBD = Value = False Then
                _noVersaoBD = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoVersaoMinimaNfe() As Integer
        Get
            Return _noVersaoMinimaNfe
        End Get
        Set(ByVal Value As Integer)
            If _noVersaoMinimaNfe = Value = False Then
                _noVersaoMinimaNfe = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoVersaoMinimaPermitidaPDV() As Integer
        Get
            Return _noVersaoMinimaPermitidaPDV
        End Get
        Set(ByVal Value As Integer)
            If _noVersaoMinimaPermitidaPDV = Value = False Then
                _noVersaoMinimaPermitidaPDV = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoVersaoMinimaPermitidaRetFiscal() As Integer
        Get
            Return _noVersaoMinimaPermitidaRetFiscal
        End Get
        Set(ByVal Value As Integer)
            If _noVersaoMinimaPermitidaRetFiscal = Value = False Then
                _noVersaoMinimaPermitidaRetFiscal = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoVersaoMinimaPermitidaRetGerencial() As Integer
        Get
            Return _noVersaoMinimaPermitidaRetGerencial
        End Get
        Set(ByVal Value As Integer)
            If _noVersaoMinimaPermitidaRetGerencial = Value = False Then
                _noVersaoMinimaPermitidaRetGerencial = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoVersaoMinimaPermitidaSincronizador() As Integer
        Get
            Return _noVersaoMinimaPermitidaSincronizador
        End Get
        Set(ByVal Value As Integer)
            If _noVersaoMinimaPermitidaSincronizador = Value = False Then
                _noVersaoMinimaPermitidaSincronizador = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoVersaoMinimaPermitidaPDV5() As Integer
        Get
            Return _noVersaoMinimaPermitidaPDV5
        End Get
        Set(ByVal Value As Integer)
            If _noVersaoMinimaPermitidaPDV5 = Value = False Then
                _noVersaoMinimaPermitidaPDV5 = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoVersaoMinimaPermitidaRetGerencial5() As Integer
        Get
            Return _noVersaoMinimaPermitidaRetGerencial5
        End Get
        Set(ByVal Value As Integer)
            If _noVersaoMinimaPermitidaRetGerencial5 = Value = False Then
                _noVersaoMinimaPermitidaRetGerencial5 = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcPermitirSomenteCaixaSequencial1() As Boolean
        Get
            Return _icPermitirSomenteCaixaSequencial1
        End Get
        Set(ByVal Value As Boolean)
            If _icPermitirSomenteCaixaSequencial1 = Value = False Then
                _icPermitirSomenteCaixaSequencial1 = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same change test as the properties above, in auto-style syntax with a lowercase parameter
    ''' name.
    ''' </summary>
    Public Property IcUtilizaGatecash As Boolean
        Get
            Return _icUtilizaGatecash
        End Get
        Set(value As Boolean)
            If _icUtilizaGatecash = value = False Then
                _icUtilizaGatecash = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property noVersaoMinimaPermitidaGAB As Integer
        Get
            Return _noVersaoMinimaPermitidaGAB
        End Get
        Set(value As Integer)
            If _noVersaoMinimaPermitidaGAB = value = False Then
                _noVersaoMinimaPermitidaGAB = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcUtilizaSincronizacaoAdministradoraFidelidade As Boolean
        Get
            Return _icUtilizaSincronizacaoAdministradoraFidelidade
        End Get
        Set(value As Boolean)
            If _icUtilizaSincronizacaoAdministradoraFidelidade = value = False Then
                _icUtilizaSincronizacaoAdministradoraFidelidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the persisted properties, this setter always writes and never touches the dirty flag.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Read by _salvar and _validar; nothing in this class sets it, so the caller decides the edit
    ''' kind.
    ''' </summary>
    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this skips all of _validar, including the stale-checksum check.
    ''' </summary>
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only here; DefinirBDados is the way to swap the handle after construction.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Resets every persisted value and the checksum to their defaults (False or 0) by assigning
    ''' Nothing. It leaves the edit kind, the sync flag, the database handle and the dirty flag
    ''' unchanged.
    ''' </summary>
    Public Sub Limpar()
        _icUtilizaSinconizacaoDoBancoDeDados = Nothing
        _noBD = Nothing
        _noUltimaAtualizacao = Nothing
        _noUltimaAtualizacaoEnviada = Nothing
        _noUltimaAtualizacaoRecebida = Nothing
        _noUltimaCorrecaoAplicada = Nothing
        _noUltimaExclusaoLidaLocalProcessadaServidor = Nothing
        _noUltimaExclusaoLidaServidorProcessadaLocal = Nothing
        _noVersaoBD = Nothing
        _noVersaoMinimaNfe = Nothing
        _noVersaoMinimaPermitidaPDV = Nothing
        _noVersaoMinimaPermitidaRetFiscal = Nothing
        _noVersaoMinimaPermitidaRetGerencial = Nothing
        _noVersaoMinimaPermitidaSincronizador = Nothing
        _noVersaoMinimaPermitidaPDV5 = Nothing
        _noVersaoMinimaPermitidaRetGerencial5 = Nothing
        _icPermitirSomenteCaixaSequencial1 = Nothing
        _icUtilizaGatecash = Nothing
        _noVersaoMinimaPermitidaGAB = Nothing
        _icUtilizaSincronizacaoAdministradoraFidelidade = Nothing


        ' The checksum is cleared as well, so an Alteracao save after Limpar fails _validar unless
        ' the stored checksum is also 0.
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' Reports whether any persisted setter changed a value since the last _consultar; Limpar does
    ''' not reset it.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        FoiAtualizado = _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Later DAL calls, including the reload inside _registroFoiAlterado, use the new handle.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads the record from the first row of the reader returned by the DAL. The values are
    ''' assigned through the properties, so changes raise the dirty flag while loading, and the flag
    ''' is then cleared.
    ''' </summary>
    Friend Sub _consultar()
        Dim dal As IParametroDAL = FabricaDeDados.FabricarParametroDAL
        Dim dr As System.Data.Common.DbDataReader = Nothing

        Try

            'Consulta um Parametro
            dr = dal._consultar(BDados)

            ' Only the first row is read; when the reader is empty, every property keeps its
            ' previous value.
            If dr.Read Then

                ' A DBNull column becomes False or 0 rather than failing CBool/CInt; the same
                ' pattern applies to every column below.
                If Not dr("Ic_UtilizaSinconizacaoDoBancoDeDados") Is DBNull.Value Then
                    Me.IcUtilizaSinconizacaoDoBancoDeDados = CBool(dr("Ic_UtilizaSinconizacaoDoBancoDeDados"))
                Else
                    Me.IcUtilizaSinconizacaoDoBancoDeDados = False
                End If

                If Not dr("No_BD") Is DBNull.Value Then
                    Me.NoBD = CInt(dr("No_BD"))
                Else
                    Me.NoBD = 0
                End If

                If Not dr("No_UltimaAtualizacao") Is DBNull.Value Then
                    Me.NoUltimaAtualizacao = CInt(dr("No_UltimaAtualizacao"))
                Else
                    Me.NoUltimaAtualizacao = 0
                End If

                If Not dr("No_UltimaAtualizacaoEnviada") Is DBNull.Value Then
                    Me.NoUltimaAtualizacaoEnviada = CInt(dr("No_UltimaAtualizacaoEnviada"))
                Else
                    Me.NoUltimaAtualizacaoEnviada = 0
                End If

                If Not dr("No_UltimaAtualizacaoRecebida") Is DBNull.Value Then
                    Me.NoUltimaAtualizacaoRecebida = CInt(dr("No_UltimaAtualizacaoRecebida"))
                Else
                    Me.NoUltimaAtualizacaoRecebida = 0
                End If

                If Not dr("No_UltimaCorrecaoAplicada") Is DBNull.Value Then
                    Me.NoUltimaCorrecaoAplicada = CInt(dr("No_UltimaCorrecaoAplicada"))
                Else
                    Me.NoUltimaCorrecaoAplicada = 0
                End If

                If Not dr("No_UltimaExclusaoLidaLocalProcessadaServidor") Is DBNull.Value Then
                    Me.NoUltimaExclusaoLidaLocalProcessadaServidor = CInt(dr("No_UltimaExclusaoLidaLocalProcessadaServidor"))
                Else
                    Me.NoUltimaExclusaoLidaLocalProcessadaServidor = 0
                End If

                If Not dr("No_UltimaExclusaoLidaServidorProcessadaLocal") Is DBNull.Value Then
                    Me.NoUltimaExclusaoLidaServidorProcessadaLocal = CInt(dr("No_UltimaExclusaoLidaServidorProcessadaLocal"))
                Else
                    Me.NoUltimaExclusaoLidaServidorProcessadaLocal = 0
                End If

                If Not dr("No_VersaoBD") Is DBNull.Value Then
                    Me.NoVersaoBD = CInt(dr("No_VersaoBD"))
                Else
                    Me.NoVersaoBD = 0
                End If

                If Not dr("No_VersaoMinimaNfe") Is DBNull.Value Then
                    Me.NoVersaoMinimaNfe = CInt(dr("No_VersaoMinimaNfe"))
                Else
                    Me.NoVersaoMinimaNfe = 0
                End If

                If Not dr("No_VersaoMinimaPermitidaPDV") Is DBNull.Value Then
                    Me.NoVersaoMinimaPermitidaPDV = CInt(dr("No_VersaoMinimaPermitidaPDV"))
                Else
                    Me.NoVersaoMinimaPermitidaPDV = 0
                End If

                If Not dr("No_VersaoMinimaPermitidaRetFiscal") Is DBNull.Value Then
                    Me.NoVersaoMinimaPermitidaRetFiscal = CInt(dr("No_VersaoMinimaPermitidaRetFiscal"))
                Else
                    Me.NoVersaoMinimaPermitidaRetFiscal = 0
                End If

                If Not dr("No_VersaoMinimaPermitidaRetGerencial") Is DBNull.Value Then
                    Me.NoVersaoMinimaPermitidaRetGerencial = CInt(dr("No_VersaoMinimaPermitidaRetGerencial"))
                Else
                    Me.NoVersaoMinimaPermitidaRetGerencial = 0
                End If

                If Not dr("No_VersaoMinimaPermitidaSincronizador") Is DBNull.Value Then
                    Me.NoVersaoMinimaPermitidaSincronizador = CInt(dr("No_VersaoMinimaPermitidaSincronizador"))
                Else
                    Me.NoVersaoMinimaPermitidaSincronizador = 0
                End If

                If Not dr("No_VersaoMinimaPermitidaPDV5") Is DBNull.Value Then
                    Me.NoVersaoMinimaPermitidaPDV5 = CInt(dr("No_VersaoMinimaPermitidaPDV5"))
                Else
                    Me.NoVersaoMinimaPermitidaPDV5 = 0
                End If

                If Not dr("No_VersaoMinimaPermitidaRetGerencial5") Is DBNull.Value Then
                    Me.NoVersaoMinimaPermitidaRetGerencial5 = CInt(dr("No_VersaoMinimaPermitidaRetGerencial5"))
                Else
                    Me.NoVersaoMinimaPermitidaRetGerencial5 = 0
                End If

                If Not dr("Ic_PermitirSomenteCaixaSequencial1") Is DBNull.Value Then
                    Me.IcPermitirSomenteCaixaSequencial1 = CBool(dr("Ic_PermitirSomenteCaixaSequencial1"))
                Else
                    Me.IcPermitirSomenteCaixaSequencial1 = False
                End If

                If Not dr("Ic_UtilizaGatecash") Is DBNull.Value Then
                    Me.IcUtilizaGatecash = CBool(dr("Ic_UtilizaGatecash"))
                Else
                    Me.IcUtilizaGatecash = False
                End If

                If Not dr("No_VersaoMinimaPermitidaGAB") Is DBNull.Value Then
                    Me.noVersaoMinimaPermitidaGAB = CInt(dr("No_VersaoMinimaPermitidaGAB"))
                Else
                    Me.noVersaoMinimaPermitidaGAB = 0
                End If

                If Not dr("Ic_UtilizaSincronizacaoAdministradoraFidelidade") Is DBNull.Value Then
                    Me.IcUtilizaSincronizacaoAdministradoraFidelidade = CBool(dr("Ic_UtilizaSincronizacaoAdministradoraFidelidade"))
                Else
                    Me.IcUtilizaSincronizacaoAdministradoraFidelidade = False
                End If


                ' The checksum is loaded here so that a later Alteracao save can prove the record
                ' has not changed in the database since.
                If Not dr("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CInt(dr("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If

            End If
            ' Runs whether or not a row was found, so after a load FoiAtualizado returns False
            ' even though the setters above may have raised the flag.
            _icFoiAtualizado = False
        Catch e As Exception
            Throw e
        Finally
            ' dr starts as Nothing, so this check also covers a failure in the DAL call before any
            ' reader was assigned.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Routes a save to _incluir or _alterar; any exception from either is passed on to the caller.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
                _alterar()
            Else
                ' When the edit kind is neither Inclusao nor Alteracao, the database decides. In
                ' that case _validar skips the checksum check, because it runs only for Alteracao.
                Dim dal As IParametroDAL = FabricaDeDados.FabricarParametroDAL
                'se não tiver definido verifica no banco
                If dal._existe(BDados) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch e As Exception
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' Validates and then hands the whole object to the DAL for insertion; the dirty flag and the
    ''' edit kind are not changed afterwards.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try

            Dim dal As IParametroDAL = FabricaDeDados.FabricarParametroDAL
            'Valida o Parametro
            _validar()


            ' Inserts without comparing against the database, unlike _alterar.
            dal._incluir(Me.BDados, Me)

        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Validates, then writes through the DAL only if the values differ from what is stored, so a
    ''' save with unchanged values performs no write.
    ''' </summary>
    Friend Function _alterar()
        Try
            'valida o objeto
            _validar()

            Dim dal As IParametroDAL = FabricaDeDados.FabricarParametroDAL
            ' This reload runs after _validar, so a stale checksum has already raised an error
            ' before any comparison.
            If _registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
            End If

        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Deletes the record through the DAL without validation or checks; the in-memory values are
    ''' left as they are.
    ''' </summary>
    Friend Sub _excluir()
        Try

            Dim dal As IParametroDAL = FabricaDeDados.FabricarParametroDAL
            'Exclui o registro
            dal._excluir(Me.BDados)

        Catch e As Exception
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' Compares the current values with a freshly loaded copy. For example, if NoVersaoBD is 12
    ''' here and 11 in the database, the reloaded clone holds 11, _objetoEIgual returns False and
    ''' this returns True.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        ' The clone starts from the current values and shares the same BDados, so if the database
        ' has no row, _consultar leaves them unchanged and the result is False.
        Dim ParametroBOClone As ParametroBO = _clonarObjeto()
        ParametroBOClone._consultar()
        Return Not Me._objetoEIgual(ParametroBOClone)

    End Function

    ''' <summary>
    ''' Builds a new instance on the same database handle with the persisted values copied through
    ''' the setters; NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As ParametroBO
        Dim _objeto As New ParametroBO(BDados)
        With _objeto

            .IcUtilizaSinconizacaoDoBancoDeDados = Me.IcUtilizaSinconizacaoDoBancoDeDados
            .NoBD = Me.NoBD
            .NoUltimaAtualizacao = Me.NoUltimaAtualizacao
            .NoUltimaAtualizacaoEnviada = Me.NoUltimaAtualizacaoEnviada
            .NoUltimaAtualizacaoRecebida = Me.NoUltimaAtualizacaoRecebida
            .NoUltimaCorrecaoAplicada = Me.NoUltimaCorrecaoAplicada
            .NoUltimaExclusaoLidaLocalProcessadaServidor = Me.NoUltimaExclusaoLidaLocalProcessadaServidor
            .NoUltimaExclusaoLidaServidorProcessadaLocal = Me.NoUltimaExclusaoLidaServidorProcessadaLocal
            .NoVersaoBD = Me.NoVersaoBD
            .NoVersaoMinimaNfe = Me.NoVersaoMinimaNfe
            .NoVersaoMinimaPermitidaPDV = Me.NoVersaoMinimaPermitidaPDV
            .NoVersaoMinimaPermitidaRetFiscal = Me.NoVersaoMinimaPermitidaRetFiscal
            .NoVersaoMinimaPermitidaRetGerencial = Me.NoVersaoMinimaPermitidaRetGerencial
            .NoVersaoMinimaPermitidaSincronizador = Me.NoVersaoMinimaPermitidaSincronizador
            .NoVersaoMinimaPermitidaPDV5 = Me.NoVersaoMinimaPermitidaPDV5
            .NoVersaoMinimaPermitidaRetGerencial5 = Me.NoVersaoMinimaPermitidaRetGerencial5
            .IcPermitirSomenteCaixaSequencial1 = Me.IcPermitirSomenteCaixaSequencial1
            .IcUtilizaGatecash = Me.IcUtilizaGatecash
            .noVersaoMinimaPermitidaGAB = Me.noVersaoMinimaPermitidaGAB
            .IcUtilizaSincronizacaoAdministradoraFidelidade = Me.IcUtilizaSincronizacaoAdministradoraFidelidade
        End With
        Return _objeto
    End Function

    ''' <summary>
    ''' Field-by-field comparison of the persisted values that returns False on the first
    ''' difference; NoCheckSum and the state flags are deliberately outside the comparison.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ParametroBO As ParametroBO) As Boolean
        With ParametroBO
            If .IcUtilizaSinconizacaoDoBancoDeDados <> Me.IcUtilizaSinconizacaoDoBancoDeDados Then _
                Return False
            If .NoBD <> Me.NoBD Then _
                Return False
            If .NoUltimaAtualizacao <> Me.NoUltimaAtualizacao Then _
                Return False
            If .NoUltimaAtualizacaoEnviada <> Me.NoUltimaAtualizacaoEnviada Then _
                Return False
            If .NoUltimaAtualizacaoRecebida <> Me.NoUltimaAtualizacaoRecebida Then _
                Return False
            If .NoUltimaCorrecaoAplicada <> Me.NoUltimaCorrecaoAplicada Then _
                Return False
            If .NoUltimaExclusaoLidaLocalProcessadaServidor <> Me.NoUltimaExclusaoLidaLocalProcessadaServidor Then _
                Return False
            If .NoUltimaExclusaoLidaServidorProcessadaLocal <> Me.NoUltimaExclusaoLidaServidorProcessadaLocal Then _
                Return False
            If .NoVersaoBD <> Me.NoVersaoBD Then _
                Return False
            If .NoVersaoMinimaNfe <> Me.NoVersaoMinimaNfe Then _
                Return False
            If .NoVersaoMinimaPermitidaPDV <> Me.NoVersaoMinimaPermitidaPDV Then _
                Return False
            If .NoVersaoMinimaPermitidaRetFiscal <> Me.NoVersaoMinimaPermitidaRetFiscal Then _
                Return False
            If .NoVersaoMinimaPermitidaRetGerencial <> Me.NoVersaoMinimaPermitidaRetGerencial Then _
                Return False
            If .NoVersaoMinimaPermitidaSincronizador <> Me.NoVersaoMinimaPermitidaSincronizador Then _
                Return False
            If .NoVersaoMinimaPermitidaPDV5 <> Me.NoVersaoMinimaPermitidaPDV5 Then _
                Return False
            If .NoVersaoMinimaPermitidaRetGerencial5 <> Me.NoVersaoMinimaPermitidaRetGerencial5 Then _
               Return False
            If .IcUtilizaGatecash <> Me.IcUtilizaGatecash Then _
                Return False
            If .IcPermitirSomenteCaixaSequencial1 <> Me.IcPermitirSomenteCaixaSequencial1 Then _
                Return False
            If .noVersaoMinimaPermitidaGAB <> Me.noVersaoMinimaPermitidaGAB Then _
                Return False
            If .IcUtilizaSincronizacaoAdministradoraFidelidade <> Me.IcUtilizaSincronizacaoAdministradoraFidelidade Then _
                Return False


            ' Reached only when every compared value matched.
            Return True
        End With
    End Function
    ''' <summary>
    ''' Thin wrapper that asks the DAL for the record identifier using this object's database
    ''' handle.
    ''' </summary>
    Private Function _consultarIdentificadorParametro(ByRef dal As IParametroDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function
    ''' <summary>
    ''' Collects validation failures into a list and throws them together as one
    ''' ErroValidacaoException; currently the only rule is the checksum match for Alteracao edits.
    ''' </summary>
    Private Sub _validar()
        Dim dal As IParametroDAL = FabricaDeDados.FabricarParametroDAL()
        Dim _listaExceptionValidacoes As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)

        Dim _icExisteValidacao As Boolean = False

        ' Leaves before creating any error, so nothing is validated during synchronization.
        If IcSincronizando Then
            Exit Sub
        End If

        'se for uma alteração
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
            'Verifica se o CheckSum é o mesmo do banco
            If dal._obterNoCheckSum(BDados) <> Me.NoCheckSum Then
                ' Raised when the stored checksum differs from the one loaded; for example, loaded
                ' 5 versus stored 6 means another process changed the record after this object was
                ' read.
                _listaExceptionValidacoes.Add(New ExceptionValidacaoVO("CdParamentro", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                _icExisteValidacao = True
            End If
        End If

        ' The exception carries the list of ExceptionValidacaoVO entries so the caller can show
        ' each failure.
        If _icExisteValidacao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Parametro {0}", ""), Nothing, _listaExceptionValidacoes)
        End If

    End Sub
End Class
