''' <summary>
''' Holds one pump-manufacturer record keyed by CdFabricanteBomba and moves it to and from the
''' database through an IFabricanteBombaDAL that FabricaDeDados builds anew for each operation.
''' Setters of the three data properties raise a shared change flag, which _consultar clears after
''' loading a row. _salvar chooses insert or update from NoEdicaoObjeto, and asks the DAL whether
''' the code exists when the mode is neither. Both paths run _validar first. The update path also
''' reloads a clone from the database and writes only when the in-memory values differ from the
''' stored ones. NoCheckSum, kept from the last load, lets _validar refuse updates to a row that has
''' changed since.
''' </summary>
Public Class FabricanteBombaBO
    Private _cdFabricanteBomba As Int32
    Public Property CdFabricanteBomba() As Int32
        Get
            Return _cdFabricanteBomba
        End Get
        Set(value As Int32)
            ' Assigning the value already held leaves _icFoiAtualizado untouched, so only a real
            ' change marks the object as modified; IcSincronizado and NmFabricanteBomba follow the
            ' same rule.
            If Not _cdFabricanteBomba = value Then
                _cdFabricanteBomba = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _icSincronizado As Boolean
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _nmFabricanteBomba As String
    Public Property NmFabricanteBomba() As String
        Get
            Return _nmFabricanteBomba
        End Get
        Set(value As String)
            If Not _nmFabricanteBomba = value Then
                _nmFabricanteBomba = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _noCheckSum As Int32
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(value As Int32)
            ' Unlike the data properties, setting the checksum does not raise the change flag.
            ' When NoEdicaoObjeto is Alterando, _validar compares this value against the one the
            ' database currently reports.
            _noCheckSum = value
        End Set
    End Property

    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
            ' The edit mode decides whether _salvar inserts, updates or asks the DAL, and whether
            ' _validar checks the checksum.
            _noEdicaoObjeto = value
        End Set
    End Property

    Private _icSincronizando As Boolean
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            ' While this is True, _validar returns at once, so neither the checksum check nor the
            ' required-code check runs.
            _icSincronizando = value
        End Set
    End Property

    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Set by the data-property setters and cleared only at the end of _consultar; read through
    ''' FoiAtualizado.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Int32

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Public Sub Limpar()
        ' Writes the fields directly, bypassing the setters, so the change flag, edit mode,
        ' synchronizing flag and database handle all keep their values.
        _cdFabricanteBomba = 0
        _icSincronizado = False
        _nmFabricanteBomba = String.Empty

        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' The code is the only lookup key, so zero is rejected before any database call is made.
        If Me.CdFabricanteBomba = 0 Then Throw New Exception("Erro na consulta da FabricanteBomba, não foi informado o código para pesquisa")

        Dim DAL As IFabricanteBombaDAL = FabricaDeDados.FabricarFabricanteBombaDAL
        Dim DR As Data.Common.DbDataReader = Nothing

        Try
            DR = DAL._consultar(BDados, Me.CdFabricanteBomba)

            ' When no row matches, the fields keep their current values, yet the change flag is
            ' still cleared below.
            If DR.Read Then

                ' Null columns fall back to 0, False or an empty string. Assigning through the
                ' properties raises the change flag, which is reset once every column has been
                ' read.
                If DR.Item("Cd_FabricanteBomba") IsNot DBNull.Value Then
                    CdFabricanteBomba = DR.Item("Cd_FabricanteBomba")
                Else
                    CdFabricanteBomba = 0
                End If

                If DR.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = DR.Item("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If

                If DR.Item("Nm_FabricanteBomba") IsNot DBNull.Value Then
                    NmFabricanteBomba = DR.Item("Nm_FabricanteBomba")
                Else
                    NmFabricanteBomba = String.Empty
                End If

                If DR.Item("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = DR.Item("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If

            End If

            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on both the success path and the error path. It stays Nothing
            ' if the DAL call itself threw.
            If DR IsNot Nothing Then
                DR.Close()
            End If
        End Try
    End Sub

    'Verifica se o objeto existe, se sim ele altera, se nao ele inclui no banco de dados
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
                _alterar()
            Else
                ' With no explicit mode the database decides: a code that already exists is
                ' updated, otherwise the record is inserted.
                Dim DAL As IFabricanteBombaDAL = FabricaDeDados.FabricarFabricanteBombaDAL
                If DAL._existe(BDados, Me.CdFabricanteBomba) Then
                    _alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Int32
        Try
            Dim DAL As IFabricanteBombaDAL = FabricaDeDados.FabricarFabricanteBombaDAL

            ' Validation runs before the insert, so a zero code raises ErroValidacaoException and
            ' nothing is written.
            Me._validar()

            DAL._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            Me._validar()

            Dim DAL As IFabricanteBombaDAL = FabricaDeDados.FabricarFabricanteBombaDAL

            ' When the stored row already matches this object, the update call is skipped.
            If Me._registroFoiAlterado Then
                DAL._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As IFabricanteBombaDAL = FabricaDeDados.FabricarFabricanteBombaDAL

            dal._excluir(Me.BDados, Me.CdFabricanteBomba)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries the code and database handle, and its _consultar then overwrites its
        ' fields with the stored row. For example, if the database holds name "A" and this object
        ' holds "B", the comparison fails and True is returned. If no row exists, the clone keeps
        ' the copied values and the result is False.
        Dim FabricanteBombaCSemAlterações As FabricanteBombaBO = Me._clonarObjeto

        'Carrega o objeto origianl sem alterações para comparar com o objeto que esta sendo alterado, para saber se esta tentando alterar um objeto desatualizado
        FabricanteBombaCSemAlterações._consultar()

        Return Not Me._objetoEIgual(FabricanteBombaCSemAlterações)
    End Function

    'retorna um clone do objeto
    Friend Function _clonarObjeto() As FabricanteBombaBO
        Dim FabricanteBomba As New FabricanteBombaBO(BDados)

        With FabricanteBomba
            .CdFabricanteBomba = Me.CdFabricanteBomba
            .IcSincronizado = Me.IcSincronizado
            .NmFabricanteBomba = Me.NmFabricanteBomba
        End With

        Return FabricanteBomba
    End Function

    'Verifica se o objeto é igual carregando todas as informacoes
    Friend Function _objetoEIgual(ByVal FabricanteBombaBO As FabricanteBombaBO) As Boolean
        With FabricanteBombaBO
            ' Only the code, IcSincronizado and the name are compared; NoCheckSum and the edit
            ' mode play no part.
            If Not .CdFabricanteBomba = _cdFabricanteBomba Then Return False
            If Not .IcSincronizado = _icSincronizado Then Return False
            If Not .NmFabricanteBomba = _nmFabricanteBomba Then Return False
        End With

        Return True
    End Function

    Private Function _consultarIdentificadorFabricanteBomba(ByRef dal As IFabricanteBombaDAL) As Int32
        Dim identificador As Int32

        identificador = dal._consultarIdentificador(BDados)

        Return identificador
    End Function

    Private Sub _validar()
        Dim DAL As IFabricanteBombaDAL = FabricaDeDados.FabricarFabricanteBombaDAL

        Dim listaExceptionValidacaoVOs As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False

        If Me.IcSincronizando Then Return

        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then

            ' Example: if this object was loaded with checksum 5 and the stored row now reports 6,
            ' the mismatch records an error against CdFabricanteBomba and the update is refused.
            Dim NoCheckSumAtual As Int32 = DAL._obterNoCheckSum(Me.BDados, Me.CdFabricanteBomba)

            If Not NoCheckSumAtual = Me.NoCheckSum Then
                listaExceptionValidacaoVOs.Add(New ExceptionValidacaoVO("CdFabricanteBomba", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If

        ' This check also runs for inserts. Its error can be reported together with the checksum
        ' error in a single exception.
        If Me.CdFabricanteBomba = 0 Then
            listaExceptionValidacaoVOs.Add(New ExceptionValidacaoVO("CdFabricanteBomba", "Obrigatório"))
            existeErro = True
        End If

        If existeErro Then
            ' The exception carries every collected ExceptionValidacaoVO, and its message includes
            ' the code being validated.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Fabricante Bomba {0}", Me.CdFabricanteBomba.ToString), Nothing, listaExceptionValidacaoVOs)
        End If
    End Sub

End Class
