' Holds one monitoring record per client: the last-run timestamps of several jobs, a minute string
' and an error string for each job, and a checksum. Each data setter raises a dirty flag, but only
' when the value really changes. _consultar loads the row for IdCliente through a DAL from
' FabricaDeDados, then clears that flag. _salvar routes to _incluir or _alterar from
' NoEdicaoObjeto, or asks the DAL whether the row exists. Both run _validar first, and _alterar
' writes only when a freshly reloaded copy differs in its compared fields. BDados must be set,
' through the constructor or DefinirBDados, before any DAL-backed call.
Imports BriviLio.Valor.Comum
Imports System.Transactions

Public Class MonitoramentoBO

#Region "Atributos Controlador"

    ''' <summary>
    ''' Nothing in this class reads or assigns this connection; every database call goes through
    ''' BDados instead.
    ''' </summary>
    Private _conexao As Common.DbConnection

#End Region

#Region "Atributos"

    Private _dtUltimaExecucaoGAB As Date
    Private _dtUltimaSincronizacao As Date
    Private _dtUltimBackupLocal As Date
    Private _dtUltimoBackupEspelho1 As Date
    Private _dtUltimoBackupEspelho2 As Date
    Private _dtUltimoBackupNuvemNaoConfirmado As Date
    Private _dtUltimoExecucaoAgente As Date
    Private _idCliente As Integer
    Private _nmApelido As String
    Private _minutoGAB As String
    Private _dsErroGAB As String
    Private _minutoSincronizacao As String
    Private _dsErroSincronizacao As String
    Private _minutoBackupEspelho1 As String
    Private _dsErroBackupEspelho1 As String
    Private _minutoBackupEspelho2 As String
    Private _dsErroBackupEspelho2 As String
    Private _minutoBackupLocal As String
    Private _dsErroBackupLocal As String
    Private _minutoAgente As String
    Private _dsErroAgente As String
    Private _minutoNuvem As String
    Private _dsErroNuvem As String
    ''' <summary>
    ''' Snapshot of the stored checksum taken by _consultar; _validar compares it with the current
    ''' database value before an Alterar, so a record edited by someone else since loading is
    ''' rejected.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the branch in _salvar and whether _validar runs the checksum check; it is not reset
    ''' by Limpar, so a reused instance keeps its last mode.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Handle passed to every DAL call; the clone built for change detection shares this same
    ''' reference.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag, starting False because Nothing converts to the Boolean default. Data setters set
    ''' it only on a real change, _consultar clears it after loading, and Limpar leaves it
    ''' untouched.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
#End Region

