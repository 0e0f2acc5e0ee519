Imports BriviLio.Valor.Comum

''' <summary>
''' Business object for one contract row, identified by the administrator, brand and user-person
''' codes together. The setters mark the object as edited only when a value really changes, and
''' loading from the database clears that mark again.
''' </summary>
Public Class ContratoEDIBO

    Private _conexao As Data.Common.DbConnection

    Private _cdAdministradoraCartaoEDI As Integer
    Private _cdBandeiraCartaoEDI As Integer
    Private _cdPessoaUsuaria As Integer
    Private _dtInicioUtilizacaoEDI As DateTime
    Private _icSincronizado As Boolean
    Private _txAdministracao As Decimal
    Private _noCheckSum As Integer

    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Set only by the data setters and cleared only at the end of _consultar. NoCheckSum,
    ''' NoEdicaoObjeto and IcSincronizando never touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False


    ''' <summary>
    ''' Construtor padrão da ContratoEDI
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <remarks>Ao utilizar este construtor para instanciar o objeto o mesmo terá uma conexão com o banco de dados pela permanência da vida da aplicação.</remarks>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub


    ''' <summary>
    ''' Codigo da Administradora da Bandeira EDI
    ''' </summary>
    ''' <value>Cd_AdministradoraCartaoEDI</value>
    ''' <returns>Retorne Cd_AdministradoraCartaoEDI</returns>
    ''' <remarks></remarks>
    Public Property CdAdministradoraCartaoEDI As Integer

        Get
            Return _cdAdministradoraCartaoEDI
        End Get

        Set(value As Integer)
            ' The comparison keeps a repeated assignment of the same value from marking the
            ' object as edited. The other data setters follow the same rule.
            If _cdAdministradoraCartaoEDI <> value Then
                _cdAdministradoraCartaoEDI = value
                _icFoiAtualizado = True
            End If
        End Set

    End Property

    ''' <summary>
    ''' Codigo da Bandeira EDI
    ''' </summary>
    ''' <value>Cd_BandeiraCartaoEDI</value>
    ''' <returns>Retorne Cd_BandeiraCartaoEDI</returns>
    ''' <remarks></remarks>
    Public Property CdBandeiraCartaoEDI As Integer

        Get
            Return _cdBandeiraCartaoEDI
        End Get

        Set(value As Integer)
            If _cdBandeiraCartaoEDI <> value Then
                _cdBandeiraCartaoEDI = value
                _icFoiAtualizado = True
            End If
        End Set

    End Property

    ''' <summary>
    ''' Codigo da Pessoa Usuaria
    ''' </summary>
    ''' <value>Cd_PessoaUsuaria</value>
    ''' <returns>Retorne Cd_PessoaUsuaria</returns>
    ''' <remarks></remarks>
    Public Property CdPessoaUsuaria As Integer

        Get
            Return _cdPessoaUsuaria
        End Get

        Set(value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set

    End Property

    ''' <summary>
    ''' Inicio da Utilização do Cartão EDI
    ''' </summary>
    ''' <value>Dt_InicioUtilizacaoEDI</value>
    ''' <returns>Retorne Dt_InicioUtilizacaoEDI</returns>
    ''' <remarks></remarks>
    Public Property DtInicioUtilizacaoEDI As DateTime

        Get
            Return _dtInicioUtilizacaoEDI
        End Get

        Set(value As DateTime)
            If _dtInicioUtilizacaoEDI <> value Then
                _dtInicioUtilizacaoEDI = value
                _icFoiAtualizado = True
            End If
        End Set

    End Property

    ''' <summary>
    ''' Sincronizado
    ''' </summary>
    ''' <value>Ic_Sincronizado</value>
    ''' <returns>Retorne Ic_Sincronizado</returns>
    ''' <remarks></remarks>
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
    ''' Taxa de Administração
    ''' </summary>
    ''' <value>Tx_Administracao</value>
    ''' <returns>Retorne Tx_Administracao</returns>
    ''' <remarks></remarks>
    Public Property TxAdministracao As Decimal

        Get
            Return _txAdministracao
        End Get

        Set(value As Decimal)
            If _txAdministracao <> value Then
                _txAdministracao = value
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
            ' There is no edit mark here because the checksum is the value read with the row.
            ' _validar compares it against the stored one, and it is not data the user edits.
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

        ' Fields are written directly, bypassing the setters, so the edit mark, NoEdicaoObjeto
        ' and IcSincronizando keep their values. Assigning Nothing to these value types gives
        ' 0, False, 0D and DateTime.MinValue.
        _cdAdministradoraCartaoEDI = Nothing
        _cdBandeiraCartaoEDI = Nothing
        _cdPessoaUsuaria = Nothing
        _dtInicioUtilizacaoEDI = Nothing
        _icSincronizado = Nothing
        _txAdministracao = Nothing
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

    ''' <summary>
    ''' Defini o Banco de Dados que a classe vai utilizar
    ''' </summary>
    ''' <param name="BDados">A conexão com o banco de dados</param>
    ''' <remarks>Ao utilizar este comando a classe deixa de trabalhar com a conexão renta, ou seja, ela sera destruida após o uso</remarks>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Consulta os dados da ContratoEDI
    ''' </summary>
    Friend Sub _consultar()
        ' An Integer compared with Nothing is compared with 0, so a zero code counts as
        ' missing. The brand code is not checked and may be 0.
        If CdAdministradoraCartaoEDI = Nothing OrElse CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ContratoEDI, não foi informado o código para pesquisa")
        End If

        Dim daoContratoEDI As IContratoEDIDAL
        daoContratoEDI = FabricaDeDados.FabricarContratoEDIDAL()

        Dim dbDR As Data.Common.DbDataReader = Nothing
        Try
            dbDR = daoContratoEDI._consultar(BDados, CdAdministradoraCartaoEDI, CdBandeiraCartaoEDI, CdPessoaUsuaria, DateTime.MinValue, DateTime.MinValue)
            ' Only the first row is read. If no row matches, every field keeps the value it
            ' had before the call.
            If dbDR.Read Then
                ' These assignments go through the setters and raise the edit mark, which is
                ' why it is cleared after the block. A DBNull column becomes the type's
                ' default value.
                If dbDR.Item("Cd_AdministradoraCartaoEDI") IsNot DBNull.Value Then CdAdministradoraCartaoEDI = dbDR.Item("Cd_AdministradoraCartaoEDI") Else CdAdministradoraCartaoEDI = Nothing
                If dbDR.Item("Cd_BandeiraCartaoEDI") IsNot DBNull.Value Then CdBandeiraCartaoEDI = dbDR.Item("Cd_BandeiraCartaoEDI") Else CdBandeiraCartaoEDI = Nothing
                If dbDR.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then CdPessoaUsuaria = dbDR.Item("Cd_PessoaUsuaria") Else CdPessoaUsuaria = Nothing
                If dbDR.Item("Dt_InicioUtilizacaoEDI") IsNot DBNull.Value Then DtInicioUtilizacaoEDI = dbDR.Item("Dt_InicioUtilizacaoEDI") Else DtInicioUtilizacaoEDI = Nothing
                If dbDR.Item("Ic_Sincronizado") IsNot DBNull.Value Then IcSincronizado = dbDR.Item("Ic_Sincronizado") Else IcSincronizado = Nothing
                If dbDR.Item("Tx_Administracao") IsNot DBNull.Value Then TxAdministracao = dbDR.Item("Tx_Administracao") Else TxAdministracao = Nothing
                If dbDR.Item("No_CheckSum") IsNot DBNull.Value Then NoCheckSum = dbDR.Item("No_CheckSum") Else NoCheckSum = Nothing
            End If
            ' This is cleared even when no row was found, so the object then reports no edits
            ' although nothing was loaded.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closing in Finally releases the reader whether reading succeeded or threw.
            If dbDR IsNot Nothing Then dbDR.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Inclui um novo registro ou atualiza os dados de um registro da ContratoEDI. 
    ''' Para isso ele utiliza a variavel NoEdicaoObjeto para identificar que tipo de operação irá utilizar.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _salvar()
        Try

            ' Incluido always inserts and Alterado always updates. Any other value decides by
            ' checking whether a row with the three codes already exists. On that path the
            ' checksum test in _validar does not run, because it is limited to Alterado.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluido Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterado Then
                _alterar()
            Else
                Dim daoContratoEDI As IContratoEDIDAL
                daoContratoEDI = FabricaDeDados.FabricarContratoEDIDAL()

                If daoContratoEDI._existe(BDados, CdAdministradoraCartaoEDI, CdBandeiraCartaoEDI, CdPessoaUsuaria) Then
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
    ''' Este método é utilizado internamente para fazer incluir um registro da ContratoEDI
    ''' </summary>
    ''' <returns>Retorna um Inteiro do idenficador</returns>
    ''' <remarks>Não é utilizada uam transação sendo necessário utilizar esse valor para fazer a inclusão dos itens</remarks>
    Friend Function _incluir() As Integer
        Try
            Dim _daoContratoEDI As IContratoEDIDAL
            _daoContratoEDI = FabricaDeDados.FabricarContratoEDIDAL()

            ' Validation runs first, so a thrown ErroValidacaoException stops the write. For
            ' an insert only the synchronisation shortcut applies, since the checksum check is
            ' limited to Alterado.
            Me._validar()
            _daoContratoEDI._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Este método é utilizado internamente para fazer Alterar um registro da ContratoEDI
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _alterar()
        Try
            ' Validation comes before the comparison with the database, so a stale checksum is
            ' rejected even when no field differs.
            Me._validar()

            Dim daoContratoEDI As IContratoEDIDAL

            daoContratoEDI = FabricaDeDados.FabricarContratoEDIDAL()
            ' The write is skipped when the stored row already holds the same values, so no
            ' update is issued that would change nothing.
            If Me._registroFoiAlterado() Then
                daoContratoEDI._alterar(Me.BDados, Me)
            Else
                'Não foi Alterado logo não atualiza
                Exit Function
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Excluir um registro da ContratoEDI
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim daoContratoEDI As IContratoEDIDAL
            daoContratoEDI = FabricaDeDados.FabricarContratoEDIDAL()

            ' This deletes by the three codes as currently set. Nothing here checks the
            ' checksum or whether the row exists.
            daoContratoEDI._excluir(BDados, CdAdministradoraCartaoEDI, CdBandeiraCartaoEDI, CdPessoaUsuaria)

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
        Dim contratoEDIBanco As ContratoEDIBO
        ' The clone carries the key codes into _consultar, which replaces its fields with the
        ' stored values. If no row is found, the clone keeps this object's values and compares
        ' equal, so the update is skipped. _consultar also throws when the administrator or
        ' user code is 0.
        contratoEDIBanco = Me._clonarObjeto
        contratoEDIBanco._consultar()
        Return Not (Me._objetoEIgual(contratoEDIBanco))
    End Function

    ''' <summary>
    ''' Este método é utilizado para criar um clone do objeto ContratoEDI 
    ''' </summary>
    ''' <returns>Retorne um Objeto do tipo ContratoEDI</returns>
    ''' <remarks></remarks>
    Friend Function _clonarObjeto() As ContratoEDIBO

        ' The clone shares the same BancoDeDados reference and copies only the six data
        ' fields. NoCheckSum, NoEdicaoObjeto and IcSincronizando stay at their defaults.
        Dim contratoEDI As New ContratoEDIBO(Me.BDados)

        With contratoEDI

            .CdAdministradoraCartaoEDI = CdAdministradoraCartaoEDI
            .CdBandeiraCartaoEDI = CdBandeiraCartaoEDI
            .CdPessoaUsuaria = CdPessoaUsuaria
            .DtInicioUtilizacaoEDI = DtInicioUtilizacaoEDI
            .IcSincronizado = IcSincronizado
            .TxAdministracao = TxAdministracao

        End With

        Return contratoEDI

    End Function

    ''' <summary>
    ''' Essa propriedade é utilizada para verificar se um objeto é igual qual quer outro objeto ContratoEDI
    ''' </summary>
    ''' <param name="ContratoEDIBO"></param>
    ''' <returns>Retorna uma variável Booleana (True/False)</returns>
    Friend Function _objetoEIgual(ByVal ContratoEDIBO As ContratoEDIBO) As Boolean

        ' NoCheckSum is left out, so a record that differs only in its checksum counts as
        ' unchanged.
        With ContratoEDIBO

            If .CdAdministradoraCartaoEDI <> CdAdministradoraCartaoEDI Then
                Return False
            End If

            If .CdBandeiraCartaoEDI <> CdBandeiraCartaoEDI Then
                Return False
            End If

            If .CdPessoaUsuaria <> CdPessoaUsuaria Then
                Return False
            End If

            If .DtInicioUtilizacaoEDI <> DtInicioUtilizacaoEDI Then
                Return False
            End If

            If .IcSincronizado <> IcSincronizado Then
                Return False
            End If

            If .TxAdministracao <> TxAdministracao Then
                Return False
            End If


        End With

        Return True

    End Function

    'Consultar o Identificador inserido
    Private Function _consultarIdentificadorContratoEDI(ByRef dal As IContratoEDIDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Validation before an insert or update. While synchronising, every check is skipped. For
    ''' Alterado, the checksum read with the object must equal the one now stored. A mismatch
    ''' means the row was changed after it was loaded, and the save is refused.
    ''' </summary>
    Private Sub _validar()

        Dim daoContratoEDI As IContratoEDIDAL

        daoContratoEDI = FabricaDeDados.FabricarContratoEDIDAL()

        'Esta coleção conterá todas as validações necessárias
        Dim listaDeException As New List(Of ExceptionValidacaoVO)
        'Esta variavel booleana serve para disparar a exceção e caso seja setado para True
        Dim icDispararException As Boolean = False

        'Verifica se esta sincronizando o objeto, pois caso contrário deve verificar se ele esta desatualizado
        If Me.IcSincronizando Then
            Return 'Caso esteja sincronizando ignora todas as validações
        End If

        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterado Then
            ' In Visual Basic the comparison binds tighter than Not, so this reads as "stored
            ' checksum differs from NoCheckSum". For example, if the object was loaded with 17
            ' and another save stored 18, the test is true and the error is recorded.
            If Not daoContratoEDI._obterNoCheckSum(BDados, CdAdministradoraCartaoEDI, CdBandeiraCartaoEDI, CdPessoaUsuaria) = NoCheckSum Then
                listaDeException.Add(New ExceptionValidacaoVO("CdContratoEDI", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icDispararException = True
            End If
        End If


        If icDispararException Then
            ' Errors are collected first and thrown together as one ErroValidacaoException
            ' carrying the list. The message names the brand code.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdBandeiraCartaoEDI.ToString), Nothing, listaDeException)
        End If

    End Sub


End Class
