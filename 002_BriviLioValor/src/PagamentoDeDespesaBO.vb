' Business object for one expense-payment row, keyed by CdPagamento, CdPessoaUsuaria and
' NoDespesa, built the same way as the bill-payment object. Tracked setters raise a change flag,
' _consultar loads the first row from an IPagamentoDeDespesaDAL and clears that flag, and _salvar
' routes to _incluir or _alterar by NoEdicaoObjeto or by whether the key already exists. _incluir
' and _alterar run _validar first, and _alterar also reloads a copy so it can skip writes when no
' compared field has changed. _excluir deletes by key directly. Each DAL instance is fetched fresh
' from FabricaDeDados and works on the BancoDeDados in _BDados.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class PagamentoDeDespesaBO

    Private _cdPagamento As Integer
    Private _cdPessoaUsuaria As Integer
    Private _icSincronizado As Boolean
    Private _noDespesa As Integer
    ''' <summary>
    ''' Checksum from the last load; _validar compares it with the stored one for alterations, and
    ''' it is not tracked as a change.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' True turns _validar into a no-op.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Starts False (Nothing on a Boolean) and is raised by tracked setters only when a value
    ''' actually changes.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer


#Region "Construtor"
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub
#End Region

#Region "Propriedades"


    ''' <summary>
    ''' Tracked setters store a differing value and raise _icFoiAtualizado; an equal value, for
    ''' example NoDespesa 9 over 9, changes nothing.
    ''' </summary>
    Property CdPagamento() As Integer
        Get
            Return _cdPagamento
        End Get
        Set(ByVal value As Integer)
            If _cdPagamento <> value Then
                _cdPagamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property IcSincronizado() As Boolean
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
    Property NoDespesa() As Integer
        Get
            Return _noDespesa
        End Get
        Set(ByVal value As Integer)
            If _noDespesa <> value Then
                _noDespesa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The control values below are stored without marking the object as changed.
    ''' </summary>
    Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property
    Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
#End Region

#Region "Metodos Publicos"
    ''' <summary>
    ''' Zeroes the four data fields and the checksum; the change flag, edit mode and BDados are left
    ''' as they are.
    ''' </summary>
    Public Sub Limpar()
        _cdPagamento = Nothing
        _cdPessoaUsuaria = Nothing
        _icSincronizado = Nothing
        _noDespesa = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Points every later DAL call at a different database.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region


#Region "Metodos Amigaveis"
    ''' <summary>
    ''' A zero in any key field counts as missing and aborts the load before the DAL is called.
    ''' </summary>
    Friend Sub _consultar()
        If (Me.CdPagamento = Nothing) OrElse (Me.CdPessoaUsuaria = Nothing) OrElse (Me.NoDespesa = Nothing) Then
            Throw New Exception("Erro na consulta da PagamentoDeDespesa, não foi informado o código para pesquisa")
        End If
        Dim dal As IPagamentoDeDespesaDAL = FabricaDeDados.FabricarPagamentoDeDespesaDAL()
        Dim reader As DbDataReader = Nothing
        Try
            With dal
                ' Only the first returned row is copied; when no row comes back, the properties
                ' keep their values.
                reader = ._consultar(BDados, CdPagamento, CdPessoaUsuaria, NoDespesa)
                If reader.Read() Then

                    ' DBNull becomes the property default (0 or False), and each value goes
                    ' through its setter.
                    If reader.Item("Cd_Pagamento") IsNot Convert.DBNull Then
                        Me.CdPagamento = CInt(reader.Item("Cd_Pagamento"))
                    Else
                        Me.CdPagamento = Nothing
                    End If

                    If reader.Item("Cd_PessoaUsuaria") IsNot Convert.DBNull Then
                        Me.CdPessoaUsuaria = CInt(reader.Item("Cd_PessoaUsuaria"))
                    Else
                        Me.CdPessoaUsuaria = Nothing
                    End If

                    If reader.Item("Ic_Sincronizado") IsNot Convert.DBNull Then
                        Me.IcSincronizado = CBool(reader.Item("Ic_Sincronizado"))
                    Else
                        Me.IcSincronizado = Nothing
                    End If

                    If reader.Item("No_Despesa") IsNot Convert.DBNull Then
                        Me.NoDespesa = CInt(reader.Item("No_Despesa"))
                    Else
                        Me.NoDespesa = Nothing
                    End If

                    If reader.Item("No_CheckSum") IsNot Convert.DBNull Then
                        Me.NoCheckSum = CInt(reader.Item("No_CheckSum"))
                    Else
                        Me.NoCheckSum = Nothing
                    End If

                End If
            End With
            ' Reset after the setters above so that a fresh load reads as unchanged.
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader whether reading succeeded or threw.
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Inclusao inserts and Alteracao updates; any other mode checks whether the key exists and
    ''' then updates or inserts to match.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao) Then
                Me._incluir()
            ElseIf (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao) Then
                Me._alterar()
            Else
                Dim dal As IPagamentoDeDespesaDAL = FabricaDeDados.FabricarPagamentoDeDespesaDAL()
                If (dal._existe(Me.BDados, CdPagamento, CdPessoaUsuaria, NoDespesa)) Then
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
    ''' Validation runs before the insert, so nothing reaches the DAL when a rule fails.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim dal As IPagamentoDeDespesaDAL = FabricaDeDados.FabricarPagamentoDeDespesaDAL()

            Me._validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' After validation, updates only if the stored row differs in CdPagamento, CdPessoaUsuaria,
    ''' IcSincronizado or NoDespesa.
    ''' </summary>
    Friend Function _alterar() As Object
        Try
            Me._validar()

            Dim dal As IPagamentoDeDespesaDAL = FabricaDeDados.FabricarPagamentoDeDespesaDAL()

            If Me._registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Removes the stored row by its three key fields; _validar is not called on this path.
    ''' </summary>
    Friend Sub _excluir()

        Try
        Dim dal As IPagamentoDeDespesaDAL = FabricaDeDados.FabricarPagamentoDeDespesaDAL()
        With dal
            ._excluir(Me.BDados, CdPagamento, CdPessoaUsuaria, NoDespesa)
        End With
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Copies the key, reloads the copy from the database and compares. Example: IcSincronizado is
    ''' True in memory and False when stored, so the objects are not equal and the result is True,
    ''' which makes _alterar write.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objetoORIG As PagamentoDeDespesaBO = Me._clonarObjeto()
        objetoORIG._consultar()

        Return Not (Me._objetoEIgual(objetoORIG))
    End Function

    ''' <summary>
    ''' The new instance uses the same BDados and receives all four data fields, enough for its
    ''' _consultar to find the same row.
    ''' </summary>
    Friend Function _clonarObjeto() As PagamentoDeDespesaBO
        Dim objeto As New PagamentoDeDespesaBO(Me.BDados)
        With objeto
            .CdPagamento = Me.CdPagamento
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcSincronizado = Me.IcSincronizado
            .NoDespesa = Me.NoDespesa
        End With
        Return objeto
    End Function

    ''' <summary>
    ''' Returns False at the first differing field; the four compared fields are exactly those
    ''' copied by _clonarObjeto.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal PagamentoDeDespesaBO As PagamentoDeDespesaBO) As Boolean
        With PagamentoDeDespesaBO
            If .CdPagamento <> Me.CdPagamento Then Return False
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NoDespesa <> Me.NoDespesa Then Return False
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorPagamentoDeDespesa(ByRef dal As IPagamentoDeDespesaDAL) As Integer
        With dal
            Return ._consultarIdentificador(Me.BDados)
        End With
    End Function

    ''' <summary>
    ''' Gathers every rule breach into one list and throws them together as one
    ''' ErroValidacaoException.
    ''' </summary>
    Private Sub _validar()
        Dim dal As IPagamentoDeDespesaDAL = FabricaDeDados.FabricarPagamentoDeDespesaDAL()
        Dim lista As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False
        Dim NoCheckSumAtual As Integer

        If (IcSincronizando = True) Then
            Exit Sub 'para a validação durante a sincronização
        End If

        ' For alterations, the loaded checksum must match the one now stored; for example, 17
        ' loaded against 18 stored rejects the change until the object is reloaded.
        If (NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao) Then
            With dal
                NoCheckSumAtual = ._obterNoCheckSum(Me.BDados, CdPagamento, CdPessoaUsuaria, NoDespesa)
            End With
            If NoCheckSumAtual <> Me.NoCheckSum Then
                lista.Add(New ExceptionValidacaoVO("CdPagamento", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If

        ' Each key field must be non-zero, and each one that fails adds its own entry to the list.
        If Me.CdPessoaUsuaria = Nothing Then
            lista.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            existeErro = True
        End If

        If Me.CdPagamento = Nothing Then
            lista.Add(New ExceptionValidacaoVO("CdPagamento", "Obrigatório"))
            existeErro = True
        End If

        If Me.NoDespesa = Nothing Then
            lista.Add(New ExceptionValidacaoVO(" NoDespesa", "Obrigatório"))
            existeErro = True
        End If

        Dim QtMesmoLancamento As Integer
        Dim QtMesmoPagamento As Integer

        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
            If QtMesmoLancamento > 1 Then
                If Me.NoDespesa = Nothing Then
                    lista.Add(New ExceptionValidacaoVO(" NoDespesa", "Esse pagamento foi somado ao pagamento de outras contas em um mesmo lançamento bancário, consequentemente não é permitido alterá-lo"))
                    existeErro = True
                End If
            End If
        ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Exclusao Then
            If QtMesmoPagamento > 1 Then
                If Me.NoDespesa = Nothing Then
                    lista.Add(New ExceptionValidacaoVO(" NoDespesa", "Esse pagamento foi somado ao pagamento de outras contas em um mesmo lançamento bancário, consequentemente não é permitido excluí-lo"))
                    existeErro = True
                End If
            End If
        End If

        ' The exception message carries CdPagamento, and the list holds the per-field entries
        ' gathered above.
        If existeErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Pagemento De Despesas {0}", CdPagamento.ToString()), Nothing, lista)
        End If
    End Sub

#End Region

End Class
