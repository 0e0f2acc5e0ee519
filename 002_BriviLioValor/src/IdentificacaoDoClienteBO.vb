''' <summary>
''' Represents one client identification record, keyed by client code, user person code and an extra
''' field. It loads that record through the DAL from FabricaDeDados and saves it back by inserting,
''' updating or deleting. Each data property setter raises a change flag, and _consultar clears it
''' after a load. Saving goes through _salvar, which picks insert or update from NoEdicaoObjeto.
''' Every write path calls _validar first. An update reaches the DAL only when _registroFoiAlterado
''' finds the stored row different, which it does by reloading a clone and comparing it.
''' </summary>
Public Class IdentificacaoDoClienteBO

#Region "Propriedades Privadas"
    Private _cdCliente As Integer
    Private _cdPessoaUsuaria As Integer
    Private _icSincronizado As Boolean
    Private _idCampoExtraCF As String
    Private _nmIdentificacaoDoCliente As String
    ''' <summary>
    ''' Filled from No_CheckSum by _consultar. Before an update, _validar compares it with the
    ''' stored value so that edits made on an outdated copy are rejected.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Selects the path _salvar takes and decides whether _validar runs the checksum check.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' While True, _validar returns at once and skips both the checksum check and the
    ''' required-field checks.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by each data property setter when the value actually changes, cleared at the end of
    ''' _consultar, and reported by FoiAtualizado. The NoCheckSum, NoEdicaoObjeto and
    ''' IcSincronizando setters never touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer
#End Region

#Region "Construtores"
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Propriedades Publicas"
    Public Property CdCliente() As Integer
        Get
            Return _cdCliente
        End Get
        Set(ByVal value As Integer)
            ' The equality guard keeps an assignment of the same value from marking the object as
            ' changed.
            If _cdCliente = value Then
                Exit Property
            End If

            _cdCliente = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If _cdPessoaUsuaria = value Then
                Exit Property
            End If

            _cdPessoaUsuaria = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado = value Then
                Exit Property
            End If

            _icSincronizado = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property IdCampoExtraCF() As String
        Get
            Return _idCampoExtraCF
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between them does not raise the change flag.
            If _idCampoExtraCF = value Then
                Exit Property
            End If

            _idCampoExtraCF = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property NmIdentificacaoDoCliente() As String
        Get
            Return _nmIdentificacaoDoCliente
        End Get
        Set(ByVal value As String)
            If _nmIdentificacaoDoCliente = value Then
                Exit Property
            End If

            _nmIdentificacaoDoCliente = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Resets the fields directly rather than through the setters, so the change flag is neither
    ''' raised nor cleared and FoiAtualizado keeps its previous answer.
    ''' </summary>
    Public Sub Limpar()
        _cdCliente = 0
        _cdPessoaUsuaria = 0
        _icSincronizado = False
        _idCampoExtraCF = String.Empty
        _nmIdentificacaoDoCliente = String.Empty
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

#End Region

