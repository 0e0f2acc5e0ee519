' Holds one row that links a payment to a personal-account entry, keyed by five parts:
' CdPagamento, CdPessoa, CdPessoaUsuaria, DtLancamento and NoLancamentoCcPessoa. Setters raise a
' change flag that each load clears. Every database call goes through a data-access object that
' FabricaDeDados builds with the shared BDados handle. _salvar chooses _incluir or _alterar from
' NoEdicaoObjeto or, failing that, from whether the key exists; both run _validar, which demands
' every key part and, in edit mode, a matching checksum. _alterar reloads a clone and writes only
' when the stored row differs.
Imports BriviLio.Valor.Comum

''' <summary>
''' Classe de negócio para a tabela de PagamentoPorLanCcPessoa
''' </summary>
Public Class PagamentoPorLanCcPessoaBO
    ''' <summary>
    ''' This field and the other four key parts identify the row in every lookup, existence check
    ''' and delete; a zero number or an unset date counts as missing.
    ''' </summary>
    Private _cdPagamento As Integer  'PrimaryKey
    Private _cdPessoa As Integer  'PrimaryKey
    Private _cdPessoaUsuaria As Integer  'PrimaryKey
    ''' <summary>
    ''' Key part; an unset value equals Date.MinValue, which both _consultar and _validar treat as
    ''' missing.
    ''' </summary>
    Private _dtLancamento As Date  'PrimaryKey
    Private _icSincronizado As Boolean
    Private _noLancamentoCcPessoa As Integer  'PrimaryKey

    ''' <summary>
    ''' Checksum read with the row; in Alterando mode _validar rejects the write when the stored
    ''' value no longer matches it.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the insert or update path in _salvar and enables the checksum test in _validar when
    ''' set to Alterando.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' While true, _validar returns immediately and no key or checksum check runs.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by data setters only on a real change and cleared after each load.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer 'identificador para indicar o último banco de dados selecionado na criação do objeto

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    '''<Summary>Identificador do lançamento de pagamento / recebimento</Summary>
    Public Property CdPagamento() As Integer
        Get
            Return _cdPagamento
        End Get
        Set(ByVal Valor As Integer)
            If _cdPagamento <> Valor Then
                _cdPagamento = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '''<Summary>Identificador da pessoa referente ao lançamento</Summary>
    Public Property CdPessoa() As Integer
        Get
            Return _cdPessoa
        End Get
        Set(ByVal Valor As Integer)
            If _cdPessoa <> Valor Then
                _cdPessoa = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '''<Summary>Identificador da Pessoa Usuaria da empresa usuario do sistema de Controle financeiro</Summary>
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Valor As Integer)
            If _cdPessoaUsuaria <> Valor Then
                _cdPessoaUsuaria = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '''<Summary>Data do Lançamento</Summary>
    Public Property DtLancamento() As Date
        Get
            Return _dtLancamento
        End Get
        Set(ByVal Valor As Date)
            ' Compared with <>, so the full date and time count; the same day with a different
            ' time still raises the change flag.
            If _dtLancamento <> Valor Then
                _dtLancamento = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '''<Summary>Sincroniza deste dado com o banco de dados master ou não</Summary>
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal Valor As Boolean)
            If _icSincronizado <> Valor Then
                _icSincronizado = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '''<Summary>Identificador do Lançamento na conta pessoal</Summary>
    Public Property NoLancamentoCcPessoa() As Integer
        Get
            Return _noLancamentoCcPessoa
        End Get
        Set(ByVal Valor As Integer)
            If _noLancamentoCcPessoa <> Valor Then
                _noLancamentoCcPessoa = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '''<Summary>Informação para verificação de integridade do objeto na hora da alteração do registro</Summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Does not raise the change flag, unlike the data setters.
            _noCheckSum = value
        End Set
    End Property

    '''<Summary>Indica o tipo de edição do objeto na memória com o banco de dados</Summary>
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    '''<Summary>Indica que o objeto está em sincronização com o banco de dados master ou não</Summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    '''<Summary>Instância de acesso ao dados</Summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#Region " Métodos Públicos "

    '''<Summary> Limpa o objeto para o valor inicial</Summary>
    Public Sub Limpar()
        ' Writes fields directly, so the change flag is not raised; edit mode, sync flag and
        ' handle are kept.
        _cdPagamento = 0
        _cdPessoa = 0
        _cdPessoaUsuaria = 0
        _dtLancamento = Date.MinValue
        _icSincronizado = False
        _noLancamentoCcPessoa = 0
        _noCheckSum = 0
    End Sub


    '''<Summary> Método que verifica se o objeto foi atualizado no programa </Summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado

    End Function

    '''<Summary> Atualiza os dados do BD na BO </Summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados

    End Sub

