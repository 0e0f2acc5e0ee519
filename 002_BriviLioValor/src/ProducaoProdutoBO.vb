''' <summary>
''' Classe que representara a tabela do banco de dados
''' 
''' </summary>
Public Class ProducaoProdutoBO

    Private _conexao As Common.DbConnection

    ''' <summary>
    ''' A row is identified by the pair CdPessoaUsuaria and CdProducaoProduto. Query, existence
    ''' check, delete and checksum lookup all take both values.
    ''' </summary>
    Private _cdCaixa As Integer
    ''' <summary>
    ''' (Propriedade de banco de dados, pode ser nula: Não)
    ''' </summary>
    Public Property CdCaixa As Integer
        Get
            Return _cdCaixa
        End Get
        Set(value As Integer)
            If Not _cdCaixa = value Then
                _cdCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _cdFuncionario As Integer
    ''' <summary>
    ''' (Propriedade de banco de dados, pode ser nula: Não)
    ''' </summary>
    Public Property CdFuncionario As Integer
        Get
            Return _cdFuncionario
        End Get
        Set(value As Integer)
            If Not _cdFuncionario = value Then
                _cdFuncionario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _cdPessoaUsuaria As Integer
    ''' <summary>
    ''' (Propriedade de banco de dados, pode ser nula: Não)
    ''' </summary>
    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _cdProducaoProduto As Integer
    ''' <summary>
    ''' (Propriedade de banco de dados, pode ser nula: Não)
    ''' </summary>
    Public Property CdProducaoProduto As Integer
        Get
            Return _cdProducaoProduto
        End Get
        Set(value As Integer)
            If Not _cdProducaoProduto = value Then
                _cdProducaoProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _dtProducaoProduto As Date
    ''' <summary>
    ''' (Propriedade de banco de dados, pode ser nula: Não)
    ''' </summary>
    Public Property DtProducaoProduto As Date
        Get
            Return _dtProducaoProduto
        End Get
        Set(value As Date)
            If Not _dtProducaoProduto = value Then
                _dtProducaoProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored as Integer here, unlike the Boolean sync flag of the other records. A null column
    ''' loads as 0.
    ''' </summary>
    Private _icSincronizado As Integer
    ''' <summary>
    ''' (Propriedade de banco de dados, pode ser nula: Não)
    ''' </summary>
    Public Property IcSincronizado As Integer
        Get
            Return _icSincronizado
        End Get
        Set(value As Integer)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _nmPessoa As String
    ''' <summary>
    ''' (Propriedade de banco de dados, pode ser nula: Não)
    ''' </summary>
    Public Property NmPessoa As String
        Get
            Return _nmPessoa
        End Get
        Set(value As String)
            If Not _nmPessoa = value Then
                _nmPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _noCheckSum As Integer
    ''' <summary>
    ''' (Propriedade de banco de dados, pode ser nula: Não)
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
    ''' <summary>
    ''' (Propriedade de banco de dados, pode ser nula: Não)
    ''' </summary>
    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' (Propriedade de banco de dados, pode ser nula: Não)
    ''' </summary>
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

    ''' <summary>
    ''' Limpa o valor das propriedades
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Limpar()
        _cdCaixa = 0
        _cdFuncionario = 0
        _cdPessoaUsuaria = 0
        _cdProducaoProduto = 0
        ' Date.MinValue is the same value a null Dt_ProducaoProduto produces in _consultar, so a
        ' cleared date and a null-loaded date compare equal.
        _dtProducaoProduto = Date.MinValue
        _icSincronizado = 0
        _nmPessoa = String.Empty
        _noCheckSum = 0
    End Sub

    Private _icFoiAtualizado As Boolean
    ''' <summary>
    ''' Metodo que informa se o objeto foi atualizado e ainda não foi salvo
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Método que recebo o banco de dados como parametro para trabalho
    ''' com multiplos bancos em uma única execução 
    ''' </summary>
    ''' <param name="BDados">banco de dados utilizado para as consultas</param>
    ''' <remarks></remarks>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Método responsável por consultar a table ProducaoProduto
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _consultar()

        ' Both halves of the key must be non-zero. Either one at zero aborts the query.
        If CdPessoaUsuaria = 0 OrElse CdProducaoProduto = 0 Then
            Throw New Exception("Erro na consulta da ProducaoProduto, não foi informado o código para pesquisa")
        End If

        Dim DAL = FabricaDeDados.FabricarProducaoProdutoDAL
        Dim DRCons As Common.DbDataReader = Nothing

        Try
            With DAL
                ' Only the two key arguments carry values here. The other positions are passed as
                ' 0.
                DRCons = ._consultar(BDados, 0, 0, CdPessoaUsuaria, CdProducaoProduto, 0)

                If DRCons.Read Then

                    If Not DRCons.Item("Cd_Caixa") Is DBNull.Value Then
                        CdCaixa = DRCons.Item("Cd_Caixa")
                    Else
                        CdCaixa = 0
                    End If

                    If Not DRCons.Item("Cd_Funcionario") Is DBNull.Value Then
                        CdFuncionario = DRCons.Item("Cd_Funcionario")
                    Else
                        CdFuncionario = 0
                    End If

                    If Not DRCons.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        CdPessoaUsuaria = DRCons.Item("Cd_PessoaUsuaria")
                    Else
                        CdPessoaUsuaria = 0
                    End If

                    If Not DRCons.Item("Cd_ProducaoProduto") Is DBNull.Value Then
                        CdProducaoProduto = DRCons.Item("Cd_ProducaoProduto")
                    Else
                        CdProducaoProduto = 0
                    End If

                    If Not DRCons.Item("Dt_ProducaoProduto") Is DBNull.Value Then
                        DtProducaoProduto = DRCons.Item("Dt_ProducaoProduto")
                    Else
                        ' Nothing assigned to a Date gives Date.MinValue, matching what Limpar
                        ' sets.
                        DtProducaoProduto = Nothing
                    End If

                    If Not DRCons.Item("Ic_Sincronizado") Is DBNull.Value Then
                        IcSincronizado = DRCons.Item("Ic_Sincronizado")
                    Else
                        IcSincronizado = 0
                    End If

                    If Not DRCons.Item("Nm_Pessoa") Is DBNull.Value Then
                        NmPessoa = DRCons.Item("Nm_Pessoa")
                    Else
                        NmPessoa = String.Empty
                    End If

                    If Not DRCons.Item("No_CheckSum") Is DBNull.Value Then
                        NoCheckSum = DRCons.Item("No_CheckSum")
                    Else
                        NoCheckSum = 0
                    End If
                
                End If

            End With
            ' Cleared after loading because the setters above raise the flag while the row is
            ' copied in. It is cleared even when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on both success and failure.
            If Not DRCons Is Nothing Then
                DRCons.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Metodo responsável por salvar dados na table ProducaoProduto.
    ''' Primeiro verifica se é uma alteração ou uma inclusão
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _salvar()
        Try
            ' An explicit edit mode wins. Otherwise the existence check on the full key pair
            ' chooses between update and insert.
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo Then
                Me._incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
                Me._alterar()
            Else
                With FabricaDeDados.FabricarProducaoProdutoDAL
                    If ._existe(BDados, CdPessoaUsuaria, CdProducaoProduto) Then
                        Me._alterar()
                    Else
                        Me._incluir()
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Metodo responsável por realizar a inclusão dos dados do objeto na 
    ''' table ProducaoProduto
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim DAL = FabricaDeDados.FabricarProducaoProdutoDAL
            ' A zero key is replaced by the next identifier from the data layer before validation
            ' and insert, so the returned value is the key actually written. For example, with
            ' CdProducaoProduto at 0 and the data layer answering 42, the row is inserted as 42
            ' and 42 is returned.
            If CdProducaoProduto = 0 Then
                CdProducaoProduto = Me._consultarIdentificadorProducaoProduto(DAL)
            End If
            Me._validar()
            With DAL
                ._incluir(BDados, Me)
            End With
            Return CdProducaoProduto
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' Validation runs before the change check, so a stale checksum is rejected even when
            ' no field differs.
            Me._validar()
            With FabricaDeDados.FabricarProducaoProdutoDAL
                ' The key is returned only on the path where the update is sent.
                If Me._registroFoiAlterado Then
                    ._alterar(BDados, Me)
                    Return CdProducaoProduto
                End If
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            With FabricaDeDados.FabricarProducaoProdutoDAL
                ._excluir(BDados, CdPessoaUsuaria, CdProducaoProduto)
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' Works on a copy so that reloading does not overwrite this object's pending values.
        Dim ProducaoProduto = Me._clonarObjeto()
        ' If the row no longer exists, the copy keeps the values it was given and compares equal,
        ' so no update is sent.
        ProducaoProduto._consultar()
        Return Not Me._objetoEIgual(ProducaoProduto)
    End Function

    Friend Function _clonarObjeto() As ProducaoProdutoBO
        ' Every compared field is copied. NoCheckSum, NoEdicaoObjeto, IcSincronizando and NmPessoa
        ' are not.
        Dim ProducaoProduto As New ProducaoProdutoBO(BDados)

        With ProducaoProduto
            .CdCaixa = CdCaixa
            .CdFuncionario = CdFuncionario
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdProducaoProduto = CdProducaoProduto
            .DtProducaoProduto = DtProducaoProduto
            .IcSincronizado = IcSincronizado
        End With

        Return ProducaoProduto
    End Function

    ''' <summary>
    ''' NmPessoa is not compared, so a change to the name alone does not trigger an update.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ProducaoProdutoBO As ProducaoProdutoBO) As Boolean
        With ProducaoProdutoBO
            If Not .CdCaixa = CdCaixa Then
                Return False
            ElseIf Not .CdFuncionario = CdFuncionario Then
                Return False
            ElseIf Not .CdPessoaUsuaria = CdPessoaUsuaria Then
                Return False
            ElseIf Not .CdProducaoProduto = CdProducaoProduto Then
                Return False
            ElseIf Not .DtProducaoProduto = DtProducaoProduto Then
                Return False
            ElseIf Not .IcSincronizado = IcSincronizado Then
                Return False
            End If
            Return True
        End With
    End Function

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' faz a consulta do valor identificador que é o proximo valor da primary key 
    ''' quando esta null na base de dados 
    ''' </summary>
    ''' <param name="dal">A classe Dal que permite acesso a rotina de consulta no banco de dados</param>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Private Function _consultarIdentificadorProducaoProduto(ByRef dal As IProducaoProdutoDAL) As Integer
        With dal
            Return ._consultarIdentificador(BDados)
        End With
    End Function

    ''' <summary>
    ''' Método responsável por verificar inferegidades no objeto
    ''' antes de persistir na base de dados
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub _validar()
        Dim DAL = FabricaDeDados.FabricarProducaoProdutoDAL
        Dim ListaErros As New List(Of ExceptionValidacaoVO)

        Dim registroComErro As Boolean = False
        ' Records being written by synchronization skip all validation, including the stale-edit
        ' check.
        If Me.IcSincronizando Then
            Return
        End If
        ' The stale-edit check runs only when the mode is Alterando. An update reached through the
        ' existence check in _salvar does not go through it.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
            With DAL
                ' The checksum stored now is compared with the one this object was loaded with.
                ' Any difference is treated as a stale copy and the edit is refused.
                Dim NoCheck = ._obterNoCheckSum(BDados, CdPessoaUsuaria, CdProducaoProduto)
                If Not NoCheck = Me.NoCheckSum Then
                    ListaErros.Add(New ExceptionValidacaoVO("CdProducaoProduto", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                    registroComErro = True
                End If
            End With
        End If
        ' Errors are collected first and thrown together as a single ErroValidacaoException.
        If registroComErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}",
                                                           CdProducaoProduto.ToString), Nothing, ListaErros)
        End If
    End Sub

End Class
