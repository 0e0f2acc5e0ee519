' Holds one stored mapping between a pump automation code, a user person code and a card
' identifier, and moves it between memory and the data layer through the DAL built by
' FabricaDeDados. _consultar loads the row for the three key values. _salvar picks insert or
' update from NoEdicaoObjeto, or asks the DAL whether the row exists. Updates first run _validar,
' which checks the stored checksum against NoCheckSum. They then write only when
' _registroFoiAlterado finds a difference from a fresh copy read from the database. Every DAL call
' receives the shared BancoDeDados held in _BDados.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class MapeamentoIdentificacaoRFIDAutomacaoBO
#Region " Atributos "
    Private _conexao As DbConnection
    Private _cdAutomacaoBomba As Integer
    Private _cdPessoaUsuaria As Integer
    Private _dsIdentificadorCartao As String
    Private _noPosicaoRegistro As Integer
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the save path in _salvar and whether _validar checks the checksum. Only the
    ''' Alteracao value triggers that check.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so inclusions and updates skip the checksum check.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Assigning Nothing to a Boolean gives False, so a new object starts as not updated.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

#End Region
#Region "Construtores"
    ''' <summary>
    ''' The BancoDeDados passed here is used by every DAL call made by this object and by its
    ''' clones.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region
#Region " Métodos Públicos "

    Public Property CdAutomacaoBomba() As Integer
        Get
            Return _cdAutomacaoBomba
        End Get
        Set(ByVal Valor As Integer)
            ' Assigning an equal value leaves the updated flag untouched. NoCheckSum,
            ' NoEdicaoObjeto and IcSincronizando never set the flag.
            If Not _cdAutomacaoBomba = Valor Then
                _cdAutomacaoBomba = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Valor As Integer)
            If Not _cdPessoaUsuaria = Valor Then
                _cdPessoaUsuaria = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsIdentificadorCartao() As String
        Get
            Return _dsIdentificadorCartao
        End Get
        Set(ByVal Valor As String)
            If Not _dsIdentificadorCartao = Valor Then
                _dsIdentificadorCartao = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoPosicaoRegistro() As Integer
        Get
            Return _noPosicaoRegistro
        End Get
        Set(ByVal Valor As Integer)
            If Not _noPosicaoRegistro = Valor Then
                _noPosicaoRegistro = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Holds the checksum read by _consultar. _validar compares it with the stored checksum before
    ''' an update.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Valor As Integer)
            _noCheckSum = Valor
        End Set
    End Property
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Valor As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = Valor
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal Valor As Boolean)
            _icSincronizando = Valor
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' Método responsável por limpar os atributos setando para o valor padrão
    ''' </summary>
    Public Sub Limpar()
        ' Writes the fields directly, bypassing the setters. It leaves the updated flag,
        ' NoEdicaoObjeto and IcSincronizando as they were.
        _cdAutomacaoBomba = 0
        _cdPessoaUsuaria = 0
        _dsIdentificadorCartao = String.Empty
        _noPosicaoRegistro = 0
        _noCheckSum = 0

    End Sub

    ''' <summary>
    ''' True only if a setter changed a value since construction or since the last _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region
