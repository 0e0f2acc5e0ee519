''' <summary>
''' Holds one CarCob record, keyed by CdCarCob and CdPessoaUsuaria, and moves it to and from the
''' database through the ICarCobDAL that FabricaDeDados supplies. _consultar loads the fields from
''' the first row that the DAL returns. _salvar sends the object to _incluir or _alterar, and both
''' run _validar first. _alterar writes only when a fresh copy read from the database differs in
''' CdCarCob, CdPessoaUsuaria, IcSincronizado or NmCarCob. The setters of these four properties
''' raise a dirty flag, which FoiAtualizado reports and a successful load clears.
''' </summary>
Public Class CarCobBO

#Region "PROPRIEDADES"

    Private _cdCarCob As Int32
    Public Property CdCarCob As Int32
        Get
            Return _cdCarCob
        End Get
        Set(ByVal value As Int32)
            ' The flag is raised only when the value actually changes, so assigning the current
            ' value again leaves FoiAtualizado unchanged.
            If _cdCarCob <> value Then
                _cdCarCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _cdPessoaUsuaria As Int32
    Public Property CdPessoaUsuaria As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Int32)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _icSincronizado As Boolean
    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _nmCarCob As String
    Public Property NmCarCob As String
        Get
            Return _nmCarCob
        End Get
        Set(ByVal value As String)
            If _nmCarCob <> value Then
                _nmCarCob = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _noCheckSum As Int32
    Public Property NoCheckSum As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)
            ' Unlike the key and data properties, NoCheckSum, NoEdicaoObjeto and IcSincronizando
            ' do not raise the dirty flag, because they steer saving and validation rather than
            ' hold record data.
            _noCheckSum = value
        End Set
    End Property

    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Private _icSincronizando As Boolean
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

#End Region

#Region "VARIAVEIS"

    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Assigning Nothing to a Boolean gives False, so a new object starts out not dirty.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer

#End Region

#Region "CONSTRUTOR"

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "METODOS PÚBLICOS"

    ''' <summary>
    ''' Writes the backing fields directly, so it does not change the dirty flag, and it leaves
    ''' NoEdicaoObjeto and IcSincronizando as they were.
    ''' </summary>
    Public Sub Limpar()
        _cdCarCob = 0
        _cdPessoaUsuaria = 0
        _icSincronizado = False
        _nmCarCob = String.Empty
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef Bdados As BancoDeDados)
        _BDados = Bdados
    End Sub

#End Region

