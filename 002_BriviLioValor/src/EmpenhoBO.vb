''' <summary>
''' Objeto de negocio para empenhos de vendas no Valor 
''' </summary>
Public Class EmpenhoBO

    ''' <summary>
    ''' Backing fields for the public properties. Most setters compare the new value with the stored
    ''' one and set _icFoiAtualizado only when they differ.
    ''' </summary>
    Private _cdCliente As Int32
    Private _cdPessoaUsuaria As Int32
    Private _dsIdentificadorEmpenhoNaVenda As String
    Private _dsObservacao As String
    Private _dtEmissao As DateTime
    Private _icSincronizado As Boolean
    Private _idEmpenho As String
    Private _noSituacao As System.Byte
    Private _dsSituacao As String
    Private _vlTotal As Decimal
    Private _nmPessoa As String
    ''' <summary>
    ''' Checksum of the stored row as last loaded. In Alterar mode, _validar compares it with the
    ''' database's current checksum. Its setter does not set the update flag.
    ''' </summary>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Selects the path that _salvar takes, and decides whether _validar runs the checksum
    ''' comparison (only for Alterar).
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao




    ''' <summary>
    ''' While True, _validar returns at once and skips every check, including the checksum and
    ''' required-field tests.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Stores the database reference. Every DAL call in this class receives it, and DefinirBDados
    ''' can replace it later.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Public Property CdCliente As Int32
        Get
            Return _cdCliente
        End Get
        Set(value As Int32)
            ' Comparing before assigning keeps the flag unchanged when the same value is set
            ' again. For example, setting CdCliente to 5 when it already holds 5 does not mark the
            ' object as updated.
            If Me._cdCliente <> value Then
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
            If Me._cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsIdentificadorEmpenhoNaVenda As String
        Get
            Return _dsIdentificadorEmpenhoNaVenda
        End Get
        Set(value As String)
            ' In VB, string <> treats Nothing and String.Empty as equal, so changing Nothing to
            ' String.Empty does not set the update flag.
            If Me._dsIdentificadorEmpenhoNaVenda <> value Then
                _dsIdentificadorEmpenhoNaVenda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsObservacao As String
        Get
            Return _dsObservacao
        End Get
        Set(value As String)
            If Me._dsObservacao <> value Then
                _dsObservacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtEmissao As DateTime
        Get
            Return _dtEmissao
        End Get
        Set(value As DateTime)
            If Me._dtEmissao <> value Then
                _dtEmissao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If Me._icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdEmpenho As String
        Get
            Return _idEmpenho
        End Get
        Set(value As String)
            If Me._idEmpenho <> value Then
                _idEmpenho = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoSituacao As Byte
        Get
            Return _noSituacao
        End Get
        Set(value As Byte)
            If Me._noSituacao <> value Then
                _noSituacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsSituacao As String
        Get
            Return _dsSituacao
        End Get
        Set(value As String)
            If Me._dsSituacao <> value Then
                _dsSituacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotal As Decimal
        Get
            Return _vlTotal
        End Get
        Set(value As Decimal)
            If Me._vlTotal <> value Then
                _vlTotal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmPessoa As String
        Get
            Return _nmPessoa
        End Get
        Set(value As String)
            If Me._nmPessoa <> value Then
                _nmPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum As Int32
        Get
            Return _noCheckSum
        End Get
        Set(value As Int32)
            ' Assigned without setting _icFoiAtualizado, so loading a checksum never makes the
            ' object look edited.
            _noCheckSum = value
        End Set
    End Property


    Public Property NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            ' Plain assignment. The edit mode is control data, not record content, so it never
            ' affects the update flag.
            _noEdicaoObjeto = value
        End Set
    End Property


    ''' <summary>
    ''' Indicador que o registro esta sendo sincronizado com outro banco de dados
    ''' </summary>
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            ' Plain assignment with no update flag. Setting it True makes _validar return before
            ' any check.
            _icSincronizando = value
        End Set
    End Property


    ''' <summary>
    ''' Banco de dados utilizado pela classe para realizar as transações
    ''' de dados 
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    ''' <summary>
    ''' Limpar as propriedades da classe
    ''' </summary>
    Public Sub Limpar()
        ' Resets the record values to their defaults. _icFoiAtualizado, _noEdicaoObjeto,
        ' _icSincronizando and the database reference are left as they are.
        _cdCliente = 0
        _cdPessoaUsuaria = 0
        _dsIdentificadorEmpenhoNaVenda = String.Empty
        _dsObservacao = String.Empty
        _dtEmissao = System.DateTime.MinValue
        _icSincronizado = False
        _idEmpenho = String.Empty
        _noSituacao = 0
        _dsSituacao = String.Empty
        _vlTotal = 0.00
        _nmPessoa = String.Empty
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' Set by the property setters when a value changes. Within this class it is cleared only at
    ''' the end of _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Private _idConexaoCarregada As Int32
    ''' <summary>Procedimento para Definir o Banco de Dados que deve ser utilizado para as transações dessa classe</summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Consultar Empenho
    ''' </summary>
    Friend Sub _consultar()
        ' Carregar dados do banco 
        If Me.CdCliente = 0 OrElse Me.CdPessoaUsuaria = 0 OrElse Me.IdEmpenho = String.Empty Then
            ' All three key parts are required. A zero client or user code, or an empty IdEmpenho,
            ' stops the query before the database is reached.
            Throw New Exception("Erro na consulta da Empenho, não foi informado o código para pesquisa")
        End If

        Dim DAL As IEmpenhoDAL = FabricaDeDados.FabricarEmpenhoDAL()
        Dim DR As Common.DbDataReader = Nothing
        Try
            ' Queries by the composite key. Both date arguments receive DateTime.MinValue and the
            ' last argument 0. Only the first returned row is read.
            DR = DAL._consultar(Me.BDados, Me.CdCliente, Me.CdPessoaUsuaria, DateTime.MinValue, DateTime.MinValue, IdEmpenho, 0)
            ' If no row comes back, every property keeps its previous value. The update flag is
            ' still cleared below.
            If DR.Read Then
                ' Each column is copied through its property setter, with a DBNull fallback to the
                ' type's default (0, String.Empty, DateTime.MinValue, False or Decimal.Zero).
                If (DR("Cd_Cliente") IsNot DBNull.Value) Then Me.CdCliente = DR("Cd_Cliente") Else Me.CdCliente = 0
                If (DR("Cd_PessoaUsuaria") IsNot DBNull.Value) Then Me.CdPessoaUsuaria = DR("Cd_PessoaUsuaria") Else Me.CdPessoaUsuaria = 0
                If (DR("Ds_IdentificadorEmpenhoNaVenda") IsNot DBNull.Value) Then Me.DsIdentificadorEmpenhoNaVenda = DR("Ds_IdentificadorEmpenhoNaVenda") Else Me.DsIdentificadorEmpenhoNaVenda = String.Empty
                If (DR("Ds_Observacao") IsNot DBNull.Value) Then Me.DsObservacao = DR("Ds_Observacao") Else Me.DsObservacao = String.Empty
                If (DR("Dt_Emissao") IsNot DBNull.Value) Then Me.DtEmissao = DR("Dt_Emissao") Else Me.DtEmissao = DateTime.MinValue
                If (DR("Ic_Sincronizado") IsNot DBNull.Value) Then Me.IcSincronizado = DR("Ic_Sincronizado") Else Me.IcSincronizado = False
                If (DR("Id_Empenho") IsNot DBNull.Value) Then Me.IdEmpenho = DR("Id_Empenho") Else Me.IdEmpenho = String.Empty
                If (DR("No_Situacao") IsNot DBNull.Value) Then Me.NoSituacao = DR("No_Situacao") Else Me.NoSituacao = 0
                If (DR("Ds_Situacao") IsNot DBNull.Value) Then Me.DsSituacao = DR("Ds_Situacao") Else Me.DsSituacao = String.Empty
                If (DR("Vl_Total") IsNot DBNull.Value) Then Me.VlTotal = DR("Vl_Total") Else Me.VlTotal = Decimal.Zero
                If (DR("Nm_Pessoa") IsNot DBNull.Value) Then Me.NmPessoa = DR("Nm_Pessoa") Else Me.NmPessoa = String.Empty
                ' This loaded checksum is the value that _validar later compares with the database
                ' in Alterar mode.
                If (DR("No_CheckSum") IsNot DBNull.Value) Then Me.NoCheckSum = DR("No_CheckSum") Else Me.NoCheckSum = 0
            End If
            ' The setters above may have set the flag while loading. Clearing it here makes a
            ' freshly loaded object read as unchanged.
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closing in Finally releases the reader whether the read succeeded or threw.
            If Not DR Is Nothing Then DR.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Salvar Empenho
    ''' </summary>
    Friend Sub _salvar()
        Try
            ' Incluir and Alterar are dispatched directly. Any other edit mode falls through to an
            ' existence check on the key.
            If Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                ' Decides between update and insert by asking the DAL whether the key exists. When
                ' this path calls _alterar, NoEdicaoObjeto is not Alterar, so _validar skips the
                ' checksum comparison.
                If FabricaDeDados.FabricarEmpenhoDAL()._existe(Me.BDados, Me.CdCliente, Me.CdPessoaUsuaria, Me.IdEmpenho) Then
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
    ''' Incluir Empenho
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim DAL As IEmpenhoDAL = FabricaDeDados.FabricarEmpenhoDAL()
            ' Validation runs before the insert. ErroValidacaoException propagates from here, so
            ' nothing is written when a rule fails.
            _validar()

            ' The whole object is handed to the DAL, which reads the field values from it.
            DAL._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Alterar Empenho
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim DAL As IEmpenhoDAL = FabricaDeDados.FabricarEmpenhoDAL()
            ' Writes only when the stored row differs from the current values. If every compared
            ' field matches, the DAL update is not called at all.
            If _registroFoiAlterado() Then
                DAL._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Excluir Empenho
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim DAL As IEmpenhoDAL = FabricaDeDados.FabricarEmpenhoDAL()
            ' Deletes by the composite key without running _validar.
            DAL._excluir(Me.BDados, Me.CdCliente, Me.CdPessoaUsuaria, Me.IdEmpenho)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' Verifica se o registro foi alterado do banco de dados
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone starts with this object's values, then _consultar overwrites them with the
        ' stored row. Any remaining difference means the record is out of step with the database.
        ' If no row is found, the clone keeps the copied values, compares equal, and the result is
        ' False.
        Dim clone As EmpenhoBO = Me._clonarObjeto()
        clone._consultar()
        Return Not _objetoEIgual(clone)
    End Function

    Friend Function _clonarObjeto() As EmpenhoBO
        ' The clone shares the same database reference. DsSituacao, NmPessoa, NoCheckSum and
        ' NoEdicaoObjeto are not copied, matching the fields that _objetoEIgual ignores.
        Dim clone As New EmpenhoBO(Me.BDados)
        With clone
            .CdCliente = Me.CdCliente
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsIdentificadorEmpenhoNaVenda = Me.DsIdentificadorEmpenhoNaVenda
            .DsObservacao = Me.DsObservacao
            .DtEmissao = Me.DtEmissao
            .IcSincronizado = Me.IcSincronizado
            .IdEmpenho = Me.IdEmpenho
            .NoSituacao = Me.NoSituacao
            .VlTotal = Me.VlTotal
        End With
        Return clone
    End Function

    ''' <summary>
    ''' Compares nine fields and returns False on the first mismatch. A change made only to
    ''' DsSituacao, NmPessoa or NoCheckSum counts as equal.
    ''' </summary>
    Friend Function _objetoEIgual(EmpenhoBO As EmpenhoBO) As Boolean
        With EmpenhoBO
            If .CdCliente <> Me.CdCliente Then Return False
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .DsIdentificadorEmpenhoNaVenda <> Me.DsIdentificadorEmpenhoNaVenda Then Return False
            If .DsObservacao <> Me.DsObservacao Then Return False
            If .DtEmissao <> Me.DtEmissao Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .IdEmpenho <> Me.IdEmpenho Then Return False
            If .NoSituacao <> Me.NoSituacao Then Return False
            If .VlTotal <> Me.VlTotal Then Return False

        End With
        Return True
    End Function


    Private Function _consultarIdentificadorEmpenho(ByRef dal As IEmpenhoDAL) As Int32
        ' Asks the DAL for an identifier, using only the current database reference.
        Return dal._consultarIdentificador(Me.BDados)
    End Function
    Private Sub _validar()
        Dim DAL As IEmpenhoDAL = FabricaDeDados.FabricarEmpenhoDAL()
        ' Errors are collected in a list rather than thrown one by one, so a single exception can
        ' report every failing field.
        Dim lstException As New List(Of ExceptionValidacaoVO)
        Dim ocorreuErro As Boolean = False
        'Verificar se o registro foi atualizado
        If Me.IcSincronizando Then
            ' Returning here skips all validation while the record is being synchronized.
            Return
        End If

        If Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterar Then
            ' Optimistic concurrency check. If the stored checksum is 42 but this object loaded
            ' 41, another save has happened since the last query and the change is rejected.
            Dim NoCheckSum As Int32 = DAL._obterNoCheckSum(Me.BDados, Me.CdCliente, Me.CdPessoaUsuaria, Me.IdEmpenho)
            If NoCheckSum <> Me.NoCheckSum Then
                lstException.Add(New ExceptionValidacaoVO("IdEmpenho", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                ocorreuErro = True
            End If
        End If

        ' A code of zero is treated as missing, the same default that Limpar and _consultar
        ' assign.
        If CdPessoaUsuaria = 0 Then
            lstException.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            ocorreuErro = True
        End If
        If CdCliente = 0 Then
            lstException.Add(New ExceptionValidacaoVO("CdCliente", "Obrigatório"))
            ocorreuErro = True
        End If
        ' IsNullOrEmpty rejects both Nothing and String.Empty.
        If String.IsNullOrEmpty(IdEmpenho) Then
            lstException.Add(New ExceptionValidacaoVO("IdEmpenho", "Obrigatório"))
            ocorreuErro = True
        End If

        If ocorreuErro Then
            ' A single exception carries the message with IdEmpenho and the full error list. No
            ' inner exception is passed.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Empenho {0}", Me.IdEmpenho), Nothing, lstException)
        End If
    End Sub

End Class