#Region " Métodos Friend "

    Friend Sub _consultar()
        ' Nothing equals 0 for Integer and equals an empty string for String. A zero code or a
        ' null card identifier therefore also throws.
        If CdAutomacaoBomba = Nothing OrElse CdPessoaUsuaria = Nothing OrElse DsIdentificadorCartao = String.Empty Then Throw New Exception("Erro na consulta da MapeamentoIdentificacaoRFIDAutomacao, não foi informado o código para pesquisa")
        Dim dal As IMapeamentoIdentificacaoRFIDAutomacaoDAL
        Dim reader As DbDataReader = Nothing

        dal = FabricaDeDados.FabricarMapeamentoIdentificacaoRFIDAutomacaoDAL()
        Try
            reader = dal._consultar(BDados, CdAutomacaoBomba, CdPessoaUsuaria, DsIdentificadorCartao)
            ' Only the first row is read. If no row comes back, every field keeps the value it had
            ' before the call.
            If (reader.Read()) Then
                If Not reader.Item("Cd_AutomacaoBomba") Is DBNull.Value Then
                    ' Assigning through the setters can raise the updated flag. The reset after
                    ' the read clears it again.
                    CdAutomacaoBomba = CInt(reader.Item("Cd_AutomacaoBomba"))
                Else
                    CdAutomacaoBomba = Nothing
                End If
                If Not reader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                    CdPessoaUsuaria = CInt(reader.Item("Cd_PessoaUsuaria"))
                Else
                    CdPessoaUsuaria = Nothing
                End If
                If Not reader.Item("Ds_IdentificadorCartao") Is DBNull.Value Then
                    DsIdentificadorCartao = CStr(reader.Item("Ds_IdentificadorCartao"))
                Else
                    DsIdentificadorCartao = String.Empty
                End If
                If Not reader.Item("No_PosicaoRegistro") Is DBNull.Value Then
                    NoPosicaoRegistro = CInt(reader.Item("No_PosicaoRegistro"))
                Else
                    NoPosicaoRegistro = Nothing
                End If
                If Not reader.Item("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = CInt(reader.Item("No_CheckSum"))
                Else
                    NoCheckSum = 0
                End If
            End If
            ' Runs whether or not a row was found, so a fresh load always reports no pending
            ' changes.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader on success and on failure. It can still be Nothing if the DAL call
            ' itself threw.
            If Not reader Is Nothing Then
                reader.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' When NoEdicaoObjeto is neither Inclusao nor Alteracao, the DAL existence check picks the
    ''' path. That path skips the checksum check, because _validar applies it only to Alteracao.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
                _alterar()
            Else
                If (FabricaDeDados.FabricarMapeamentoIdentificacaoRFIDAutomacaoDAL()._existe(BDados, CdAutomacaoBomba, CdPessoaUsuaria, DsIdentificadorCartao)) Then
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
    ''' Validation runs before the DAL insert, so a validation error prevents any write.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim dal As IMapeamentoIdentificacaoRFIDAutomacaoDAL = FabricaDeDados.FabricarMapeamentoIdentificacaoRFIDAutomacaoDAL()
            _validar()
            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            _validar()
            Dim dal As IMapeamentoIdentificacaoRFIDAutomacaoDAL = FabricaDeDados.FabricarMapeamentoIdentificacaoRFIDAutomacaoDAL()
            ' An unchanged record causes no DAL update, but the checksum validation above has
            ' already run.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As IMapeamentoIdentificacaoRFIDAutomacaoDAL
            dal = FabricaDeDados.FabricarMapeamentoIdentificacaoRFIDAutomacaoDAL()
            dal._excluir(BDados, CdAutomacaoBomba, CdPessoaUsuaria, DsIdentificadorCartao)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries only the three keys and NoPosicaoRegistro. _consultar then overwrites
        ' them with the stored values. If no row matches, the clone keeps the copied values and no
        ' change is reported.
        Dim mapeamentoIdentificacaoRFIDAutomacaoConsulta As MapeamentoIdentificacaoRFIDAutomacaoBO = _clonarObjeto()
        mapeamentoIdentificacaoRFIDAutomacaoConsulta._consultar()
        Return Not Me._objetoEIgual(mapeamentoIdentificacaoRFIDAutomacaoConsulta)
    End Function

    ''' <summary>
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied. Assigning through the setters
    ''' marks the clone as updated.
    ''' </summary>
    Friend Function _clonarObjeto() As MapeamentoIdentificacaoRFIDAutomacaoBO
        Dim clone As New MapeamentoIdentificacaoRFIDAutomacaoBO(BDados)
        With clone
            .CdAutomacaoBomba = CdAutomacaoBomba
            .CdPessoaUsuaria = CdPessoaUsuaria
            .DsIdentificadorCartao = DsIdentificadorCartao
            .NoPosicaoRegistro = NoPosicaoRegistro
        End With
        Return clone
    End Function

    ''' <summary>
    ''' Compares the three keys and NoPosicaoRegistro but not NoCheckSum. For example, a stored
    ''' position of 3 against an in-memory position of 4 returns False, so _alterar performs the
    ''' update.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal MapeamentoIdentificacaoRFIDAutomacaoBO As MapeamentoIdentificacaoRFIDAutomacaoBO) As Boolean
        With MapeamentoIdentificacaoRFIDAutomacaoBO
            If Not .CdAutomacaoBomba = CdAutomacaoBomba Then
                Return False
            ElseIf Not .CdPessoaUsuaria = CdPessoaUsuaria Then
                Return False
            ElseIf Not .DsIdentificadorCartao = DsIdentificadorCartao Then
                Return False
            ElseIf Not .NoPosicaoRegistro = NoPosicaoRegistro Then
                Return False
            End If
        End With
        Return True
    End Function

#End Region

#Region " Métodos Privados "

    Private Function _consultarIdentificadorMapeamentoIdentificacaoRFIDAutomacao(ByRef dal As IMapeamentoIdentificacaoRFIDAutomacaoDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim dal As IMapeamentoIdentificacaoRFIDAutomacaoDAL = FabricaDeDados.FabricarMapeamentoIdentificacaoRFIDAutomacaoDAL()
        Dim excecoes As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim existeException As Boolean = False
        ' The DAL is already built at this point, but during synchronisation no query runs and
        ' nothing is thrown.
        If Me.IcSincronizando Then
            Exit Sub
        End If

        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
            ' Reads the checksum currently stored for the three keys. For example, with 7 loaded
            ' by _consultar and 8 now stored, the values differ and the update is refused.
            Dim noCheckSumAtual As Integer = dal._obterNoCheckSum(BDados, CdAutomacaoBomba, CdPessoaUsuaria, DsIdentificadorCartao)
            If Not noCheckSumAtual = NoCheckSum Then
                excecoes.Add(New ExceptionValidacaoVO("CdMapeamentoIdentificacaoRFIDAutomacao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeException = True
            End If
        End If

        If existeException Then
            ' Throws one exception carrying the list of validation errors. The message uses
            ' CdPessoaUsuaria, not the field name given to the error entry.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdPessoaUsuaria.ToString), Nothing, excecoes)
        End If
    End Sub

#End Region

End Class