#Region "METODOS PRIVADOS"

    Friend Sub _consultar()
        ' Both key parts must be non-zero, because the DAL query needs the full composite key.
        If CdCarCob = 0 OrElse CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da CarCob, não foi informado o código para pesquisa")
        End If

        Dim carCobDAL As ICarCobDAL = FabricaDeDados.FabricarCarCobDAL
        Dim regCarCob As Common.DbDataReader = Nothing

        Try
            regCarCob = carCobDAL._consultar(BDados, CdCarCob, CdPessoaUsuaria)

            ' Only the first row is read. When no row exists, the fields keep their current
            ' values.
            If regCarCob.Read Then
                ' A DBNull column becomes 0, False or an empty string, so callers never receive
                ' DBNull.
                If regCarCob("Cd_CarCob") IsNot DBNull.Value Then
                    CdCarCob = regCarCob("Cd_CarCob")
                Else
                    CdCarCob = 0
                End If

                If regCarCob("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = regCarCob("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = 0
                End If

                If regCarCob("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = regCarCob("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If

                If regCarCob("Nm_CarCob") IsNot DBNull.Value Then
                    NmCarCob = regCarCob("Nm_CarCob")
                Else
                    NmCarCob = String.Empty
                End If

                If regCarCob("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = regCarCob("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If

            End If
            ' Loading goes through the property setters, which mark the object dirty. The flag is
            ' cleared here so that a freshly loaded object reports no changes. This also happens
            ' when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on both success and failure, so the connection is not left with
            ' an open reader.
            If regCarCob IsNot Nothing Then regCarCob.Close()
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim carCobDAL As ICarCobDAL = FabricaDeDados.FabricarCarCobDAL()
                If carCobDAL._existe(BDados, CdCarCob, CdPessoaUsuaria) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Int32
        Try
            Dim carCobDAL As ICarCobDAL = FabricaDeDados.FabricarCarCobDAL()
            ' Validation runs before the DAL call, so an invalid object never reaches the insert.
            _validar()
            carCobDAL._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            _validar()
            Dim carCobDAL As ICarCobDAL = FabricaDeDados.FabricarCarCobDAL()
            ' Skips the write when the stored row already matches the object. This makes a second
            ' database read on top of the checksum read in _validar.
            If _registroFoiAlterado() Then
                carCobDAL._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim carCobDAL As ICarCobDAL = FabricaDeDados.FabricarCarCobDAL()
            carCobDAL._excluir(BDados, CdCarCob, CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone gets only the two keys and the two data fields. Its _consultar then overwrites
        ' them with the stored values. If no stored row exists, the clone keeps the copied values,
        ' compares equal, and the update is skipped.
        Dim objCarCob As CarCobBO = Me._clonarObjeto

        objCarCob._consultar()
        Return Not Me._objetoEIgual(objCarCob)
    End Function

    Friend Function _clonarObjeto() As CarCobBO
        Dim objCarCob As New CarCobBO(BDados)
        With objCarCob
            .CdCarCob = Me.CdCarCob
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcSincronizado = Me.IcSincronizado
            .NmCarCob = Me.NmCarCob
        End With
        Return objCarCob
    End Function

    ''' <summary>
    ''' NoCheckSum and the edit-mode fields are not compared, so a checksum difference alone does
    ''' not count as a change.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal CarCobBO As CarCobBO) As Boolean
        With CarCobBO
            If .CdCarCob <> Me.CdCarCob Then Return False
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NmCarCob <> Me.NmCarCob Then Return False

        End With


        Return True
    End Function


    Private Function _consultarIdentificadorCarCob(ByRef dal As ICarCobDAL) As Integer
        ' Hands the current BancoDeDados to the DAL and returns whatever identifier the DAL
        ' reports.
        Return dal._consultarIdentificador(BDados)
    End Function

#End Region

#Region "FUNÇÕES AUXILIARES"

    Private Sub _validar()
        Dim carCobDAL As ICarCobDAL = FabricaDeDados.FabricarCarCobDAL

        Dim ListaDeExceptionValidacao As New List(Of ExceptionValidacaoVO)
        Dim temErro As Boolean = False

        'Sai da validação quando for uma sincronização
        If IcSincronizando Then Return

        'VALIDAÇÃO DO CHECSUM - SÓ SERÁ REALIZADA QUANDO ESTIVER ALTERANDO
        If (NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar) Then
            ' Optimistic concurrency check: if the stored checksum is 7 and the object still
            ' carries 5 from an older read, the update is rejected and the caller must reload
            ' first.
            Dim noCheckSumSaved As Int32 = carCobDAL._obterNoCheckSum(BDados, CdCarCob, CdPessoaUsuaria)
            If Not (noCheckSumSaved = NoCheckSum) Then
                ListaDeExceptionValidacao.Add(New ExceptionValidacaoVO("CdCarCob", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                temErro = True
            End If
        End If

        'VALIDAÇÕES DA PK
        If CdPessoaUsuaria = 0 Then
            ListaDeExceptionValidacao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            temErro = True
        End If

        If CdCarCob = 0 Then
            ListaDeExceptionValidacao.Add(New ExceptionValidacaoVO("CdCarCob", "Obrigatório"))
            temErro = True
        End If

        ' Errors are collected instead of thrown one at a time, so one ErroValidacaoException
        ' reports every failing field. For example, a zero CdCarCob together with a zero
        ' CdPessoaUsuaria produces two entries.
        If temErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da CarCob {0}", CdCarCob.ToString()), Nothing, ListaDeExceptionValidacao)
        End If
    End Sub

#End Region

End Class
