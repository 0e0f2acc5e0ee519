Option Explicit On
Imports BriviLio.Valor.Comum


''' <summary>
''' Holds one transfer rule, keyed by CdPessoaUsuaria, CdProdutoBaixa and CdProdutoEntrada
''' together. The data setters raise the changed flag only on a real change. NoCheckSum,
''' NoEdicaoObjeto and IcSincronizando never raise it.
''' </summary>
Public Class ProdutoTransferenciaBO


    Private _cdPessoaUsuaria As Integer
    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            ' Assigning the value the field already holds leaves FoiAtualizado as it was.
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _cdProdutoBaixa As Integer
    Public Property CdProdutoBaixa As Integer
        Get
            Return _cdProdutoBaixa
        End Get
        Set(value As Integer)
            If _cdProdutoBaixa <> value Then
                _cdProdutoBaixa = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _cdProdutoEntrada As Integer
    Public Property CdProdutoEntrada As Integer
        Get
            Return _cdProdutoEntrada
        End Get
        Set(value As Integer)
            If _cdProdutoEntrada <> value Then
                _cdProdutoEntrada = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _icSincronizado As Boolean
    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _icTransferenciaAutomatica As Boolean
    Public Property IcTransferenciaAutomatica As Boolean
        Get
            Return _icTransferenciaAutomatica
        End Get
        Set(value As Boolean)
            If _icTransferenciaAutomatica <> value Then
                _icTransferenciaAutomatica = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtFatorMultiplicacao As Decimal
    Public Property QtFatorMultiplicacao As Decimal
        Get
            Return _qtFatorMultiplicacao
        End Get
        Set(value As Decimal)
            ' Decimal equality ignores trailing zeros. Changing 2.5 to 2.50 does not mark the
            ' object as changed, and _objetoEIgual also treats the two as equal, so no update
            ' is sent for it.
            If Not _qtFatorMultiplicacao = value Then
                _qtFatorMultiplicacao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property




    'Datasets padrões para o Objeto(recebe esse nome pois são usados para sincronizacao e 
    'usuários leigos não devem escolher o NoEdicao, pois isso esta sendo gerenciado padrão)
    '"Valor" = Locais ou online
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Checked against the stored checksum in _validar only when NoEdicaoObjeto is Alterar. It
    ''' is not copied by _clonarObjeto and not compared by _objetoEIgual.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    'Variavel que indica se o objeto esta sendo atualizado neste momento pela sync
    'utilizado para evitar recursividade
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' When True, _validar returns at once and skips both the required-key and the checksum
    ''' checks.
    ''' </summary>
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Private _BDados As BriviLio.Valor.Comum.BancoDeDados 'ID da conexão de onde carregou esse objeto
    Public ReadOnly Property BDados As BriviLio.Valor.Comum.BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#Region "Métodos"

    ''' <summary>
    ''' Writes the backing fields directly, so the changed flag, NoEdicaoObjeto and BDados keep
    ''' their values. Afterwards all three keys are 0, so _consultar throws and _validar reports
    ''' them as required. QtFatorMultiplicacao also becomes 0.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = Nothing
        _cdProdutoBaixa = Nothing
        _cdProdutoEntrada = Nothing
        _icSincronizado = Nothing
        _icTransferenciaAutomatica = Nothing
        _qtFatorMultiplicacao = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region "Acesso a dados"

    Private _icFoiAtualizado As Boolean = Nothing

    Private _idConexaoCarregada As Integer
    '''' <summary>
    '''' Classe que realiza ação de consultar 
    '''' </summary>
    '''' <remarks></remarks>
    Friend Sub New(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados)
        Me._BDados = BDados
    End Sub

    '''' <summary>
    '''' públic que efetua a consulta da  ProdutoTransferencia no banco de dados
    '''' </summary>
    '''' <remarks></remarks>
    Friend Sub _consultar()

        ' All three keys are needed. Any of them equal to 0 counts as missing, because
        ' comparing with Nothing compares with 0, and this throws before any database call.
        If Me.CdPessoaUsuaria = Nothing OrElse Me.CdProdutoBaixa = Nothing OrElse Me.CdProdutoEntrada = Nothing Then
            Throw New Exception("Erro na consulta da ProdutoTransferencia, não foi informado o código para pesquisa")
        End If

        Dim dal As IProdutoTransferenciaDAL = FabricaDeDados.FabricarProdutoTransferenciaDAL

        Dim rs As System.Data.Common.DbDataReader = Nothing
        Try
            rs = dal._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.CdProdutoBaixa, Me.CdProdutoEntrada)
            ' A DBNull column falls back to 0, False or 0D. If no row is read, every field
            ' keeps its previous value.
            If rs.Read Then : If Not rs.Item("Cd_PessoaUsuaria") Is DBNull.Value Then : Me.CdPessoaUsuaria = rs.Item("Cd_PessoaUsuaria") : Else : Me.CdPessoaUsuaria = CType(Nothing, System.Int32) : End If
                : If Not rs.Item("Cd_ProdutoBaixa") Is DBNull.Value Then : Me.CdProdutoBaixa = rs.Item("Cd_ProdutoBaixa") : Else : Me.CdProdutoBaixa = CType(Nothing, System.Int32) : End If
                : If Not rs.Item("Cd_ProdutoEntrada") Is DBNull.Value Then : Me.CdProdutoEntrada = rs.Item("Cd_ProdutoEntrada") : Else : Me.CdProdutoEntrada = CType(Nothing, System.Int32) : End If
                : If Not rs.Item("Ic_Sincronizado") Is DBNull.Value Then : Me.IcSincronizado = rs.Item("Ic_Sincronizado") : Else : Me.IcSincronizado = CType(Nothing, System.Boolean) : End If
                : If Not rs.Item("Ic_TransferenciaAutomatica") Is DBNull.Value Then : Me.IcTransferenciaAutomatica = rs.Item("Ic_TransferenciaAutomatica") : Else : Me.IcTransferenciaAutomatica = CType(Nothing, System.Boolean) : End If
                : If Not rs.Item("Qt_FatorMultiplicacao") Is DBNull.Value Then : Me.QtFatorMultiplicacao = rs.Item("Qt_FatorMultiplicacao") : Else : Me.QtFatorMultiplicacao = CType(Nothing, System.Decimal) : End If
                : If Not rs.Item("No_CheckSum") Is DBNull.Value Then : Me.NoCheckSum = rs.Item("No_CheckSum") : Else : Me.NoCheckSum = CType(Nothing, System.Int32) : End If
            End If
            ' Cleared only after the setters above have run, since they raise the flag while
            ' loading. It is cleared even when no row was found.
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the reader is always closed once it was
            ' obtained.
            If Not rs Is Nothing Then : rs.Close() : End If
        End Try
    End Sub



    '''' <summary>
    '''' Método que define o que fazer, inserir ou alterar
    '''' </summary>
    '''' <remarks></remarks>
    Friend Sub _salvar()

        Try
            ' Any other edit mode asks the database whether the three-part key exists, then
            ' updates or inserts. On that path NoEdicaoObjeto is not Alterar, so _validar
            ' skips the checksum check.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                'Somente incluir
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                'Somente Alterar
                Me._alterar()
            Else
                'Avaliar a edição, é inclusão ou uma alteração
                Dim dal As IProdutoTransferenciaDAL = FabricaDeDados.FabricarProdutoTransferenciaDAL
                'Se não for inserindo valor Default na chave primaria
                If dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdProdutoBaixa, Me.CdProdutoEntrada) Then
                    'Se o registro ja existir faz uma atualizacao
                    Me._alterar()
                Else
                    'Caso não exista nada no identificador faz uma inserção
                    Me._incluir() 'insere o objeto no banco
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    '''' <summary>
    '''' Método que incluir o objeto no banco de dados
    '''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim dal As IProdutoTransferenciaDAL = FabricaDeDados.FabricarProdutoTransferenciaDAL
            'Segundo verifica as validações de regras de negocio antes de incluir
            Me._validar()
            'Terceiro grava objeto no banco de dados
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    '''' <summary>
    '''' Método que Alterar o objeto no banco de dados
    '''' </summary>
    Friend Function _alterar()
        ' Validation runs before the comparison. A stale checksum or a missing key fails even
        ' when no field changed.
        Try
            'Primeiro verifica as validações de regras de negocio antes de alterar
            Me._validar()
            ' The write is skipped when the stored row equals this object field by field.
            Dim dal As IProdutoTransferenciaDAL = FabricaDeDados.FabricarProdutoTransferenciaDAL
            'Se o objeto for igual ao registro gravado não há o que alterar
            If Not Me._registroFoiAlterado Then
                Exit Function
                'Nada a fazer, retorna
            End If
            'se esta tudo ok, então altera
            dal._alterar(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '''' <summary>
    '''' Método que Excluir o objeto no banco de dados
    '''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As IProdutoTransferenciaDAL = FabricaDeDados.FabricarProdutoTransferenciaDAL
            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdProdutoBaixa, Me.CdProdutoEntrada)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    '''' <summary>
    '''' Método que verifica se o objeto esta desatualizado
    '''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        ' The clone copies the keys and data fields, then _consultar overwrites them with the
        ' stored row. If no row exists, the clone keeps the copied values and compares equal,
        ' so no update is sent.
        Dim objProdutoTransferenciaBO As ProdutoTransferenciaBO = Me._clonarObjeto
        objProdutoTransferenciaBO._consultar()
        Return Not Me._objetoEIgual(objProdutoTransferenciaBO)
    End Function


    '''' <summary>
    '''' Metódo que clona um objeto para retorno
    '''' </summary>
    '''' <returns>objetc</returns>
    '''' <remarks></remarks>
    Friend Function _clonarObjeto() As ProdutoTransferenciaBO
        ' Shares this object's BDados. NoCheckSum, NoEdicaoObjeto and IcSincronizando are not
        ' copied.
        Dim objProdutoTransferenciaBO As New ProdutoTransferenciaBO(Me.BDados)
        With objProdutoTransferenciaBO
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProdutoBaixa = Me.CdProdutoBaixa
            .CdProdutoEntrada = Me.CdProdutoEntrada
            .IcSincronizado = Me.IcSincronizado
            .IcTransferenciaAutomatica = Me.IcTransferenciaAutomatica
            .QtFatorMultiplicacao = Me.QtFatorMultiplicacao

        End With
        Return objProdutoTransferenciaBO
    End Function


    '''' <summary>
    '''' Método que dado um objeto retorna se ele é igual a essa instância
    '''' </summary>
    '''' <param name="ProdutoTransferenciaBO"></param>
    '''' <returns></returns>
    '''' <remarks></remarks>
    Friend Function _objetoEIgual(ByVal ProdutoTransferenciaBO As ProdutoTransferenciaBO) As Boolean
        ' Only the key and data fields decide equality, and the first difference returns
        ' False. NoCheckSum is left out, because the clone never carries this object's
        ' checksum.
        With ProdutoTransferenciaBO
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then : Return False : End If
            If Not .CdProdutoBaixa = Me.CdProdutoBaixa Then : Return False : End If
            If Not .CdProdutoEntrada = Me.CdProdutoEntrada Then : Return False : End If
            If Not .IcSincronizado = Me.IcSincronizado Then : Return False : End If
            If Not .IcTransferenciaAutomatica = Me.IcTransferenciaAutomatica Then : Return False : End If
            If Not .QtFatorMultiplicacao = Me.QtFatorMultiplicacao Then : Return False : End If
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorProdutoTransferencia(ByRef dal As IProdutoTransferenciaDAL) As Integer
        'Ocorre quando a chave primaria é do tipo identity, seqüence, etc...
        Return dal._consultarIdentificador(Me.BDados)
    End Function


    '''' <summary>
    '''' Método que valida alguma regra de negocio desta classe
    '''' </summary>
    '''' <remarks></remarks>
    Private Sub _validar()
        Dim dal As IProdutoTransferenciaDAL = FabricaDeDados.FabricarProdutoTransferenciaDAL
        ' Every failed rule is collected first, so one ErroValidacaoException lists all
        ' offending fields together.
        Dim listaExceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
        Dim eErro As Boolean = False
        If Me.IcSincronizando Then
            'objetos sendo sincronizados não pode sofrer validação
            Exit Sub
        End If
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            'Agora conectando verifica se o usuario não atualizou o registro que esta alteando agora antes desse
            If Not dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.CdProdutoBaixa, Me.CdProdutoEntrada) = Me.NoCheckSum Then
                listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdProdutoBaixa", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                eErro = True
            End If
        End If
        If Me.CdPessoaUsuaria = Nothing Then
            listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            eErro = True
        End If
        If Me.CdProdutoBaixa = Nothing Then
            listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdProdutoBaixa", "Obrigatório"))
            eErro = True
        End If
        If Me.CdProdutoEntrada = Nothing Then
            listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdProdutoEntrada", "Obrigatório"))
            eErro = True
        End If

        If eErro Then
            ' The message names only CdProdutoBaixa. The other two keys appear only in the
            ' per-field list.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Produto Transferência {0}", Me.CdProdutoBaixa.ToString()), Nothing, listaExceptionValidacaoVO)
        End If
    End Sub

#End Region

End Class
