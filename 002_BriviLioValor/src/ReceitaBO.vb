''' BO da classe que implementa as regras de negócio 
Public Class ReceitaBO

    Private _cdCliente As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdReceita As Integer
    Private _cdSeqReceita As Integer
    Private _dsReceita As String
    Private _dtInclusao As Date
    Private _dtLancamento As Date
    Private _icLancamentoFeitoPeloSistema As Boolean
    Private _icSincronizado As Boolean
    Private _noNota As Integer
    Private _noReceita As Integer
    Private _noTipoLiquidacao As Integer
    Private _vlTotal As Decimal
    Private _nmCliente As String
    Private _cdContaAReceber As Integer
    Private _icConcluido As Boolean
    Private _noCheckSum As Integer
    Private _noRecebimento As Integer
    Private _noLanCcBancaria As Integer
    Private _cdPessoa As Integer
    Private _noLancamentoCcPessoa As Integer
    Private _noLancamentoCaixaGeral As Integer
    Private _noEdicaoObjeto As Valor.Comum.Enumerador.TipoEdicao


    ''' <summary>
    ''' Each setter below raises _icFoiAtualizado only when the new value differs from the stored
    ''' one. For example, setting CdCliente to 5 when it already holds 5 leaves the flag as it was,
    ''' while setting it to 6 turns it on. The exceptions are NoCheckSum, NoEdicaoObjeto and
    ''' IcSincronizando, whose setters never touch the flag.
    ''' </summary>
    Public Property CdCliente() As Integer
        Get
            Return _cdCliente
        End Get
        Set(ByVal value As Integer)
            If _cdCliente <> value Then
                 _cdCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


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


    Public Property CdReceita() As Integer
        Get
            Return _cdReceita
        End Get
        Set(ByVal value As Integer)
            If _cdReceita <> value Then
                 _cdReceita = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property CdSeqReceita() As Integer
        Get
            Return _cdSeqReceita
        End Get
        Set(ByVal value As Integer)
            If _cdSeqReceita <> value Then
                 _cdSeqReceita = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property DsReceita() As String
        Get
            Return _dsReceita
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so assigning "" over
            ' a Nothing description does not mark the object as updated.
            If _dsReceita <> value Then
                 _dsReceita = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property DtInclusao() As Date
        Get
            Return _dtInclusao
        End Get
        Set(ByVal value As Date)
            ' Assigning Nothing to a Date stores Date.MinValue, so a date read as null from the
            ' database and one set to Nothing compare equal here.
            If _dtInclusao <> value Then
                 _dtInclusao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property DtLancamento() As Date
        Get
            Return _dtLancamento
        End Get
        Set(ByVal value As Date)
            If _dtLancamento <> value Then
                 _dtLancamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property IcLancamentoFeitoPeloSistema() As Boolean
        Get
            Return _icLancamentoFeitoPeloSistema
        End Get
        Set(ByVal value As Boolean)
            If _icLancamentoFeitoPeloSistema <> value Then
                 _icLancamentoFeitoPeloSistema = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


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


    Public Property NoNota() As Integer
        Get
            Return _noNota
        End Get
        Set(ByVal value As Integer)
            If _noNota <> value Then
                 _noNota = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoReceita() As Integer
        Get
            Return _noReceita
        End Get
        Set(ByVal value As Integer)
            If _noReceita <> value Then
                 _noReceita = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoTipoLiquidacao() As Integer
        Get
            Return _noTipoLiquidacao
        End Get
        Set(ByVal value As Integer)
            If _noTipoLiquidacao <> value Then
                 _noTipoLiquidacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property VlTotal() As Decimal
        Get
            Return _vlTotal
        End Get
        Set(ByVal value As Decimal)
            If _vlTotal <> value Then
                 _vlTotal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NmCliente() As String
        Get
            Return _nmCliente
        End Get
        Set(ByVal value As String)
            If _nmCliente <> value Then
                 _nmCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property CdContaAReceber() As Integer
        Get
            Return _cdContaAReceber
        End Get
        Set(ByVal value As Integer)
            If _cdContaAReceber <> value Then
                 _cdContaAReceber = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property IcConcluido() As Boolean
        Get
            Return _icConcluido
        End Get
        Set(ByVal value As Boolean)
            If _icConcluido <> value Then
                 _icConcluido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
             ' Unlike the other setters, this one does not raise _icFoiAtualizado, so loading or
             ' changing the checksum alone never makes FoiAtualizado return True.
             _noCheckSum = value
        End Set
    End Property


    Public Property NoRecebimento() As Integer
        Get
            Return _noRecebimento
        End Get
        Set(ByVal value As Integer)
            If _noRecebimento <> value Then
                 _noRecebimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoLanCcBancaria() As Integer
        Get
            Return _noLanCcBancaria
        End Get
        Set(ByVal value As Integer)
            If _noLanCcBancaria <> value Then
                 _noLanCcBancaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property CdPessoa() As Integer
        Get
            Return _cdPessoa
        End Get
        Set(ByVal value As Integer)
            If _cdPessoa <> value Then
                 _cdPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoLancamentoCcPessoa() As Integer
        Get
            Return _noLancamentoCcPessoa
        End Get
        Set(ByVal value As Integer)
            If _noLancamentoCcPessoa <> value Then
                 _noLancamentoCcPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoLancamentoCaixaGeral() As Integer
        Get
            Return _noLancamentoCaixaGeral
        End Get
        Set(ByVal value As Integer)
            If _noLancamentoCaixaGeral <> value Then
                 _noLancamentoCaixaGeral = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoEdicaoObjeto() As Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Valor.Comum.Enumerador.TipoEdicao)
             ' The edit mode is not part of the record's data: setting it does not raise the
             ' update flag, and _clonarObjeto and _objetoEIgual ignore it.
             _noEdicaoObjeto = value
        End Set
    End Property


    Private _icSincronizando As Boolean
    ''' Informa se a informação esta sendo sincronizada entre os dados no servidor e o dispositivo se true não valida o registro. 
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal Value As Boolean)
             ' When True, _validar returns at once and none of its checks run, including the
             ' checksum and closing-date checks.
             _icSincronizando = Value
        End Set
    End Property


    Private _BDados As BancoDeDados
    ''' Informação do banco de dados 
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            ' The same BancoDeDados instance is handed to every DAL call and to the helper BOs
            ' created in _validar and _clonarObjeto.
            Return _BDados
        End Get
    End Property

    Private _idConexaoCarregada As Integer

#Region "Métodos Públicos"

    ''' Método de construção da classe de regra de negócio
    Friend Sub New(ByRef BDados As BancoDeDados)
        MyBase.New()
        ' Only the reference is kept. The caller keeps ownership of the connection object, and
        ' DefinirBDados can replace it later.
        _BDados = BDados
    End Sub
    ''' Método que limpa o objeto BO 
    Public Sub Limpar()

        ' Fields are written directly, bypassing the setters, so _icFoiAtualizado keeps whatever
        ' value it had. NoEdicaoObjeto, IcSincronizando and the database reference are not reset.
        ' Integer fields set to Nothing become 0, and Date fields become Date.MinValue.
        Me._cdCliente = 0
        Me._cdPessoaUsuaria = 0
        Me._cdReceita = 0
        Me._cdSeqReceita = 0
        Me._dsReceita = String.Empty
        Me._dtInclusao = Nothing
        Me._dtLancamento = Nothing
        Me._icLancamentoFeitoPeloSistema = False
        Me._icSincronizado = False
        Me._noNota = 0
        Me._noReceita = 0
        Me._noTipoLiquidacao = 0
        Me._vlTotal = 0
        Me._nmCliente = String.Empty
        Me._noLancamentoCcPessoa = 0
        Me._cdPessoa = Nothing
        Me._noLanCcBancaria = Nothing
        Me._noLancamentoCaixaGeral = Nothing
        Me._noRecebimento = Nothing
        Me._cdContaAReceber = 0
        Me._icConcluido = False
        Me._noCheckSum = Nothing

    End Sub

    ''' <summary>
    ''' Dirty flag shared by all change-tracking setters. _consultar clears it after loading, so it
    ''' reports only changes made after the last load.
    ''' </summary>
    Dim _icFoiAtualizado As Boolean = False
    ''' Informa se o objeto foi atualizado, isto é, se a propriedade de uma variável for alterada, esta função retornará true 
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' Altera o banco 
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' Replaces the connection used by every later persistence call on this object. Clones made
        ' afterwards inherit the new one.
        _BDados = BDados
    End Sub


