Imports System.Data.Common
Imports BriviLio.Valor.Comum

''' <summary>
''' Classe de objeto de negócio referente à tabela InsumoProducao
''' </summary>
''' <remarks>
''' Classe gerada automaticamente.
''' </remarks>
Public Class InsumoProducaoBO
#Region "Atributos"
    Private _conexao As DbConnection
    Private _cdPessoaUsuaria As Integer
    ''' <summary>
    ''' Keys are CdPessoaUsuaria, CdProduto and CdProdutoInsumo. 0 means "not set".
    ''' </summary>
    Private _cdProduto As Integer
    Private _cdProdutoInsumo As Integer
    Private _icSincronizado As Boolean
    Private _qtUnidade As Decimal
    Private _nmProduto As String
    Private _nmProdutoInsumo As String
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Starts False. Only setters that really change a value set it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    ''' <summary>
    ''' Set by _consultar: True when a row was read, False when none matched.
    ''' </summary>
    Private _IcFoiEncontradoRegistro As Boolean
#End Region
#Region "Construtor"
    ''' <summary>
    ''' Cria o objeto de negócio na base de dados informada
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region
#Region "Propriedades"
    ''' <summary>
    ''' Chave da tabela.
    ''' Não permite valores nulos.
    ''' Valor padrão: zero.
    ''' </summary>
    ''' <value>Cd Pessoa Usuaria</value>
    ''' <returns>Cd Pessoa Usuaria</returns>
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            ' Only a real change marks the object as updated.
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Chave da tabela.
    ''' Não permite valores nulos.
    ''' Valor padrão: zero.
    ''' </summary>
    ''' <value>Cd Produto</value>
    ''' <returns>Cd Produto</returns>
    Public Property CdProduto() As Integer
        Get
            Return _cdProduto
        End Get
        Set(ByVal value As Integer)
            If _cdProduto <> value Then
                _cdProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Chave da tabela.
    ''' Não permite valores nulos.
    ''' Valor padrão: zero.
    ''' </summary>
    ''' <value>Cd Produto Insumo</value>
    ''' <returns>Cd Produto Insumo</returns>
    Public Property CdProdutoInsumo() As Integer
        Get
            Return _cdProdutoInsumo
        End Get
        Set(ByVal value As Integer)
            If _cdProdutoInsumo <> value Then
                _cdProdutoInsumo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Não permite valores nulos.
    ''' Valor padrão: false.
    ''' </summary>
    ''' <value>Ic Sincronizado</value>
    ''' <returns>Ic Sincronizado</returns>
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

    ''' <summary>
    ''' Não permite valores nulos.
    ''' </summary>
    ''' <value>Qt Unidade</value>
    ''' <returns>Qt Unidade</returns>
    Public Property QtUnidade() As Decimal
        Get
            Return _qtUnidade
        End Get
        Set(ByVal value As Decimal)
            If _qtUnidade <> value Then
                _qtUnidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Não permite valores nulos.
    ''' </summary>
    ''' <value>Nm Produto</value>
    ''' <returns>Nm Produto</returns>
    Public Property NmProduto() As String
        Get
            Return _nmProduto
        End Get
        Set(ByVal value As String)
            ' The VB string comparison treats Nothing and "" as equal. Setting Nothing over an
            ' empty name therefore does not mark the object as updated.
            If _nmProduto <> value Then
                _nmProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Não permite valores nulos.
    ''' </summary>
    ''' <value>Nm Produto Insumo</value>
    ''' <returns>Nm Produto Insumo</returns>
    Public Property NmProdutoInsumo() As String
        Get
            Return _nmProdutoInsumo
        End Get
        Set(ByVal value As String)
            If _nmProdutoInsumo <> value Then
                _nmProdutoInsumo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Não permite valores nulos.
    ''' Valor padrão: zero.
    ''' </summary>
    ''' <value>No CheckSum</value>
    ''' <returns>No CheckSum</returns>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' The checksum setter never marks the object as updated.
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Mantem o tipo e objeto para saber se o registro sera incluido ou alterado
    ''' </summary>
    ''' <value>No Edicao Objeto</value>
    ''' <returns>No Edicao Objeto</returns>
    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' Seta o valor enquanto estiver efetuando a sincronização
    ''' </summary>
    ''' <value>Ic Sincronizando</value>
    ''' <returns>Ic Sincronizando</returns>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Definição da base de dados
    ''' </summary>
    ''' <returns>BriviLio.Valor.Comum.BancoDeDados</returns>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region
