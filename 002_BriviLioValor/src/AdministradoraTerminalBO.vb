' Holds one terminal-administrator record keyed by the pair CdAdministradoraTerminal and
' CdPessoaUsuaria, and moves it to and from storage through the DAL object that FabricaDeDados
' builds, passing BDados on every call. Property setters raise a dirty flag that _consultar clears
' after loading a row. _salvar picks insert or update from NoEdicaoObjeto, or from an existence
' check when the mode is neither, and both paths run _validar first. An update is written only
' when _registroFoiAlterado, by re-reading a clone from storage, finds a difference in the
' compared fields.
Imports BriviLio.Valor.Comum

Public Class AdministradoraTerminalBO


#Region "Atributos da classe AdministradoraTerminalBO"
Private _cdAdministradoraTerminal As Int32
Private _cdPessoaUsuaria As Int32
Private _icSincronizado As Boolean
Private _nmAdministradoraTerminal As String
Private _noCheckSum As Int32
Private _noEdicaoObjeto As Enumerador.TipoEdicao
Private _icSincronizando As Boolean
''' <summary>
''' Passed to every DAL call and handed to the constructor of each clone made by _clonarObjeto.
''' </summary>
Private _BDados As BancoDeDados
#End Region

    ''' <summary>
    ''' Cria uma nova intancia de AdministradoraTerminalBO
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Dirty flag; Nothing on a Boolean means False, so a new object starts unchanged. Only the
    ''' key, user, sync and name setters raise it, and only when the value actually differs.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Int32
