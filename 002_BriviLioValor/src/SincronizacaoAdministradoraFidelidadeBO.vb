''' <summary>
''' Holds one synchronization record identified by IdSincronizacaoAdministradoraFidelidade, with a
''' key text, a table name and a timestamp, and moves it to and from the database through the DAL
''' from FabricaDeDados. _salvar chooses _incluir or _alterar from NoEdicaoObjeto, falling back to
''' an existence query. Both paths call _validar, whose only check is the checksum comparison made
''' in Alterando mode. _alterar reloads a copy through _clonarObjeto and _consultar and writes only
''' when the data fields differ. The setters raise _icFoiAtualizado on real changes and _consultar
''' clears it, so FoiAtualizado reflects edits since the last load.
''' </summary>
Public Class SincronizacaoAdministradoraFidelidadeBO

    Private _conexao As Common.DbConnection

    Private _dsChave As String
    Private _hrSincronizacao As Date
    Private _idSincronizacaoAdministradoraFidelidade As Integer
    Private _nmTabela As String

    ' Dados da auditoria
    Private _noCheckSum As Integer
    ''' <summary>
    ''' In Alterando mode this also makes _validar compare checksums; in Incluindo mode no check
    ''' runs at all.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao

    ' Estado do objeto
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' A Boolean set to Nothing holds False, so a freshly built object reports no edits.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region " Propriedades da classe "

    Public Property DsChave() As String
        Get
            Return _dsChave
        End Get
        Set(value As String)
            If _dsChave <> value Then
                _dsChave = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Date defaults to its minimum value, which is what Nothing assigns here, in Limpar and when
    ''' the column is DBNull.
    ''' </summary>
    Public Property HrSincronizacao() As Date
        Get
            Return _hrSincronizacao
        End Get
        Set(value As Date)
            ' Only a different instant marks the object as edited; reassigning the same time
            ' leaves the flag alone.
            If _hrSincronizacao <> value Then
                _hrSincronizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdSincronizacaoAdministradoraFidelidade() As Integer
        Get
            Return _idSincronizacaoAdministradoraFidelidade
        End Get
        Set(value As Integer)
            If _idSincronizacaoAdministradoraFidelidade <> value Then
                _idSincronizacaoAdministradoraFidelidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmTabela() As String
        Get
            Return _nmTabela
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing as equal to an empty string, so changing one
            ' into the other is not recorded as an edit.
            If _nmTabela <> value Then
                _nmTabela = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The audit and state setters leave _icFoiAtualizado untouched, unlike the four data
    ''' properties above.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Assigns the fields directly, so the edited flag keeps its value; the timestamp becomes
    ''' Date's minimum and the id becomes 0, while NoEdicaoObjeto and IcSincronizando stay as they
    ''' were.
    ''' </summary>
    Public Sub Limpar()
        _dsChave = String.Empty
        _hrSincronizacao = Nothing
        _idSincronizacaoAdministradoraFidelidade = Nothing
        _nmTabela = String.Empty
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' An id of 0 compares equal to Nothing and is refused before any query is made.
        If (IdSincronizacaoAdministradoraFidelidade = Nothing) Then
            Throw New Exception("Erro na consulta da SincronizacaoAdministradoraFidelidade, não foi informado o código para pesquisa")
        End If

        Dim _sincronizacaoAdministradoraFidelidadeDAL As ISincronizacaoAdministradoraFidelidadeDAL = FabricaDeDados.FabricarSincronizacaoAdministradoraFidelidadeDAL()
        Dim _reader As Common.DbDataReader = Nothing

        Try
            _reader = _sincronizacaoAdministradoraFidelidadeDAL._consultar(BDados, IdSincronizacaoAdministradoraFidelidade)

            ' With no matching row the object keeps every value it had and no error is raised.
            If (_reader.Read()) Then
                If (_reader("Ds_Chave") IsNot DBNull.Value) Then
                    DsChave = _reader("Ds_Chave")
                Else
                    DsChave = String.Empty
                End If

                ' A DBNull time loads as Date's minimum value, which _objetoEIgual then compares
                ' like any other instant.
                If (_reader("Hr_Sincronizacao") IsNot DBNull.Value) Then
                    HrSincronizacao = _reader("Hr_Sincronizacao")
                Else
                    HrSincronizacao = Nothing
                End If

                If (_reader("Id_SincronizacaoAdministradoraFidelidade") IsNot DBNull.Value) Then
                    IdSincronizacaoAdministradoraFidelidade = _reader("Id_SincronizacaoAdministradoraFidelidade")
                Else
                    IdSincronizacaoAdministradoraFidelidade = Nothing
                End If

                If (_reader("Nm_Tabela") IsNot DBNull.Value) Then
                    NmTabela = _reader("Nm_Tabela")
                Else
                    NmTabela = String.Empty
                End If

                If (_reader("No_CheckSum") IsNot DBNull.Value) Then
                    NoCheckSum = _reader("No_CheckSum")
                Else
                    NoCheckSum = Nothing
                End If

            End If

            ' The loading setters raise the edited flag, so it is cleared here to mark the object
            ' as in step with the database.
            _icFoiAtualizado = Nothing

        Catch ex As Exception
            Throw (ex)
        Finally
            ' Closing in Finally releases the reader even when a column read throws.
            If (_reader Is Nothing = False) Then
                _reader.Close()
            End If
        End Try

    End Sub

    Friend Sub _salvar()

        Try

            If (NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluindo) Then
                _incluir()
            ElseIf (NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterando) Then
                _alterar()
            Else
                ' With no mode set, an existence check by id picks the path; NoEdicaoObjeto stays
                ' unset, so _validar makes no checksum comparison on either branch.
                Dim _sincronizacaoAdministradoraFidelidadeDAL As ISincronizacaoAdministradoraFidelidadeDAL = FabricaDeDados.FabricarSincronizacaoAdministradoraFidelidadeDAL()
                If (_sincronizacaoAdministradoraFidelidadeDAL._existe(BDados, IdSincronizacaoAdministradoraFidelidade)) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If

        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    Friend Function _incluir() As Integer

        Try
            ' Inserts the object as given: the id is not generated here, and _validar only checks
            ' anything in Alterando mode.
            Dim _sincronizacaoAdministradoraFidelidadeDAL As ISincronizacaoAdministradoraFidelidadeDAL = FabricaDeDados.FabricarSincronizacaoAdministradoraFidelidadeDAL()

            _validar()

            _sincronizacaoAdministradoraFidelidadeDAL._incluir(BDados, Me)

        Catch ex As System.Exception
            Throw (ex)
        End Try

    End Function

    Friend Function _alterar()
        Try
            ' Validation comes first, so a stale checksum throws even when the later comparison
            ' would find nothing to write.
            _validar()

            Dim _sincronizacaoAdministradoraFidelidadeDAL As ISincronizacaoAdministradoraFidelidadeDAL = FabricaDeDados.FabricarSincronizacaoAdministradoraFidelidadeDAL()
            ' Equal data fields in the database copy mean no update is sent.
            If (_registroFoiAlterado()) Then
                _sincronizacaoAdministradoraFidelidadeDAL._alterar(BDados, Me)
            End If

        Catch ex As System.Exception
            Throw (ex)
        End Try

    End Function

    Friend Sub _excluir()
        Try
            Dim _sincronizacaoAdministradoraFidelidadeDAL As ISincronizacaoAdministradoraFidelidadeDAL = FabricaDeDados.FabricarSincronizacaoAdministradoraFidelidadeDAL()
            ' Deletes by id alone, with no validation or checksum check.
            _sincronizacaoAdministradoraFidelidadeDAL._excluir(BDados, IdSincronizacaoAdministradoraFidelidade)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

