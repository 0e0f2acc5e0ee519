Imports System.Data.Common

Public Class UsuarioClienteBO

    Private _conexao As DbConnection

    Private _cdCliente As Integer

    Private _cdPessoaUsuaria As Integer

    Private _dsCriptoSenha As String

    Private _dsEmail As String

    Private _icAlterarSenhaProximoAcesso As Boolean

    Private _noNivelAcesso As Integer

    Private _dsNivelAcesso As String

    Private _noCheckSum As Integer

    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao

    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados

    Private _icFoiAtualizado As Boolean = False

    ''' <summary>
    ''' Construtor da 'UsuarioCliente'
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub New(ByRef BDados As BancoDeDados)
        ' The object keeps the given database reference, and its clones reuse the same one.
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Campo da super classe: Cliente
    ''' </summary>
    Public Property CdCliente As Integer
        Get
            Return _cdCliente
        End Get
        Set(value As Integer)
            ' The flag is set only when the value actually differs, so assigning the same
            ' value leaves FoiAtualizado unchanged.
            If Not (_cdCliente = value) Then
                _cdCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Campo da super classe: PessoaUsuaria
    ''' </summary>
    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If Not (_cdPessoaUsuaria = value) Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Campo da super classe: Senha criptografada
    ''' </summary>
    Public Property DsCriptoSenha As String
        Get
            Return _dsCriptoSenha
        End Get
        Set(value As String)
            If Not (_dsCriptoSenha = value) Then
                _dsCriptoSenha = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Campo da super classe: Email
    ''' </summary>
    Public Property DsEmail As String
        Get
            Return _dsEmail
        End Get
        Set(value As String)
            If Not (_dsEmail = value) Then
                _dsEmail = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Campo da super classe: IcAlterarSenhaProximoAcesso
    ''' </summary>
    Public Property IcAlterarSenhaProximoAcesso As Boolean
        Get
            Return _icAlterarSenhaProximoAcesso
        End Get
        Set(value As Boolean)
            If Not (_icAlterarSenhaProximoAcesso = value) Then
                _icAlterarSenhaProximoAcesso = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Campo da super classe: NO_NivelAcesso
    ''' </summary>
    Public Property NoNivelAcesso As Integer
        Get
            Return _noNivelAcesso
        End Get
        Set(value As Integer)
            If Not (_noNivelAcesso = value) Then
                _noNivelAcesso = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Campo da super classe: DS_NivelAcesso
    ''' </summary>
    Public Property DsNivelAcesso As String
        Get
            Return _dsNivelAcesso
        End Get
        Set(value As String)
            If Not (_dsNivelAcesso = value) Then
                _dsNivelAcesso = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Campo da super classe: NO_CheckSum
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            ' Unlike the data fields, setting the checksum does not mark the object as
            ' changed, so loading it does not count as an edit.
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Tipo de edição
    ''' </summary>
    ''' <remarks>
    ''' 1 = incluindo;
    ''' 2 = alterando;
    ''' 3 = excluindo;
    ''' 4 = selecionando;
    ''' </remarks>
    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' Indica que a classe esta sendo usada em um processo de sincronização
    ''' </summary>
    ''' <remarks></remarks>
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Banco de dados no qual o objeto sera persistido
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Limpa as informações do objeto sem desconectar do banco; Na proxima utilização  será necessário conectar novamente
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Limpar()
        ' Fields are written directly, so the changed flag, the edit type, the synchronizing
        ' flag and BDados keep their values. Nothing resets the Integer and Boolean fields to
        ' 0 and False.
        _cdCliente = Nothing
        _cdPessoaUsuaria = Nothing
        _dsCriptoSenha = String.Empty
        _dsEmail = String.Empty
        _icAlterarSenhaProximoAcesso = Nothing
        _noNivelAcesso = Nothing
        _dsNivelAcesso = String.Empty
        _noCheckSum = Nothing

    End Sub

    ''' <summary>
    ''' Retorna verdadeiro se o objeto foi atualzado
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FoiAtualizado() As Boolean
        ' The flag is set by any data setter that changes a value and is cleared only by
        ' _consultar.
        Return (_icFoiAtualizado)
    End Function

    ''' <summary>
    ''' Define uma conexão com o Banco de dados
    ''' </summary>
    ''' <param name="BDados">Conexão com o banco de dados</param>
    ''' <remarks></remarks>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region "CRUD"

    ''' <summary> 
    ''' Consulta uma 'UsuarioCliente' na base de dados.
    ''' </summary> 
    Friend Sub _consultar()

        ' The key is made of client, user person and e-mail, and all three are required. In
        ' Visual Basic, a DsEmail of Nothing also equals String.Empty and is rejected.
        If CdCliente = 0 OrElse CdPessoaUsuaria = 0 OrElse DsEmail = String.Empty Then
            Throw New Exception("Erro na consulta da UsuarioCliente, não foi informado o código para pesquisa")
        End If

        Dim dal As IUsuarioClienteDAL = FabricaDeDados.FabricarUsuarioClienteDAL()
        Dim dataReader As Common.DbDataReader = Nothing

        Try
            dataReader = dal._consultar(BDados, CdCliente, CdPessoaUsuaria, DsEmail)

            If dataReader.Read() Then

                If Not IsDBNull(dataReader.Item("Cd_Cliente")) Then
                    Me.CdCliente = CInt(dataReader.Item("Cd_Cliente"))
                Else
                    ' Nothing assigned to an Integer gives 0, and for Boolean it gives False,
                    ' so a null column loads as 0, False or an empty string.
                    Me.CdCliente = Nothing
                End If

                If Not IsDBNull(dataReader.Item("Cd_PessoaUsuaria")) Then
                    Me.CdPessoaUsuaria = CInt(dataReader.Item("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If

                If Not IsDBNull(dataReader.Item("Ds_CriptoSenha")) Then
                    Me.DsCriptoSenha = CStr(dataReader.Item("Ds_CriptoSenha"))
                Else
                    Me.DsCriptoSenha = String.Empty
                End If

                If Not IsDBNull(dataReader.Item("Ds_Email")) Then
                    Me.DsEmail = CStr(dataReader.Item("Ds_Email"))
                Else
                    Me.DsEmail = String.Empty
                End If

                If Not IsDBNull(dataReader.Item("Ic_AlterarSenhaProximoAcesso")) Then
                    Me.IcAlterarSenhaProximoAcesso = CBool(dataReader.Item("Ic_AlterarSenhaProximoAcesso"))
                Else
                    Me.IcAlterarSenhaProximoAcesso = Nothing
                End If

                If Not IsDBNull(dataReader.Item("No_NivelAcesso")) Then
                    Me.NoNivelAcesso = CInt(dataReader.Item("No_NivelAcesso"))
                Else
                    Me.NoNivelAcesso = Nothing
                End If

                If Not IsDBNull(dataReader.Item("Ds_NivelAcesso")) Then
                    Me.DsNivelAcesso = CStr(dataReader.Item("Ds_NivelAcesso"))
                Else
                    Me.DsNivelAcesso = String.Empty
                End If

                If Not IsDBNull(dataReader.Item("No_CheckSum")) Then
                    Me.NoCheckSum = CInt(dataReader.Item("No_CheckSum"))
                Else
                    Me.NoCheckSum = Nothing
                End If

            End If

            ' Assigning the loaded values through the properties sets the changed flag, so it
            ' is cleared here. It is also cleared when no row was found, and in that case the
            ' fields keep their previous values.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed in every case, including when reading a column fails.
            If Not dataReader Is Nothing Then
                dataReader.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Salva o objeto, seja alterando ou incluindo se já existir no banco
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _salvar()
        Try
            ' An explicit edit type takes precedence. Only for other values, such as
            ' Selecionando, is the existence of the key in the database used to choose between
            ' update and insert.
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
                _alterar()
            Else

                Dim dal As IUsuarioClienteDAL = FabricaDeDados.FabricarUsuarioClienteDAL()

                If dal._existe(Me.BDados, Me.CdCliente, Me.CdPessoaUsuaria, Me.DsEmail) Then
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
    ''' Inclui uma 'UsuarioCliente' na base de dados.
    ''' </summary>    
    Friend Function _incluir() As Integer
        Try
            Dim dal As IUsuarioClienteDAL = FabricaDeDados.FabricarUsuarioClienteDAL()

            _validar()

            ' When the edit type is not Alterando, _validar adds no error, so the insert
            ' proceeds unless the data layer rejects it.
            dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Altera uma 'UsuarioCliente' na base de dados.
    ''' </summary>
    Friend Function _alterar()
        Try
            ' Validation runs before the difference check, so a stale checksum throws even
            ' when no field was changed.
            _validar()

            Dim dal As IUsuarioClienteDAL = FabricaDeDados.FabricarUsuarioClienteDAL()

            If _registroFoiAlterado() Then

                dal._alterar(BDados, Me)

            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Exclui uma 'UsuarioCliente' da base de dados.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As IUsuarioClienteDAL = FabricaDeDados.FabricarUsuarioClienteDAL()

            ' The row is deleted by the composite key alone, with no validation or checksum
            ' comparison.
            dal._excluir(BDados, Me.CdCliente, Me.CdPessoaUsuaria, Me.DsEmail)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Retorna verdadeiro se o objeto difere do registro gravado na base de dados.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone is looked up by the current in-memory key. If no row matches, the clone
        ' keeps the copied values and compares as equal, so _alterar writes nothing.
        Dim UsuarioClienteBOTemp As UsuarioClienteBO = Me._clonarObjeto()
        UsuarioClienteBOTemp._consultar()

        ' DsNivelAcesso and NoCheckSum are not compared, so a change only to those fields is
        ' never treated as a difference.
        Return Not Me._objetoEIgual(UsuarioClienteBOTemp)

    End Function

    ''' <summary>
    ''' Retorna um objeto clone com as informações desse
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _clonarObjeto() As UsuarioClienteBO

        ' The clone shares the same BDados reference. NoCheckSum, DsNivelAcesso,
        ' NoEdicaoObjeto and IcSincronizando are not copied, so the clone starts with their
        ' default values.
        Dim cln As New UsuarioClienteBO(BDados)
        With cln
            .CdCliente = Me.CdCliente
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsCriptoSenha = Me.DsCriptoSenha
            .DsEmail = Me.DsEmail
            .IcAlterarSenhaProximoAcesso = Me.IcAlterarSenhaProximoAcesso
            .NoNivelAcesso = Me.NoNivelAcesso
        End With

        Return cln
    End Function

    ''' <summary>
    ''' Compara o objeto atual com o passado por parametro
    ''' </summary>
    ''' <param name="UsuarioClienteBO">UsuarioClienteBO</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _objetoEIgual(UsuarioClienteBO As UsuarioClienteBO) As Boolean
        With UsuarioClienteBO
            If (.CdCliente) <> Me.CdCliente Then
                Return False
            End If

            If (.CdPessoaUsuaria) <> Me.CdPessoaUsuaria Then
                Return False
            End If

            ' Visual Basic string comparison treats Nothing and an empty string as equal, so a
            ' null column loaded as String.Empty matches an unset field.
            If (.DsCriptoSenha) <> Me.DsCriptoSenha Then
                Return False
            End If

            If (.DsEmail) <> Me.DsEmail Then
                Return False
            End If

            If (.IcAlterarSenhaProximoAcesso) <> Me.IcAlterarSenhaProximoAcesso Then
                Return False
            End If

            If (.NoNivelAcesso) <> Me.NoNivelAcesso Then
                Return False
            End If

        End With

        Return True
    End Function

#End Region

    ''' <summary>
    ''' Dado um Cliente e uma PessoaUsuaria se existir retorna o seu Identificador caso contrario new()
    ''' </summary>
    ''' <param name="dal">IUsuarioClienteDAL</param>
    ''' <returns>UsuarioCliente Identificador</returns>
    Private Function _consultarIdentificadorUsuarioCliente(ByRef dal As IUsuarioClienteDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Valida as informações do Usuario do Cliente para verificar se o objeto esta tudo ok com as obrigatoriedades do banco
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub _validar()
        Dim dal As IUsuarioClienteDAL = FabricaDeDados.FabricarUsuarioClienteDAL()
        Dim lstException As New List(Of ExceptionValidacaoVO)
        Dim hasError As Boolean = False

        ' During synchronization every check is skipped, including the checksum comparison.
        If IcSincronizando Then
            Exit Sub
        End If

        ' Valida CheckSum
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando AndAlso dal._obterNoCheckSum(Me.BDados, Me.CdCliente, Me.CdPessoaUsuaria, Me.DsEmail) <> Me.NoCheckSum Then
            lstException.Add(New ExceptionValidacaoVO("CdUsuarioCliente", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
            hasError = True
        End If

        ' Lança uma exceção caso algum erro seja encontrado durante a validação
        If hasError Then
            ' The collected errors travel in the exception. The message identifies the record
            ' only by CdCliente.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdCliente.ToString()), Nothing, lstException)
        End If
    End Sub

End Class
