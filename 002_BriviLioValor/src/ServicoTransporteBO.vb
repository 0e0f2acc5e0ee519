''' <summary>
''' Holds one transport-service row keyed by the user person code plus the service code, loads it
''' through the DAL built by FabricaDeDados and writes it back. _salvar picks _incluir or _alterar
''' from NoEdicaoObjeto, or from an existence query when neither mode is set. Both paths run
''' _validar first. _alterar also reloads a copy with _clonarObjeto and _consultar, and skips the
''' write when nothing differs. The data setters raise _icFoiAtualizado only on a real change and
''' _consultar clears it, so FoiAtualizado reports edits made since the last load; the same
''' BancoDeDados is passed to every DAL call.
''' </summary>
Public Class ServicoTransporteBO

    Private _conexao As Common.DbConnection

    Private _cdPessoaUsuaria As Integer
    Private _cdServicoTransporte As Integer
    Private _dsServicoTransporte As String
    Private _icSincronizado As Boolean

    ' Dados da auditoria
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Selects the write path in _salvar and, when Alterando, turns on the checksum comparison in
    ''' _validar.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao

    ' Estado do objeto
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Assigning Nothing to a Boolean stores False, so a newly built object reports no pending
    ''' edits.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region " Propriedades da classe "

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            ' Only a different value marks the object as edited; assigning the same code again
            ' leaves the flag untouched.
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdServicoTransporte() As Integer
        Get
            Return _cdServicoTransporte
        End Get
        Set(value As Integer)
            If _cdServicoTransporte <> value Then
                _cdServicoTransporte = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsServicoTransporte() As String
        Get
            Return _dsServicoTransporte
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between them does not mark the object as edited.
            If _dsServicoTransporte <> value Then
                _dsServicoTransporte = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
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
    ''' Unlike the data properties, the audit and state setters never touch _icFoiAtualizado.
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
    ''' Writes the fields directly, bypassing the setters, so the edited flag keeps its current
    ''' value; integers and the Boolean become 0 and False, and NoEdicaoObjeto and IcSincronizando
    ''' are not reset.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = Nothing
        _cdServicoTransporte = Nothing
        _dsServicoTransporte = String.Empty
        _icSincronizado = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' Nothing on an Integer compares as 0, so a code of 0 counts as missing; for example
        ' CdPessoaUsuaria 5 with CdServicoTransporte 0 throws before any query.
        If (CdPessoaUsuaria = Nothing OrElse CdServicoTransporte = Nothing) Then
            Throw New Exception("Erro na consulta da ServicoTransporte, não foi informado o código para pesquisa")
        End If

        Dim _servicoTransporteDAL As IServicoTransporteDAL = FabricaDeDados.FabricarServicoTransporteDAL()
        Dim _reader As Common.DbDataReader = Nothing

        Try
            _reader = _servicoTransporteDAL._consultar(BDados, CdPessoaUsuaria, CdServicoTransporte, "")

            ' When no row matches, every field keeps the value it had and no error is raised.
            If (_reader.Read()) Then
                ' A DBNull column falls back to the type default (0, False or an empty string)
                ' instead of keeping the previous value.
                If (_reader("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                    CdPessoaUsuaria = _reader("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = Nothing
                End If

                If (_reader("Cd_ServicoTransporte") IsNot DBNull.Value) Then
                    CdServicoTransporte = _reader("Cd_ServicoTransporte")
                Else
                    CdServicoTransporte = Nothing
                End If

                If (_reader("Ds_ServicoTransporte") IsNot DBNull.Value) Then
                    DsServicoTransporte = _reader("Ds_ServicoTransporte")
                Else
                    DsServicoTransporte = String.Empty
                End If

                If (_reader("Ic_Sincronizado") IsNot DBNull.Value) Then
                    IcSincronizado = _reader("Ic_Sincronizado")
                Else
                    IcSincronizado = Nothing
                End If

                If (_reader("No_CheckSum") IsNot DBNull.Value) Then
                    NoCheckSum = _reader("No_CheckSum")
                Else
                    NoCheckSum = Nothing
                End If

            End If

            ' Loading goes through the setters, which raise the edited flag, so it is reset here
            ' to mark the object as matching the database.
            _icFoiAtualizado = Nothing

        Catch ex As Exception
            Throw (ex)
        Finally
            ' The reader is closed whether reading succeeded or threw.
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
                ' With neither mode set, the row's existence decides; the chosen path runs with
                ' NoEdicaoObjeto unset, so _validar skips the checksum comparison.
                Dim _servicoTransporteDAL As IServicoTransporteDAL = FabricaDeDados.FabricarServicoTransporteDAL()
                If (_servicoTransporteDAL._existe(BDados, CdPessoaUsuaria, CdServicoTransporte)) Then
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
            Dim _servicoTransporteDAL As IServicoTransporteDAL = FabricaDeDados.FabricarServicoTransporteDAL()

            ' A zero code makes the DAL supply a new identifier before validation, so the
            ' required-code check then passes; a nonzero code is kept as given.
            If (Me.CdServicoTransporte = Nothing) Then
                CdServicoTransporte = _consultarIdentificadorServicoTransporte(_servicoTransporteDAL)
            End If

            _validar()

            _servicoTransporteDAL._incluir(BDados, Me)

        Catch ex As System.Exception
            Throw (ex)
        End Try

    End Function

    Friend Function _alterar()
        Try
            ' Validation runs before the comparison, so a stale checksum or a missing field throws
            ' even when nothing would be written.
            _validar()

            Dim _servicoTransporteDAL As IServicoTransporteDAL = FabricaDeDados.FabricarServicoTransporteDAL()
            ' If the database copy equals this object's data fields, no update is sent.
            If (_registroFoiAlterado()) Then
                _servicoTransporteDAL._alterar(BDados, Me)
            End If

        Catch ex As System.Exception
            Throw (ex)
        End Try

    End Function

    Friend Sub _excluir()
        Try
            Dim _servicoTransporteDAL As IServicoTransporteDAL = FabricaDeDados.FabricarServicoTransporteDAL()
            ' Deletes by the two keys only; no validation or checksum check is made.
            _servicoTransporteDAL._excluir(BDados, CdPessoaUsuaria, CdServicoTransporte)
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

#Region " Métodos auxiliares"

    Friend Function _registroFoiAlterado() As Boolean
        ' The copy shares BDados and takes the current keys, then _consultar overwrites it with
        ' the stored row; when no row exists the copy keeps this object's values, compares equal
        ' and no update follows.
        Dim _servicoTransporteBO As ServicoTransporteBO = _clonarObjeto()
        _servicoTransporteBO._consultar()
        Return (Not _objetoEIgual(_servicoTransporteBO))
    End Function

    Friend Function _clonarObjeto() As ServicoTransporteBO
        Dim _servicoTransporteBO As ServicoTransporteBO
        _servicoTransporteBO = New ServicoTransporteBO(BDados)
        With _servicoTransporteBO
            ' NoCheckSum and NoEdicaoObjeto are not copied; the reload supplies the stored
            ' checksum and the copy's mode stays at its default.
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdServicoTransporte = CdServicoTransporte
            .DsServicoTransporte = DsServicoTransporte
            .IcSincronizado = IcSincronizado
        End With

        Return _servicoTransporteBO
    End Function

    Friend Function _objetoEIgual(ByVal ServicoTransporteBO As ServicoTransporteBO) As Boolean
        With ServicoTransporteBO
            ' Compares the four data fields only; NoCheckSum is ignored, so a checksum change
            ' alone does not count as an edit.
            If (.CdPessoaUsuaria <> CdPessoaUsuaria) Then Return False
            If (.CdServicoTransporte <> CdServicoTransporte) Then Return False
            If (.DsServicoTransporte <> DsServicoTransporte) Then Return False
            If (.IcSincronizado <> IcSincronizado) Then Return False
        End With

        Return True
    End Function

    Private Function _consultarIdentificadorServicoTransporte(ByRef dal As IServicoTransporteDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim _servicoTransporteDAL As IServicoTransporteDAL = FabricaDeDados.FabricarServicoTransporteDAL()
        Dim _listaErro As New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = Nothing

        ' Se esta executando uma sincronização, não executa as validações
        If (IcSincronizando = True) Then Exit Sub

        ' Valida se o registro esta atualizado
        Dim noCheckSumAtual As Integer
        If (NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterando) Then
            ' The stored checksum must equal the one loaded into this object; for example, loaded
            ' 41 while the database now holds 42 adds the outdated-record error.
            noCheckSumAtual = _servicoTransporteDAL._obterNoCheckSum(BDados, CdPessoaUsuaria, CdServicoTransporte)
            If (noCheckSumAtual <> Me.NoCheckSum) Then
                _listaErro.Add(New ExceptionValidacaoVO("CdServicoTransporte", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If

        ' Errors accumulate instead of throwing at the first one, so a single exception can carry
        ' several entries; a code of 0 plus an empty description gives two.
        If (CdPessoaUsuaria = Nothing) Then
            _listaErro.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            erro = True
        End If

        If (CdServicoTransporte = Nothing) Then
            _listaErro.Add(New ExceptionValidacaoVO("CdServicoTransporte", "Obrigatório"))
            erro = True
        End If

        ' Nothing also compares equal to String.Empty here, so a null description is rejected too.
        If (DsServicoTransporte = String.Empty) Then
            _listaErro.Add(New ExceptionValidacaoVO("DsServicoTransporte", "Obrigatório"))
            erro = True
        End If

        ' The message uses the code as it stands after any identifier lookup, for example 0 when
        ' it is still missing.
        If (erro) Then Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdServicoTransporte.ToString()), Nothing, _listaErro)
    End Sub

#End Region

End Class