#End Region

#Region " Métodos Com interação com o Banco de Dados "

    '''<Summary>Método para consultar PagamentoPorLanCcPessoa de acordo com o Id</Summary>
    Friend Sub _consultar()
        ' In VB, Nothing for a Date is Date.MinValue, so an unset DtLancamento fails here along
        ' with any zero key, before the data layer is touched.
        If Me.CdPagamento = 0 OrElse Me.CdPessoa = 0 OrElse Me.CdPessoaUsuaria = 0 OrElse Me.DtLancamento = Nothing OrElse Me.NoLancamentoCcPessoa = 0 Then
            Throw New Exception("Erro na consulta da PagamentoPorLanCcPessoa, não foi informado o código para pesquisa")
        End If

        Dim PagamentoPorLanCcPessoaDAL As IPagamentoPorLanCcPessoaDAL = FabricaDeDados.FabricarPagamentoPorLanCcPessoaDAL()
        Dim drPagamentoPorLanCcPessoa As Common.DbDataReader = Nothing

        Try
            drPagamentoPorLanCcPessoa = PagamentoPorLanCcPessoaDAL._consultar(Me.BDados, Me.CdPagamento, Me.CdPessoa, Me.CdPessoaUsuaria, Me.DtLancamento, Me.NoLancamentoCcPessoa)
            ' Only the first row is read; a DBNull date becomes Date.MinValue and other DBNull
            ' columns become 0 or False. If no row is found, the fields keep their values.
            If drPagamentoPorLanCcPessoa.Read Then

                If Not drPagamentoPorLanCcPessoa.Item("Cd_Pagamento") Is System.DBNull.Value Then
                    Me.CdPagamento = drPagamentoPorLanCcPessoa.Item("Cd_Pagamento")
                Else
                    Me.CdPagamento = 0
                End If
                If Not drPagamentoPorLanCcPessoa.Item("Cd_Pessoa") Is System.DBNull.Value Then
                    Me.CdPessoa = drPagamentoPorLanCcPessoa.Item("Cd_Pessoa")
                Else
                    Me.CdPessoa = 0
                End If
                If Not drPagamentoPorLanCcPessoa.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                    Me.CdPessoaUsuaria = drPagamentoPorLanCcPessoa.Item("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = 0
                End If
                If Not drPagamentoPorLanCcPessoa.Item("Dt_Lancamento") Is System.DBNull.Value Then
                    Me.DtLancamento = drPagamentoPorLanCcPessoa.Item("Dt_Lancamento")
                Else
                    Me.DtLancamento = Nothing
                End If
                If Not drPagamentoPorLanCcPessoa.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                    Me.IcSincronizado = drPagamentoPorLanCcPessoa.Item("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = False
                End If
                If Not drPagamentoPorLanCcPessoa.Item("No_LancamentoCcPessoa") Is System.DBNull.Value Then
                    Me.NoLancamentoCcPessoa = drPagamentoPorLanCcPessoa.Item("No_LancamentoCcPessoa")
                Else
                    Me.NoLancamentoCcPessoa = 0
                End If
                If Not drPagamentoPorLanCcPessoa.Item("No_CheckSum") Is System.DBNull.Value Then
                    Me.NoCheckSum = drPagamentoPorLanCcPessoa.Item("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' Runs whether or not a row was found, so the object counts as unchanged after any
            ' lookup.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader on every path; it is still Nothing if the DAL call threw.
            If Not drPagamentoPorLanCcPessoa Is Nothing Then
                drPagamentoPorLanCcPessoa.Close()
            End If
        End Try
    End Sub

    '''<Summary>Método para gravar PagamentoPorLanCcPessoa</Summary>
    Friend Sub _salvar()
        Try
            ' Incluindo inserts and Alterando updates; any other mode asks _existe with all five
            ' key parts. On that path _validar skips the checksum test, because the mode is not
            ' Alterando.
            If Me._noEdicaoObjeto = Enumerador.TipoEdicao.Incluindo Then
                Me._incluir()
            ElseIf Me._noEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
                Me._alterar()
            Else
                Dim PagamentoPorLanCcPessoaDAL As IPagamentoPorLanCcPessoaDAL = FabricaDeDados.FabricarPagamentoPorLanCcPessoaDAL()
                If PagamentoPorLanCcPessoaDAL._existe(Me.BDados, Me.CdPagamento, Me.CdPessoa, Me.CdPessoaUsuaria, Me.DtLancamento, Me.NoLancamentoCcPessoa) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '''<Summary>Método para incluir PagamentoPorLanCcPessoa</Summary>
    Friend Function _incluir() As Integer
        Try
            ' Unlike the bank-account counterpart, inserting here only validates and writes the
            ' row; no management-account entries are produced.
            Dim PagamentoPorLanCcPessoaDAL As IPagamentoPorLanCcPessoaDAL = FabricaDeDados.FabricarPagamentoPorLanCcPessoaDAL()
            'Valida os dados do objeto
            Me._validar()
            'Inclui a PagamentoPorLanCcPessoa no banco de dados
            PagamentoPorLanCcPessoaDAL._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try

            ' Validation runs before the reload, so a missing key or stale checksum stops the
            ' update first.
            Me._validar()

            Dim PagamentoPorLanCcPessoaDAL As IPagamentoPorLanCcPessoaDAL = FabricaDeDados.FabricarPagamentoPorLanCcPessoaDAL()
            ' Sends the update only when the stored row differs from memory.
            If Me._registroFoiAlterado = True Then
                PagamentoPorLanCcPessoaDAL._alterar(Me.BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim PagamentoPorLanCcPessoaDAL As IPagamentoPorLanCcPessoaDAL = FabricaDeDados.FabricarPagamentoPorLanCcPessoaDAL()
            ' Deletes by all five key parts with no validation beforehand.
            PagamentoPorLanCcPessoaDAL._excluir(Me.BDados, Me.CdPagamento, Me.CdPessoa, Me.CdPessoaUsuaria, Me.DtLancamento, Me.NoLancamentoCcPessoa)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone copies the keys and IcSincronizado, then reloads the stored row over them.
        ' Example: memory IcSincronizado True and stored False gives True, so _alterar writes. If
        ' no row exists, the clone keeps the copied values and the result is False. With
        ' validation skipped by IcSincronizando, a missing key makes the clone's lookup throw.
        Dim PagamentoPorLanCcPessoaBOAux As PagamentoPorLanCcPessoaBO = Me._clonarObjeto
        PagamentoPorLanCcPessoaBOAux._consultar()
        Return Not Me._objetoEIgual(PagamentoPorLanCcPessoaBOAux)
    End Function

    ''' <summary>
    ''' Copies all five key parts and IcSincronizado and shares the handle; NoCheckSum and the edit
    ''' mode are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As PagamentoPorLanCcPessoaBO
        Dim PagamentoPorLanCcPessoaBOAux As New PagamentoPorLanCcPessoaBO(Me.BDados)

        With PagamentoPorLanCcPessoaBOAux
            .CdPagamento = Me.CdPagamento
            .CdPessoa = Me.CdPessoa
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DtLancamento = Me.DtLancamento
            .IcSincronizado = Me.IcSincronizado
            .NoLancamentoCcPessoa = Me.NoLancamentoCcPessoa

        End With

        Return PagamentoPorLanCcPessoaBOAux
    End Function

    ''' <summary>
    ''' Compares six fields in order and returns False at the first mismatch; NoCheckSum is not
    ''' compared.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal PagamentoPorLanCcPessoaBO As PagamentoPorLanCcPessoaBO) As Boolean
        With PagamentoPorLanCcPessoaBO

            If .CdPagamento <> Me.CdPagamento Then
                Return False
            ElseIf .CdPessoa <> Me.CdPessoa Then
                Return False
            ElseIf .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            ElseIf .DtLancamento <> Me.DtLancamento Then
                Return False
            ElseIf .IcSincronizado <> Me.IcSincronizado Then
                Return False
            ElseIf .NoLancamentoCcPessoa <> Me.NoLancamentoCcPessoa Then
                Return False

            End If
        End With

        Return True
    End Function

    Private Function _consultarIdentificadorPagamentoPorLanCcPessoa(ByRef dal As IPagamentoPorLanCcPessoaDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()
        Dim PagamentoPorLanCcPessoaDAL As IPagamentoPorLanCcPessoaDAL = FabricaDeDados.FabricarPagamentoPorLanCcPessoaDAL()
        Dim exceptions As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False
        ' Synchronisation bypasses every check below.
        If Me.IcSincronizando Then Exit Sub

        'Caso seja alteração
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
            ' The stored checksum must equal the loaded one; otherwise the record changed after it
            ' was read.
            Dim nCheckSumBDados = PagamentoPorLanCcPessoaDAL._obterNoCheckSum(Me.BDados, Me.CdPagamento, Me.CdPessoa, Me.CdPessoaUsuaria, Me.DtLancamento, Me.NoLancamentoCcPessoa)
            If (nCheckSumBDados <> Me.NoCheckSum) Then
                exceptions.Add(New ExceptionValidacaoVO("CdPagamento", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True
            End If
        End If

        'verifica se a chave CdPessoaUsuaria esta preenchida
        If Me.CdPessoaUsuaria = 0 Then
            exceptions.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            icErro = True
        End If
        'verifica se a chave CdPessoa esta preenchida
        If Me.CdPessoa = 0 Then
            exceptions.Add(New ExceptionValidacaoVO("CdPessoa", "Obrigatório"))
            icErro = True
        End If
        'verifica se a chave CdPagamento esta preenchida
        If Me.CdPagamento = 0 Then
            exceptions.Add(New ExceptionValidacaoVO("CdPagamento", "Obrigatório"))
            icErro = True
        End If
        'verifica se a chave DtLancamento esta preenchida
        If Me.DtLancamento = Nothing OrElse Me.DtLancamento = Date.MinValue Then
            ' Nothing and Date.MinValue are the same Date value, so either test alone catches an
            ' unset date.
            exceptions.Add(New ExceptionValidacaoVO("DtLancamento", "Obrigatório"))
            icErro = True
        End If
        'verifica se a chave NoLancamentoCcPessoa esta preenchida
        If Me.NoLancamentoCcPessoa = 0 Then
            exceptions.Add(New ExceptionValidacaoVO("NoLancamentoCcPessoa", "Obrigatório"))
            icErro = True
        End If

        'Caso haja erros
        If icErro Then
            ' Every failed check is gathered into one exception; a new object with all keys unset
            ' reports five entries, each with the message Obrigatório.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Pagamento Por LanCcPessoa {0}", Me.CdPagamento.ToString), Nothing, exceptions)
        End If
    End Sub

#End Region

End Class
