''' <summary>
''' Log entry of one change of FechamentoDiario (cash, fiscal and managerial closing dates), keyed by
''' CdPessoaUsuaria and DtEdicao. Written from its callers (FechamentoDiarioBO, LogFechamentoDiarioBP,
''' AtualizacaoBP) in the pattern of LogPrecoProdutoBO.
''' </summary>
Public Class LogFechamentoDiarioBO

#Region "Atributos"

    ''' <summary>
    ''' In _consultar and _validar, a 0 here or a Date.MinValue in _dtEdicao counts as "not set",
    ''' because Integer and Date compared with Nothing mean their defaults.
    ''' </summary>
    Private _cdPessoaUsuaria As Integer
    Private _cdUsuarioEdicao As Integer
    Private _dtEdicao As Date
    Private _dtFechamentoCaixa As Date
    Private _dtFechamentoFiscal As Date
    Private _dtFechamentoGerencial As Date
    ''' <summary>
    ''' This is the checksum read by _consultar. _validar compares it with the stored checksum
    ''' before an update. It is not cloned or compared.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' This chooses the path in _salvar. Only Alterar switches on the checksum comparison in
    ''' _validar.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns before any check runs.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' This starts as False. Data setters set it to True only when a value changes, and _consultar
    ''' clears it after loading.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

#End Region