#Region "Métodos Friend"

    ''' <summary>
    ''' Replaces the database handle used by later DAL calls, including the one handed to clones
    ''' made by _clonarObjeto.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads the stored row for the three-part key into this object. A zero code, or an
    ''' IdCampoExtraCF that is empty or Nothing, throws before any DAL call is made.
    ''' </summary>
    Friend Sub _consultar()
        If CdCliente = 0 OrElse CdPessoaUsuaria = 0 OrElse IdCampoExtraCF = String.Empty Then
            Throw New Exception("Erro na consulta da IdentificacaoDoCliente, não foi informado o código para pesquisa")
        End If

        Dim DAL As IIdentificacaoDoClienteDAL = FabricaDeDados.FabricarIdentificacaoDoClienteDAL()

        Dim resultado As Common.DbDataReader = Nothing

        Try
            resultado = DAL._consultar(BDados, CdCliente, CdPessoaUsuaria, IdCampoExtraCF)

            ' Only the first row is read. If there is no row, every field keeps its current value.
            If resultado.Read() Then
                If Not resultado("Cd_Cliente") Is DBNull.Value Then
                    CdCliente = CInt(resultado("Cd_Cliente"))
                Else
                    ' Assigning Nothing to an Integer property stores 0, which is the value the
                    ' key checks treat as missing.
                    CdCliente = Nothing
                End If

                If Not resultado("Cd_PessoaUsuaria") Is DBNull.Value Then
                    CdPessoaUsuaria = CInt(resultado("Cd_PessoaUsuaria"))
                Else
                    CdPessoaUsuaria = Nothing
                End If

                If Not resultado("Ic_Sincronizado") Is DBNull.Value Then
                    IcSincronizado = CBool(resultado("Ic_Sincronizado"))
                Else
                    IcSincronizado = Nothing
                End If

                If Not resultado("Id_CampoExtraCF") Is DBNull.Value Then
                    IdCampoExtraCF = CStr(resultado("Id_CampoExtraCF"))
                Else
                    IdCampoExtraCF = String.Empty
                End If

                If Not resultado("Nm_IdentificacaoDoCliente") Is DBNull.Value Then
                    NmIdentificacaoDoCliente = CStr(resultado("Nm_IdentificacaoDoCliente"))
                Else
                    NmIdentificacaoDoCliente = String.Empty
                End If

                If Not resultado("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = CType(resultado("No_CheckSum"), Integer)
                Else
                    NoCheckSum = 0
                End If

            End If

            ' Loading goes through the setters, which raise the change flag, so clearing it here
            ' makes a freshly loaded object report no pending edits. This line also runs when no
            ' row was found.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed in Finally so it is released whether the load succeeds or
            ' fails.
            If resultado IsNot Nothing Then resultado.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Incluir and Alterar go straight to their own method. Any other mode asks the DAL whether the
    ''' key exists and then updates or inserts. On that fallback path NoEdicaoObjeto is not Alterar,
    ''' so the checksum check in _validar does not run.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                If FabricaDeDados.FabricarIdentificacaoDoClienteDAL()._existe(BDados, CdCliente, CdPessoaUsuaria, IdCampoExtraCF) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Validation runs before the object is handed to the DAL insert, so a record missing a key
    ''' part throws without reaching it.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim DAL As IIdentificacaoDoClienteDAL = FabricaDeDados.FabricarIdentificacaoDoClienteDAL()

            _validar()

            DAL._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validation runs first, and the DAL update is issued only when the stored row differs from
    ''' this object's data fields.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()

            Dim DAL As IIdentificacaoDoClienteDAL = FabricaDeDados.FabricarIdentificacaoDoClienteDAL()

            If _registroFoiAlterado() Then
                DAL._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the same three-part key used by _consultar, and no validation runs beforehand.
    ''' </summary>
    Friend Sub _excluir()
        Try
            FabricaDeDados.FabricarIdentificacaoDoClienteDAL()._excluir(BDados, CdCliente, CdPessoaUsuaria, IdCampoExtraCF)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Clones this object, reloads the clone from the database by its key, and compares the two.
    ''' For example, if only NmIdentificacaoDoCliente was edited, the clone holds the stored name,
    ''' _objetoEIgual returns False and this returns True. If no stored row exists, the clone keeps
    ''' the copied values and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim IdentificacaoDoClienteBOOriginal As IdentificacaoDoClienteBO = _clonarObjeto()
        IdentificacaoDoClienteBOOriginal._consultar()

        Return Not Me._objetoEIgual(IdentificacaoDoClienteBOOriginal)
    End Function

    ''' <summary>
    ''' Copies the key and data fields through the setters. NoCheckSum, NoEdicaoObjeto and
    ''' IcSincronizando keep their defaults in the copy, and the copy shares this object's BDados.
    ''' </summary>
    Friend Function _clonarObjeto() As IdentificacaoDoClienteBO
        Dim IdentificacaoDoClienteBONovo As New IdentificacaoDoClienteBO(BDados)

        With IdentificacaoDoClienteBONovo
            .CdCliente = CdCliente
            .CdPessoaUsuaria = CdPessoaUsuaria
            .IcSincronizado = IcSincronizado
            .IdCampoExtraCF = IdCampoExtraCF
            .NmIdentificacaoDoCliente = NmIdentificacaoDoCliente
        End With

        Return IdentificacaoDoClienteBONovo
    End Function

    ''' <summary>
    ''' Compares the five data fields one by one and returns at the first mismatch. NoCheckSum takes
    ''' no part in the comparison.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal IdentificacaoDoClienteBO As IdentificacaoDoClienteBO) As Boolean

        With IdentificacaoDoClienteBO
            If (.CdCliente <> CdCliente) Then
                Return False
            End If

            If (.CdPessoaUsuaria <> CdPessoaUsuaria) Then
                Return False
            End If

            If (.IcSincronizado <> IcSincronizado) Then
                Return False
            End If

            If (.IdCampoExtraCF <> IdCampoExtraCF) Then
                Return False
            End If

            If (.NmIdentificacaoDoCliente <> NmIdentificacaoDoCliente) Then
                Return False
            End If

        End With

        Return True
    End Function

#End Region

#Region "Métodos Privados"

#Region "Regras de Negocio"
    Private Function _consultarIdentificadorIdentificacaoDoCliente(ByRef dal As IIdentificacaoDoClienteDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Collects every failure into one list and throws a single ErroValidacaoException at the end,
    ''' so the caller receives all the problems together.
    ''' </summary>
    Private Sub _validar()
        Dim DAL As IIdentificacaoDoClienteDAL = FabricaDeDados.FabricarIdentificacaoDoClienteDAL()
        Dim listExceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = False
        Dim auxNoCheckSum As Integer

        If IcSincronizando Then
            Exit Sub
        End If

        ' The checksum stored now must equal the one read by _consultar. For example, if 17 was
        ' loaded and the stored value has since become 18, an entry is added and the update is
        ' refused.
        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            auxNoCheckSum = DAL._obterNoCheckSum(BDados, CdCliente, CdPessoaUsuaria, IdCampoExtraCF)

            If auxNoCheckSum <> NoCheckSum Then
                listExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdCliente",
                                                                      "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If

        If CdPessoaUsuaria = 0 Then
            listExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            erro = True
        End If

        If CdCliente = 0 Then
            listExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdCliente", "Obrigatório"))
            erro = True
        End If

        ' Comparing with = treats Nothing the same as an empty string, so an unset value is also
        ' reported as required.
        If IdCampoExtraCF = String.Empty Then
            listExceptionValidacaoVO.Add(New ExceptionValidacaoVO("IdCampoExtraCF", "Obrigatório"))
            erro = True
        End If

        If erro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Identificação do Cliente {0}", CdCliente.ToString), Nothing, listExceptionValidacaoVO)
        End If
    End Sub
#End Region

#End Region

End Class