#End Region

#Region "Persistencia"

    ''' Método de que faz a consulta de um registro que implementa a interface IReceitaDAL 
    Friend Sub _consultar()

        ' CdPessoaUsuaria and NoReceita together form the lookup key. If either is 0, nothing is
        ' queried and a plain Exception is thrown.
        If Me.CdPessoaUsuaria = 0 OrElse Me.NoReceita = 0 Then
            Throw New Exception("Erro na consulta da Receita, não foi informado o código para pesquisa")
        End If

        Dim dal As IReceitaDAL = FabricaDeDados.FabricarReceitaDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing

        Try

            ' Only CdPessoaUsuaria and NoReceita are supplied as search values. The remaining
            ' arguments are passed as Nothing, 0 or an empty string.
            dr = dal._consultar(BDados, Me.CdPessoaUsuaria, Nothing, Nothing, 0, Me.NoReceita, "")

            ' Only the first row is read. If no row matches, every property keeps its current
            ' value, but the update flag is still cleared below.
            If dr.Read Then

                ' Each column is copied through its property setter. A null column maps to the
                ' type's default: 0 for numbers, False for flags, Date.MinValue for dates,
                ' String.Empty for text.
                If dr("Cd_Cliente") IsNot DBNull.Value Then
                    Me.CdCliente = dr("Cd_Cliente")
                Else
                    Me.CdCliente = Nothing
                End If

                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If

                If dr("Cd_Receita") IsNot DBNull.Value Then
                    Me.CdReceita = dr("Cd_Receita")
                Else
                    Me.CdReceita = Nothing
                End If

                If dr("Cd_SeqReceita") IsNot DBNull.Value Then
                    Me.CdSeqReceita = dr("Cd_SeqReceita")
                Else
                    Me.CdSeqReceita = Nothing
                End If

                If dr("Ds_Receita") IsNot DBNull.Value Then
                    Me.DsReceita = dr("Ds_Receita")
                Else
                    Me.DsReceita = String.Empty
                End If

                If dr("Dt_Inclusao") IsNot DBNull.Value Then
                    Me.DtInclusao = dr("Dt_Inclusao")
                Else
                    Me.DtInclusao = Nothing
                End If

                If dr("Dt_Lancamento") IsNot DBNull.Value Then
                    Me.DtLancamento = dr("Dt_Lancamento")
                Else
                    Me.DtLancamento = Nothing
                End If

                If dr("Ic_LancamentoFeitoPeloSistema") IsNot DBNull.Value Then
                    Me.IcLancamentoFeitoPeloSistema = dr("Ic_LancamentoFeitoPeloSistema")
                Else
                    Me.IcLancamentoFeitoPeloSistema = Nothing
                End If

                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = dr("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If

                If dr("No_Nota") IsNot DBNull.Value Then
                    Me.NoNota = dr("No_Nota")
                Else
                    Me.NoNota = Nothing
                End If

                If dr("No_Receita") IsNot DBNull.Value Then
                    Me.NoReceita = dr("No_Receita")
                Else
                    Me.NoReceita = Nothing
                End If

                If dr("No_TipoLiquidacao") IsNot DBNull.Value Then
                    Me.NoTipoLiquidacao = dr("No_TipoLiquidacao")
                Else
                    Me.NoTipoLiquidacao = Nothing
                End If

                If dr("Vl_Total") IsNot DBNull.Value Then
                    Me.VlTotal = dr("Vl_Total")
                Else
                    Me.VlTotal = Nothing
                End If

                If dr("Nm_Cliente") IsNot DBNull.Value Then
                    Me.NmCliente = dr("Nm_Cliente")
                Else
                    Me.NmCliente = String.Empty
                End If

                If dr("No_CheckSum") IsNot DBNull.Value Then
                    ' The checksum loaded here is the value _validar compares against the database
                    ' before an alteration. An object must therefore be consulted before it is
                    ' edited in Alterar mode.
                    Me.NoCheckSum = dr("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            'registra que não houve alteração do objeto
            _icFoiAtualizado = False

        Catch ex As Exception
            ' Any failure, including a missing column in the reader, is rethrown to the caller.
            Throw ex
        Finally
            ' The Finally block closes the reader on both the success and failure paths, because
            ' dr starts as Nothing and is only set once the query returns.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

    ''' Salva ou altera o registro 
    Friend Sub _salvar()

        Try

            ' Incluir and Alterar force their path. Any other edit mode asks the database whether
            ' the key CdPessoaUsuaria plus NoReceita exists and chooses alter or include from that
            ' answer.
            If Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else

                Dim dal As IReceitaDAL = FabricaDeDados.FabricarReceitaDAL()

                If dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.NoReceita) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If

            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    ''' Inclui as informações no banco de dados 
    Friend Function _incluir() As Integer

        Try

            Dim dal As IReceitaDAL = FabricaDeDados.FabricarReceitaDAL()

            ' Identifiers are fetched before _validar runs, because _validar rejects a NoReceita
            ' or CdSeqReceita of 0. A caller can still supply its own values, and only zeros are
            ' replaced.
            If Me.NoReceita = 0 Then
                Me.NoReceita = Me._consultarIdentificadorReceita(dal)
            End If

            If Me.CdSeqReceita = 0 Then
                Me.CdSeqReceita = Me._consultarSeqReceita(dal)
            End If

            'valida se os atributos obrigatórios foram informados
            Me._validar()

            ' The whole object is passed to the DAL, which reads the property values to build the
            ' insert.
            dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

        ' Returns the NoReceita that was used, including one generated above, so the caller learns
        ' the new key.
        Return Me.NoReceita

    End Function

    ''' Altera as informações no banco de dados 
    Friend Function _alterar()

        ' _alterar has no declared return type, so it returns Object. Exiting early yields Nothing
        ' instead of NoReceita.
        Try
            'valida se os atributos obrigatorios foram informados

            Me._validar()

            Dim dal As IReceitaDAL = FabricaDeDados.FabricarReceitaDAL()

            ' _registroFoiAlterado queries the database once more. When none of the compared
            ' fields differ, the update is skipped and no write occurs.
            If Me._registroFoiAlterado = False Then
                Exit Function
            End If

            dal._alterar(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

        Return Me.NoReceita


    End Function

    ''' Exclui as informações no banco de dados 
    Friend Sub _excluir()

        Try

            Dim dal As IReceitaDAL = FabricaDeDados.FabricarReceitaDAL()
            Dim BDados As BancoDeDados = Me.BDados
            ' Deletion uses only the key CdPessoaUsuaria plus NoReceita and runs no validation
            ' first.
            dal._excluir(BDados, Me.CdPessoaUsuaria, Me.NoReceita)

        Catch ex As Exception
            Throw ex
        End Try


    End Sub

#End Region

#Region "Métodos"

    ''' Informa se o registro foi alterado, ou seja, se satisfaz a condição: o valor das variáveis é diferente do valor da propriedade no banco de dados. 
    Friend Function _registroFoiAlterado() As Boolean
        ' A copy is needed because _consultar overwrites the properties of the object it runs on.
        ' Reloading the copy leaves this object's pending values intact. If no row is found, the
        ' copy keeps the copied values, so the comparison finds them equal and the result is
        ' False.
        Dim BO As ReceitaBO = Me._clonarObjeto

        BO._consultar()

        Return Not Me._objetoEIgual(BO)
    End Function

    ''' Clona o objeto BO tirando as referências 
    Friend Function _clonarObjeto() As ReceitaBO
        ' Only the thirteen fields compared by _objetoEIgual are copied, which includes the key
        ' CdPessoaUsuaria plus NoReceita needed by _consultar. The copy shares this object's
        ' database reference.
        Dim BO As New ReceitaBO(Me.BDados)
        With BO

            .CdCliente = Me.CdCliente
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdReceita = Me.CdReceita
            .CdSeqReceita = Me.CdSeqReceita
            .DsReceita = Me.DsReceita
            .DtInclusao = Me.DtInclusao
            .DtLancamento = Me.DtLancamento
            .IcLancamentoFeitoPeloSistema = Me.IcLancamentoFeitoPeloSistema
            .IcSincronizado = Me.IcSincronizado
            .NoNota = Me.NoNota
            .NoReceita = Me.NoReceita
            .NoTipoLiquidacao = Me.NoTipoLiquidacao
            .VlTotal = Me.VlTotal

        End With

        Return BO

    End Function

    ''' Cheque se os objetos são iguais 
    Friend Function _objetoEIgual(ByVal ReceitaBO As ReceitaBO) As Boolean

        ' Returns False at the first field that differs. DsReceita uses VB string comparison, so
        ' Nothing and an empty string count as equal.
        With ReceitaBO

            If .CdCliente <> Me.CdCliente Then Return False
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .CdReceita <> Me.CdReceita Then Return False
            If .CdSeqReceita <> Me.CdSeqReceita Then Return False
            If .DsReceita <> Me.DsReceita Then Return False
            If .DtInclusao <> Me.DtInclusao Then Return False
            If .DtLancamento <> Me.DtLancamento Then Return False
            If .IcLancamentoFeitoPeloSistema <> Me.IcLancamentoFeitoPeloSistema Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NoNota <> Me.NoNota Then Return False
            If .NoReceita <> Me.NoReceita Then Return False
            If .NoTipoLiquidacao <> Me.NoTipoLiquidacao Then Return False
            If .VlTotal <> Me.VlTotal Then Return False


            Return True

        End With

    End Function

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Delegates to the DAL to get a new NoReceita. _incluir calls it only when NoReceita is 0.
    ''' </summary>
    Private Function _consultarIdentificadorReceita(ByRef dal As IReceitaDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Delegates to the DAL to get a new CdSeqReceita. _incluir calls it only when CdSeqReceita is
    ''' 0.
    ''' </summary>
    Private Function _consultarSeqReceita(ByRef dal As IReceitaDAL) As Integer
        Return dal._consultarSeqReceita(Me.BDados)
    End Function

#End Region

#Region "Validação dos dados"

    ''' Faz a validação básica do objeto 
    Private Sub _validar()

        ' Every failing check adds an entry to itens rather than stopping. The caller receives all
        ' problems in one ErroValidacaoException thrown at the end.
        Dim dal As IReceitaDAL = FabricaDeDados.FabricarReceitaDAL()

        Dim itens As New List(Of ExceptionValidacaoVO)
        Dim temErro As Boolean = False

        'se está sincronizando não realiza validação
        If Me.IcSincronizando = True Then
            Exit Sub
        End If

        'Caso a edição do objeto seja uma alteração, valide se ele não foi
        'alterado no banco antes de ser alterado aqui, se foi. Gere um erro. Isto é,
        'não é permitido alterar um registro desatualizado
        If Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Alterar Then
            ' Optimistic concurrency check. The checksum stored now must match the one loaded by
            ' _consultar. If another process changed the row in between, the values differ and the
            ' edit is refused.
            If dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.NoReceita) <> Me.NoCheckSum Then
                itens.Add(New ExceptionValidacaoVO("NoReceita", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                temErro = True
            End If
        End If

        ' Comparing an Integer with Nothing is the same as comparing it with 0, so these
        ' required-field checks reject zero.
        If Me.CdPessoaUsuaria = Nothing Then
            itens.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            temErro = True
        End If

        If Me.NoReceita = Nothing Then
            itens.Add(New ExceptionValidacaoVO("NoReceita", "Obrigatório"))
            temErro = True
        End If

        If Me.CdSeqReceita = Nothing Then
            itens.Add(New ExceptionValidacaoVO("CdSeqReceita", "Obrigatório"))
            temErro = True
        End If

        ' The closing date comes from a different source depending on the machine name. On the
        ' named machine it is FechamentoDiarioBO.DtFechamentoGerencial; elsewhere it is
        ' EmpresaUsuariaBO.DtUltimoFechamento. Both are loaded for the same CdPessoaUsuaria.
        If My.Computer.Name = "NBTESTE01" Then
            Dim fechamento As New FechamentoDiarioBO(Me.BDados)

            fechamento.CdPessoaUsuaria = Me.CdPessoaUsuaria
            fechamento._consultar()

            ' A posting dated on or before the closing date is refused, unless the company's
            ' CdCgcCpf equals the fixed value in the condition. The operator is And, not AndAlso,
            ' so both sides are always evaluated.
            If Me.DtLancamento <= fechamento.DtFechamentoGerencial And fechamento.CdCgcCpf <> "11.222.333/0001-44" Then
                itens.Add(New ExceptionValidacaoVO("NoReceita", "O movimento desse dia foi fechado, operação não permitida."))
                temErro = True
            End If
        Else
            Dim empresaUsuaria As New EmpresaUsuariaBO(Me.BDados)

            empresaUsuaria.CdPessoaUsuaria = Me.CdPessoaUsuaria
            empresaUsuaria._consultar()

            ' Same rule as the other branch, with the closing date taken from the company record
            ' and the CdCgcCpf read from the person returned by _obterPessoa. For example, a
            ' closing on the 10th rejects postings dated the 10th or earlier.
            If Me.DtLancamento <= empresaUsuaria.DtUltimoFechamento And empresaUsuaria._obterPessoa(False).CdCgcCpf <> "11.222.333/0001-44" Then
                itens.Add(New ExceptionValidacaoVO("NoReceita", "O movimento desse dia foi fechado, operação não permitida."))
                temErro = True
            End If

        End If

        ' Value checks apply only to a concluded receita, so an unfinished one may be saved with a
        ' zero total.
        If Me.IcConcluido Then

            If Me.VlTotal = 0 Then
                itens.Add(New ExceptionValidacaoVO("NoReceita", "É obrigatório informar o valor da Receita"))
                temErro = True
            End If

            ' Whichever way the reversal check answers, the total must equal the DAL's
            ' contrapartida exactly. For example, VlTotal 150.00 against a contrapartida of 150.00
            ' passes, while 149.99 leaves a difference of 0.01 and fails.
            If dal._existeEstornoDeDespesa(Me.BDados, Me.CdPessoaUsuaria, Me.NoReceita) <> False Then
                If Me.VlTotal - dal._obterContrapartida(Me.BDados, Me.CdPessoaUsuaria, Me.NoReceita) <> 0 Then
                    itens.Add(New ExceptionValidacaoVO("NoReceita", "Contrapartida não confere com o valor da Receita"))
                    temErro = True
                End If
            Else
                If Me.VlTotal - dal._obterContrapartida(Me.BDados, Me.CdPessoaUsuaria, Me.NoReceita) <> 0 Then
                    itens.Add(New ExceptionValidacaoVO("NoReceita", "Contrapartida não confere com o valor da Receita"))
                    temErro = True
                End If
            End If

        End If

        If temErro = True Then
            ' The message carries NoReceita, and itens lists each failing field and reason for the
            ' caller to display.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Receita {0}", Me.NoReceita.ToString), Nothing, itens)
        End If

    End Sub

#End Region

End Class