#Region "Construtores"

    ''' <summary>
    ''' All DAL calls and clones use this connection.
    ''' </summary>
    Public Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            ' Writing the value already held changes nothing, not even the flag. All data
            ' properties through DtFechamentoGerencial work this way.
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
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

    Public Property DtFechamentoCaixa As Date
        Get
            Return _dtFechamentoCaixa
        End Get
        Set(value As Date)
            If _dtFechamentoCaixa <> value Then
                _dtFechamentoCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtFechamentoFiscal As Date
        Get
            Return _dtFechamentoFiscal
        End Get
        Set(value As Date)
            If _dtFechamentoFiscal <> value Then
                _dtFechamentoFiscal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtFechamentoGerencial As Date
        Get
            Return _dtFechamentoGerencial
        End Get
        Set(value As Date)
            If _dtFechamentoGerencial <> value Then
                _dtFechamentoGerencial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            ' Setting the checksum never marks the object as changed.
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
    ''' The data fields and checksum go back to their defaults. The flag, edit mode, IcSincronizando
    ''' and the connection stay as they are, and _consultar then throws because the key is unset.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = Nothing
        _cdUsuarioEdicao = Nothing
        _dtEdicao = Nothing
        _dtFechamentoCaixa = Nothing
        _dtFechamentoFiscal = Nothing
        _dtFechamentoGerencial = Nothing
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' This is True after any real change to a data property since construction or the last
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' DAL calls and clones made after this use the new connection.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos internos"

    ''' <summary>
    ''' Método responsável por consultar um LogFechamentoDiario pela chave
    ''' </summary>
    Friend Sub _consultar()

        ' CdPessoaUsuaria 0 or DtEdicao equal to Date.MinValue stops the lookup with a plain
        ' Exception.
        If CdPessoaUsuaria = Nothing OrElse
            DtEdicao = Nothing Then
            Throw New Exception("Erro na consulta da LogFechamentoDiario, não foi informado o código para pesquisa")
        End If

        Dim _dal As ILogFechamentoDiarioDAL = FabricaDeDados.FabricarLogFechamentoDiarioDAL()
        Dim rd As Common.DbDataReader = Nothing

        Try

            rd = _dal._obter(BDados, CdPessoaUsuaria, DtEdicao)

            ' Only the first row is read. With no row, the properties keep their values, no error
            ' is raised, and the flag is still cleared.
            If rd.Read Then

                ' Setters may raise the change flag while loading. DBNull becomes the type
                ' default.
                If rd("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = CInt(rd("Cd_PessoaUsuaria"))
                Else
                    CdPessoaUsuaria = Nothing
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

                If rd("Dt_FechamentoCaixa") IsNot DBNull.Value Then
                    DtFechamentoCaixa = CDate(rd("Dt_FechamentoCaixa"))
                Else
                    DtFechamentoCaixa = Nothing
                End If

                If rd("Dt_FechamentoFiscal") IsNot DBNull.Value Then
                    DtFechamentoFiscal = CDate(rd("Dt_FechamentoFiscal"))
                Else
                    DtFechamentoFiscal = Nothing
                End If

                If rd("Dt_FechamentoGerencial") IsNot DBNull.Value Then
                    DtFechamentoGerencial = CDate(rd("Dt_FechamentoGerencial"))
                Else
                    DtFechamentoGerencial = Nothing
                End If

                ' This is the checksum that _validar compares with _obterNoCheckSum when the mode
                ' is Alterar.
                If rd("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = CInt(rd("No_CheckSum"))
                Else
                    NoCheckSum = Nothing
                End If

            End If

            ' This also runs when nothing was found.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether the load succeeded or threw.
            If rd IsNot Nothing Then rd.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Método resposável por incluir ou alterar um LogFechamentoDiario, utilizando como parâmetro o indicador da edição
    ''' </summary>
    Friend Sub _salvar()
        Try
            ' Any other mode lets the stored key decide. On that path, _alterar's validation skips
            ' the checksum comparison, because the mode is not Alterar.
            If _noEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf _noEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim _dal As ILogFechamentoDiarioDAL = FabricaDeDados.FabricarLogFechamentoDiarioDAL()

                If _dal._existe(BDados, CdPessoaUsuaria, DtEdicao) Then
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
    ''' Método responsável por incluir um LogFechamentoDiario
    ''' </summary>
    Friend Function _incluir() As Integer
        Try

            Dim _dal As ILogFechamentoDiarioDAL = FabricaDeDados.FabricarLogFechamentoDiarioDAL()

            ' A validation failure throws before the insert, so nothing is written. There is no
            ' checksum comparison on insert.
            _validar()

            _dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Método responsável por alterar um LogFechamentoDiario
    ''' </summary>
    Friend Sub _alterar()

        Try

            ' Validation comes first, so a stale checksum stops the update before the comparison
            ' read.
            _validar()

            Dim _dal As ILogFechamentoDiarioDAL = FabricaDeDados.FabricarLogFechamentoDiarioDAL()

            ' The DAL writes only when the stored row differs from memory.
            If _registroFoiAlterado() Then
                _dal._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Friend Sub _excluir()

        Try
            Dim _dal As ILogFechamentoDiarioDAL = FabricaDeDados.FabricarLogFechamentoDiarioDAL()

            ' The delete runs without validation, using both key values exactly as they are.
            _dal._excluir(BDados, CdPessoaUsuaria, DtEdicao)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Método responsável por verificar se houve modificação entre os dados do objeto em memória com os gravados no banco de dados
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        ' The clone keeps the key, and its reload replaces its data with the stored row.
        Dim _objetoTemp As LogFechamentoDiarioBO = Me._clonarObjeto()
        _objetoTemp._consultar()

        ' For example, if DtFechamentoFiscal is the 5th in memory and the 4th in the database, the
        ' objects differ and the result is True. With no stored row, the clone keeps the copied
        ' values, so nothing is written.
        Return Not Me._objetoEIgual(_objetoTemp)

    End Function

    Friend Function _clonarObjeto() As LogFechamentoDiarioBO

        ' Only the six data fields are copied. The checksum, edit mode and IcSincronizando are
        ' not.
        Dim _objetoClonado As New LogFechamentoDiarioBO(BDados)
        _objetoClonado.CdPessoaUsuaria = CdPessoaUsuaria
        _objetoClonado.CdUsuarioEdicao = CdUsuarioEdicao
        _objetoClonado.DtEdicao = DtEdicao
        _objetoClonado.DtFechamentoCaixa = DtFechamentoCaixa
        _objetoClonado.DtFechamentoFiscal = DtFechamentoFiscal
        _objetoClonado.DtFechamentoGerencial = DtFechamentoGerencial

        Return _objetoClonado

    End Function

    ''' <summary>
    ''' The six data fields are compared, with False returned at the first difference. Dates must
    ''' match exactly, and NoCheckSum is ignored.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal LogFechamentoDiarioBO As LogFechamentoDiarioBO) As Boolean

        With LogFechamentoDiarioBO
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .CdUsuarioEdicao <> Me.CdUsuarioEdicao Then Return False
            If .DtEdicao <> Me.DtEdicao Then Return False
            If .DtFechamentoCaixa <> Me.DtFechamentoCaixa Then Return False
            If .DtFechamentoFiscal <> Me.DtFechamentoFiscal Then Return False
            If .DtFechamentoGerencial <> Me.DtFechamentoGerencial Then Return False
        End With

        Return True

    End Function

    Private Sub _validar()

        Dim _baseDalLocal As ILogFechamentoDiarioDAL = FabricaDeDados.FabricarLogFechamentoDiarioDAL
        Dim _listaErros As New List(Of ExceptionValidacaoVO)
        Dim _existeErro As Boolean = False
        Dim _noCheckSumAtual As Integer

        ' Synchronisation saves skip every check below.
        If (IcSincronizando) Then Return

        'Validação de Update
        If _noEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' In Alterar mode, the stored checksum must equal the loaded one. For example, if 5
            ' was loaded and the row now returns 6, the update is refused until the record is
            ' loaded again.
            _noCheckSumAtual = _baseDalLocal._obterNoCheckSum(BDados, CdPessoaUsuaria, DtEdicao)
            If Not _noCheckSumAtual = Me.NoCheckSum Then
                ' The stale-record error is filed under the field name CdPessoaUsuaria.
                _listaErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria",
                                                         "Esta alteração não é permitido pois o registro esta desatualizado '" &
                                                         "Obtenha uma nova pesquisa antes de alteralo" & "'"))
                _existeErro = True
            End If
        End If

        'Validações comuns
        If _cdPessoaUsuaria = Nothing Then
            ' The required checks read backing fields, where 0 or Date.MinValue means missing.
            _listaErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria no LogFechamentoDiario"))
            _existeErro = True
        End If

        If _dtEdicao = Nothing Then
            _listaErros.Add(New ExceptionValidacaoVO("DtEdicao", "Obrigatório DtEdicao no LogFechamentoDiario"))
            _existeErro = True
        End If

        If _existeErro Then
            ' The collected errors are thrown together as one exception. The message shows
            ' _cdPessoaUsuaria, so a missing code appears as 0.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", _cdPessoaUsuaria.ToString), Nothing, _listaErros)
        End If

    End Sub

#End Region

End Class
