''' <summary>
''' Holds one ParametroTEF row, keyed by the pair IdCliente and IdTefHouse, and persists it through
''' the DAL from FabricaDeDados, always passing the BancoDeDados held in BDados. Changing DsLoja,
''' IdCliente or IdTefHouse through a setter raises a dirty flag, which _consultar clears after
''' loading. _salvar chooses insert or update from NoEdicaoObjeto, or from the DAL's existence check
''' for any other mode. Both paths run _validar first, and an update is written only when a freshly
''' loaded copy differs from this object.
''' </summary>
Public Class ParametroTEFBO

#Region "Objetos de Acesso a Dados "

    Private _conexao As System.Data.Common.DbConnection

#End Region

#Region " Propriedades "

#Region "Campos da tabela"

    Private _dsLoja As String

    Public Property DsLoja() As String
        Get
            DsLoja = Me._dsLoja
        End Get
        Set(ByVal Valor As String)
            ' Raises the dirty flag only on a real change; VB treats Nothing and an empty string
            ' as equal here, so that switch is not counted.
            If Me._dsLoja <> Valor Then
                Me._dsLoja = Valor
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _idCliente As Integer

    Public Property IdCliente() As Integer
        Get
            IdCliente = Me._idCliente
        End Get
        Set(ByVal Valor As Integer)
            If Me._idCliente <> Valor Then
                Me._idCliente = Valor
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _idTefHouse As Integer

    Public Property IdTefHouse() As Integer
        Get
            IdTefHouse = Me._idTefHouse
        End Get
        Set(ByVal Valor As Integer)
            If Me._idTefHouse <> Valor Then
                Me._idTefHouse = Valor
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _noCheckSum As Integer

    Public Property NoCheckSum() As Integer
        Get
            NoCheckSum = Me._noCheckSum
        End Get
        Set(ByVal Valor As Integer)
            ' The checksum is stored without touching the dirty flag, so loading it never marks
            ' the object as edited.
            Me._noCheckSum = Valor
        End Set
    End Property

