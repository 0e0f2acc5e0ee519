' Holds one backup-log record keyed by IdLogBackup and persists it through an ILogBackupDAL, which
' each method that needs one obtains from FabricaDeDados. The setters of the data properties raise
' a dirty flag only when a value really changes, and _consultar clears the flag after loading a
' row. _salvar chooses insert or update from NoEdicaoObjeto, or by asking the DAL whether the id
' exists when the mode is neither. Inserts take a new id from the DAL when IdLogBackup is 0.
' Updates first compare the stored checksum with the loaded one, then write only if the compared
' fields differ from the stored row.
Imports System.Data.Common

Public Class LogBackupBO

    Private _conexao As DbConnection
#Region "Atributos"
    Private _dsHashMD5 As String
    Private _hrBackupCliente As DateTime
    Private _hrBackupNuvem As DateTime
    Private _icFoiConferidoBackupNuvem As Boolean
    Private _idBackup As Int32
    Private _idLogBackup As Int32
    Private _noSequenciaBackup As Int32
    Private _dsCaminhoBackupNuvem As String
    Private _nmBD As String
    Private _idCliente As String
    Private _nmApelido As String
    Private _noPortaHospedado As String
    ''' <summary>
    ''' Checksum loaded by _consultar; _validar compares it with the value stored now before an
    ''' update in Alterar mode.
    ''' </summary>
    Private _noCheckSum As Integer

    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag: set by the data-property setters on a real change, cleared at the end of
    ''' _consultar, read through FoiAtualizado.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
#End Region
#Region "Construtor"

    ''' <summary>
    ''' Keeps the given database handle. BDados is read-only, so DefinirBDados is the only way to
    ''' replace the handle afterwards.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region
#Region "Propriedades"

    Public Property DsHashMD5() As String
        Get
            Return _dsHashMD5
        End Get
        Set(ByVal value As String)
            ' Assigning the value already held leaves the dirty flag as it is; VB string
            ' comparison also treats Nothing and the empty string as equal here.
            If _dsHashMD5 <> value Then
                _dsHashMD5 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrBackupCliente() As DateTime
        Get
            Return _hrBackupCliente
        End Get
        Set(ByVal value As DateTime)
            If _hrBackupCliente <> value Then
                _hrBackupCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrBackupNuvem() As DateTime
        Get
            Return _hrBackupNuvem
        End Get
        Set(ByVal value As DateTime)
            If _hrBackupNuvem <> value Then
                _hrBackupNuvem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcFoiConferidoBackupNuvem() As Boolean
        Get
            Return _icFoiConferidoBackupNuvem
        End Get
        Set(ByVal value As Boolean)
            ' A real change is needed here as well; setting False when the field is already False
            ' does not raise the flag.
            If _icFoiConferidoBackupNuvem <> value Then
                _icFoiConferidoBackupNuvem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdBackup() As Int32
        Get
            Return _idBackup
        End Get
        Set(ByVal value As Int32)
            If _idBackup <> value Then
                _idBackup = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdLogBackup() As Int32
        Get
            Return _idLogBackup
        End Get
        Set(ByVal value As Int32)
            If _idLogBackup <> value Then
                _idLogBackup = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoSequenciaBackup() As Int32
        Get
            Return _noSequenciaBackup
        End Get
        Set(ByVal value As Int32)
            If _noSequenciaBackup <> value Then
                _noSequenciaBackup = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsCaminhoBackupNuvem() As String
        Get
            Return _dsCaminhoBackupNuvem
        End Get
        Set(ByVal value As String)
            If _dsCaminhoBackupNuvem <> value Then
                _dsCaminhoBackupNuvem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmBD() As String
        Get
            Return _nmBD
        End Get
        Set(ByVal value As String)
            If _nmBD <> value Then
                _nmBD = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdCliente() As String
        Get
            Return _idCliente
        End Get
        Set(ByVal value As String)
            If _idCliente <> value Then
                _idCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmApelido() As String
        Get
            Return _nmApelido
        End Get
        Set(ByVal value As String)
            If _nmApelido <> value Then
                _nmApelido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoPortaHospedado() As String
        Get
            Return _noPortaHospedado
        End Get
        Set(ByVal value As String)
            If _noPortaHospedado <> value Then
                _noPortaHospedado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Setting the checksum never raises the dirty flag.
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
            ' Setting this flag does not touch the dirty flag.
            _icSincronizando = value
        End Set
    End Property


    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region
