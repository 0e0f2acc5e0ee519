Imports BriviLio.Valor.Comum

''' <summary>
''' Business object for one card-administrator EDI record, keyed by CdAdministradoraCartaoEDI. It
''' loads, inserts, updates and deletes through IAdministradoraCartaoEDIDAL. An update is refused
''' when the stored NoCheckSum no longer matches the one loaded.
''' </summary>
Public Class AdministradoraCartaoEDIBO


#Region "Atributos da classe AdministradoraCartaoEDIBO"
Private _conexao As System.Data.Common.DbConnection
Private _cdAdministradoraCartaoEDI As Int32
Private _icSincronizado As Boolean
Private _nmAdministradoraCartaoEDI As String
Private _noCheckSum As Int32
Private _noEdicaoObjeto As Enumerador.TipoEdicao
Private _icSincronizando As Boolean
Private _BDados As BancoDeDados
#End Region

    ''' <summary>
    ''' Cria uma nova intancia de AdministradoraCartaoEDIBO
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Nothing on a Boolean is False, so a new object reports no changes until a tracked setter
    ''' assigns a different value.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
#Region "Propriedades do objeto AdministradoraCartaoEDIBO"
    ''' <summary>
    ''' Propriedade CdAdministradoraCartaoEDI
    ''' </summary>
    Public Property CdAdministradoraCartaoEDI() As Int32
        Get
            Return _cdAdministradoraCartaoEDI
        End Get
        Set(value As Int32)
            ' Only a real change raises the flag; assigning the same value leaves FoiAtualizado as
            ' it was.
            If _cdAdministradoraCartaoEDI <> value Then
                _cdAdministradoraCartaoEDI = value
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
    ''' Propriedade NmAdministradoraCartaoEDI
    ''' </summary>
    Public Property NmAdministradoraCartaoEDI() As String
        Get
            Return _nmAdministradoraCartaoEDI
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so replacing one with
            ' the other is not counted as a change.
            If _nmAdministradoraCartaoEDI <> value Then
                _nmAdministradoraCartaoEDI = value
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
            ' Not tracked by FoiAtualizado. This is the concurrency value read in _consultar and
            ' compared in _validar, not record data.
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
        ' Only the field values are reset; FoiAtualizado, NoEdicaoObjeto, IcSincronizando and
        ' BDados keep their current state.
        _cdAdministradoraCartaoEDI = 0
        _icSincronizado = False
        _nmAdministradoraCartaoEDI = String.Empty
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
    ''' Método responsável por pesquisar um objeto do tipo AdministradoraCartaoEDI
    ''' </summary>
    Friend Sub _consultar()
        ' Zero means no key was set, so the lookup is refused before the database is touched.
        If CdAdministradoraCartaoEDI = 0 Then
            Throw New Exception("Erro na consulta da AdministradoraCartaoEDI, não foi informado o código para pesquisa")
        End If
        Dim dal As IAdministradoraCartaoEDIDAL = FabricaDeDados.FabricarAdministradoraCartaoEDIDAL()
        Dim reader As System.Data.Common.DbDataReader
        reader = Nothing
        Try
            reader = dal._consultar(BDados, CdAdministradoraCartaoEDI, "")
            ' When no row matches, the properties keep the values they already had and no error is
            ' raised.
            If reader.Read Then
                ' DBNull columns become 0, False or String.Empty, the same values Limpar uses.
                If Not (reader("Cd_AdministradoraCartaoEDI") Is DBNull.Value) Then CdAdministradoraCartaoEDI = reader("Cd_AdministradoraCartaoEDI") Else CdAdministradoraCartaoEDI = 0
                If Not (reader("Ic_Sincronizado") Is DBNull.Value) Then IcSincronizado = reader("Ic_Sincronizado") Else IcSincronizado = False
                If Not (reader("Nm_AdministradoraCartaoEDI") Is DBNull.Value) Then NmAdministradoraCartaoEDI = reader("Nm_AdministradoraCartaoEDI") Else NmAdministradoraCartaoEDI = String.Empty
                If Not (reader("No_CheckSum") Is DBNull.Value) Then NoCheckSum = reader("No_CheckSum") Else NoCheckSum = 0

            End If
            ' The setters above raise the change flag while loading; clearing it here makes a
            ' freshly loaded object report no changes. It is cleared even when no row was found.
            _icFoiAtualizado = False
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Runs on success and on error, so the reader is closed before any exception leaves.
            If Not reader Is Nothing Then reader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Método responsável por salvar o objeto AdministradoraCartaoEDI
    ''' </summary>
    Friend Sub _salvar()
        Try
            ' Incluir and Alterar go straight to the matching action; any other edit state asks
            ' the database whether the key exists. On that path NoEdicaoObjeto is not Alterar, so
            ' _validar skips the checksum comparison.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim dal As IAdministradoraCartaoEDIDAL = FabricaDeDados.FabricarAdministradoraCartaoEDIDAL()
                If dal._existe(BDados, CdAdministradoraCartaoEDI) Then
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
    ''' Método responsável por incluir o objeto AdministradoraCartaoEDI
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim dal As IAdministradoraCartaoEDIDAL = FabricaDeDados.FabricarAdministradoraCartaoEDIDAL
            _validar()
            dal._incluir(BDados, Me)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Método responsável por alterar o objeto  AdministradoraCartaoEDI
    ''' </summary>
    Friend Function _alterar()
        Try
            ' Validation comes first, so an out-of-date checksum throws even when no field differs
            ' from the stored row.
            _validar()
            Dim dal As IAdministradoraCartaoEDIDAL = FabricaDeDados.FabricarAdministradoraCartaoEDIDAL
            ' The update is sent only when a compared field differs from the stored row; a change
            ' to NoCheckSum alone writes nothing.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Método responsável por excluir o objeto AdministradoraCartaoEDI
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As IAdministradoraCartaoEDIDAL = FabricaDeDados.FabricarAdministradoraCartaoEDIDAL()
            ' Deletes by key with no validation and no checksum comparison.
            dal._excluir(BDados, CdAdministradoraCartaoEDI)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Verifica se o objeto possui alterações
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone takes this object's key, then _consultar overwrites its fields with the stored
        ' row. If the row is missing, the clone keeps the copied values and compares equal, so
        ' this returns False.
        Dim AdministradoraCartaoEDIBO As AdministradoraCartaoEDIBO = _clonarObjeto()
        AdministradoraCartaoEDIBO._consultar()
        Return Not _objetoEIgual(AdministradoraCartaoEDIBO)
    End Function
    ''' <summary>
    ''' Copies only the key and the fields compared by _objetoEIgual; NoCheckSum and the edit state
    ''' are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As AdministradoraCartaoEDIBO
        Dim AdministradoraCartaoEDIBO As New AdministradoraCartaoEDIBO(BDados)
        With AdministradoraCartaoEDIBO
            .CdAdministradoraCartaoEDI = CdAdministradoraCartaoEDI
            .IcSincronizado = IcSincronizado
            .NmAdministradoraCartaoEDI = NmAdministradoraCartaoEDI
        End With
        Return AdministradoraCartaoEDIBO
    End Function
    ''' <summary>
    ''' Compares key, IcSincronizado and name; NoCheckSum is not part of the comparison. Keep this
    ''' list in step with _clonarObjeto.
    ''' </summary>
    Friend Function _objetoEIgual(AdministradoraCartaoEDIBO As AdministradoraCartaoEDIBO) As Boolean
        With AdministradoraCartaoEDIBO
            If .CdAdministradoraCartaoEDI <> CdAdministradoraCartaoEDI Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .NmAdministradoraCartaoEDI <> NmAdministradoraCartaoEDI Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' Consulta o identificador para inclusão
    ''' </summary>
    ''' <param name="dal">Objeto de conexão</param>
    ''' <returns>Int32</returns>
    Private Function _consultarIdentificadorAdministradoraCartaoEDI(ByRef dal As IAdministradoraCartaoEDIDAL) As Int32
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Verifica se os campos do objeto preenchido estão corretos antes de salvar
    ''' </summary>
    Private Sub _validar()

        Dim dal As IAdministradoraCartaoEDIDAL = FabricaDeDados.FabricarAdministradoraCartaoEDIDAL()
        Dim Lista As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False
        Dim noCheckSumAtual As Int32
        ' While synchronizing, every check is skipped, including the checksum.
        If IcSincronizando Then Return
        'Valida Número do Check Sum para ver se o objeto foi atualizado durante a edição.
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            ' Example: the object was loaded with NoCheckSum 7 and the database now holds 8. The
            ' update is refused with an error on CdAdministradoraCartaoEDI until the record is
            ' read again.
            noCheckSumAtual = dal._obterNoCheckSum(BDados, CdAdministradoraCartaoEDI)
            If noCheckSumAtual <> NoCheckSum Then
                Lista.Add(New ExceptionValidacaoVO("CdAdministradoraCartaoEDI", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If

        If existeErro Then
            ' All collected errors travel together in Lista inside one ErroValidacaoException.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdAdministradoraCartaoEDI.ToString), Nothing, Lista)
        End If
    End Sub
#End Region
End Class