#End Region

    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' Incluir and Alterar fix the path taken in _salvar, and only Alterar makes _validar compare
    ''' checksums.
    ''' </summary>
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            NoEdicaoObjeto = Me._noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Propriedade para identificar se o cadastro esta sendo chamado pela Sincronização ou não, pois há diversas validações e procedimentos
    ''' que não devem se executado durante o processo de sincronização com a nuvem.
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(ByVal value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property

    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            BDados = Me._BDados
        End Get
    End Property

#End Region

#Region "Construtores"

    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Writes the backing fields directly, so FoiAtualizado is not changed by clearing.
    ''' </summary>
    Public Sub Limpar()
        Me._dsLoja = String.Empty
        Me._idCliente = 0
        Me._idTefHouse = 0

        Me._noCheckSum = 0
    End Sub

    ''' <summary>
    ''' Raised by the DsLoja, IdCliente and IdTefHouse setters, and cleared only at the end of
    ''' _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Public Function FoiAtualizado() As Boolean
        FoiAtualizado = Me._icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region "Métodos Friend"

#Region "1Consultar - Montar"

    Friend Sub _consultar()
        ' Both key parts are required. For example, IdCliente 4 with IdTefHouse 0 throws before
        ' any DAL is created.
        If Me.IdCliente = 0 OrElse Me.IdTefHouse = 0 Then
            Throw New System.Exception("Erro na consulta da ParametroTEF, não foi informado o código para pesquisa")
        End If
        Dim Dal As IParametroTEFDAL = FabricaDeDados.FabricarParametroTEFDAL
        Dim Reader As System.Data.Common.DbDataReader = Nothing
        Try
            Reader = Dal._consultar(Me.BDados, Me.IdCliente, Me.IdTefHouse, "")
            ' Only the first returned row is read. With no row, the current values stay in place
            ' and the dirty flag is still cleared.
            If (Reader.Read) Then

                'Alimenta a parte
                If Not Reader.Item("DsLoja") Is System.DBNull.Value Then
                    Me.DsLoja = Reader.Item("DsLoja")
                Else
                    Me.DsLoja = String.Empty
                End If
                If Not Reader.Item("IdCliente") Is System.DBNull.Value Then
                    Me.IdCliente = Reader.Item("IdCliente")
                Else
                    Me.IdCliente = 0
                End If
                If Not Reader.Item("IdTefHouse") Is System.DBNull.Value Then
                    Me.IdTefHouse = Reader.Item("IdTefHouse")
                Else
                    Me.IdTefHouse = 0
                End If
                If Not Reader.Item("No_CheckSum") Is System.DBNull.Value Then
                    Me.NoCheckSum = Reader.Item("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' Resetting after loading keeps the values assigned through the setters from counting
            ' as edits.
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Reader remains Nothing if the DAL throws, so it is closed only when one was actually
            ' returned.
            If Reader IsNot Nothing Then
                Reader.Close()
            End If
        End Try
    End Sub

#End Region

#Region "2Salvar"

    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                Call Me._incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                Call Me._alterar()
            Else
                ' For any mode other than Incluir or Alterar, the existence of the key pair
                ' decides the operation. _validar then skips its checksum comparison, because the
                ' mode is not Alterar.
                Dim dal As IParametroTEFDAL = FabricaDeDados.FabricarParametroTEFDAL
                If dal._existe(Me.BDados, Me.IdCliente, Me.IdTefHouse) Then
                    Call Me._alterar()
                Else
                    Call Me._incluir()

                End If
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "3Incluir"

    Friend Function _incluir() As Integer
        Try
            Dim dal As IParametroTEFDAL = FabricaDeDados.FabricarParametroTEFDAL
            ' Validation precedes the insert, so a rejected object never reaches the DAL.
            Me._validar()
            dal._incluir(Me.BDados, Me)

        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "4Alterar - Refinanciar"

    Friend Function _alterar()
        Try
            Me._validar()
            Dim dal As IParametroTEFDAL = FabricaDeDados.FabricarParametroTEFDAL
            ' The update is sent only when DsLoja, IdCliente or IdTefHouse differ from the stored
            ' row; when they are equal, nothing is written.
            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "5Excluir"

    Friend Sub _excluir()
        Try
            Dim Dal As IParametroTEFDAL = FabricaDeDados.FabricarParametroTEFDAL
            Dal._excluir(Me.BDados, Me.IdCliente, Me.IdTefHouse)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region " Registro Foi Alterado "

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries the key pair needed by its own _consultar, which then replaces its
        ' fields with the stored row. With no matching row, the clone keeps this object's values
        ' and the result is False.
        Dim ParametroTEFBOOriginal As ParametroTEFBO = Me._clonarObjeto
        ParametroTEFBOOriginal._consultar()

        Return Not Me._objetoEIgual(ParametroTEFBOOriginal)
    End Function

#End Region

#Region "Clonar"

    Friend Function _clonarObjeto() As ParametroTEFBO
        ' NoCheckSum is not copied, so the clone holds zero until _consultar loads the stored
        ' value.
        Dim ParametroTEF As New ParametroTEFBO(Me.BDados)
        With ParametroTEF
            .DsLoja = Me.DsLoja
            .IdCliente = Me.IdCliente
            .IdTefHouse = Me.IdTefHouse
        End With
        Return ParametroTEF
    End Function

#End Region

#Region "Objeto é igual"

    Friend Function _objetoEIgual(ByVal ParametroTEFBO As ParametroTEFBO) As Boolean
        With ParametroTEFBO
            ' Stops at the first differing field; DsLoja uses VB string comparison, so Nothing and
            ' an empty string count as equal.
            If .DsLoja <> Me.DsLoja Then
                Return False
            ElseIf .IdCliente <> Me.IdCliente Then
                Return False
            ElseIf .IdTefHouse <> Me.IdTefHouse Then
                Return False
            End If
            Return True
        End With
    End Function

#End Region

#End Region

#Region "Métodos Privados"

#Region "Consultar Identificador"

    Private Function _consultarIdentificadorParametroTEF(ByRef dal As IParametroTEFDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

#End Region

#Region "Validações de Negócio"

    ''' <summary>
    ''' Válida as regras de negócio obrigatórias antes de serem manipulados dados da entidade. Caso alguma
    ''' validação não tenha sido satisfeita, será lançado um erro de validação com uma coleção de
    ''' ExceptionValidacaoVO. Também é verificado se o objeto já não está sendo processando pela rotina de
    ''' sincronização. Assim, devido ao processo automático, o objeto pode estar desatualizado.
    ''' </summary>
    Private Sub _validar()
        Dim dal As IParametroTEFDAL = FabricaDeDados.FabricarParametroTEFDAL
        Dim ListaException As New System.Collections.Generic.List(Of ExceptionValidacaoVO)
        Dim ContemErro As Boolean = False
        ' Calls made during synchronisation skip every check, including the checksum comparison.
        If Me.IcSincronizando Then
            Exit Sub
        End If
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' The NoCheckSum read by _consultar must match the stored one. For example, loaded 3
            ' and stored 5 means another write happened, and the change is refused until a fresh
            ' query.
            Dim No_CheckSumBanco As Integer = dal._obterNoCheckSum(Me.BDados, Me.IdCliente, Me.IdTefHouse)
            If No_CheckSumBanco <> Me.NoCheckSum Then
                ListaException.Add(New ExceptionValidacaoVO("CdParametroTEF", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                ContemErro = True
            End If
        End If

        If ContemErro Then
            ' All collected ExceptionValidacaoVO items are carried by ErroValidacaoException, and
            ' the message embeds IdTefHouse.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdTefHouse.ToString), Nothing, ListaException)
        End If
    End Sub

#End Region

#End Region

End Class
