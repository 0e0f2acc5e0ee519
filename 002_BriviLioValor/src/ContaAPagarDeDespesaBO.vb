''' <summary>
''' Holds one row that links a payable account to an expense. The row is keyed by CdPessoaUsuaria,
''' NoContasAPagar and NoDespesa, and all persistence goes through a DAL object taken from
''' FabricaDeDados. _consultar loads the row and clears the change flag that the key setters raise.
''' _salvar picks insert or update from NoEdicaoObjeto, or from an existence check when no mode is
''' set. Both paths run _validar first, which checks the required keys and, when editing, the stored
''' checksum. An update is issued only when a freshly loaded clone differs from this object.
''' </summary>
Public Class ContaAPagarDeDespesaBO

    Private _cdPessoaUsuaria As Integer
    Private _icSincronizado As Boolean
    Private _noContasAPagar As Integer
    Private _noDespesa As Integer
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the path taken by _salvar, and in EDITANDO mode also turns on the checksum
    ''' comparison in _validar.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Change flag. Assigning Nothing to a Boolean gives False. The four key setters raise it and
    ''' _consultar clears it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer


    ''' <summary>
    ''' Keeps the given BancoDeDados reference, and every DAL call made by this object passes it
    ''' along.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            ' The flag is raised only when the value really differs, so assigning the current
            ' value again leaves FoiAtualizado False.
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property NoContasAPagar As Integer
        Get
            Return _noContasAPagar
        End Get
        Set(value As Integer)
            If Not _noContasAPagar = value Then
                _noContasAPagar = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property NoDespesa As Integer
        Get
            Return _noDespesa
        End Get
        Set(value As Integer)
            If Not _noDespesa = value Then
                _noDespesa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            ' Unlike the key setters, this setter does not raise the change flag. The value is the
            ' one _validar compares against the database when editing.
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

    ''' <summary>
    ''' When True, _validar returns at once and skips every check, including the required-key and
    ''' checksum checks.
    ''' </summary>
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

    ''' <summary>
    ''' Assigning Nothing sets the fields to 0 or False. The change flag, edit mode, sync flag and
    ''' BDados keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = 0
        _icSincronizado = Nothing
        _noContasAPagar = Nothing
        _noDespesa = Nothing

        _noCheckSum = Nothing


    End Sub

    Public Function FoiAtualizado() As Boolean

        Return _icFoiAtualizado

    End Function

    ''' <summary>
    ''' Replaces the database reference, and the DAL calls that follow use the new one.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub


    Friend Sub _consultar()
        ' Comparing an Integer with Nothing is the same as comparing it with 0, so a key of 0
        ' counts as not given.
        If CdPessoaUsuaria = Nothing OrElse NoContasAPagar = Nothing OrElse NoDespesa = Nothing Then
            Throw New Exception("Erro na consulta da ContaAPagarDeDespesa, não foi informado o código para pesquisa")
        End If
        Dim DAO As IContaAPagarDeDespesaDAL = FabricaDeDados.FabricarContaAPagarDeDespesaDAL()
        Dim Dr As Common.DbDataReader = Nothing
        Try
            With DAO
                Dr = ._consultar(BDados, CdPessoaUsuaria, NoContasAPagar, NoDespesa)
                ' Only the first row is read. If no row comes back, the properties keep the values
                ' they had before.
                If Dr.Read Then
                    ' A DBNull column becomes the type default, 0 or False, instead of raising a
                    ' cast error.
                    If Not Dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        CdPessoaUsuaria = Dr.Item("Cd_PessoaUsuaria")
                    Else
                        CdPessoaUsuaria = Nothing
                    End If
                    If Not Dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                        IcSincronizado = Dr.Item("Ic_Sincronizado")
                    Else
                        IcSincronizado = Nothing
                    End If
                    If Not Dr.Item("No_ContasAPagar") Is DBNull.Value Then
                        NoContasAPagar = Dr.Item("No_ContasAPagar")
                    Else
                        NoContasAPagar = Nothing
                    End If
                    If Not Dr.Item("No_Despesa") Is DBNull.Value Then
                        NoDespesa = Dr.Item("No_Despesa")
                    Else
                        NoDespesa = Nothing
                    End If

                    If Not Dr.Item("No_CheckSum") Is DBNull.Value Then
                        NoCheckSum = Dr.Item("No_CheckSum")
                    Else
                        NoCheckSum = Nothing
                    End If

                End If
                ' The setters above raised the change flag while loading, so it is cleared here
                ' and a freshly loaded object reads as unchanged.
                _icFoiAtualizado = Nothing
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not Dr Is Nothing Then
                Dr.Close()
            End If
        End Try
    End Sub

