Imports BriviLio.Valor.Comum

''' <summary>
''' Classe de acesso a Tabela de Controle de Sincronizacao
''' </summary>
Public Class ControleDeSincronizacaoBO

    ''' <summary>
    ''' The record is identified by the table name alone. The three counters hold the last
    ''' change made, the last one sent to the central server and the last one received from it.
    ''' </summary>
    Private _nmTabela As String
    Private _noUltimaAtualizacao As Integer
    Private _noUltimaAtualizacaoEnviada As Integer
    Private _noUltimaAtualizacaoRecebida As Integer
    Private _noCheckSum As Integer

    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Set only by the data setters when a value changes, and cleared by _consultar.
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando never touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False


    ''' <summary>
    ''' Construtor padrão da ControleDeSincronizacao
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <remarks>Ao utilizar este construtor para instanciar o objeto o mesmo terá uma conexão com o banco de dados pela permanência da vida da aplicação.</remarks>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Tabela de Controle de Sincronismo
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>Retorne a String</returns>
    ''' <remarks></remarks>
    Public Property NmTabela As String

        Get
            Return _nmTabela
        End Get

        Set(value As String)
            ' Visual Basic string comparison treats Nothing and String.Empty as equal, so
            ' changing one to the other does not mark the object as edited.
            If _nmTabela <> value Then
                _nmTabela = value
                _icFoiAtualizado = True
            End If
        End Set

    End Property

    ''' <summary>
    ''' Última Atualização Realizada
    ''' </summary>
    ''' <value>No_UltimaAtualizacao</value>
    ''' <returns>Retorne No_UltimaAtualizacao</returns>
    ''' <remarks></remarks>
    Public Property NoUltimaAtualizacao As Integer

        Get
            Return _noUltimaAtualizacao
        End Get

        Set(value As Integer)
            If _noUltimaAtualizacao <> value Then
                _noUltimaAtualizacao = value
                _icFoiAtualizado = True
            End If
        End Set

    End Property

    ''' <summary>
    ''' Última Atualização Enviada ao Servidor Central
    ''' </summary>
    ''' <value>No_UltimaAtualizacaoEnviada</value>
    ''' <returns>Retorne No_UltimaAtualizacaoEnviada</returns>
    ''' <remarks></remarks>
    Public Property NoUltimaAtualizacaoEnviada As Integer

        Get
            Return _noUltimaAtualizacaoEnviada
        End Get

        Set(value As Integer)
            If _noUltimaAtualizacaoEnviada <> value Then
                _noUltimaAtualizacaoEnviada = value
                _icFoiAtualizado = True
            End If
        End Set

    End Property

    ''' <summary>
    ''' Última Atualização Recebida do Servidor Central
    ''' </summary>
    ''' <value>No_UltimaAtualizacaoRecebida</value>
    ''' <returns>Retorne No_UltimaAtualizacaoRecebida</returns>
    ''' <remarks></remarks>
    Public Property NoUltimaAtualizacaoRecebida As Integer

        Get
            Return _noUltimaAtualizacaoRecebida
        End Get

        Set(value As Integer)
            If _noUltimaAtualizacaoRecebida <> value Then
                _noUltimaAtualizacaoRecebida = value
                _icFoiAtualizado = True
            End If
        End Set

    End Property

    ''' <summary>
    ''' Identificaddor para sincronização para o sistema de plataforma
    ''' </summary>
    ''' <value>No_CheckSum</value>
    ''' <returns>Retorne No_CheckSum</returns>
    ''' <remarks></remarks>
    Public Property NoCheckSum As Integer

        Get
            Return _noCheckSum
        End Get

        Set(value As Integer)
            ' There is no edit mark here because the checksum is carried with the loaded row.
            ' It is not part of the data compared in _objetoEIgual.
            _noCheckSum = value
        End Set

    End Property

    ''' <summary>
    ''' Tipo de Edição do Objeto
    ''' </summary>
    ''' <value>Enumerador.TipoEdicao</value>
    ''' <returns>Retorna a Saida do Objeto</returns>
    ''' <remarks>Utilizado para fazer a gravação no banco de dados pois pode ser inclusão, alteração ou exclusão</remarks>
    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao

        Get
            Return _noEdicaoObjeto
        End Get

        Set(value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set

    End Property

    ''' <summary>
    ''' Indica que o objeto esta sendo inserido ou atualizado pela sincronização
    ''' </summary>
    ''' <value>True - esta Sincronizando / False - Não esta sincronizando</value>
    ''' <returns>Retorna uma variável Booleana (True/False)</returns>
    ''' <remarks>
    ''' Essa variável indica que o objeto esta sendo gravado no então ele não faz algumas validações e segue ataulizando o registro, pois essas validações já foram feitas 
    ''' pelo aplicativo cliente que mandou o objeto para o servidor de dados que foi onde essa varíavel foi ativada.
    ''' </remarks>
    Public Property IcSincronizando As Boolean

        Get
            Return _icSincronizando
        End Get

        Set(value As Boolean)
            _icSincronizando = value
        End Set

    End Property


    ''' <summary>
    ''' Banco de Dodos que essa classe está utilizando
    ''' </summary>
    ''' <value>ValorBDados</value>
    ''' <returns>Retorna um objeto do tipo ValorBDados</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property


    ''' <summary>
    ''' Limpa os Dados
    ''' </summary>
    Public Sub Limpar()

        ' The name is reset to String.Empty rather than Nothing, and that is the value
        ' _consultar rejects. Fields are written directly, so the edit mark and the edit type
        ' are kept.
        _nmTabela = String.Empty
        _noUltimaAtualizacao = Nothing
        _noUltimaAtualizacaoEnviada = Nothing
        _noUltimaAtualizacaoRecebida = Nothing
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' Se esse método retorna Verdadeiro, significa que alguém alterou o valor de algum atributo pela interface (da leitura do banco de dados)
    ''' Este método é utilizado internamente para controlar as siquencia de consultas ao banco de dados ou não
    ''' </summary>
    ''' <returns>Retorna uma variável Booleana (True/False)</returns>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    'Esta variavel é utilizada como metodo de Controle de Conexão, ela guarda a informação do Identificador da Tabar Pai para consultar apenas uma vez a mesma informação
    Private _idConexaoCarregada As Integer

    ''' <summary>
    ''' Defini o Banco de Dados que a classe vai utilizar
    ''' </summary>
    ''' <param name="BDados">A conexão com o banco de dados</param>
    ''' <remarks>Ao utilizar este comando a classe deixa de trabalhar com a conexão renta, ou seja, ela sera destruida após o uso</remarks>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Consulta os dados da ControleDeSincronizacao
    ''' </summary>
    Friend Sub _consultar()
        ' This test is also true when NmTabela is Nothing, so an object whose table name was
        ' never set throws here.
        If NmTabela = String.Empty Then
            Throw New Exception("Erro na consulta da ControleDeSincronizacao, não foi informado o código para pesquisa")
        End If

        Dim daoControleDeSincronizacao As IControleDeSincronizacaoDAL
        daoControleDeSincronizacao = FabricaDeDados.FabricarControleDeSincronizacaoDAL()

        Dim dbDR As Data.Common.DbDataReader = Nothing
        Try
            dbDR = daoControleDeSincronizacao._consultar(BDados, NmTabela, 0, 0, 0, 0)
            ' Only the first row is read. If no row matches, every field keeps its previous
            ' value.
            If dbDR.Read Then
                ' The setter assignments raise the edit mark, which is cleared after the
                ' block. A DBNull column becomes String.Empty or 0.
                If dbDR.Item("Nm_Tabela") IsNot DBNull.Value Then NmTabela = dbDR.Item("Nm_Tabela") Else NmTabela = String.Empty
                If dbDR.Item("No_UltimaAtualizacao") IsNot DBNull.Value Then NoUltimaAtualizacao = dbDR.Item("No_UltimaAtualizacao") Else NoUltimaAtualizacao = Nothing
                If dbDR.Item("No_UltimaAtualizacaoEnviada") IsNot DBNull.Value Then NoUltimaAtualizacaoEnviada = dbDR.Item("No_UltimaAtualizacaoEnviada") Else NoUltimaAtualizacaoEnviada = Nothing
                If dbDR.Item("No_UltimaAtualizacaoRecebida") IsNot DBNull.Value Then NoUltimaAtualizacaoRecebida = dbDR.Item("No_UltimaAtualizacaoRecebida") Else NoUltimaAtualizacaoRecebida = Nothing
                If dbDR.Item("No_CheckSum") IsNot DBNull.Value Then NoCheckSum = dbDR.Item("No_CheckSum") Else NoCheckSum = Nothing
            End If
            ' This is cleared even when no row matched, so the object reports no edits without
            ' having been loaded.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            If dbDR IsNot Nothing Then dbDR.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Inclui um novo registro ou atualiza os dados de um registro da ControleDeSincronizacao. 
    ''' Para isso ele utiliza a variavel NoEdicaoObjeto para identificar que tipo de operação irá utilizar.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _salvar()
        Try

            ' Any value other than Incluido or Alterado falls through to an existence check by
            ' table name. The row is updated when it exists and inserted otherwise.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluido Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterado Then
                _alterar()
            Else
                Dim daoControleDeSincronizacao As IControleDeSincronizacaoDAL
                daoControleDeSincronizacao = FabricaDeDados.FabricarControleDeSincronizacaoDAL()

                If daoControleDeSincronizacao._existe(BDados, NmTabela) Then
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
    ''' Este método é utilizado internamente para fazer incluir um registro da ControleDeSincronizacao
    ''' </summary>
    ''' <returns>Retorna um Inteiro do idenficador</returns>
    ''' <remarks>Não é utilizada uam transação sendo necessário utilizar esse valor para fazer a inclusão dos itens</remarks>
    Friend Function _incluir() As Integer
        Try
            Dim _daoControleDeSincronizacao As IControleDeSincronizacaoDAL
            _daoControleDeSincronizacao = FabricaDeDados.FabricarControleDeSincronizacaoDAL()

            Me._validar()
            _daoControleDeSincronizacao._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Este método é utilizado internamente para fazer Alterar um registro da ControleDeSincronizacao
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _alterar()
        Try
            ' The validation here can only return. The comparison with the stored row then
            ' decides whether to write.
            Me._validar()

            Dim daoControleDeSincronizacao As IControleDeSincronizacaoDAL

            daoControleDeSincronizacao = FabricaDeDados.FabricarControleDeSincronizacaoDAL()
            ' The write is skipped when the stored name and counters already equal these.
            If Me._registroFoiAlterado() Then
                daoControleDeSincronizacao._alterar(Me.BDados, Me)
            Else
                'Não foi Alterado logo não atualiza
                Exit Function
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Excluir um registro da ControleDeSincronizacao
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim daoControleDeSincronizacao As IControleDeSincronizacaoDAL
            daoControleDeSincronizacao = FabricaDeDados.FabricarControleDeSincronizacaoDAL()

            ' This deletes by table name only, with no checksum or existence check.
            daoControleDeSincronizacao._excluir(BDados, NmTabela)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Este método é utilizado para verificar se um registro realmente foi alterado e 
    ''' depois da consulta do registro em banco atualizado, ele retorna um Booleano como ResultadoFault
    ''' </summary>
    ''' <returns>Retorna uma variável Booleana (True/False)</returns>
    ''' <remarks>Pelo método de verificação do banco de dados</remarks>
    Friend Function _registroFoiAlterado() As Boolean
        Dim controleDeSincronizacaoBanco As ControleDeSincronizacaoBO
        ' The clone's _consultar throws if the table name is empty. If no row exists, the
        ' clone keeps this object's values, compares equal, and the update is skipped.
        controleDeSincronizacaoBanco = Me._clonarObjeto
        controleDeSincronizacaoBanco._consultar()
        Return Not (Me._objetoEIgual(controleDeSincronizacaoBanco))
    End Function

    ''' <summary>
    ''' Este método é utilizado para criar um clone do objeto ControleDeSincronizacao 
    ''' </summary>
    ''' <returns>Retorne um Objeto do tipo ControleDeSincronizacao</returns>
    ''' <remarks></remarks>
    Friend Function _clonarObjeto() As ControleDeSincronizacaoBO

        ' Only the name and the three counters are copied. NoCheckSum, NoEdicaoObjeto and
        ' IcSincronizando keep their defaults, and the BancoDeDados reference is shared.
        Dim controleDeSincronizacao As New ControleDeSincronizacaoBO(Me.BDados)

        With controleDeSincronizacao

            .NmTabela = NmTabela
            .NoUltimaAtualizacao = NoUltimaAtualizacao
            .NoUltimaAtualizacaoEnviada = NoUltimaAtualizacaoEnviada
            .NoUltimaAtualizacaoRecebida = NoUltimaAtualizacaoRecebida

        End With

        Return controleDeSincronizacao

    End Function

    ''' <summary>
    ''' Essa propriedade é utilizada para verificar se um objeto é igual qual quer outro objeto ControleDeSincronizacao
    ''' </summary>
    ''' <param name="ControleDeSincronizacaoBO"></param>
    ''' <returns>Retorna uma variável Booleana (True/False)</returns>
    Friend Function _objetoEIgual(ByVal ControleDeSincronizacaoBO As ControleDeSincronizacaoBO) As Boolean

        With ControleDeSincronizacaoBO

            ' Nothing and String.Empty compare equal here. NoCheckSum is not compared, so a
            ' checksum-only difference is not treated as a change.
            If .NmTabela <> NmTabela Then
                Return False
            End If

            If .NoUltimaAtualizacao <> NoUltimaAtualizacao Then
                Return False
            End If

            If .NoUltimaAtualizacaoEnviada <> NoUltimaAtualizacaoEnviada Then
                Return False
            End If

            If .NoUltimaAtualizacaoRecebida <> NoUltimaAtualizacaoRecebida Then
                Return False
            End If


        End With

        Return True

    End Function

    'Consultar o Identificador inserido
    Private Function _consultarIdentificadorControleDeSincronizacao(ByRef dal As IControleDeSincronizacaoDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Only the synchronisation early exit acts here. No check adds to the list and
    ''' icDispararException stays False, so the exception below is never thrown. There is no
    ''' checksum comparison for Alterado in this class.
    ''' </summary>
    Private Sub _validar()

        Dim daoControleDeSincronizacao As IControleDeSincronizacaoDAL

        daoControleDeSincronizacao = FabricaDeDados.FabricarControleDeSincronizacaoDAL()

        'Esta coleção conterá todas as validações necessárias
        Dim listaDeException As New List(Of ExceptionValidacaoVO)
        'Esta variavel booleana serve para disparar a exceção e caso seja setado para True
        Dim icDispararException As Boolean = False

        'Verifica se esta sincronizando o objeto, pois caso contrário deve verificar se ele esta desatualizado
        If Me.IcSincronizando Then
            Return 'Caso esteja sincronizando ignora todas as validações
        End If


        If icDispararException Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", NmTabela), Nothing, listaDeException)
        End If

    End Sub


End Class
