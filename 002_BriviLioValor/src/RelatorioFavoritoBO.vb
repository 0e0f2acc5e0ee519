' Holds one favorite report link, identified by CdPessoaUsuaria, CdRelatorio and CdUsuario, plus a
' sync flag and a checksum, and moves it between memory and the database through the
' IRelatorioFavoritoDAL that FabricaDeDados supplies. Reading, the existence check and deletion
' all pass the three codes to the DAL, so they must be set first, and _consultar refuses to run
' when any of them is 0. _salvar chooses insert or update from NoEdicaoObjeto or from DAL._existe.
' Both paths call _validar, which requires nonzero codes and, in update mode, compares NoCheckSum
' with the stored checksum. An update is skipped when a fresh read of the row matches the object.
Imports BriviLio.Valor.Comum

Public Class RelatorioFavoritoBO
    Private _conexao As Common.DbConnection
    Private _cdPessoaUsuaria As Integer
    Private _cdRelatorio As Integer
    Private _cdUsuario As Integer
    Private _icSincronizado As Boolean
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Change flag raised by the data setters on a real change and cleared by _consultar;
    ''' FoiAtualizado exposes it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            ' Setter pattern shared by the code and sync properties: the flag is raised only on a
            ' real change, so assigning the same code twice leaves it unchanged.
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdRelatorio As Integer
        Get
            Return _cdRelatorio
        End Get
        Set(value As Integer)
            If _cdRelatorio <> value Then
                _cdRelatorio = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdUsuario As Integer
        Get
            Return _cdUsuario
        End Get
        Set(value As Integer)
            If _cdUsuario <> value Then
                _cdUsuario = value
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

    ''' <summary>
    ''' Unlike the other data properties, this setter does not raise the change flag, and
    ''' _clonarObjeto and _objetoEIgual neither copy nor compare the checksum. It is used only by
    ''' the outdated-record check in _validar.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Sets the fields directly, so the change flag is not raised; edit mode and IcSincronizando
    ''' keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = 0
        _cdRelatorio = 0
        _cdUsuario = 0
        _icSincronizado = False
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' All three codes are required. For example, CdPessoaUsuaria=5, CdRelatorio=0 and
        ' CdUsuario=3 throws here before any DAL is created.
        If CdPessoaUsuaria = 0 OrElse CdRelatorio = 0 OrElse CdUsuario = 0 Then Throw New Exception("Erro na consulta da RelatorioFavorito, não foi informado o código para pesquisa")

        Dim DAL As IRelatorioFavoritoDAL = FabricaDeDados.FabricarRelatorioFavoritoDAL
        Dim reader As Common.DbDataReader = Nothing

        Try
            ' The query is keyed by the three codes, so a row read back normally carries the same
            ' codes; a null code column maps to 0.
            reader = DAL._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.CdRelatorio, Me.CdUsuario)

            If reader.Read Then
                If reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = reader.Item("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If reader.Item("Cd_Relatorio") IsNot DBNull.Value Then
                    Me.CdRelatorio = reader.Item("Cd_Relatorio")
                Else
                    Me.CdRelatorio = Nothing
                End If
                If reader.Item("Cd_Usuario") IsNot DBNull.Value Then
                    Me.CdUsuario = reader.Item("Cd_Usuario")
                Else
                    Me.CdUsuario = Nothing
                End If
                If reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = reader.Item("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If
                If reader.Item("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = reader.Item("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' Cleared whether or not a row was read, so values assigned before the call no longer
            ' count as changes even when the lookup finds nothing.
            Me._icFoiAtualizado = False

        Catch ex As Exception

            Throw ex

        Finally

            If reader IsNot Nothing Then reader.Close()

        End Try
    End Sub

    ''' <summary>
    ''' Mode teInclusao always inserts and teAlteracao always updates; any other mode asks
    ''' DAL._existe. On that fallback path NoEdicaoObjeto is neither mode, so _validar skips the
    ''' checksum check.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Enumerador.TipoEdicao.teInclusao Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.teAlteracao Then
                _alterar()
            Else
                Dim DAL As IRelatorioFavoritoDAL = FabricaDeDados.FabricarRelatorioFavoritoDAL
                If DAL._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdRelatorio, Me.CdUsuario) Then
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
    ''' Validates before inserting, so an ErroValidacaoException from _validar stops the DAL call.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim DAL As IRelatorioFavoritoDAL = FabricaDeDados.FabricarRelatorioFavoritoDAL
            Me._validar()
            DAL._incluir(Me.BDados, Me)

        Catch ex As Exception

            Throw ex

        End Try
    End Function


    ''' <summary>
    ''' Writes only when _registroFoiAlterado sees a difference from the stored row. The three codes
    ''' also fetch that row, so a change in IcSincronizado (False in memory, True stored, say) is
    ''' what makes the comparison fail and the update run.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()
            Dim DAL As IRelatorioFavoritoDAL = FabricaDeDados.FabricarRelatorioFavoritoDAL
            If Me._registroFoiAlterado Then

                DAL._alterar(Me.BDados, Me)

            End If

        Catch ex As Exception

            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Deletes the row selected by the three codes; no validation runs first, so zero codes reach
    ''' the DAL as they are.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim DAL As IRelatorioFavoritoDAL = FabricaDeDados.FabricarRelatorioFavoritoDAL
            DAL._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdRelatorio, Me.CdUsuario)

        Catch ex As Exception

            Throw ex

        End Try
    End Sub


    ''' <summary>
    ''' The clone copies the codes so that its _consultar queries the same row, and a zero code
    ''' makes that call throw. If no row is found, the clone keeps the copied values and the result
    ''' is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objeto As RelatorioFavoritoBO = Me._clonarObjeto

        objeto._consultar()

        Return Not Me._objetoEIgual(objeto)
    End Function

    Friend Function _clonarObjeto() As RelatorioFavoritoBO
        Dim objeto As RelatorioFavoritoBO = New RelatorioFavoritoBO(Me.BDados)
        With objeto
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdRelatorio = CdRelatorio
            .CdUsuario = CdUsuario
            .IcSincronizado = IcSincronizado
        End With

        Return objeto
    End Function

    ''' <summary>
    ''' Compares the three codes and IcSincronizado only; NoCheckSum, edit mode and the change flag
    ''' are ignored.
    ''' </summary>
    Friend Function _objetoEIgual(RelatorioFavoritoBO As RelatorioFavoritoBO) As Boolean
        With RelatorioFavoritoBO
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .CdRelatorio <> Me.CdRelatorio Then Return False
            If .CdUsuario <> Me.CdUsuario Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
        End With

        Return True
    End Function

    Private Function _consultarIdentificadorRelatorioFavorito(ByRef dal As IRelatorioFavoritoDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Returns early while IcSincronizando is True. Otherwise it gathers every failed rule into
    ''' Erros before throwing a single exception, so the caller sees all problems at once; for
    ''' example, CdUsuario=0 and CdRelatorio=0 yield two entries.
    ''' </summary>
    Private Sub _validar()
        Dim _Dal As IRelatorioFavoritoDAL = FabricaDeDados.FabricarRelatorioFavoritoDAL
        Dim Erros As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False
        If Me.IcSincronizando Then Exit Sub

        Dim noCheckSumAtual As Integer

        ' Outdated-record check, done only in teAlteracao mode: the checksum now stored must equal
        ' the NoCheckSum held by this object. If 7 was loaded but the database now holds 8, the
        ' outdated-record error is added.
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.teAlteracao Then
            noCheckSumAtual = _Dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.CdRelatorio, Me.CdUsuario)
            If noCheckSumAtual <> Me.NoCheckSum Then
                Erros.Add(New ExceptionValidacaoVO("CdRelatorioFavorito", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True
            End If
        End If

        If CdPessoaUsuaria = 0 Then
            Erros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            icErro = True
        End If
        If CdUsuario = 0 Then
            Erros.Add(New ExceptionValidacaoVO("CdUsuario", "Obrigatório"))
            icErro = True
        End If
        If CdRelatorio = 0 Then
            Erros.Add(New ExceptionValidacaoVO("CdRelatorio", "Obrigatório"))
            icErro = True
        End If

        ' The message shows only the CdPessoaUsuaria value; the individual problems travel in
        ' Erros.
        If icErro Then Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdPessoaUsuaria.ToString), Nothing, Erros)
    End Sub

End Class
