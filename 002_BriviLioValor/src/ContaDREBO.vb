''' <summary>
''' Holds one DRE account record, keyed by CdContaDRE plus CdPessoaUsuaria, and moves it to and from
''' the database through the IContaDREDAL from FabricaDeDados, sharing the BancoDeDados given at
''' construction. _consultar loads the fields and clears the change flag. _salvar routes to _incluir
''' or _alterar by NoEdicaoObjeto, or by whether the key exists when NoEdicaoObjeto is neither
''' value. _incluir asks the DAL for a new CdContaDRE when none is set, and _alterar writes only
''' after a reloaded clone shows a difference.
''' </summary>
Public Class ContaDREBO
    Dim _cdContaDRE As Integer
    Dim _cdPessoaUsuaria As Integer
    Dim _cdSubGrupoContaDRE As Integer
    Dim _dsContaDRE As String
    Dim _icSincronizado As Boolean
    Dim _noCheckSum As Integer
    Dim _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Dim _icSincronizando As Boolean
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by a data setter that receives a different value and cleared only at the end of
    ''' _consultar.
    ''' </summary>
    Dim _icFoiAtualizado As Boolean = False
    Dim _idConexaoCarregada As Integer
    Friend Sub New(ByRef BDados As BancoDeDados)
        'Define a conexão que será utilizada
        _BDados = BDados
    End Sub
