' Holds one RestricaoDeVenda row keyed by cliente, pessoa usuária and produto, with a permission
' code and text fields, and persists it through an IRestricaoDeVendaDAL from FabricaDeDados. Data
' property setters flag the object as changed, and _consultar loads a row and clears that flag.
' _salvar chooses insert or update from NoEdicaoObjeto, or from whether the key already exists,
' and both paths run _validar first. An update reaches the DAL only when a freshly loaded clone
' differs in the five compared properties. In Edicao mode NoCheckSum must also still match the
' database.
Imports BriviLio.Valor.Exceptions

Public Class RestricaoDeVendaBO

#Region "Atributos"

    Private _cdCliente As Int32
    Private _cdPessoaUsuaria As Int32
    Private _cdProduto As Int32
    Private _dsPermitirVenda As String
    Private _nmCliente As String
    Private _nmProduto As String
    Private _icSincronizado As Boolean
    Private _noPermitirVenda As Int32

    ''' <summary>
    ''' Loaded by _consultar and checked against the database in Edicao mode before a save.
    ''' </summary>
    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns immediately without running any check.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Set True when a data property setter changes a value; cleared only by _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean
    Private _idConexaoCarregada As Int32

#End Region

#Region "Construtores"

    ''' <summary>
    ''' Friend constructor; the BDados given is stored and used for every DAL call.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    Public Property CdCliente As Int32
        Get
            Return _cdCliente
        End Get
        Set(value As Int32)
            If _cdCliente <> value Then
                _cdCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria As Int32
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

    Public Property CdProduto As Int32
        Get
            Return _cdProduto
        End Get
        Set(value As Int32)
            If _cdProduto <> value Then
                _cdProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsPermitirVenda As String
        Get
            Return _dsPermitirVenda
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between them does not set the change flag.
            If _dsPermitirVenda <> value Then
                _dsPermitirVenda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmCliente As String
        Get
            Return _nmCliente
        End Get
        Set(value As String)
            If _nmCliente <> value Then
                _nmCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmProduto As String
        Get
            Return _nmProduto
        End Get
        Set(value As String)
            If _nmProduto <> value Then
                _nmProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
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

    Public Property NoPermitirVenda As Int32
        Get
            Return _noPermitirVenda
        End Get
        Set(value As Int32)
            If _noPermitirVenda <> value Then
                _noPermitirVenda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' These three setters leave the change flag alone.
    ''' </summary>
    Public Property NoCheckSum As Int32
        Get
            Return _noCheckSum
        End Get
        Set(value As Int32)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(Value As Comum.Enumerador.TipoEdicao)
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
    ''' Writes the fields directly, so the change flag and the edit mode stay as they were; the text
    ''' fields become String.Empty rather than Nothing.
    ''' </summary>
    Public Sub Limpar()
        _cdCliente = 0
        _cdPessoaUsuaria = 0
        _cdProduto = 0
        _icSincronizado = Nothing
        _noPermitirVenda = 0
        _dsPermitirVenda = String.Empty
        _nmCliente = String.Empty
        _nmProduto = String.Empty
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' True after any data property has changed since the last load.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos Friends"

    ''' <summary>
    ''' Loads the row for the current three-part key; a key part equal to 0 throws a plain Exception
    ''' before the DAL is called.
    ''' </summary>
    Friend Sub _consultar()
        If (CdCliente = 0 OrElse CdPessoaUsuaria = 0) OrElse CdProduto = 0 Then Throw New Exception("Erro na consulta da RestricaoDeVenda, não foi informado o código para pesquisa")

        Dim dal As IRestricaoDeVendaDAL = FabricaDeDados.FabricarRestricaoDeVendaDAL()
        Dim dtrResultados As Common.DbDataReader = Nothing

        Try
            dtrResultados = dal._consultar(BDados, CdCliente, CdPessoaUsuaria, CdProduto)
            ' If no row comes back the properties keep their values, yet the change flag is still
            ' cleared.
            If dtrResultados.Read() Then
                If dtrResultados("Cd_Cliente") IsNot DBNull.Value Then
                    CdCliente = dtrResultados("Cd_Cliente")
                Else
                    CdCliente = Nothing
                End If

                If dtrResultados("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = dtrResultados("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = Nothing
                End If

                If dtrResultados("Cd_Produto") IsNot DBNull.Value Then
                    CdProduto = dtrResultados("Cd_Produto")
                Else
                    CdProduto = Nothing
                End If

                If dtrResultados("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = dtrResultados("Ic_Sincronizado")
                Else
                    IcSincronizado = Nothing
                End If

                If dtrResultados("No_PermitirVenda") IsNot DBNull.Value Then
                    NoPermitirVenda = dtrResultados("No_PermitirVenda")
                Else
                    NoPermitirVenda = Nothing
                End If

                ' Text columns that are DBNull become String.Empty, while numeric and boolean ones
                ' become 0 or False.
                If dtrResultados("Ds_PermitirVenda") IsNot DBNull.Value Then
                    DsPermitirVenda = dtrResultados("Ds_PermitirVenda")
                Else
                    DsPermitirVenda = String.Empty
                End If

                If dtrResultados("Nm_Cliente") IsNot DBNull.Value Then
                    NmCliente = dtrResultados("Nm_Cliente")
                Else
                    NmCliente = String.Empty
                End If

                If dtrResultados("Nm_Produto") IsNot DBNull.Value Then
                    NmProduto = dtrResultados("Nm_Produto")
                Else
                    NmProduto = String.Empty
                End If

                If dtrResultados("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = dtrResultados("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If

            End If
            ' Cleared after loading, so FoiAtualizado does not report the values just loaded.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            If dtrResultados IsNot Nothing Then dtrResultados.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Inclusao inserts and Edicao updates. Any other mode checks whether the key exists and then
    ''' updates or inserts; on that path _validar skips the checksum test.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Edicao Then
                _alterar()
            Else
                If FabricaDeDados.FabricarRestricaoDeVendaDAL()._existe(BDados, Me.CdCliente, Me.CdPessoaUsuaria, Me.CdProduto) Then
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
    ''' Validation runs before the insert, so an invalid object never reaches the DAL.
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim dal As IRestricaoDeVendaDAL = FabricaDeDados.FabricarRestricaoDeVendaDAL()

            _validar()

            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates, then writes only if the stored row differs in the compared properties.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()

            Dim dal As IRestricaoDeVendaDAL = FabricaDeDados.FabricarRestricaoDeVendaDAL()

            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the three-part key without validating.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As IRestricaoDeVendaDAL = FabricaDeDados.FabricarRestricaoDeVendaDAL()

            dal._excluir(BDados, CdCliente, CdPessoaUsuaria, CdProduto)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Example: NoPermitirVenda is 1 here and 0 in the stored row, so the reloaded clone holds 0,
    ''' _objetoEIgual returns False and this returns True. A change limited to DsPermitirVenda,
    ''' NmCliente or NmProduto is not detected, because those fields are neither copied nor
    ''' compared.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim RestricaoDeVendaConsistente As RestricaoDeVendaBO = _clonarObjeto()

        RestricaoDeVendaConsistente._consultar()

        Return Not _objetoEIgual(RestricaoDeVendaConsistente)
    End Function

    ''' <summary>
    ''' Copies the three key fields plus IcSincronizado and NoPermitirVenda into a new object
    ''' sharing BDados; the clone's text fields start as Nothing.
    ''' </summary>
    Friend Function _clonarObjeto() As RestricaoDeVendaBO
        Dim objClone As New RestricaoDeVendaBO(BDados)

        With objClone
            .CdCliente = Me.CdCliente
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProduto = Me.CdProduto
            .IcSincronizado = Me.IcSincronizado
            .NoPermitirVenda = Me.NoPermitirVenda
        End With

        Return objClone
    End Function

    ''' <summary>
    ''' Returns False at the first mismatch among the five copied properties; the checksum and the
    ''' text fields do not affect the result.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal RestricaoDeVendaBO As RestricaoDeVendaBO) As Boolean
        Dim objParaComprar As RestricaoDeVendaBO = RestricaoDeVendaBO

        With objParaComprar
            If .CdCliente <> Me.CdCliente Then
                Return False
            ElseIf .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            ElseIf .CdProduto <> Me.CdProduto Then
                Return False
            ElseIf .IcSincronizado <> Me.IcSincronizado Then
                Return False
            ElseIf .NoPermitirVenda <> Me.NoPermitirVenda Then
                Return False
            End If
            objParaComprar = Nothing
            Return True
        End With
    End Function

#End Region

#Region "Métodos Privados"
    ''' <summary>
    ''' Delegates the identifier query to the DAL.
    ''' </summary>
    Private Function _consultarIdentificadorRestricaoDeVenda(ByRef dal As IRestricaoDeVendaDAL) As Int32
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Collects every failed rule and throws once with the full list.
    ''' </summary>
    Private Sub _validar()
        Dim dal As IRestricaoDeVendaDAL = FabricaDeDados.FabricarRestricaoDeVendaDAL()
        Dim excessoesValidacao As New List(Of ExceptionValidacaoVO)
        Dim ErrosDeValidacao As Boolean = False

        'Evita que ocorra loop infinito entre sincronizações
        If Me.IcSincronizando Then Exit Sub

        ' Edicao mode requires the checksum in the database to equal the loaded NoCheckSum; the
        ' mismatch message is filed under CdCliente.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Edicao Then
            Dim NoCheckSumBanco As Integer
            NoCheckSumBanco = dal._obterNoCheckSum(BDados, Me.CdCliente, Me.CdPessoaUsuaria, Me.CdProduto)
            If Not NoCheckSumBanco = Me.NoCheckSum Then
                excessoesValidacao.Add(New ExceptionValidacaoVO(NameOf(Me.CdCliente), "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                ErrosDeValidacao = True
            End If
        End If

        If Me.CdPessoaUsuaria = 0 Then
            excessoesValidacao.Add(New ExceptionValidacaoVO(NameOf(Me.CdPessoaUsuaria), "Obrigatório"))
            ErrosDeValidacao = True
        End If

        If Me.CdCliente = 0 Then
            excessoesValidacao.Add(New ExceptionValidacaoVO(NameOf(Me.CdCliente), "Obrigatório"))
            ErrosDeValidacao = True
        End If

        If Me.CdProduto = 0 Then
            excessoesValidacao.Add(New ExceptionValidacaoVO(NameOf(Me.CdProduto), "Obrigatório"))
            ErrosDeValidacao = True
        End If

        If ErrosDeValidacao Then
            ' The message includes CdCliente, which is 0 when that field is one of the failures.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Restrição de Venda {0}", Me.CdCliente.ToString()), Nothing, excessoesValidacao)
        End If
    End Sub

#End Region

End Class
