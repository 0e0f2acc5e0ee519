Imports BriviLio.Valor.Comum

''' <summary>
''' Business object for one loyalty-administrator record, keyed by CdAdministradoraFidelidade. The
''' only tracked data field is IcSincronizado, and the code can be obtained from the DAL on insert.
''' </summary>
Public Class AdministradoraFidelidadeBO


#Region "Atributos da classe AdministradoraFidelidadeBO"
Private _cdAdministradoraFidelidade As Int32
Private _icSincronizado As Boolean
Private _noCheckSum As Int32
Private _noEdicaoObjeto As Enumerador.TipoEdicao
Private _icSincronizando As Boolean
Private _BDados As BancoDeDados
#End Region

    ''' <summary>
    ''' Cria uma nova intancia de AdministradoraFidelidadeBO
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Nothing on a Boolean is False, so a new object reports no changes until a tracked setter
    ''' assigns a different value.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
#Region "Propriedades do objeto AdministradoraFidelidadeBO"
    ''' <summary>
    ''' Propriedade CdAdministradoraFidelidade
    ''' </summary>
    Public Property CdAdministradoraFidelidade() As Int32
        Get
            Return _cdAdministradoraFidelidade
        End Get
        Set(value As Int32)
            If _cdAdministradoraFidelidade <> value Then
                _cdAdministradoraFidelidade = value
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
    ''' Propriedade NoCheckSum
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(value As Int32)
            ' Not tracked by FoiAtualizado. The value is loaded in _consultar but is not part of
            ' the equality check.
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
        ' FoiAtualizado, NoEdicaoObjeto, IcSincronizando and BDados are left as they are.
        _cdAdministradoraFidelidade = 0
        _icSincronizado = False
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
    ''' Método responsável por pesquisar um objeto do tipo AdministradoraFidelidade
    ''' </summary>
    Friend Sub _consultar()
        ' Zero means no key was set, so the lookup is refused before the database is touched.
        If CdAdministradoraFidelidade = 0 Then
            Throw New Exception("Erro na consulta da AdministradoraFidelidade, não foi informado o código para pesquisa")
        End If
        Dim dal As IAdministradoraFidelidadeDAL = FabricaDeDados.FabricarAdministradoraFidelidadeDAL()
        Dim reader As System.Data.Common.DbDataReader
        reader = Nothing
        Try
            reader = dal._consultar(BDados, CdAdministradoraFidelidade)
            ' When no row matches, the properties keep their current values and no error is
            ' raised.
            If reader.Read Then
                If Not (reader("Cd_AdministradoraFidelidade") Is DBNull.Value) Then CdAdministradoraFidelidade = reader("Cd_AdministradoraFidelidade") Else CdAdministradoraFidelidade = 0
                If Not (reader("Ic_Sincronizado") Is DBNull.Value) Then IcSincronizado = reader("Ic_Sincronizado") Else IcSincronizado = False
                If Not (reader("No_CheckSum") Is DBNull.Value) Then NoCheckSum = reader("No_CheckSum") Else NoCheckSum = 0

            End If
            ' Loading goes through the setters, which raise the change flag; clearing it here
            ' makes a freshly loaded object report no changes.
            _icFoiAtualizado = False
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Runs on success and on error, so the reader is closed before any exception leaves.
            If Not reader Is Nothing Then reader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Método responsável por salvar o objeto AdministradoraFidelidade
    ''' </summary>
    Friend Sub _salvar()
        Try
            ' Any edit state other than Incluir or Alterar chooses between update and insert by
            ' asking the DAL whether the key exists.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim dal As IAdministradoraFidelidadeDAL = FabricaDeDados.FabricarAdministradoraFidelidadeDAL()
                If dal._existe(BDados, CdAdministradoraFidelidade) Then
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
    ''' Método responsável por incluir o objeto AdministradoraFidelidade
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim dal As IAdministradoraFidelidadeDAL = FabricaDeDados.FabricarAdministradoraFidelidadeDAL
            ' A zero code means none was chosen, so one is fetched from the DAL before validation
            ' and insert. A non-zero code is kept as given, and the code in use is returned.
            If Me.CdAdministradoraFidelidade = 0 Then
                Me.CdAdministradoraFidelidade = Me._consultarIdentificadorAdministradoraFidelidade(dal)
            End If
            _validar()
            dal._incluir(BDados, Me)
        Catch ex As System.Exception
            Throw ex
        End Try
        Return Me.CdAdministradoraFidelidade
    End Function
    ''' <summary>
    ''' Método responsável por alterar o objeto  AdministradoraFidelidade
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim dal As IAdministradoraFidelidadeDAL = FabricaDeDados.FabricarAdministradoraFidelidadeDAL
            ' Exits with Nothing when the stored row matches on the compared fields; otherwise the
            ' update runs and the code is returned as Object.
            If Not _registroFoiAlterado() Then Exit Function
            dal._alterar(BDados, Me)
        Catch ex As System.Exception
            Throw ex
        End Try
        Return Me.CdAdministradoraFidelidade
    End Function

    ''' <summary>
    ''' Método responsável por excluir o objeto AdministradoraFidelidade
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As IAdministradoraFidelidadeDAL = FabricaDeDados.FabricarAdministradoraFidelidadeDAL()
            ' Deletes by key with no validation.
            dal._excluir(BDados, CdAdministradoraFidelidade)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Verifica se o objeto possui alterações
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone takes this key, then _consultar loads the stored row into it. If no row
        ' exists, the clone keeps the copied values and compares equal, so no update is sent.
        Dim AdministradoraFidelidadeBO As AdministradoraFidelidadeBO = _clonarObjeto()
        AdministradoraFidelidadeBO._consultar()
        Return Not _objetoEIgual(AdministradoraFidelidadeBO)
    End Function
    ''' <summary>
    ''' Copies only the key and IcSincronizado; NoCheckSum and the edit state stay at their
    ''' defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As AdministradoraFidelidadeBO
        Dim AdministradoraFidelidadeBO As New AdministradoraFidelidadeBO(BDados)
        With AdministradoraFidelidadeBO
            .CdAdministradoraFidelidade = CdAdministradoraFidelidade
            .IcSincronizado = IcSincronizado
        End With
        Return AdministradoraFidelidadeBO
    End Function
    ''' <summary>
    ''' Only the key and IcSincronizado are compared. Keep this list in step with _clonarObjeto.
    ''' </summary>
    Friend Function _objetoEIgual(AdministradoraFidelidadeBO As AdministradoraFidelidadeBO) As Boolean
        With AdministradoraFidelidadeBO
            If .CdAdministradoraFidelidade <> CdAdministradoraFidelidade Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' Consulta o identificador para inclusão
    ''' </summary>
    ''' <param name="dal">Objeto de conexão</param>
    ''' <returns>Int32</returns>
    Private Function _consultarIdentificadorAdministradoraFidelidade(ByRef dal As IAdministradoraFidelidadeDAL) As Int32
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Verifica se os campos do objeto preenchido estão corretos antes de salvar
    ''' </summary>
    Private Sub _validar()

        Dim dal As IAdministradoraFidelidadeDAL = FabricaDeDados.FabricarAdministradoraFidelidadeDAL()
        Dim Lista As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False
        ' While synchronizing, validation is skipped.
        If IcSincronizando Then Return
        If existeErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdAdministradoraFidelidade.ToString), Nothing, Lista)
        End If
    End Sub
#End Region
End Class