#Region "Campos e Propriedades"
    Public Property CdContaDRE() As Integer
        Get
            Return _cdContaDRE
        End Get
        Set(valor As Integer)
            ' The value is assigned, and the change flag raised, only when it differs, so writing
            ' 3 over 3 leaves FoiAtualizado unchanged.
            If Not _cdContaDRE = valor Then
                _cdContaDRE = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(valor As Integer)
            If Not _cdPessoaUsuaria = valor Then
                _cdPessoaUsuaria = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdSubGrupoContaDRE() As Integer
        Get
            Return _cdSubGrupoContaDRE
        End Get
        Set(valor As Integer)
            If Not _cdSubGrupoContaDRE = valor Then
                _cdSubGrupoContaDRE = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsContaDRE() As String
        Get
            Return _dsContaDRE
        End Get
        Set(valor As String)
            If Not _dsContaDRE = valor Then
                _dsContaDRE = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(valor As Boolean)
            If Not _icSincronizado = valor Then
                _icSincronizado = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This setter does not raise the change flag, so loading the stored checksum does not count as
    ''' an edit.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(valor As Integer)
            _noCheckSum = valor
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(valor As Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = valor
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property
#End Region
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' Writes fields directly, so the change flag, NoEdicaoObjeto, IcSincronizando and BDados keep
    ''' their values.
    ''' </summary>
    Public Sub Limpar()
        _cdContaDRE = Nothing
        _cdPessoaUsuaria = Nothing
        _cdSubGrupoContaDRE = Nothing
        _dsContaDRE = String.Empty
        _icSincronizado = Nothing
        _noCheckSum = Nothing
    End Sub
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#Region "Metodos internos com controle de transação através da DAL"
    ''' <summary>
    ''' A key of 0 in either field throws before the DAL is called. Otherwise only the first row is
    ''' read, and DBNull becomes 0, String.Empty or False.
    ''' </summary>
    Friend Sub _consultar()
        'Verificação das chaves primárias
        If CdContaDRE = Nothing OrElse CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ContaDRE, não foi informado o código para pesquisa")
        End If
        'Chamada do metodo de consulta da pessoa
        Dim Dal As IContaDREDAL = FabricaDeDados.FabricarContaDREDAL
        Dim Reader As Common.DbDataReader = Nothing
        Try
            'Abertura de conexão com o banco
            Reader = Dal._consultar(Me.BDados, CdContaDRE, CdPessoaUsuaria)
            'Leitura dos dados
            If Reader.Read Then
                'Associação dos campos
                If Not Reader.Item("Cd_ContaDRE") Is System.DBNull.Value Then
                    CdContaDRE = Reader.Item("Cd_ContaDRE")
                Else
                    CdContaDRE = Nothing
                End If
                If Not Reader.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                    CdPessoaUsuaria = Reader.Item("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = Nothing
                End If
                If Not Reader.Item("Cd_SubGrupoContaDRE") Is System.DBNull.Value Then
                    CdSubGrupoContaDRE = Reader.Item("Cd_SubGrupoContaDRE")
                Else
                    CdSubGrupoContaDRE = Nothing
                End If
                If Not Reader.Item("Ds_ContaDRE") Is System.DBNull.Value Then
                    DsContaDRE = Reader.Item("Ds_ContaDRE")
                Else
                    DsContaDRE = String.Empty
                End If
                If Not Reader.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                    IcSincronizado = Reader.Item("Ic_Sincronizado")
                Else
                    IcSincronizado = Nothing
                End If
                If Not Reader.Item("No_CheckSum") Is System.DBNull.Value Then
                    NoCheckSum = Reader.Item("No_CheckSum")
                Else
                    NoCheckSum = Nothing
                End If
            End If
            ' The setters above may have raised the change flag. Clearing it here makes a loaded
            ' object report False, and this also happens when no row matched.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            'Fechamento da conexão
            If Not Reader Is Nothing Then
                Reader.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Inclusao and Alteracao are followed as set. Any other value uses the DAL's _existe on both
    ''' key fields, and on that path _validar skips the checksum comparison.
    ''' </summary>
    Friend Sub _salvar()
        Try
            'Verifica realmente o TipoEdicao 
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
                _incluir()

            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
                _alterar()
            Else

                Dim dal As IContaDREDAL = FabricaDeDados.FabricarContaDREDAL
                If dal._existe(Me.BDados, CdContaDRE, CdPessoaUsuaria) Then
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
    ''' When CdContaDRE is 0, the DAL supplies the next identifier before validation, so the
    ''' required-code check passes unless that identifier is also 0. A code set by the caller is
    ''' kept. Returns the code actually used, which exposes a generated key to callers.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            'Chamada do metodo de consulta da pessoa
            Dim Dal As IContaDREDAL = FabricaDeDados.FabricarContaDREDAL
            'Definição de codigo autonumeral
            If CdContaDRE = Nothing Then CdContaDRE = _consultarIdentificadorContaDRE(Dal)
            'Validação
            _validar()
            'Alteração
            Dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return CdContaDRE
    End Function
    ''' <summary>
    ''' Returns CdContaDRE when an update was sent. When the stored row already matches, the
    ''' function ends without a Return and yields Nothing.
    ''' </summary>
    Friend Function _alterar()
        Try
            'Validação
            _validar()
            'Chamada do metodo de consulta da pessoa
            Dim Dal As IContaDREDAL = FabricaDeDados.FabricarContaDREDAL
            If _registroFoiAlterado() Then
                'Alteração
                Dal._alterar(Me.BDados, Me)
                Return CdContaDRE
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Deletes using only the two key fields, with no validation or checksum check.
    ''' </summary>
    Friend Sub _excluir()
        Try
            'Chamada do metodo de consulta da pessoa
            Dim Dal As IContaDREDAL = FabricaDeDados.FabricarContaDREDAL
            'Alteração
            Dal._excluir(Me.BDados, CdContaDRE, CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region
#Region "Metodos Privados sem controle de transação através da DAL"
    ''' <summary>
    ''' The clone is reloaded from the database by its key and compared with this object. When no
    ''' row matches, the clone keeps the copied values, so the result is False and no update is
    ''' sent.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        'Clonagem do objeto para analise
        Dim ContaDRE As ContaDREBO = _clonarObjeto()
        'Consulta no banco
        ContaDRE._consultar()
        Return Not _objetoEIgual(ContaDRE)
    End Function
    ''' <summary>
    ''' Copies all five fields that _objetoEIgual compares. NoCheckSum, NoEdicaoObjeto and
    ''' IcSincronizando stay at their defaults on the clone.
    ''' </summary>
    Friend Function _clonarObjeto() As ContaDREBO
        Dim Objeto As New ContaDREBO(Me.BDados)
        With Objeto
            .CdContaDRE = CdContaDRE
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdSubGrupoContaDRE = CdSubGrupoContaDRE
            .DsContaDRE = DsContaDRE
            .IcSincronizado = IcSincronizado
        End With
        Return Objeto
    End Function
    ''' <summary>
    ''' Returns False at the first of the five fields that differs. VB string equality treats
    ''' Nothing and String.Empty in DsContaDRE as equal.
    ''' </summary>
    Friend Function _objetoEIgual(ContaDREBO As ContaDREBO) As Boolean
        With ContaDREBO
            If Not .CdContaDRE = CdContaDRE Then
                Return False
            ElseIf Not .CdPessoaUsuaria = CdPessoaUsuaria Then
                Return False
            ElseIf Not .CdSubGrupoContaDRE = CdSubGrupoContaDRE Then
                Return False
            ElseIf Not .DsContaDRE = DsContaDRE Then
                Return False
            ElseIf Not .IcSincronizado = IcSincronizado Then
                Return False
            End If
            Return True
        End With
    End Function
    Private Function _consultarIdentificadorContaDRE(ByRef dal As IContaDREDAL) As Integer
        'Definição do proximo codigo
        Return dal._consultarIdentificador(Me.BDados)
    End Function
    ''' <summary>
    ''' Collects every failed rule and throws one ErroValidacaoException holding the whole list.
    ''' Nothing is checked while IcSincronizando is True.
    ''' </summary>
    Private Sub _validar()
        'Declaração de variaveis
        Dim dal As IContaDREDAL = FabricaDeDados.FabricarContaDREDAL
        Dim erros As New List(Of ExceptionValidacaoVO)
        Dim possuiErro As Boolean = False
        'Regras para sincronização, para não validar os dados
        If Me.IcSincronizando Then
            Return
        End If
        'Verificação de checksum
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
            ' For Alteracao, a stored checksum that differs from the loaded NoCheckSum means the
            ' row changed after it was read, so the update is refused.
            If Not dal._obterNoCheckSum(Me.BDados, CdContaDRE, CdPessoaUsuaria) = NoCheckSum Then
                erros.Add(New ExceptionValidacaoVO("CdContaDRE", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                possuiErro = True
            End If
        End If

        'Validação do campo Cd_PessoaUsuaria
        If CdPessoaUsuaria = Nothing Then
            erros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            possuiErro = True
        End If

        'Validação do campo Cd_ContaDRE
        If CdContaDRE = Nothing Then
            erros.Add(New ExceptionValidacaoVO("CdContaDRE", "Obrigatório"))
            possuiErro = True
        End If

        'Geração de exeçao de validação
        If possuiErro Then
            ' The message includes CdContaDRE, which shows 0 when the code itself was missing.
            Throw New ErroValidacaoException(String.Format("Erro na validação da ContaDRE {0}", CdContaDRE.ToString), Nothing, erros)
        End If
    End Sub
#End Region
End Class