#Region "Propriedades"

    Public Property DtUltimaExecucaoGAB() As Date
        Get
            Return _dtUltimaExecucaoGAB
        End Get
        Set(value As Date)
            ' Date comparison by value, so assigning the same instant again leaves the dirty flag
            ' as it was.
            If Not _dtUltimaExecucaoGAB = value Then
                _dtUltimaExecucaoGAB = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtUltimaSincronizacao() As Date
        Get
            Return _dtUltimaSincronizacao
        End Get
        Set(value As Date)
            If Not _dtUltimaSincronizacao = value Then
                _dtUltimaSincronizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtUltimBackupLocal() As Date
        Get
            Return _dtUltimBackupLocal
        End Get
        Set(value As Date)
            If Not _dtUltimBackupLocal = value Then
                _dtUltimBackupLocal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtUltimoBackupEspelho1() As Date
        Get
            Return _dtUltimoBackupEspelho1
        End Get
        Set(value As Date)
            If Not _dtUltimoBackupEspelho1 = value Then
                _dtUltimoBackupEspelho1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtUltimoBackupEspelho2() As Date
        Get
            Return _dtUltimoBackupEspelho2
        End Get
        Set(value As Date)
            If Not _dtUltimoBackupEspelho2 = value Then
                _dtUltimoBackupEspelho2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtUltimoBackupNuvemNaoConfirmado() As Date
        Get
            Return _dtUltimoBackupNuvemNaoConfirmado
        End Get
        Set(value As Date)
            If Not _dtUltimoBackupNuvemNaoConfirmado = value Then
                _dtUltimoBackupNuvemNaoConfirmado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtUltimoExecucaoAgente() As Date
        Get
            Return _dtUltimoExecucaoAgente
        End Get
        Set(value As Date)
            If Not _dtUltimoExecucaoAgente = value Then
                _dtUltimoExecucaoAgente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdCliente() As Integer
        Get
            Return _idCliente
        End Get
        Set(value As Integer)
            If Not _idCliente = value Then
                _idCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmApelido() As String
        Get
            Return _nmApelido
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so setting "" on a
            ' field that is still Nothing does not mark the object as updated.
            If _nmApelido <> value Then
                _nmApelido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property MinutoGAB() As String
        Get
            Return _minutoGAB
        End Get
        Set(value As String)
            ' Same rule as NmApelido: a change from Nothing to "" or back is not a change here;
            ' any other differing text raises the flag.
            If _minutoGAB <> value Then
                _minutoGAB = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsErroGAB() As String
        Get
            Return _dsErroGAB
        End Get
        Set(value As String)
            If _dsErroGAB <> value Then
                _dsErroGAB = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property MinutoSincronizacao() As String
        Get
            Return _minutoSincronizacao
        End Get
        Set(value As String)
            If _minutoSincronizacao <> value Then
                _minutoSincronizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsErroSincronizacao() As String
        Get
            Return _dsErroSincronizacao
        End Get
        Set(value As String)
            If _dsErroSincronizacao <> value Then
                _dsErroSincronizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property MinutoBackupEspelho1() As String
        Get
            Return _minutoBackupEspelho1
        End Get
        Set(value As String)
            If _minutoBackupEspelho1 <> value Then
                _minutoBackupEspelho1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsErroBackupEspelho1() As String
        Get
            Return _dsErroBackupEspelho1
        End Get
        Set(value As String)
            If _dsErroBackupEspelho1 <> value Then
                _dsErroBackupEspelho1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property MinutoBackupEspelho2() As String
        Get
            Return _minutoBackupEspelho2
        End Get
        Set(value As String)
            If _minutoBackupEspelho2 <> value Then
                _minutoBackupEspelho2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsErroBackupEspelho2() As String
        Get
            Return _dsErroBackupEspelho2
        End Get
        Set(value As String)
            If _dsErroBackupEspelho2 <> value Then
                _dsErroBackupEspelho2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property MinutoBackupLocal() As String
        Get
            Return _minutoBackupLocal
        End Get
        Set(value As String)
            If _minutoBackupLocal <> value Then
                _minutoBackupLocal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsErroBackupLocal() As String
        Get
            Return _dsErroBackupLocal
        End Get
        Set(value As String)
            If _dsErroBackupLocal <> value Then
                _dsErroBackupLocal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property MinutoAgente() As String
        Get
            Return _minutoAgente
        End Get
        Set(value As String)
            If _minutoAgente <> value Then
                _minutoAgente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsErroAgente() As String
        Get
            Return _dsErroAgente
        End Get
        Set(value As String)
            If _dsErroAgente <> value Then
                _dsErroAgente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property MinutoNuvem() As String
        Get
            Return _minutoNuvem
        End Get
        Set(value As String)
            If _minutoNuvem <> value Then
                _minutoNuvem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsErroNuvem() As String
        Get
            Return _dsErroNuvem
        End Get
        Set(value As String)
            If _dsErroNuvem <> value Then
                _dsErroNuvem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This and the three properties below assign directly without raising the dirty flag, since
    ''' they carry control state rather than record data.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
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

    ''' <summary>
    ''' Stored and exposed only; no method of this class reads it.
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
        Set(value As BancoDeDados)
            _BDados = value
        End Set
    End Property

#End Region

#Region "Construtores"

    ''' <summary>
    ''' Friend, so only code in the same assembly can create instances; the database handle is
    ''' stored as given and reused by every later DAL call.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Resets the record data to defaults by writing the backing fields directly, so the dirty flag
    ''' is not raised; NoEdicaoObjeto, IcSincronizando, BDados and the flag itself keep their
    ''' values.
    ''' </summary>
    Public Sub Limpar()
        _dtUltimaExecucaoGAB = DateTime.MinValue
        _dtUltimaSincronizacao = DateTime.MinValue
        _dtUltimBackupLocal = DateTime.MinValue
        _dtUltimoBackupEspelho1 = DateTime.MinValue
        _dtUltimoBackupEspelho2 = DateTime.MinValue
        _dtUltimoBackupNuvemNaoConfirmado = DateTime.MinValue
        _dtUltimoExecucaoAgente = DateTime.MinValue
        _idCliente = 0
        _nmApelido = String.Empty
        _minutoGAB = String.Empty
        _dsErroGAB = String.Empty
        _minutoSincronizacao = String.Empty
        _dsErroSincronizacao = String.Empty
        _minutoBackupEspelho1 = String.Empty
        _dsErroBackupEspelho1 = String.Empty
        _minutoBackupEspelho2 = String.Empty
        _dsErroBackupEspelho2 = String.Empty
        _minutoBackupLocal = String.Empty
        _dsErroBackupLocal = String.Empty
        _minutoAgente = String.Empty
        _dsErroAgente = String.Empty
        _minutoNuvem = String.Empty
        _dsErroNuvem = String.Empty
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' True once any data setter has received a different value since construction or the last
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Swaps the database handle after construction, for example before reusing an object built
    ''' elsewhere.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos Controladores"

    ''' <summary>
    ''' Loads the row for the current IdCliente into this object; a zero id is refused before any
    ''' query runs.
    ''' </summary>
    Friend Sub _consultar()
        If IdCliente = 0 Then
            Throw New Exception("Erro na consulta da Monitoramento, não foi informado o código para pesquisa")
        End If

        Dim mDAL As IMonitoramentoDAL = FabricaDeDados.FabricarMonitoramentoDAL()
        Dim dados As Common.DbDataReader = Nothing

        Try
            ' The reader comes back open and positioned before the first row; it is closed in
            ' Finally whether mapping succeeds or throws.
            dados = mDAL._consultar(Me.BDados, Me.IdCliente)

            ' Only the first row is read. If none is returned, every field keeps its previous
            ' value, yet the dirty flag is still cleared below.
            If dados.Read Then
                ' Each column is mapped through its property, turning DBNull into
                ' DateTime.MinValue, 0 or String.Empty; a null date therefore matches a field that
                ' was never set.
                If Not dados("DtUltimaExecucaoGAB") Is DBNull.Value Then
                    DtUltimaExecucaoGAB = CDate(dados("DtUltimaExecucaoGAB"))
                Else
                    DtUltimaExecucaoGAB = DateTime.MinValue
                End If

                If Not dados("DtUltimaSincronizacao") Is DBNull.Value Then
                    DtUltimaSincronizacao = CDate(dados("DtUltimaSincronizacao"))
                Else
                    DtUltimaSincronizacao = DateTime.MinValue
                End If

                If Not dados("DtUltimBackupLocal") Is DBNull.Value Then
                    DtUltimBackupLocal = CDate(dados("DtUltimBackupLocal"))
                Else
                    DtUltimBackupLocal = DateTime.MinValue
                End If

                If Not dados("DtUltimoBackupEspelho1") Is DBNull.Value Then
                    DtUltimoBackupEspelho1 = CDate(dados("DtUltimoBackupEspelho1"))
                Else
                    DtUltimoBackupEspelho1 = DateTime.MinValue
                End If

                If Not dados("DtUltimoBackupEspelho2") Is DBNull.Value Then
                    DtUltimoBackupEspelho2 = CDate(dados("DtUltimoBackupEspelho2"))
                Else
                    DtUltimoBackupEspelho2 = DateTime.MinValue
                End If

                If Not dados("DtUltimoBackupNuvemNaoConfirmado") Is DBNull.Value Then
                    DtUltimoBackupNuvemNaoConfirmado = CDate(dados("DtUltimoBackupNuvemNaoConfirmado"))
                Else
                    DtUltimoBackupNuvemNaoConfirmado = DateTime.MinValue
                End If

                If Not dados("DtUltimoExecucaoAgente") Is DBNull.Value Then
                    DtUltimoExecucaoAgente = CDate(dados("DtUltimoExecucaoAgente"))
                Else
                    DtUltimoExecucaoAgente = DateTime.MinValue
                End If

                ' IdCliente is overwritten from the row as well, so a null column would leave the
                ' object with id 0 and later validation would reject it.
                If Not dados("IdCliente") Is DBNull.Value Then
                    IdCliente = CInt(dados("IdCliente"))
                Else
                    IdCliente = 0
                End If

                If Not dados("NmApelido") Is DBNull.Value Then
                    NmApelido = CStr(dados("NmApelido"))
                Else
                    NmApelido = String.Empty
                End If

                If Not dados("MinutoGAB") Is DBNull.Value Then
                    MinutoGAB = CStr(dados("MinutoGAB"))
                Else
                    MinutoGAB = String.Empty
                End If

                If Not dados("DsErroGAB") Is DBNull.Value Then
                    DsErroGAB = CStr(dados("DsErroGAB"))
                Else
                    DsErroGAB = String.Empty
                End If

                If Not dados("MinutoSincronizacao") Is DBNull.Value Then
                    MinutoSincronizacao = CStr(dados("MinutoSincronizacao"))
                Else
                    MinutoSincronizacao = String.Empty
                End If

                If Not dados("DsErroSincronizacao") Is DBNull.Value Then
                    DsErroSincronizacao = CStr(dados("DsErroSincronizacao"))
                Else
                    DsErroSincronizacao = String.Empty
                End If

                If Not dados("MinutoBackupEspelho1") Is DBNull.Value Then
                    MinutoBackupEspelho1 = CStr(dados("MinutoBackupEspelho1"))
                Else
                    MinutoBackupEspelho1 = String.Empty
                End If

                If Not dados("DsErroBackupEspelho1") Is DBNull.Value Then
                    DsErroBackupEspelho1 = CStr(dados("DsErroBackupEspelho1"))
                Else
                    DsErroBackupEspelho1 = String.Empty
                End If

                If Not dados("MinutoBackupEspelho2") Is DBNull.Value Then
                    MinutoBackupEspelho2 = CStr(dados("MinutoBackupEspelho2"))
                Else
                    MinutoBackupEspelho2 = String.Empty
                End If

                If Not dados("DsErroBackupEspelho2") Is DBNull.Value Then
                    DsErroBackupEspelho2 = CStr(dados("DsErroBackupEspelho2"))
                Else
                    DsErroBackupEspelho2 = String.Empty
                End If

                If Not dados("MinutoBackupLocal") Is DBNull.Value Then
                    MinutoBackupLocal = CStr(dados("MinutoBackupLocal"))
                Else
                    MinutoBackupLocal = String.Empty
                End If

                If Not dados("DsErroBackupLocal") Is DBNull.Value Then
                    DsErroBackupLocal = CStr(dados("DsErroBackupLocal"))
                Else
                    DsErroBackupLocal = String.Empty
                End If

                If Not dados("MinutoAgente") Is DBNull.Value Then
                    MinutoAgente = CStr(dados("MinutoAgente"))
                Else
                    MinutoAgente = String.Empty
                End If

                If Not dados("DsErroAgente") Is DBNull.Value Then
                    DsErroAgente = CStr(dados("DsErroAgente"))
                Else
                    DsErroAgente = String.Empty
                End If

                If Not dados("MinutoNuvem") Is DBNull.Value Then
                    MinutoNuvem = CStr(dados("MinutoNuvem"))
                Else
                    MinutoNuvem = String.Empty
                End If

                If Not dados("DsErroNuvem") Is DBNull.Value Then
                    DsErroNuvem = CStr(dados("DsErroNuvem"))
                Else
                    DsErroNuvem = String.Empty
                End If

                ' The database column is named No_CheckSum; its value is kept for the concurrency
                ' check in _validar.
                If Not dados("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = CInt(dados("No_CheckSum"))
                Else
                    NoCheckSum = 0
                End If

            End If

            ' The property assignments above raised the dirty flag; clearing it here makes a
            ' freshly loaded object report no pending changes.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Guards against the DAL throwing before a reader was assigned, when dados is still
            ' Nothing.
            If dados IsNot Nothing Then dados.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches a save. Incluir and Alterar are trusted as set; any other mode asks the DAL
    ''' whether a row exists for IdCliente and updates or inserts accordingly.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                ' In this fallback branch NoEdicaoObjeto is not Alterar, so _validar skips the
                ' checksum comparison even when the update path is taken.
                Dim mDAL As IMonitoramentoDAL = FabricaDeDados.FabricarMonitoramentoDAL()

                If mDAL._existe(Me.BDados, Me.IdCliente) Then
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
    ''' Validates and then inserts this object through the DAL; the Integer result is always
    ''' Nothing, which VB returns as 0.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim mDAL As IMonitoramentoDAL = FabricaDeDados.FabricarMonitoramentoDAL

            ' Validation runs before the insert, so a zero IdCliente throws ErroValidacaoException
            ' and no insert is attempted.
            _validar()

            mDAL._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Validates, then sends an update only when the stored row differs from this object in the
    ''' fields compared by _objetoEIgual; the return value is always Nothing.
    ''' </summary>
    Friend Function _alterar() As Object
        Try

            _validar()

            Dim mDAL As IMonitoramentoDAL = FabricaDeDados.FabricarMonitoramentoDAL

            ' This reload costs one extra query per update. When it finds no difference, the DAL
            ' update is skipped entirely.
            If _registroFoiAlterado() Then
                mDAL._alterar(Me.BDados, Me)

            End If

        Catch ex As Exception

            Throw ex
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Deletes by IdCliente alone, with no validation and no checksum check; an id of 0 is passed
    ''' through to the DAL unchanged.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim mDAL As IMonitoramentoDAL = FabricaDeDados.FabricarMonitoramentoDAL

            mDAL._excluir(Me.BDados, Me.IdCliente)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds a copy carrying this object's id, reloads it from the database, and compares it with
    ''' this object. Example: DtUltimaSincronizacao set here to a later time than stored makes the
    ''' comparison fail, so this returns True.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim monitoramentoBO As MonitoramentoBO = Me._clonarObjeto()
        ' If no row exists, the clone keeps the copied values, compares equal, and this returns
        ' False.
        monitoramentoBO._consultar()
        Return Not Me._objetoEIgual(monitoramentoBO)
    End Function

    ''' <summary>
    ''' Copies only the seven dates and IdCliente, the same fields _objetoEIgual checks. The copy
    ''' gets default edit mode and the same BDados, enough for _consultar to run on it.
    ''' </summary>
    Friend Function _clonarObjeto() As MonitoramentoBO
        Dim monitoramentoBO As MonitoramentoBO = New MonitoramentoBO(Me.BDados)

        With monitoramentoBO
            .DtUltimaExecucaoGAB = Me.DtUltimaExecucaoGAB
            .DtUltimaSincronizacao = Me.DtUltimaSincronizacao
            .DtUltimBackupLocal = Me.DtUltimBackupLocal
            .DtUltimoBackupEspelho1 = Me.DtUltimoBackupEspelho1
            .DtUltimoBackupEspelho2 = Me.DtUltimoBackupEspelho2
            .DtUltimoBackupNuvemNaoConfirmado = Me.DtUltimoBackupNuvemNaoConfirmado
            .DtUltimoExecucaoAgente = Me.DtUltimoExecucaoAgente
            .IdCliente = Me.IdCliente
        End With

        Return monitoramentoBO
    End Function

    ''' <summary>
    ''' Field-by-field equality over the seven dates and IdCliente. The Minuto and DsErro strings,
    ''' NmApelido and NoCheckSum are not compared, so differences limited to them return True.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal MonitoramentoBO As MonitoramentoBO) As Boolean
        With MonitoramentoBO
            If Not .DtUltimaExecucaoGAB = Me.DtUltimaExecucaoGAB Then
                Return False
            ElseIf Not .DtUltimaSincronizacao = Me.DtUltimaSincronizacao Then
                Return False
            ElseIf Not .DtUltimBackupLocal = Me.DtUltimBackupLocal Then
                Return False
            ElseIf Not .DtUltimoBackupEspelho1 = Me.DtUltimoBackupEspelho1 Then
                Return False
            ElseIf Not .DtUltimoBackupEspelho2 = Me.DtUltimoBackupEspelho2 Then
                Return False
            ElseIf Not .DtUltimoBackupNuvemNaoConfirmado = Me.DtUltimoBackupNuvemNaoConfirmado Then
                Return False
            ElseIf Not .DtUltimoExecucaoAgente = Me.DtUltimoExecucaoAgente Then
                Return False
            ElseIf Not .IdCliente = Me.IdCliente Then
                Return False
            End If
        End With

        Return True
    End Function

    ''' <summary>
    ''' Asks the DAL for an identifier using only the database handle, with no value from this
    ''' object.
    ''' </summary>
    Private Function _consultarIdentificadorMonitoramento(ByRef dal As IMonitoramentoDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Collects every rule failure into a list and throws once with all of them, so the caller sees
    ''' each problem together rather than only the first.
    ''' </summary>
    Private Sub _validar()
        Dim mDAL As IMonitoramentoDAL = FabricaDeDados.FabricarMonitoramentoDAL()
        Dim listaException As New List(Of ExceptionValidacaoVO)
        Dim mensagemErro As Boolean = False

        ' The optimistic concurrency check runs only in Alterar mode. Example: loaded with
        ' checksum 7, while the row now holds 8, gives an entry on IdCliente and the save is
        ' refused.
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            ' This query is issued before the zero-id check, so an Alterar with IdCliente 0 still
            ' looks up a checksum and can report two entries.
            Dim noCheckSumBase As Integer = mDAL._obterNoCheckSum(Me.BDados, Me.IdCliente)
            If Not noCheckSumBase = Me.NoCheckSum Then
                listaException.Add(New ExceptionValidacaoVO("IdCliente", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                mensagemErro = True
            End If
        End If

        If Me.IdCliente = 0 Then
            listaException.Add(New ExceptionValidacaoVO("IdCliente", "Obrigatório"))
            mensagemErro = True
        End If

        If mensagemErro Then
            ' The message embeds the id. The inner exception is Nothing, and the per-field details
            ' travel in listaException.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdCliente.ToString), Nothing, listaException)
        End If
    End Sub

#End Region

End Class
