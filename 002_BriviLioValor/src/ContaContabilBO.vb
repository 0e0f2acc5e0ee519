''' <summary>
''' Holds one accounting-account record in memory, keyed by CdPessoaUsuaria plus
''' DsIdentificacaoContaContabil, and moves it to and from the database through the
''' IContaContabilDAL that FabricaDeDados builds, always passing the shared BancoDeDados. _consultar
''' fills the fields from the stored row and then clears the change flag. _salvar chooses _incluir
''' or _alterar from NoEdicaoObjeto, or from whether the key already exists when NoEdicaoObjeto is
''' neither value. Both write paths run _validar first, and _alterar writes only after a reloaded
''' clone shows a difference.
''' </summary>
Public Class ContaContabilBO
    Dim _conexao As Common.DbConnection
    Dim _cdPessoaUsuaria As Integer
    Dim _dsContaReferenciadoRFB As String
    Dim _dsIdentificacaoContaContabil As String
    Dim _dsIdentificacaoContaContabil2 As String
    Dim _dsIndicadorConta As String
    Dim _dtInclusaoOuAlteracao As DateTime
    Dim _icSincronizado As Boolean
    Dim _nmContaContabil As String
    Dim _noNatureza As Integer
    Dim _noNivelConta As Integer
    Dim _dsNatureza As String
    Dim _noCheckSum As Integer
    ''' <summary>
    ''' Decides the save path in _salvar and turns on the checksum comparison in _validar; Limpar
    ''' leaves it unchanged.
    ''' </summary>
    Dim _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, skipping the checksum comparison and every
    ''' required-field check.
    ''' </summary>
    Dim _icSincronizando As Boolean
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by any data property setter that receives a different value and cleared only at the
    ''' end of _consultar; Limpar writes fields directly and leaves it as it was.
    ''' </summary>
    Dim _icFoiAtualizado As Boolean = False
    Friend Sub New(ByRef BDados As BancoDeDados)
        'Define a conexão que será utilizada
        _BDados = BDados
    End Sub
#Region "Campos e Propriedades"
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(valor As Integer)
            ' Comparing before assigning keeps the change flag down when the same value is written
            ' again, for example setting 5 over 5.
            If Not _cdPessoaUsuaria = valor Then
                _cdPessoaUsuaria = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsContaReferenciadoRFB() As String
        Get
            Return _dsContaReferenciadoRFB
        End Get
        Set(valor As String)
            ' VB string equality treats Nothing and String.Empty as equal, so replacing one with
            ' the other does not mark the object as updated.
            If Not _dsContaReferenciadoRFB = valor Then
                _dsContaReferenciadoRFB = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsIdentificacaoContaContabil() As String
        Get
            Return _dsIdentificacaoContaContabil
        End Get
        Set(valor As String)
            If Not _dsIdentificacaoContaContabil = valor Then
                _dsIdentificacaoContaContabil = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsIdentificacaoContaContabil2() As String
        Get
            Return _dsIdentificacaoContaContabil2
        End Get
        Set(valor As String)
            If Not _dsIdentificacaoContaContabil2 = valor Then
                _dsIdentificacaoContaContabil2 = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsIndicadorConta() As String
        Get
            Return _dsIndicadorConta
        End Get
        Set(valor As String)
            If Not _dsIndicadorConta = valor Then
                _dsIndicadorConta = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtInclusaoOuAlteracao() As DateTime
        Get
            Return _dtInclusaoOuAlteracao
        End Get
        Set(valor As DateTime)
            If Not _dtInclusaoOuAlteracao = valor Then
                _dtInclusaoOuAlteracao = valor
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

    Public Property NmContaContabil() As String
        Get
            Return _nmContaContabil
        End Get
        Set(valor As String)
            If Not _nmContaContabil = valor Then
                _nmContaContabil = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoNatureza() As Integer
        Get
            Return _noNatureza
        End Get
        Set(valor As Integer)
            If Not _noNatureza = valor Then
                _noNatureza = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoNivelConta() As Integer
        Get
            Return _noNivelConta
        End Get
        Set(valor As Integer)
            If Not _noNivelConta = valor Then
                _noNivelConta = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsNatureza() As String
        Get
            Return _dsNatureza
        End Get
        Set(valor As String)
            If Not _dsNatureza = valor Then
                _dsNatureza = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This setter does not raise the change flag, so loading the stored checksum in _consultar is
    ''' not counted as an edit.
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
    ''' Integer fields become 0, the Boolean becomes False and the date becomes DateTime.MinValue.
    ''' NoEdicaoObjeto, IcSincronizando, BDados and the change flag are kept.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = Nothing
        _dsContaReferenciadoRFB = String.Empty
        _dsIdentificacaoContaContabil = String.Empty
        _dsIdentificacaoContaContabil2 = String.Empty
        _dsIndicadorConta = String.Empty
        _dtInclusaoOuAlteracao = Nothing
        _icSincronizado = Nothing
        _nmContaContabil = String.Empty
        _noNatureza = Nothing
        _noNivelConta = Nothing
        _dsNatureza = String.Empty
        _noCheckSum = Nothing
    End Sub
    ''' <summary>
    ''' True once any data setter has changed a value since construction or since the last
    ''' _consultar; the checksum and control properties never affect it.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Replaces the database wrapper for later calls; _clonarObjeto hands each clone whichever
    ''' wrapper is set at that moment.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#Region "Metodos internos com controle de transação através da DAL"
    ''' <summary>
    ''' Loads the record whose key is already set on the object. An Integer compared with Nothing is
    ''' compared with 0, so a CdPessoaUsuaria of 0 or an empty identifier throws before any database
    ''' access. Only the two key values go to the DAL; the other filters are sent as empty strings,
    ''' DateTime.MinValue and zeros.
    ''' </summary>
    Friend Sub _consultar()
        'Verificação das chaves primárias
        If CdPessoaUsuaria = Nothing OrElse DsIdentificacaoContaContabil = String.Empty Then
            Throw New Exception("Erro na consulta da ContaContabil, não foi informado o código para pesquisa")
        End If
        'Chamada do metodo de consulta da pessoa
        Dim Dal As IContaContabilDAL = FabricaDeDados.FabricarContaContabilDAL
        Dim Reader As Common.DbDataReader = Nothing
        Try
            'Abertura de conexão com o banco
            Reader = Dal._consultar(Me.BDados, CdPessoaUsuaria, "", DsIdentificacaoContaContabil, "", "", DateTime.MinValue, "", 0, 0)
            'Leitura dos dados
            If Reader.Read Then
                'Associação dos campos
                If Not Reader.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                    ' Only the first row is read, and when none is returned the fields keep their
                    ' current values. Each column goes through its property setter, so DBNull
                    ' becomes 0, String.Empty, False or DateTime.MinValue.
                    CdPessoaUsuaria = Reader.Item("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = Nothing
                End If
                If Not Reader.Item("Ds_ContaReferenciadoRFB") Is System.DBNull.Value Then
                    DsContaReferenciadoRFB = Reader.Item("Ds_ContaReferenciadoRFB")
                Else
                    DsContaReferenciadoRFB = String.Empty
                End If
                If Not Reader.Item("Ds_IdentificacaoContaContabil") Is System.DBNull.Value Then
                    DsIdentificacaoContaContabil = Reader.Item("Ds_IdentificacaoContaContabil")
                Else
                    DsIdentificacaoContaContabil = String.Empty
                End If
                If Not Reader.Item("Ds_IdentificacaoContaContabil2") Is System.DBNull.Value Then
                    DsIdentificacaoContaContabil2 = Reader.Item("Ds_IdentificacaoContaContabil2")
                Else
                    DsIdentificacaoContaContabil2 = String.Empty
                End If
                If Not Reader.Item("Ds_IndicadorConta") Is System.DBNull.Value Then
                    DsIndicadorConta = Reader.Item("Ds_IndicadorConta")
                Else
                    DsIndicadorConta = String.Empty
                End If
                If Not Reader.Item("Dt_InclusaoOuAlteracao") Is System.DBNull.Value Then
                    DtInclusaoOuAlteracao = Reader.Item("Dt_InclusaoOuAlteracao")
                Else
                    ' DateTime.MinValue equals Nothing for a DateTime, so a null date stored here
                    ' later fails the required check in _validar.
                    DtInclusaoOuAlteracao = DateTime.MinValue
                End If
                If Not Reader.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                    IcSincronizado = Reader.Item("Ic_Sincronizado")
                Else
                    IcSincronizado = Nothing
                End If
                If Not Reader.Item("Nm_ContaContabil") Is System.DBNull.Value Then
                    NmContaContabil = Reader.Item("Nm_ContaContabil")
                Else
                    NmContaContabil = String.Empty
                End If
                If Not Reader.Item("No_Natureza") Is System.DBNull.Value Then
                    NoNatureza = Reader.Item("No_Natureza")
                Else
                    NoNatureza = Nothing
                End If
                If Not Reader.Item("No_NivelConta") Is System.DBNull.Value Then
                    NoNivelConta = Reader.Item("No_NivelConta")
                Else
                    NoNivelConta = Nothing
                End If
                If Not Reader.Item("Ds_Natureza") Is System.DBNull.Value Then
                    DsNatureza = Reader.Item("Ds_Natureza")
                Else
                    DsNatureza = String.Empty
                End If
                If Not Reader.Item("No_CheckSum") Is System.DBNull.Value Then
                    NoCheckSum = Reader.Item("No_CheckSum")
                Else
                    NoCheckSum = Nothing
                End If
            End If
            ' The assignments above may have raised the change flag. Clearing it here makes a
            ' freshly loaded object report False, and this also happens when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            'Fechamento da conexão
            If Not Reader Is Nothing Then
                ' Closing in Finally releases the reader both on success and when the DAL or a
                ' column conversion throws.
                Reader.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Inclusao and Alteracao are followed exactly as set. Any other value lets the DAL's _existe
    ''' check on the two key fields decide. On that path _alterar runs while NoEdicaoObjeto is not
    ''' Alteracao, so _validar skips the checksum comparison.
    ''' </summary>
    Friend Sub _salvar()
        Try
            'Verifica realmente o TipoEdicao 
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
                _incluir()

            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
                _alterar()
            Else

                Dim dal As IContaContabilDAL = FabricaDeDados.FabricarContaContabilDAL
                If dal._existe(Me.BDados, CdPessoaUsuaria, DsIdentificacaoContaContabil) Then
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
    ''' Validation runs before the DAL insert, so a failed rule throws ErroValidacaoException and
    ''' nothing is written. The whole object is passed to the DAL.
    ''' </summary>
    Friend Function _incluir() As Integer
        Dim Retorno As Integer
        Try
            'Chamada do metodo de consulta da pessoa
            Dim Dal As IContaContabilDAL = FabricaDeDados.FabricarContaContabilDAL
            'Validação
            _validar()
            'Alteração
            Dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return Retorno
    End Function
    ''' <summary>
    ''' Validates first, so a stale checksum or a missing field stops the call before
    ''' _registroFoiAlterado reads the database. The update is sent only when that comparison finds
    ''' a difference.
    ''' </summary>
    Friend Function _alterar()
        Try
            'Validação
            _validar()
            'Chamada do metodo de consulta da pessoa
            Dim Dal As IContaContabilDAL = FabricaDeDados.FabricarContaContabilDAL
            If _registroFoiAlterado() Then
                'Alteração
                Dal._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Deletes using only the two key fields; no validation or checksum check runs first.
    ''' </summary>
    Friend Sub _excluir()
        Try
            'Chamada do metodo de consulta da pessoa
            Dim Dal As IContaContabilDAL = FabricaDeDados.FabricarContaContabilDAL
            'Alteração
            Dal._excluir(Me.BDados, CdPessoaUsuaria, DsIdentificacaoContaContabil)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region
#Region "Metodos Privados sem controle de transação através da DAL"
    ''' <summary>
    ''' The clone keeps this object's key and connection, and its _consultar overwrites its fields
    ''' with the stored row. Comparing the clone with this object shows whether the in-memory values
    ''' differ from the database. When no row matches, the clone keeps the copied values, compares
    ''' equal, and the method returns False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        'Clonagem do objeto para analise
        Dim ContaContabil As ContaContabilBO = _clonarObjeto()
        'Consulta no banco
        ContaContabil._consultar()
        Return Not _objetoEIgual(ContaContabil)
    End Function
    ''' <summary>
    ''' Copies the ten fields that _objetoEIgual compares. DsNatureza, NoCheckSum, NoEdicaoObjeto
    ''' and IcSincronizando are not copied, so the clone starts with their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As ContaContabilBO
        Dim Objeto As New ContaContabilBO(Me.BDados)
        With Objeto
            .CdPessoaUsuaria = CdPessoaUsuaria
            .DsContaReferenciadoRFB = DsContaReferenciadoRFB
            .DsIdentificacaoContaContabil = DsIdentificacaoContaContabil
            .DsIdentificacaoContaContabil2 = DsIdentificacaoContaContabil2
            .DsIndicadorConta = DsIndicadorConta
            .DtInclusaoOuAlteracao = DtInclusaoOuAlteracao
            .IcSincronizado = IcSincronizado
            .NmContaContabil = NmContaContabil
            .NoNatureza = NoNatureza
            .NoNivelConta = NoNivelConta
        End With
        Return Objeto
    End Function
    ''' <summary>
    ''' Returns False at the first differing field, checked in declaration order. DsNatureza and
    ''' NoCheckSum are not compared, so a change made only to them makes _registroFoiAlterado return
    ''' False.
    ''' </summary>
    Friend Function _objetoEIgual(ContaContabilBO As ContaContabilBO) As Boolean
        With ContaContabilBO
            If Not .CdPessoaUsuaria = CdPessoaUsuaria Then
                Return False
            ElseIf Not .DsContaReferenciadoRFB = DsContaReferenciadoRFB Then
                Return False
            ElseIf Not .DsIdentificacaoContaContabil = DsIdentificacaoContaContabil Then
                Return False
            ElseIf Not .DsIdentificacaoContaContabil2 = DsIdentificacaoContaContabil2 Then
                Return False
            ElseIf Not .DsIndicadorConta = DsIndicadorConta Then
                Return False
            ElseIf Not .DtInclusaoOuAlteracao = DtInclusaoOuAlteracao Then
                Return False
            ElseIf Not .IcSincronizado = IcSincronizado Then
                Return False
            ElseIf Not .NmContaContabil = NmContaContabil Then
                Return False
            ElseIf Not .NoNatureza = NoNatureza Then
                Return False
            ElseIf Not .NoNivelConta = NoNivelConta Then
                Return False
            End If
            Return True
        End With
    End Function
    Private Function _consultarIdentificadorContaContabil(ByRef dal As IContaContabilDAL) As Integer
        'Definição do proximo codigo
        Return dal._consultarIdentificador(Me.BDados)
    End Function
    ''' <summary>
    ''' Every failed rule is collected into one list and a single ErroValidacaoException is thrown.
    ''' For example, an empty NmContaContabil plus a DateTime.MinValue date produce two entries in
    ''' one exception.
    ''' </summary>
    Private Sub _validar()
        'Declaração de variaveis
        Dim dal As IContaContabilDAL = FabricaDeDados.FabricarContaContabilDAL
        Dim erros As New List(Of ExceptionValidacaoVO)
        Dim possuiErro As Boolean = False
        'Regras para sincronização, para não validar os dados
        If Me.IcSincronizando Then
            Return
        End If
        'Verificação de checksum
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
            ' For Alteracao, the stored checksum must match the NoCheckSum loaded by _consultar. A
            ' stored 7 against a loaded 6 means the row changed after it was read.
            If Not dal._obterNoCheckSum(Me.BDados, CdPessoaUsuaria, DsIdentificacaoContaContabil) = NoCheckSum Then
                erros.Add(New ExceptionValidacaoVO("CdContaContabil", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                possuiErro = True
            End If
        End If

        'Validação do campo Cd_PessoaUsuaria
        If CdPessoaUsuaria = Nothing Then
            erros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            possuiErro = True
        End If

        'Validação do campo Ds_IdentificacaoContaContabil
        If DsIdentificacaoContaContabil = String.Empty Then
            erros.Add(New ExceptionValidacaoVO("DsIdentificacaoContaContabil", "Obrigatório"))
            possuiErro = True
        End If

        'Validação do campo Nm_ContaContabil
        If NmContaContabil = String.Empty Then
            erros.Add(New ExceptionValidacaoVO("NmContaContabil", "Obrigatório"))
            possuiErro = True
        End If

        'Validação do campo Dt_InclusaoOuAlteracao
        If DtInclusaoOuAlteracao = Nothing Then
            ' A date left at DateTime.MinValue counts as missing, and so does a null date loaded
            ' by _consultar.
            erros.Add(New ExceptionValidacaoVO("DtInclusaoOuAlteracao", "Obrigatório"))
            possuiErro = True
        End If


        'Geração de exeçao de validação
        If possuiErro Then
            ' The message uses CdPessoaUsuaria, which is 0 when that field itself failed the
            ' required check.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdPessoaUsuaria.ToString), Nothing, erros)
        End If
    End Sub
#End Region
End Class