#Region "Métodos Públicos"
    ''' <summary>
    '''Limpar os dados do objeto, deixando os atributos no mesmo estado que seriam se fossem criados agora, sem permitir compatibilidade com o registro já gravado no banco de dados.
    ''' </summary>
    ''' <remarks>
    ''' Utilizado quando quer utilizar um BO já instanciado para uma pesquisa reaproveitando o mesmo objeto
    ''' </remarks>
    Public Sub Limpar()
        ' Fields are written directly so _icFoiAtualizado is kept. Names become String.Empty, the
        ' same value _consultar uses for a null name.
        _cdPessoaUsuaria = Nothing
        _cdProduto = Nothing
        _cdProdutoInsumo = Nothing
        _icSincronizado = Nothing
        _qtUnidade = Nothing
        _nmProduto = String.Empty
        _nmProdutoInsumo = String.Empty
        _noCheckSum = Nothing
    End Sub
    ''' <summary>
    ''' Define se o objeto foi atualizado com a última pesquisa ou id
    ''' </summary>
    ''' <returns>boolean</returns>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Definição da base de dados
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region
#Region "Métodos Friend"
    ''' <summary>
    ''' Consultar um registro na tabela InsumoProducao pela chave primária.
    ''' Coloca os valores encontrados no objeto de negócio.
    ''' </summary>
    Friend Sub _consultar()
        ' Throws when CdProdutoInsumo is 0 and at least one of CdPessoaUsuaria or CdProduto is 0.
        ' For example, (5, 0, 0) throws, while (0, 0, 7) and (5, 3, 0) query.
        If (CdPessoaUsuaria = Nothing OrElse CdProduto = Nothing) AndAlso CdProdutoInsumo = Nothing Then
            Throw New System.Exception("Erro na consulta da InsumoProducao, não foi informado o código para pesquisa")
        End If
        Dim dal As IInsumoProducaoDAL = FabricaDeDados.FabricarInsumoProducaoDAL()
        Dim dr As Common.DbDataReader = Nothing
        Try
            dr = dal._consultar(BDados, CdPessoaUsuaria, CdProduto, CdProdutoInsumo)
            ' When no row matches, the fields keep their current values and only
            ' _IcFoiEncontradoRegistro changes.
            If dr.Read() Then
                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                Else
                    CdPessoaUsuaria = 0
                End If
                If dr("Cd_Produto") IsNot DBNull.Value Then
                    CdProduto = CInt(dr("Cd_Produto"))
                Else
                    CdProduto = 0
                End If
                If dr("Cd_ProdutoInsumo") IsNot DBNull.Value Then
                    CdProdutoInsumo = CInt(dr("Cd_ProdutoInsumo"))
                Else
                    CdProdutoInsumo = 0
                End If
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = CBool(dr("Ic_Sincronizado"))
                Else
                    IcSincronizado = False
                End If
                If dr("Qt_Unidade") IsNot DBNull.Value Then
                    QtUnidade = CDec(dr("Qt_Unidade"))
                Else
                    QtUnidade = 0
                End If
                If dr("Nm_Produto") IsNot DBNull.Value Then
                    NmProduto = CStr(dr("Nm_Produto"))
                Else
                    NmProduto = String.Empty
                End If
                If dr("Nm_ProdutoInsumo") IsNot DBNull.Value Then
                    NmProdutoInsumo = CStr(dr("Nm_ProdutoInsumo"))
                Else
                    NmProdutoInsumo = String.Empty
                End If
                ' This load does not clear _icFoiAtualizado, so setters above can leave
                ' FoiAtualizado True after it.
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = CInt(dr("No_CheckSum"))
                Else
                    NoCheckSum = 0
                End If
                _IcFoiEncontradoRegistro = True
            Else
                _IcFoiEncontradoRegistro = False
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Salva o objeto, isso é, insere ou atualiza um registro na tabela InsumoProducao.
    ''' </summary>
    Friend Sub _salvar()
        Try
            ' Inclusao always inserts and Edicao always updates. Any other mode chooses by whether
            ' the key exists.
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Edicao Then
                _alterar()
            Else
                ' Records reaching _alterar here are not in Edicao mode, so the checksum
                ' comparison in _validar is skipped.
                If FabricaDeDados.FabricarInsumoProducaoDAL()._existe(BDados, CdPessoaUsuaria, CdProduto, CdProdutoInsumo) Then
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
    ''' Inserir um registro na tabela InsumoProducao.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim dal As IInsumoProducaoDAL = FabricaDeDados.FabricarInsumoProducaoDAL()
            ' A zero CdProdutoInsumo is filled from the DAL before validation. The required check
            ' then passes whenever the DAL returns a nonzero value.
            If CdProdutoInsumo = 0 Then CdProdutoInsumo = _consultarIdentificadorInsumoProducao(dal)
            _validar()
            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        ' Returns the key that was used, including one obtained above.
        Return CdProdutoInsumo
    End Function
    ''' <summary>
    ''' Salvar alterações de um registro da tabela InsumoProducao.
    ''' </summary>
    Friend Function _alterar()
        Try
            ' In Edicao mode an outdated checksum throws here, even if no field was changed.
            _validar()
            Dim dal As IInsumoProducaoDAL = FabricaDeDados.FabricarInsumoProducaoDAL()
            ' Nothing is written when the compared fields match the stored row.
            If Not _registroFoiAlterado() Then Exit Function
            dal._alterar(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return CdProdutoInsumo
    End Function
    ''' <summary>
    ''' Exclui um registro da tabela InsumoProducao.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As IInsumoProducaoDAL = FabricaDeDados.FabricarInsumoProducaoDAL()
            ' The delete uses all three keys as they stand, without validation.
            dal._excluir(BDados, CdPessoaUsuaria, CdProduto, CdProdutoInsumo)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Verifica se o objeto tem alguma informação diferente do que está no banco de dados
    ''' </summary>
    ''' <returns>boolean</returns>
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone is reloaded with the stored row, so the comparison is against the database. If
        ' no row exists, the clone keeps these values and the result is False.
        Dim insumo_producaoBO As InsumoProducaoBO = _clonarObjeto()
        insumo_producaoBO._consultar()
        Return Not _objetoEIgual(insumo_producaoBO)
    End Function
    ''' <summary>
    ''' Faz a clonagem de um objeto de negócio
    ''' </summary>
    ''' <returns>InsumoProducaoBO</returns>
    Friend Function _clonarObjeto() As InsumoProducaoBO
        ' Copies the three keys, IcSincronizado and QtUnidade. Names and NoCheckSum are not
        ' copied.
        Dim insumo_producaoBO As New InsumoProducaoBO(BDados)
        With insumo_producaoBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdProduto = CdProduto
            .CdProdutoInsumo = CdProdutoInsumo
            .IcSincronizado = IcSincronizado
            .QtUnidade = QtUnidade
        End With
        Return insumo_producaoBO
    End Function
    ''' <summary>
    ''' Verifica se o objeto passado é identico a este
    ''' </summary>
    ''' <returns>boolean</returns>
    Friend Function _objetoEIgual(ByVal InsumoProducaoBO As InsumoProducaoBO) As Boolean
        ' NmProduto, NmProdutoInsumo and NoCheckSum are not compared, so changing only a name
        ' never triggers an update.
        With InsumoProducaoBO
            If Not .CdPessoaUsuaria = CdPessoaUsuaria Then Return False
            If Not .CdProduto = CdProduto Then Return False
            If Not .CdProdutoInsumo = CdProdutoInsumo Then Return False
            If Not .IcSincronizado = IcSincronizado Then Return False
            If Not .QtUnidade = QtUnidade Then Return False
        End With
        Return True
    End Function
#End Region
#Region "Métodos Privados"
    Private Function _consultarIdentificadorInsumoProducao(ByRef dal As IInsumoProducaoDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function
    ''' <summary>
    ''' Validar os valores preenchidos
    ''' Se encontrar problemas dispara exceptions
    ''' </summary>
    ''' <remarks>
    ''' Para adicionar validações de negócio crie um método numerado para a validação e 
    ''' o adicione no método principal de validação.
    ''' Ese método não está disponível para client, apenas para uso da classe.
    ''' </remarks>
    Private Sub _validar()
        Dim dal As IInsumoProducaoDAL = FabricaDeDados.FabricarInsumoProducaoDAL()
        Dim erros As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim foi_validado_com_erro As Boolean = False
        ' During synchronization all checks are skipped, including the outdated-record check.
        If IcSincronizando Then Exit Sub
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Edicao Then
            Dim noCheckSumAtual As Integer = dal._obterNoCheckSum(BDados, CdPessoaUsuaria, CdProduto, CdProdutoInsumo)
            ' In Edicao mode the stored checksum must equal the one read when the object was
            ' loaded. Any other value rejects the edit as outdated.
            If Not noCheckSumAtual = NoCheckSum Then
                erros.Add(New ExceptionValidacaoVO("CdInsumoProducao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                foi_validado_com_erro = True
            End If
        End If
        ' Each key at 0 is reported. All errors are gathered and thrown in one exception.
        If CdPessoaUsuaria = Nothing Then
            erros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatorio o CdPessoaUsuaria na tabela insumoProducao "))
            foi_validado_com_erro = True
        End If
        If CdProduto = Nothing Then
            erros.Add(New ExceptionValidacaoVO("CdProduto", "Obrigatorio o CdProduto na tabela insumoProducao "))
            foi_validado_com_erro = True
        End If
        If CdProdutoInsumo = Nothing Then
            erros.Add(New ExceptionValidacaoVO("CdProdutoInsumo", "Obrigatorio o CdProdutoInsumo na tabela insumoProducao "))
            foi_validado_com_erro = True
        End If
        ' A zero quantity counts as missing, so a record with QtUnidade 0 cannot be saved.
        If QtUnidade = Nothing Then
            erros.Add(New ExceptionValidacaoVO("QtUnidade", "Obrigatorio"))
            foi_validado_com_erro = True
        End If
        If foi_validado_com_erro Then
            ' The message carries CdProdutoInsumo, for example "Erro na validação da 0" when the
            ' key is missing.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdProdutoInsumo.ToString), Nothing, erros)
        End If
    End Sub
#End Region
End Class