#Region "Propriedades do objeto AdministradoraTerminalBO"
    ''' <summary>
    ''' Propriedade CdAdministradoraTerminal
    ''' </summary>
    Public Property CdAdministradoraTerminal() As Int32
        Get
            Return _cdAdministradoraTerminal
        End Get
        Set(value As Int32)
            ' Assigning an equal value leaves the dirty flag untouched, so setting the same key
            ' again does not count as an edit.
            If _cdAdministradoraTerminal <> value Then
                _cdAdministradoraTerminal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Propriedade CdPessoaUsuaria
    ''' </summary>
    Public Property CdPessoaUsuaria() As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Int32)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Propriedade IcSincronizado
    ''' </summary>
    Public Property IcSincronizado() As Boolean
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
    ''' Propriedade NmAdministradoraTerminal
    ''' </summary>
    Public Property NmAdministradoraTerminal() As String
        Get
            Return _nmAdministradoraTerminal
        End Get
        Set(value As String)
            If _nmAdministradoraTerminal <> value Then
                _nmAdministradoraTerminal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Propriedade NoCheckSum
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(value As Int32)
            ' No change check here: the checksum, the edit mode and the syncing flag never mark
            ' the object as changed.
            _noCheckSum = value
        End Set
    End Property
    ''' <summary>
    ''' Propriedade de controle do estado de edição do objeto
    ''' </summary>
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    ''' <summary>
    ''' Propriedade que controle que indica se o objeto está sendo sincronizado
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Define o banco de dados que será usado como acesso a dados
    ''' </summary>
    ''' <value>BDados</value>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Método responsável por Reset de Valores do Objeto
    ''' </summary>
    Public Sub Limpar()
        ' Writes the fields directly, so the dirty flag is neither raised nor cleared, and
        ' NoEdicaoObjeto and IcSincronizando keep their values.
        _cdAdministradoraTerminal = 0
        _cdPessoaUsuaria = 0
        _icSincronizado = False
        _nmAdministradoraTerminal = String.Empty
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' Verifica se os dados da classe foram alterados
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Define o objeto de acesso a dados 
    ''' </summary>
    ''' <param name="BDados">Objeto de acesso a dados</param>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region "Métodos de manipulação"
#Region "Métodos de ação no objeto"
    ''' <summary>
    ''' Método responsável por pesquisar um objeto do tipo AdministradoraTerminal
    ''' </summary>
    Friend Sub _consultar()
        ' Both halves of the composite key are required; a zero in either one stops the read
        ' before any DAL call is made.
        If CdAdministradoraTerminal = 0 OrElse CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da AdministradoraTerminal, não foi informado o código para pesquisa")
        End If
        Dim dal As IAdministradoraTerminalDAL = FabricaDeDados.FabricarAdministradoraTerminalDAL()
        Dim reader As System.Data.Common.DbDataReader
        reader = Nothing
        Try
            reader = dal._consultar(BDados, CdAdministradoraTerminal, CdPessoaUsuaria)
            ' Only the first row is read. If none comes back, every field keeps its current value,
            ' yet the dirty flag below is still cleared.
            If reader.Read Then
                ' A DBNull column falls back to 0, False or an empty string, the same values
                ' Limpar sets.
                If Not (reader("Cd_AdministradoraTerminal") Is DBNull.Value) Then CdAdministradoraTerminal = reader("Cd_AdministradoraTerminal") Else CdAdministradoraTerminal = 0
                If Not (reader("Cd_PessoaUsuaria") Is DBNull.Value) Then CdPessoaUsuaria = reader("Cd_PessoaUsuaria") Else CdPessoaUsuaria = 0
                If Not (reader("Ic_Sincronizado") Is DBNull.Value) Then IcSincronizado = reader("Ic_Sincronizado") Else IcSincronizado = False
                If Not (reader("Nm_AdministradoraTerminal") Is DBNull.Value) Then NmAdministradoraTerminal = reader("Nm_AdministradoraTerminal") Else NmAdministradoraTerminal = String.Empty
                If Not (reader("No_CheckSum") Is DBNull.Value) Then NoCheckSum = reader("No_CheckSum") Else NoCheckSum = 0

            End If
            ' Runs whether or not a row was found, marking the object as matching storage.
            _icFoiAtualizado = False
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Closes the reader on success and on failure; reader stays Nothing when the DAL call
            ' itself throws.
            If Not reader Is Nothing Then reader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Método responsável por salvar o objeto AdministradoraTerminal
    ''' </summary>
    Friend Sub _salvar()
        Try
            ' Incluir and Alterar are taken as given; any other mode asks storage whether the key
            ' pair exists and updates or inserts accordingly. On that fallback path the mode is
            ' not Alterar, so _validar skips its checksum test.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim dal As IAdministradoraTerminalDAL = FabricaDeDados.FabricarAdministradoraTerminalDAL()
                If dal._existe(BDados, CdAdministradoraTerminal, CdPessoaUsuaria) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Método responsável por incluir o objeto AdministradoraTerminal
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim dal As IAdministradoraTerminalDAL = FabricaDeDados.FabricarAdministradoraTerminalDAL
            ' Validation runs before the insert, so a zero key or user stops the write with an
            ' ErroValidacaoException.
            _validar()
            dal._incluir(BDados, Me)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Método responsável por alterar o objeto  AdministradoraTerminal
    ''' </summary>
    Friend Function _alterar()
        Try
            ' Validation, including the stale-checksum test, comes first; the storage read inside
            ' _registroFoiAlterado follows, and the update runs only when that read differs from
            ' memory.
            _validar()
            Dim dal As IAdministradoraTerminalDAL = FabricaDeDados.FabricarAdministradoraTerminalDAL
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Método responsável por excluir o objeto AdministradoraTerminal
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As IAdministradoraTerminalDAL = FabricaDeDados.FabricarAdministradoraTerminalDAL()
            dal._excluir(BDados, CdAdministradoraTerminal, CdPessoaUsuaria)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Verifica se o objeto possui alterações
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries the key pair into _consultar, which overwrites its fields with the
        ' stored row. Example: in memory Nm is 'Loja B' and stored Nm is 'Loja A'; the clone reads
        ' 'Loja A', the comparison fails and the method returns True. If no row exists, the clone
        ' keeps the copied values and the method returns False.
        Dim AdministradoraTerminalBO As AdministradoraTerminalBO = _clonarObjeto()
        AdministradoraTerminalBO._consultar()
        Return Not _objetoEIgual(AdministradoraTerminalBO)
    End Function
    Friend Function _clonarObjeto() As AdministradoraTerminalBO
        ' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied; the clone only needs the
        ' key pair for _consultar and the fields that _objetoEIgual compares.
        Dim AdministradoraTerminalBO As New AdministradoraTerminalBO(BDados)
        With AdministradoraTerminalBO
            .CdAdministradoraTerminal = CdAdministradoraTerminal
            .CdPessoaUsuaria = CdPessoaUsuaria
            .IcSincronizado = IcSincronizado
            .NmAdministradoraTerminal = NmAdministradoraTerminal
        End With
        Return AdministradoraTerminalBO
    End Function
    Friend Function _objetoEIgual(AdministradoraTerminalBO As AdministradoraTerminalBO) As Boolean
        With AdministradoraTerminalBO
            ' NoCheckSum is not compared, so a change to it alone never causes an update. String
            ' comparison with <> in Visual Basic treats Nothing and an empty string as equal.
            If .CdAdministradoraTerminal <> CdAdministradoraTerminal Then Return False
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .NmAdministradoraTerminal <> NmAdministradoraTerminal Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' Consulta o identificador para inclusão
    ''' </summary>
    ''' <param name="dal">Objeto de conexão</param>
    ''' <returns>Int32</returns>
    Private Function _consultarIdentificadorAdministradoraTerminal(ByRef dal As IAdministradoraTerminalDAL) As Int32
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Verifica se os campos do objeto preenchido estão corretos antes de salvar
    ''' </summary>
    Private Sub _validar()

        Dim dal As IAdministradoraTerminalDAL = FabricaDeDados.FabricarAdministradoraTerminalDAL()
        Dim Lista As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False
        Dim noCheckSumAtual As Int32
        ' While syncing, every check is skipped, including the required-key tests below.
        If IcSincronizando Then Return
        'Valida Número do Check Sum para ver se o objeto foi atualizado durante a edição.
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            ' Called with whatever key pair is set, before the zero checks below run.
            noCheckSumAtual = dal._obterNoCheckSum(BDados, CdAdministradoraTerminal, CdPessoaUsuaria)
            If noCheckSumAtual <> NoCheckSum Then
                Lista.Add(New ExceptionValidacaoVO("CdAdministradoraTerminal", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If
        ' Errors are collected rather than thrown one by one, so a single exception can report the
        ' stale checksum and both missing keys together.
        If CdPessoaUsuaria = 0 Then
            Lista.Add(New ExceptionValidacaoVO(NameOf(CdPessoaUsuaria), "Obrigatório"))
            existeErro = True
        End If
        If CdAdministradoraTerminal = 0 Then
            Lista.Add(New ExceptionValidacaoVO(NameOf(CdAdministradoraTerminal), "Obrigatório"))
            existeErro = True
        End If
        If existeErro Then
            ' Lista travels with the exception so callers can show each failed field by name.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Administradora Terminal {0}", CdAdministradoraTerminal.ToString), Nothing, Lista)
        End If
    End Sub
#End Region
End Class
