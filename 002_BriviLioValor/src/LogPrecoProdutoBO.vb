''' <summary>
''' Holds one price-log row identified by person, product and edit date, and routes loading, saving
''' and deleting through the DAL from FabricaDeDados, always passing the current BDados. Setters for
''' the key and data fields raise _icFoiAtualizado only on a real change, and _consultar clears it
''' after loading. _salvar picks insert or update from NoEdicaoObjeto, or from the DAL's existence
''' check when it is neither, and both paths run _validar first. An update reaches the DAL only when
''' a copy reloaded from the database differs from this object. In Alterar mode it also needs the
''' stored checksum to still match NoCheckSum, unless IcSincronizando is set.
''' </summary>
Public Class LogPrecoProdutoBO

#Region "Atributos"

    Private _conexao As Common.DbConnection
    Private _cdPessoaUsuaria As Integer
    Private _cdProduto As Integer
    Private _cdUsuarioEdicao As Integer
    Private _dtEdicao As DateTime
    Private _vlPreco As Decimal
    ''' <summary>
    ''' Checksum from the last load; _validar compares it with the stored value before an Alterar,
    ''' and its setter never raises the change flag.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the path taken by _salvar and whether _validar runs the checksum check.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, skipping both the checksum check and the required-field
    ''' checks.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Assigning Nothing to a Boolean gives False, so a new object starts out reporting no changes.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

#End Region

#Region "Construtores"

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            ' Re-assigning an equal value leaves the flag as it is; the other key and data setters
            ' below follow the same pattern.
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdProduto As Integer
        Get
            Return _cdProduto
        End Get
        Set(value As Integer)
            If _cdProduto <> value Then
                _cdProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdUsuarioEdicao As Integer
        Get
            Return _cdUsuarioEdicao
        End Get
        Set(value As Integer)
            If _cdUsuarioEdicao <> value Then
                _cdUsuarioEdicao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtEdicao As Date
        Get
            Return _dtEdicao
        End Get
        Set(value As Date)
            If _dtEdicao <> value Then
                _dtEdicao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlPreco As Decimal
        Get
            Return _vlPreco
        End Get
        Set(value As Decimal)
            If _vlPreco <> value Then
                _vlPreco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Métodos públicos"

    ''' <summary>
    ''' Método responsável por limpar os dados do objeto LogPrecoProduto
    ''' </summary>
    Public Sub Limpar()

        ' Fields are written directly, so _icFoiAtualizado keeps its value; Nothing leaves 0 for
        ' the codes and price and Date.MinValue for the date, while NoEdicaoObjeto,
        ' IcSincronizando and BDados are not reset.
        _cdPessoaUsuaria = Nothing
        _cdProduto = Nothing
        _cdUsuarioEdicao = Nothing
        _dtEdicao = Nothing
        _vlPreco = Nothing

        _noCheckSum = Nothing

    End Sub

    ''' <summary>
    ''' Método que retorna True se algum dado foi atualizado ou False se não foi atualizado
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        ' Goes back to False after each _consultar, whether or not a row was found.
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' Re-binds the object after construction; every later DAL call, and any clone made
        ' afterwards, uses the new BDados.
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos internos"

    ''' <summary>
    ''' Método responsável por consultar um LogPrecoProduto
    ''' </summary>
    Friend Sub _consultar()

        ' Nothing compares as 0 for the codes and as Date.MinValue for the date, so any unset key
        ' part stops the query before the DAL is reached.
        If CdPessoaUsuaria = Nothing OrElse
            CdProduto = Nothing OrElse
            DtEdicao = Nothing Then
            Throw New Exception("Erro na consulta da LogPrecoProduto, não foi informado o código para pesquisa")
        End If

        Dim _dal As ILogPrecoProdutoDAL = FabricaDeDados.FabricarLogPrecoProdutoDAL()
        Dim rd As Common.DbDataReader = Nothing

        Try

            rd = _dal._consultar(BDados, CdPessoaUsuaria, CdProduto, Nothing, DtEdicao)

            ' Only the first row is read; when no row comes back, every field keeps the value it
            ' had.
            If rd.Read Then

                If rd("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = CInt(rd("Cd_PessoaUsuaria"))
                Else
                    CdPessoaUsuaria = Nothing
                End If

                If rd("Cd_Produto") IsNot DBNull.Value Then
                    CdProduto = CInt(rd("Cd_Produto"))
                Else
                    CdProduto = Nothing
                End If

                If rd("Cd_UsuarioEdicao") IsNot DBNull.Value Then
                    CdUsuarioEdicao = CInt(rd("Cd_UsuarioEdicao"))
                Else
                    CdUsuarioEdicao = Nothing
                End If

                If rd("Dt_Edicao") IsNot DBNull.Value Then
                    DtEdicao = CDate(rd("Dt_Edicao"))
                Else
                    DtEdicao = Nothing
                End If

                If rd("Vl_Preco") IsNot DBNull.Value Then
                    VlPreco = CDec(rd("Vl_Preco"))
                Else
                    VlPreco = Nothing
                End If

                If rd("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = CInt(rd("No_CheckSum"))
                Else
                    NoCheckSum = Nothing
                End If

            End If

            ' The setters above may have raised the flag; clearing it here makes a freshly loaded
            ' object report no changes, also when no row was found.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Closing in Finally frees the reader whether the mapping succeeded or threw.
            If rd IsNot Nothing Then rd.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Método resposável por incluir ou alterar um novo LogPrecoProduto, utilizando como parâmetro o indicador da edição
    ''' </summary>
    Friend Sub _salvar()
        Try
            ' Incluir and Alterar are taken as given; any other value falls back to asking the DAL
            ' whether the composite key already exists.
            If _noEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf _noEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim _dal As ILogPrecoProdutoDAL = FabricaDeDados.FabricarLogPrecoProdutoDAL()

                ' On this path NoEdicaoObjeto is not Alterar, so _validar skips the checksum check
                ' even when an update follows.
                If _dal._existe(BDados, CdPessoaUsuaria, CdProduto, DtEdicao) Then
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
    ''' Método responsável por incluir um LogPrecoProduto
    ''' </summary>
    Friend Function _incluir() As Integer
        Try

            Dim _dal As ILogPrecoProdutoDAL = FabricaDeDados.FabricarLogPrecoProdutoDAL()

            ' Validation runs before the insert so an incomplete object never reaches the DAL;
            ' outside Alterar mode no checksum check is made.
            _validar()

            _dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Método responsável por alterar um LogPrecoProduto
    ''' </summary>
    Friend Function _alterar()

        Try

            'Realizar validação dos dados 
            _validar()

            Dim _dal As ILogPrecoProdutoDAL = FabricaDeDados.FabricarLogPrecoProdutoDAL()

            ' This reloads the record through a clone; when nothing differs, the update is skipped
            ' and nothing is written.
            If _registroFoiAlterado() Then
                _dal._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Sub _excluir()

        Try
            Dim _dal As ILogPrecoProdutoDAL = FabricaDeDados.FabricarLogPrecoProdutoDAL()

            ' Deletes by the three key parts only, with no validation or checksum check.
            _dal._excluir(BDados, CdPessoaUsuaria, CdProduto, DtEdicao)


        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Método responsável por verificar se houve modificação entre os dados do objeto em memória com os gravados no banco de dados
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        ' The clone carries only the key and data fields, so its _consultar loads by the same key
        ' without touching this object. For example, if no row exists for that key, the clone
        ' keeps the copied values, compares equal, and the function returns False.
        Dim _objetoTemp As LogPrecoProdutoBO = Me._clonarObjeto()
        _objetoTemp._consultar()

        Return Not Me._objetoEIgual(_objetoTemp)

    End Function

    ''' <summary>
    ''' Método responsável por clonar o objeto de LogPrecoProdutoBO
    ''' </summary>
    Friend Function _clonarObjeto() As LogPrecoProdutoBO

        ' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied; the clone takes this
        ' object's current BDados.
        Dim _objetoClonado As New LogPrecoProdutoBO(BDados)
        _objetoClonado.CdPessoaUsuaria = CdPessoaUsuaria
        _objetoClonado.CdProduto = CdProduto
        _objetoClonado.CdUsuarioEdicao = CdUsuarioEdicao
        _objetoClonado.DtEdicao = DtEdicao
        _objetoClonado.VlPreco = VlPreco

        Return _objetoClonado

    End Function

    ''' <summary>
    ''' Método responsável por verificar se os objetos de LogPrecoProduto são iguais
    ''' </summary>
    Friend Function _objetoEIgual(ByVal LogPrecoProdutoBO As LogPrecoProdutoBO) As Boolean

        With LogPrecoProdutoBO
            ' NoCheckSum is left out of the comparison, so a record whose checksum alone differs
            ' counts as equal.
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .CdProduto <> Me.CdProduto Then Return False
            If .CdUsuarioEdicao <> Me.CdUsuarioEdicao Then Return False
            If .DtEdicao <> Me.DtEdicao Then Return False
            If .VlPreco <> Me.VlPreco Then Return False
        End With

        Return True

    End Function

    Private Function _consultarIdentificadorLogPrecoProduto(ByRef dal As ILogPrecoProdutoDAL) As Integer

        ' Asks the DAL for an identifier using the current BDados.
        Return dal._consultarIdentificador(BDados)

    End Function

    Private Sub _validar()

        Dim _baseDalLocal As ILogPrecoProdutoDAL = FabricaDeDados.FabricarLogPrecoProdutoDAL
        Dim _listaErros As New List(Of ExceptionValidacaoVO)
        Dim _existeErro As Boolean = False
        Dim _noCheckSumAtual As Integer

        ' Objects marked as synchronising bypass every check below and are written as they are.
        If (IcSincronizando) Then Return

        'Validação de Update
        If _noEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' Optimistic check: for example, if the stored checksum is 6 while this object still
            ' holds 5 from an earlier load, the update is refused with a validation error.
            _noCheckSumAtual = _baseDalLocal._obterNoCheckSum(BDados, CdPessoaUsuaria, CdProduto, DtEdicao)
            If Not _noCheckSumAtual = Me.NoCheckSum Then
                _listaErros.Add(New ExceptionValidacaoVO("CdLogPrecoProduto",
                                                         "Esta alteração não é permitido pois o registro esta desatualizado '" &
                                                         "Obtenha uma nova pesquisa antes de alteralo" & "'"))
                _existeErro = True
            End If
        End If


        'Validações comuns
        If _cdPessoaUsuaria = Nothing Then
            ' Nothing here means 0 for the codes and Date.MinValue for the date; VlPreco is not
            ' checked, so a price of 0 passes.
            _listaErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria no LogPrecoProduto"))
            _existeErro = True
        End If

        If _cdProduto = Nothing Then
            _listaErros.Add(New ExceptionValidacaoVO("CdProduto", "Obrigatório CdProduto no LogPrecoProduto"))
            _existeErro = True
        End If

        If _dtEdicao = Nothing Then
            _listaErros.Add(New ExceptionValidacaoVO("DtEdicao", "Obrigatório DtEdicao no LogPrecoProduto"))
            _existeErro = True
        End If

        If _cdUsuarioEdicao = Nothing Then
            _listaErros.Add(New ExceptionValidacaoVO("CdUsuarioEdicao", "Obrigatório CdUsuarioEdicao no LogPrecoProduto"))
            _existeErro = True
        End If


        ' Errors are collected first so one ErroValidacaoException carries every failed rule, the
        ' checksum and the required fields together; its message names the person code.
        If _existeErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", _cdPessoaUsuaria.ToString), Nothing, _listaErros)
        End If


    End Sub

#End Region

End Class