#Region "Manipulação de dados"
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.INCLUINDO Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.EDITANDO Then
                _alterar()
            Else
                ' When the mode is neither INCLUINDO nor EDITANDO, the presence of the composite
                ' key in the database decides between update and insert.
                Dim DAO As IContaAPagarDeDespesaDAL = FabricaDeDados.FabricarContaAPagarDeDespesaDAL()
                If DAO._existe(BDados, CdPessoaUsuaria, NoContasAPagar, NoDespesa) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#Region "Inclusão de dados"

    Friend Function _incluir() As Integer
        Try
            Dim DAO As IContaAPagarDeDespesaDAL = FabricaDeDados.FabricarContaAPagarDeDespesaDAL()
            ' A validation failure throws before the DAL insert, so nothing is written.
            _validar()
            DAO._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Alterando dados"

    Friend Function _alterar()
        Try
            _validar()
            Dim DAO As IContaAPagarDeDespesaDAL = FabricaDeDados.FabricarContaAPagarDeDespesaDAL()
            ' No update is sent when the stored row already holds the same four values.
            If _registroFoiAlterado() Then
                DAO._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Excluindo dados"

    Friend Sub _excluir()
        Try
            Dim DAO As IContaAPagarDeDespesaDAL = FabricaDeDados.FabricarContaAPagarDeDespesaDAL()
            DAO._excluir(BDados, CdPessoaUsuaria, NoContasAPagar, NoDespesa)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone copies the keys and IcSincronizado, then _consultar overwrites them with the
        ' stored row. For example, if IcSincronizado is True here and False in the database, the
        ' clone reads False, the objects differ and the update runs. If the row is missing, the
        ' clone keeps the copied values, compares equal and no update is sent.
        Dim ContaAPagarDeDespesaTemp As ContaAPagarDeDespesaBO = _clonarObjeto()
        ContaAPagarDeDespesaTemp._consultar()
        Return Not _objetoEIgual(ContaAPagarDeDespesaTemp)
    End Function

#End Region

    Friend Function _clonarObjeto() As ContaAPagarDeDespesaBO
        ' The clone shares the same BancoDeDados reference. NoCheckSum and the edit mode are not
        ' copied.
        Dim ContaAPagarDeDespesa As ContaAPagarDeDespesaBO = New ContaAPagarDeDespesaBO(BDados)
        With ContaAPagarDeDespesa
            .CdPessoaUsuaria = CdPessoaUsuaria
            .IcSincronizado = IcSincronizado
            .NoContasAPagar = NoContasAPagar
            .NoDespesa = NoDespesa

        End With
        Return ContaAPagarDeDespesa
    End Function

    Friend Function _objetoEIgual(ByVal ContaAPagarDeDespesaBO As ContaAPagarDeDespesaBO) As Boolean

        With ContaAPagarDeDespesaBO
            ' Only these four fields are compared, not NoCheckSum. The first difference returns
            ' False.
            If Not .CdPessoaUsuaria = CdPessoaUsuaria Then
                Return False
            ElseIf Not .IcSincronizado = IcSincronizado Then
                Return False
            ElseIf Not .NoContasAPagar = NoContasAPagar Then
                Return False
            ElseIf Not .NoDespesa = NoDespesa Then
                Return False

            Else
                Return True
            End If
        End With

    End Function

#Region "Complemento DAO Responsavel em consulta o identificador do objeto no banco de dados"
    Private Function _consultarIdentificadorContaAPagarDeDespesa(ByRef dal As IContaAPagarDeDespesaDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

#End Region

#Region "Valida objeto"
    Private Sub _validar()
        Dim DAO As IContaAPagarDeDespesaDAL = FabricaDeDados.FabricarContaAPagarDeDespesaDAL()

        Dim Excecoes As New List(Of ExceptionValidacaoVO)
        Dim IcErrou As Boolean = False

        ' This early return means a record being synchronized is written without any checks.
        If IcSincronizando Then
            Return
        End If

        ' Optimistic concurrency check. For example, if the object was loaded with checksum 5 and
        ' the database now holds 6, the row changed elsewhere and the edit is rejected.
        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.EDITANDO Then
            Dim _noCheckSumTmp As Integer = DAO._obterNoCheckSum(BDados, CdPessoaUsuaria, NoContasAPagar, NoDespesa)

            If Not _noCheckSumTmp = NoCheckSum Then
                Excecoes.Add(New ExceptionValidacaoVO("NoContasAPagar", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                IcErrou = True
            End If

        End If


        ' Errors are collected rather than thrown one at a time, so a single exception reports
        ' every missing key.
        If CdPessoaUsuaria = Nothing Then
            Excecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            IcErrou = True
        End If
        If NoContasAPagar = Nothing Then
            Excecoes.Add(New ExceptionValidacaoVO("NoContasAPagar", "Obrigatório"))
            IcErrou = True
        End If
        If NoDespesa = Nothing Then
            Excecoes.Add(New ExceptionValidacaoVO("NoDespesa", "Obrigatório"))
            IcErrou = True
        End If

        If IcErrou Then
            ' The exception carries the full list of field/message pairs, and the message names
            ' the NoContasAPagar value.
            Throw New ErroValidacaoException("Erro na validação da ContaAPagarDeDespesa " & NoContasAPagar.ToString(), Nothing, Excecoes)
        End If

    End Sub

#End Region

End Class