#Region "Metodos"
    ''' <summary>
    ''' Writes the fields directly, bypassing the setters, so the dirty flag keeps its value.
    ''' Nothing gives False for the Boolean, 0 for the integers and the checksum, and
    ''' DateTime.MinValue for the two times. NoEdicaoObjeto and IcSincronizando are left as they
    ''' are.
    ''' </summary>
    Public Sub Limpar()
        _dsHashMD5 = String.Empty
        _hrBackupCliente = Nothing
        _hrBackupNuvem = Nothing
        _icFoiConferidoBackupNuvem = Nothing
        _idBackup = Nothing
        _idLogBackup = Nothing
        _noSequenciaBackup = Nothing
        _dsCaminhoBackupNuvem = String.Empty
        _nmBD = String.Empty
        _idCliente = String.Empty
        _nmApelido = String.Empty
        _noPortaHospedado = String.Empty
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Friend Sub _consultar()
        ' An IdLogBackup of 0 counts as missing, since comparing an Int32 with Nothing tests for
        ' 0.
        If Me.IdLogBackup = Nothing Then
            Throw New Exception("Erro na consulta da LogBackup, não foi informado o código para pesquisa")
        End If
        Dim dal As ILogBackupDAL
        dal = FabricaDeDados.FabricarLogBackupDAL()
        Dim reader As DbDataReader = Nothing
        Try
            ' Only IdLogBackup comes from this object; the remaining arguments are fixed values.
            reader = dal._consultar(Me.BDados, Me.IdLogBackup, "", -1, 0, "", 0)
            ' When no row matches, the fields keep their current values, yet the dirty flag is
            ' still cleared below.
            If reader.Read Then
                If reader("DsHashMD5") IsNot DBNull.Value Then
                    Me.DsHashMD5 = reader("DsHashMD5")
                Else
                    Me.DsHashMD5 = String.Empty
                End If
                If reader("HrBackupCliente") IsNot DBNull.Value Then
                    Me.HrBackupCliente = reader("HrBackupCliente")
                Else
                    Me.HrBackupCliente = Nothing
                End If
                If reader("HrBackupNuvem") IsNot DBNull.Value Then
                    Me.HrBackupNuvem = reader("HrBackupNuvem")
                Else
                    Me.HrBackupNuvem = Nothing
                End If
                If reader("IcFoiConferidoBackupNuvem") IsNot DBNull.Value Then
                    Me.IcFoiConferidoBackupNuvem = reader("IcFoiConferidoBackupNuvem")
                Else
                    Me.IcFoiConferidoBackupNuvem = Nothing
                End If
                If reader("IdBackup") IsNot DBNull.Value Then
                    Me.IdBackup = reader("IdBackup")
                Else
                    Me.IdBackup = Nothing
                End If
                If reader("IdLogBackup") IsNot DBNull.Value Then
                    Me.IdLogBackup = reader("IdLogBackup")
                Else
                    Me.IdLogBackup = Nothing
                End If
                If reader("NoSequenciaBackup") IsNot DBNull.Value Then
                    Me.NoSequenciaBackup = reader("NoSequenciaBackup")
                Else
                    Me.NoSequenciaBackup = Nothing
                End If

                If reader("DsCaminhoBackupNuvem") IsNot DBNull.Value Then
                    Me.DsCaminhoBackupNuvem = reader("DsCaminhoBackupNuvem")
                Else
                    Me.DsCaminhoBackupNuvem = String.Empty
                End If

                If reader("NmBD") IsNot DBNull.Value Then
                    Me.NmBD = reader("NmBD")
                Else
                    Me.NmBD = String.Empty
                End If

                If reader("IdCliente") IsNot DBNull.Value Then
                    Me.IdCliente = reader("IdCliente")
                Else
                    Me.IdCliente = String.Empty
                End If

                If reader("NmApelido") IsNot DBNull.Value Then
                    Me.NmApelido = reader("NmApelido")
                Else
                    Me.NmApelido = String.Empty
                End If

                If reader("NoPortaHospedado") IsNot DBNull.Value Then
                    Me.NoPortaHospedado = reader("NoPortaHospedado")
                Else
                    Me.NoPortaHospedado = String.Empty
                End If

                If reader("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = reader("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' Loading goes through the setters, which raise the dirty flag; clearing it here makes
            ' a freshly loaded object count as unchanged.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on success and on failure; it is Nothing only when the DAL call
            ' itself threw.
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' Incluir and Alterar force the operation. Any other mode looks the id up; an
            ' IdLogBackup of 0 that the DAL reports absent goes to _incluir, which then assigns a
            ' new id.
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                Dim dal As ILogBackupDAL
                dal = FabricaDeDados.FabricarLogBackupDAL()
                If dal._existe(Me.BDados, Me.IdLogBackup) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    Friend Function _incluir() As Integer
        Try
            Dim dal As ILogBackupDAL
            dal = FabricaDeDados.FabricarLogBackupDAL()
            ' Only a zero id is replaced: IdLogBackup 0 takes the value from
            ' _consultarIdentificadorLogBackup, while an id of 57 set by the caller is inserted as
            ' is. The id is assigned before _validar, so both the error message and the insert use
            ' it.
            If Me.IdLogBackup = 0 Then Me.IdLogBackup = Me._consultarIdentificadorLogBackup(dal)
            Me._validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        ' Returns the id actually used, including one just assigned above.
        Return Me.IdLogBackup
    End Function

    Friend Function _alterar()
        Try
            ' Validation comes before the change check, so a stale checksum throws even when
            ' nothing would be written.
            Me._validar()
            Dim dal As ILogBackupDAL
            dal = FabricaDeDados.FabricarLogBackupDAL()
            ' The write is skipped when the compared fields already match the stored row.
            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As ILogBackupDAL
            dal = FabricaDeDados.FabricarLogBackupDAL()
            ' Deletion is by id alone and needs neither validation nor a prior load.
            dal._excluir(Me.BDados, Me.IdLogBackup)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds a clone, reloads it from the database by IdLogBackup, and compares. If no row is
    ''' found, the clone keeps the copied values, compares equal, and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim LogBackupBO As LogBackupBO = Me._clonarObjeto
        LogBackupBO._consultar()
        Return Not Me._objetoEIgual(LogBackupBO)

    End Function

    ''' <summary>
    ''' Copies seven fields. DsCaminhoBackupNuvem, NmBD, IdCliente, NmApelido, NoPortaHospedado and
    ''' NoCheckSum are not copied; _consultar on the clone fills them from the stored row when one
    ''' exists.
    ''' </summary>
    Friend Function _clonarObjeto() As LogBackupBO
        Dim LogBackupBO As LogBackupBO
        LogBackupBO = New LogBackupBO(Me.BDados)
        With LogBackupBO
            .DsHashMD5 = Me.DsHashMD5
            .HrBackupCliente = Me.HrBackupCliente
            .HrBackupNuvem = Me.HrBackupNuvem
            .IcFoiConferidoBackupNuvem = Me.IcFoiConferidoBackupNuvem
            .IdBackup = Me.IdBackup
            .IdLogBackup = Me.IdLogBackup
            .NoSequenciaBackup = Me.NoSequenciaBackup
        End With
        Return LogBackupBO
    End Function

    ''' <summary>
    ''' Compares the same seven fields the clone copies. A change only to DsCaminhoBackupNuvem,
    ''' NmBD, IdCliente, NmApelido or NoPortaHospedado makes _registroFoiAlterado return False, and
    ''' _alterar then skips the write.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal LogBackupBO As LogBackupBO) As Boolean
        With LogBackupBO
            If .DsHashMD5 <> Me.DsHashMD5 Then
                Return False
            End If
            If .HrBackupCliente <> Me.HrBackupCliente Then
                Return False
            End If
            If .HrBackupNuvem <> Me.HrBackupNuvem Then
                Return False
            End If
            If .IcFoiConferidoBackupNuvem <> Me.IcFoiConferidoBackupNuvem Then
                Return False
            End If
            If .IdBackup <> Me.IdBackup Then
                Return False
            End If
            If .IdLogBackup <> Me.IdLogBackup Then
                Return False
            End If
            If .NoSequenciaBackup <> Me.NoSequenciaBackup Then
                Return False
            End If
            Return True
        End With
    End Function

    ''' <summary>
    ''' Asks the DAL for a new identifier on this object's database; _incluir calls it only when
    ''' IdLogBackup is 0.
    ''' </summary>
    Private Function _consultarIdentificadorLogBackup(ByRef dal As ILogBackupDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' The checksum check runs only when NoEdicaoObjeto is Alterar. For example, an object loaded
    ''' with NoCheckSum 4 whose stored row is now at 5 throws, and the caller must reload first.
    ''' When _salvar reaches _alterar through the existence check, the mode is not Alterar, so this
    ''' check is skipped. Inserts are never checked here.
    ''' </summary>
    Private Sub _validar()
        Dim ldal As ILogBackupDAL
        ldal = FabricaDeDados.FabricarLogBackupDAL()
        Dim excecoesValidacao As New List(Of ExceptionValidacaoVO)
        Dim contemErro As Boolean = False
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            Dim noCheckSumAtual As Int32 = ldal._obterNoCheckSum(Me.BDados, Me.IdLogBackup)
            If noCheckSumAtual <> Me.NoCheckSum Then
                excecoesValidacao.Add(New ExceptionValidacaoVO("IdLogBackup", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                contemErro = True
            End If
        End If
        If contemErro Then
            ' All collected errors travel in one ErroValidacaoException whose message carries the
            ' id.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdLogBackup.ToString), Nothing, excecoesValidacao)
        End If
    End Sub

#End Region
End Class
