''' <summary>
''' Holds one card-billing record identified by the pair CdContaAReceber and CdPessoaUsuaria, and
''' loads, saves and deletes it through an IFaturamentoCartoesDAL obtained from FabricaDeDados on
''' each call. Every DAL call receives both codes, so neither may be zero for a lookup or a save to
''' pass. Changes made through the data-property setters raise a shared change flag, which
''' _consultar clears after reading a row. _salvar picks insert or update from NoEdicaoObjeto, or
''' asks the DAL whether the pair exists. Updates are validated against the stored checksum and are
''' written only when a freshly loaded clone differs from this object.
''' </summary>
Public Class FaturamentoCartoesBO
    Private _cdContaAReceber As Int32
    Public Property CdContaAReceber() As Int32
        Get
            Return _cdContaAReceber
        End Get
        Set(value As Int32)
            ' An assignment of the value already held does not mark the object as changed; each
            ' data property of this class applies the same rule.
            If Not _cdContaAReceber = value Then
                _cdContaAReceber = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _cdPessoaUsuaria As Int32
    Public Property CdPessoaUsuaria() As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Int32)
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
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

    Private _noDespesa As Int32
    Public Property NoDespesa() As Int32
        Get
            Return _noDespesa
        End Get
        Set(value As Int32)
            If Not _noDespesa = value Then
                _noDespesa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _dsDespesa As String
    Public Property DsDespesa() As String
        Get
            Return _dsDespesa
        End Get
        Set(value As String)
            If Not _dsDespesa = value Then
                _dsDespesa = value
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
            ' Setting the checksum never raises the change flag. The value is what _validar
            ' compares with the database when the edit mode is Alterando.
            _noCheckSum = value
        End Set
    End Property

    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
            ' Drives the branch taken in _salvar and whether the stale-row checksum check in
            ' _validar applies.
            _noEdicaoObjeto = value
        End Set
    End Property

    Private _icSincronizando As Boolean
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            ' When True, _validar returns immediately and skips every check, including the two
            ' required-code checks.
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
    ''' Raised by the data-property setters and cleared at the end of _consultar; FoiAtualizado
    ''' exposes it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Int32

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Public Sub Limpar()
        ' Fields are reset directly rather than through the setters, so the change flag is not
        ' touched. The edit mode, synchronizing flag and database handle are also left as they
        ' were.
        _cdContaAReceber = 0
        _cdPessoaUsuaria = 0
        _icSincronizado = False
        _noDespesa = 0
        _dsDespesa = String.Empty

        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' A lookup needs the whole pair: if either code is zero, a plain Exception is thrown
        ' before the DAL is created.
        If Me.CdContaAReceber = 0 OrElse Me.CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da FaturamentoCartoes, não foi informado o código para pesquisa")

        Dim DAL As IFaturamentoCartoesDAL = FabricaDeDados.FabricarFaturamentoCartoesDAL
        Dim DR As Data.Common.DbDataReader = Nothing

        Try
            DR = DAL._consultar(BDados, Me.CdContaAReceber, Me.CdPessoaUsuaria)

            ' If the pair matches no row, every field keeps its prior value, but the change flag
            ' below is still cleared.
            If DR.Read Then

                ' Each null column becomes 0, False or an empty string. Going through the setters
                ' raises the change flag, which is reset to False after the last column.
                If DR.Item("Cd_ContaAReceber") IsNot DBNull.Value Then
                    CdContaAReceber = DR.Item("Cd_ContaAReceber")
                Else
                    CdContaAReceber = 0
                End If

                If DR.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = DR.Item("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = 0
                End If

                If DR.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = DR.Item("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If

                If DR.Item("No_Despesa") IsNot DBNull.Value Then
                    NoDespesa = DR.Item("No_Despesa")
                Else
                    NoDespesa = 0
                End If

                If DR.Item("Ds_Despesa") IsNot DBNull.Value Then
                    DsDespesa = DR.Item("Ds_Despesa")
                Else
                    DsDespesa = String.Empty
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
            ' DR remains Nothing when the DAL call fails, so the check avoids closing a reader
            ' that was never opened.
            If DR IsNot Nothing Then
                DR.Close()
            End If
        End Try
    End Sub

    'Verifica se o objeto existe, se sim ele altera, se nao ele inclui no banco de dados
    Friend Sub _salvar()
        Try
            ' Incluindo always inserts and Alterando always updates; any other mode defers to the
            ' database below.
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
                _alterar()
            Else
                ' The existence test uses both codes. For example, with CdContaAReceber 10 and
                ' CdPessoaUsuaria 3, an existing pair (10, 3) is updated and any other case is
                ' inserted.
                Dim DAL As IFaturamentoCartoesDAL = FabricaDeDados.FabricarFaturamentoCartoesDAL
                If DAL._existe(BDados, Me.CdContaAReceber, Me.CdPessoaUsuaria) Then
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
            Dim DAL As IFaturamentoCartoesDAL = FabricaDeDados.FabricarFaturamentoCartoesDAL

            ' A failed validation throws before DAL._incluir, so an insert with a zero code writes
            ' nothing.
            Me._validar()

            DAL._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            Me._validar()

            Dim DAL As IFaturamentoCartoesDAL = FabricaDeDados.FabricarFaturamentoCartoesDAL

            ' Validation has already passed at this point. The write happens only when the stored
            ' row and this object disagree on a compared field.
            If Me._registroFoiAlterado Then
                DAL._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As IFaturamentoCartoesDAL = FabricaDeDados.FabricarFaturamentoCartoesDAL

            dal._excluir(Me.BDados, Me.CdContaAReceber, Me.CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone is built with the same database handle and carries both codes, which its
        ' _consultar needs to reload the stored row over the copied values. If the pair is not
        ' found, the clone still holds this object's values, so the comparison reports no change
        ' and no update is issued.
        Dim FaturamentoCartoesCSemAlterações As FaturamentoCartoesBO = Me._clonarObjeto

        'Carrega o objeto origianl sem alterações para comparar com o objeto que esta sendo alterado, para saber se esta tentando alterar um objeto desatualizado
        FaturamentoCartoesCSemAlterações._consultar()

        Return Not Me._objetoEIgual(FaturamentoCartoesCSemAlterações)
    End Function

    'retorna um clone do objeto
    Friend Function _clonarObjeto() As FaturamentoCartoesBO
        Dim FaturamentoCartoes As New FaturamentoCartoesBO(BDados)

        With FaturamentoCartoes
            .CdContaAReceber = Me.CdContaAReceber
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcSincronizado = Me.IcSincronizado
            .NoDespesa = Me.NoDespesa
        End With

        Return FaturamentoCartoes
    End Function

    'Verifica se o objeto é igual carregando todas as informacoes
    Friend Function _objetoEIgual(ByVal FaturamentoCartoesBO As FaturamentoCartoesBO) As Boolean
        With FaturamentoCartoesBO
            ' The comparison covers the two codes, IcSincronizado and NoDespesa. DsDespesa and
            ' NoCheckSum are not among the compared fields.
            If Not .CdContaAReceber = _cdContaAReceber Then Return False
            If Not .CdPessoaUsuaria = _cdPessoaUsuaria Then Return False
            If Not .IcSincronizado = _icSincronizado Then Return False
            If Not .NoDespesa = _noDespesa Then Return False
        End With

        Return True
    End Function

    Private Function _consultarIdentificadorFaturamentoCartoes(ByRef dal As IFaturamentoCartoesDAL) As Int32
        Dim identificador As Int32

        identificador = dal._consultarIdentificador(BDados)

        Return identificador
    End Function

    Private Sub _validar()
        Dim DAL As IFaturamentoCartoesDAL = FabricaDeDados.FabricarFaturamentoCartoesDAL

        Dim listaExceptionValidacaoVOs As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False

        ' Returning here means a synchronizing save skips both the checksum check and the
        ' required-code checks.
        If Me.IcSincronizando Then Return

        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then

            ' The checksum is read for the same code pair. Example: loaded with 7 while the
            ' database now reports 8, the error is filed under CdContaAReceber and the update is
            ' refused.
            Dim NoCheckSumAtual As Int32 = DAL._obterNoCheckSum(Me.BDados, Me.CdContaAReceber, Me.CdPessoaUsuaria)

            If Not NoCheckSumAtual = Me.NoCheckSum Then
                listaExceptionValidacaoVOs.Add(New ExceptionValidacaoVO("CdContaAReceber", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If

        ' Both required-code checks run independently, so a pair of zeros yields two entries in
        ' the list, in addition to any checksum error.
        If Me.CdPessoaUsuaria = 0 Then
            listaExceptionValidacaoVOs.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            existeErro = True
        End If

        If Me.CdContaAReceber = 0 Then
            listaExceptionValidacaoVOs.Add(New ExceptionValidacaoVO("CdContaAReceber", "Obrigatório"))
            existeErro = True
        End If

        If existeErro Then
            ' All collected errors travel in one ErroValidacaoException. Its message shows only
            ' CdContaAReceber, even when the failure concerns CdPessoaUsuaria.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Faturamento Cartões {0}", Me.CdContaAReceber.ToString), Nothing, listaExceptionValidacaoVOs)
        End If
    End Sub

End Class