#Region " Métodos auxiliares"

    Friend Function _registroFoiAlterado() As Boolean
        ' The copy takes this object's id and data, then _consultar replaces them with the stored
        ' row; if the row is missing, the copy keeps these values, compares equal and the update
        ' is skipped.
        Dim _sincronizacaoAdministradoraFidelidadeBO As SincronizacaoAdministradoraFidelidadeBO = _clonarObjeto()
        _sincronizacaoAdministradoraFidelidadeBO._consultar()
        Return (Not _objetoEIgual(_sincronizacaoAdministradoraFidelidadeBO))
    End Function

    Friend Function _clonarObjeto() As SincronizacaoAdministradoraFidelidadeBO
        Dim _sincronizacaoAdministradoraFidelidadeBO As SincronizacaoAdministradoraFidelidadeBO
        _sincronizacaoAdministradoraFidelidadeBO = New SincronizacaoAdministradoraFidelidadeBO(BDados)
        With _sincronizacaoAdministradoraFidelidadeBO
            .DsChave = DsChave
            ' NoCheckSum is not copied; the reload in _registroFoiAlterado supplies the stored
            ' one, and the comparison ignores it anyway.
            .HrSincronizacao = HrSincronizacao
            .IdSincronizacaoAdministradoraFidelidade = IdSincronizacaoAdministradoraFidelidade
            .NmTabela = NmTabela
        End With

        Return _sincronizacaoAdministradoraFidelidadeBO
    End Function

    Friend Function _objetoEIgual(ByVal SincronizacaoAdministradoraFidelidadeBO As SincronizacaoAdministradoraFidelidadeBO) As Boolean
        With SincronizacaoAdministradoraFidelidadeBO
            ' Only the four data fields count; for example, a later HrSincronizacao with the same
            ' key, table and id is enough to trigger an update.
            If (.DsChave <> DsChave) Then Return False
            If (.HrSincronizacao <> HrSincronizacao) Then Return False
            If (.IdSincronizacaoAdministradoraFidelidade <> IdSincronizacaoAdministradoraFidelidade) Then Return False
            If (.NmTabela <> NmTabela) Then Return False
        End With

        Return True
    End Function

    Private Function _consultarIdentificadorSincronizacaoAdministradoraFidelidade(ByRef dal As ISincronizacaoAdministradoraFidelidadeDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim _sincronizacaoAdministradoraFidelidadeDAL As ISincronizacaoAdministradoraFidelidadeDAL = FabricaDeDados.FabricarSincronizacaoAdministradoraFidelidadeDAL()
        Dim _listaErro As New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = Nothing

        ' Se esta executando uma sincronização, não executa as validações
        If (IcSincronizando = True) Then Exit Sub

        ' Valida se o registro esta atualizado
        Dim noCheckSumAtual As Integer
        If (NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterando) Then
            ' The database checksum must match the one loaded by _consultar; loaded 7 against a
            ' stored 8 adds the outdated-record entry and leads to the exception below.
            noCheckSumAtual = _sincronizacaoAdministradoraFidelidadeDAL._obterNoCheckSum(BDados, IdSincronizacaoAdministradoraFidelidade)
            If (noCheckSumAtual <> Me.NoCheckSum) Then
                _listaErro.Add(New ExceptionValidacaoVO("CdSincronizacaoAdministradoraFidelidade", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If

        ' Thrown only when the checksum entry was added, with the id in the message and the
        ' entries list attached.
        If (erro) Then Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", IdSincronizacaoAdministradoraFidelidade.ToString()), Nothing, _listaErro)
    End Sub

#End Region

End Class
