' Holds one DRE subgroup row, keyed by the pair CdPessoaUsuaria and CdSubGrupoContaDRE, and moves
' it to and from the database through the DAL that FabricaDeDados supplies. Tracked setters raise
' _icFoiAtualizado only when a value really changes, and _consultar clears the flag after loading
' the row. _salvar picks _incluir or _alterar from NoEdicaoObjeto; when neither mode is set, it
' asks the DAL whether the key exists. _alterar writes only when _registroFoiAlterado reloads a
' clone and finds that the stored row differs. BDados must be set, by the constructor or by
' DefinirBDados, before any of these database calls.
Imports BriviLio.Valor.Comum.Enumerador

Public Class SubGrupoContaDREBO

    Private _cdGrupoContaDRE As Integer
    Public Property CdGrupoContaDRE() As Integer
        Get
            Return _cdGrupoContaDRE
        End Get

        Set(ByVal value As Integer)
            ' The flag rises only on a real change, so assigning the value already held leaves
            ' FoiAtualizado as it was. The other tracked properties follow the same pattern.
            If _cdGrupoContaDRE <> value Then
                _cdGrupoContaDRE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _cdPessoaUsuaria As Integer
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

    Private _cdSubGrupoContaDRE As Integer
    Public Property CdSubGrupoContaDRE() As Integer
        Get
            Return _cdSubGrupoContaDRE
        End Get

        Set(ByVal value As Integer)
            If _cdSubGrupoContaDRE <> value Then
                _cdSubGrupoContaDRE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _icSincronizado As Boolean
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

    Private _nmSubGrupoContaDRE As String
    ''' <summary>
    ''' Nome do subgrupo da conta de resultado
    ''' </summary>
    Public Property NmSubGrupoContaDRE() As String
        Get
            Return _nmSubGrupoContaDRE
        End Get

        Set(ByVal value As String)
            ' VB string comparison treats Nothing as an empty string, so assigning an empty string
            ' to a name that is still Nothing raises no flag.
            If _nmSubGrupoContaDRE <> value Then
                _nmSubGrupoContaDRE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando are untracked: their setters never raise the
    ''' flag, and _clonarObjeto neither copies them nor does _objetoEIgual compare them.
    ''' </summary>
    Private _noCheckSum As Integer
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get

        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Decides the path in _salvar: EdicaoNovoObjeto inserts, EdicaoAlterar updates, and any other
    ''' value lets the key lookup decide.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get

        Set(ByVal value As TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' While True, _validar returns before running any check.
    ''' </summary>
    Private _icSincronizando As Boolean
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get

        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Raised by the tracked setters and cleared at the end of a successful _consultar; Limpar
    ''' writes the fields directly and leaves it untouched.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    ''' <summary>
    ''' Being Friend, this constructor can be called only from inside this assembly; the object
    ''' keeps the connection reference it is given.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Resets the six row fields to 0, False or an empty name without going through the setters;
    ''' edit mode, sync mode and BDados keep their values.
    ''' </summary>
    Public Sub Limpar()

        _cdGrupoContaDRE = Nothing
        _cdPessoaUsuaria = Nothing
        _cdSubGrupoContaDRE = Nothing
        _icSincronizado = Nothing
        _nmSubGrupoContaDRE = String.Empty
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()

        ' For Integer properties, comparing with Nothing means comparing with 0, so a key part of
        ' 0 counts as not given. CdPessoaUsuaria 5 with CdSubGrupoContaDRE 0 throws here, before
        ' any database access.
        If ((CdPessoaUsuaria = Nothing) OrElse CdSubGrupoContaDRE = Nothing) Then
            Throw New Exception("Erro na consulta da SubGrupoContaDRE, não foi informado o código para pesquisa")
        End If

        Dim _dal As ISubGrupoContaDREDAL = FabricaDeDados.FabricarSubGrupoContaDREDAL()
        Dim dr As Common.DbDataReader = Nothing

        Try

            dr = _dal._consultar(BDados, Nothing, CdPessoaUsuaria, CdSubGrupoContaDRE, "")

            ' Only the first row is read. If no row comes back, the properties keep their current
            ' values, yet the change flag is still cleared below.
            If dr.Read = True Then

                If dr("Cd_GrupoContaDRE") IsNot DBNull.Value Then
                    ' Assignments go through the setters, so each differing column raises the
                    ' flag; the reset after the block makes the loaded state count as unchanged.
                    Me.CdGrupoContaDRE = dr("Cd_GrupoContaDRE")
                Else
                    ' A database null becomes the type default: 0 for codes, False for the sync
                    ' flag and an empty string for the name.
                    Me.CdGrupoContaDRE = Nothing
                End If
                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If dr("Cd_SubGrupoContaDRE") IsNot DBNull.Value Then
                    Me.CdSubGrupoContaDRE = dr("Cd_SubGrupoContaDRE")
                Else
                    Me.CdSubGrupoContaDRE = Nothing
                End If
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = dr("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If
                If dr("Nm_SubGrupoContaDRE") IsNot DBNull.Value Then
                    Me.NmSubGrupoContaDRE = dr("Nm_SubGrupoContaDRE")
                Else
                    Me.NmSubGrupoContaDRE = String.Empty
                End If
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = dr("No_CheckSum")
                Else
                    Me.NoCheckSum = Nothing
                End If
            End If

            _icFoiAtualizado = False

        Catch ex As Exception

            Throw ex

        Finally

            ' Runs on success and on failure; dr is still Nothing when the DAL call itself threw.
            If Not dr Is Nothing Then
                dr.Close()
            End If

        End Try

    End Sub

    Friend Sub _salvar()

        Try

            ' Explicit modes are checked first and each returns at once, so the existence lookup
            ' below runs only when NoEdicaoObjeto is neither insert nor update.
            If Me.NoEdicaoObjeto = TipoEdicao.EdicaoNovoObjeto Then
                _incluir()
                Return
            End If

            If Me.NoEdicaoObjeto = TipoEdicao.EdicaoAlterar Then

                'determinar se deve somente atualizar o registro 
                'deve-se conferir se o objeto não foi alterado no banco de dados antes de realizar a alteração
                _alterar()
                Return
            End If

            'se o método do objeto não for definido,
            'o sistema deve escolher entre atualizar os dados ou criar um novo registro
            Dim _dal = FabricaDeDados.FabricarSubGrupoContaDREDAL
            If _dal._existe(BDados, CdPessoaUsuaria, CdSubGrupoContaDRE) Then


                _alterar()
            Else
                _incluir()
            End If
        Catch ex As Exception

            Throw ex
        End Try

    End Sub

    Friend Function _incluir() As Integer

        Try
            Dim _dal As ISubGrupoContaDREDAL = FabricaDeDados.FabricarSubGrupoContaDREDAL()

            ' A subgroup code of 0 means no identifier yet, so the DAL supplies one before
            ' validation and insert. For example, 0 becomes 15 and 15 is returned. The assignment
            ' goes through the setter and raises the change flag.
            If (CdSubGrupoContaDRE = 0) Then
                'consultar próximo identificador
                CdSubGrupoContaDRE = _consultarIdentificadorSubGrupoContaDRE(_dal)
            End If

            'valida os dados e bloqueia caso algo esteja errado
            _validar()

            _dal._incluir(BDados, Me)

        Catch ex As Exception

            Throw ex

        End Try

        Return CdSubGrupoContaDRE

    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns Object. It returns Nothing when the stored row
    ''' already matches and nothing is written, and otherwise the subgroup code. Validation runs
    ''' first, so a validation error stops the update before the database comparison.
    ''' </summary>
    Friend Function _alterar()

        Try

            _validar()
            Dim _dal As ISubGrupoContaDREDAL = FabricaDeDados.FabricarSubGrupoContaDREDAL()

            If _registroFoiAlterado() Then
                _dal._alterar(BDados, Me)
            Else
                Return Nothing
            End If

        Catch ex As Exception

            Throw ex

        End Try

        Return Me.CdSubGrupoContaDRE
    End Function

    Friend Sub _excluir()

        Try

            Dim _dal As ISubGrupoContaDREDAL = FabricaDeDados.FabricarSubGrupoContaDREDAL()
            ' Deletes by the key pair only, with no validation.
            _dal._excluir(BDados, Me.CdPessoaUsuaria, Me.CdSubGrupoContaDRE)

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

    Friend Function _registroFoiAlterado() As Boolean

        ' The clone keeps this object's key, so reloading it fetches the stored row. If that row
        ' is missing, the clone keeps the copied values, compares equal, and no update is made.
        Dim _SubGrupoContaDREClone As SubGrupoContaDREBO = _clonarObjeto()
        _SubGrupoContaDREClone._consultar()

        Return Not _objetoEIgual(_SubGrupoContaDREClone)
    End Function

    Friend Function _clonarObjeto() As SubGrupoContaDREBO
        Dim _SubGrupoContaDREBO As SubGrupoContaDREBO

        ' The clone shares this object's connection and copies only the five compared fields; its
        ' edit mode, sync mode and checksum stay at their defaults.
        _SubGrupoContaDREBO = New SubGrupoContaDREBO(BDados)
        With _SubGrupoContaDREBO
            .CdGrupoContaDRE = Me.CdGrupoContaDRE
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdSubGrupoContaDRE = Me.CdSubGrupoContaDRE
            .IcSincronizado = Me.IcSincronizado
            .NmSubGrupoContaDRE = Me.NmSubGrupoContaDRE
        End With

        Return _SubGrupoContaDREBO

    End Function

    Friend Function _objetoEIgual(SubGrupoContaDREBO As SubGrupoContaDREBO) As Boolean

        'Não é necessário alterar pois não há diferença entre o objeto do banco e o 
        With SubGrupoContaDREBO
            ' Stops at the first differing field; only these five fields decide whether an update
            ' is sent.
            If .CdGrupoContaDRE <> Me.CdGrupoContaDRE Then
                Return False
            ElseIf .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            ElseIf .CdSubGrupoContaDRE <> Me.CdSubGrupoContaDRE Then
                Return False
            ElseIf .IcSincronizado <> Me.IcSincronizado Then
                Return False
            ElseIf .NmSubGrupoContaDRE <> Me.NmSubGrupoContaDRE Then
                Return False
            End If

        End With

        Return True

    End Function

    Private Function _consultarIdentificadorSubGrupoContaDRE(ByRef dal As ISubGrupoContaDREDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()

        Dim _dal = FabricaDeDados.FabricarSubGrupoContaDREDAL()

        Dim _listaErros As New List(Of ExceptionValidacaoVO)
        Dim _icErro As Boolean = False

        If Me.IcSincronizando = True Then
            Return
        End If

        If _icErro Then
            ' Every collected ExceptionValidacaoVO travels in one exception, whose message carries
            ' the subgroup code.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdSubGrupoContaDRE.ToString()), Nothing, _listaErros)
        End If
    End Sub
End Class
