''' <summary>
''' Represents one table-checksum record, keyed only by table name and holding that table's checksum
''' number, and hands all persistence to a DAL object obtained from FabricaDeDados. Callers set
''' NoEdicaoObjeto and call _salvar, which routes to _incluir or _alterar. _alterar writes only when
''' _registroFoiAlterado finds a difference: a clone of the current values is reloaded from the
''' database through _consultar and compared field by field. Changing NmTabela raises the updated
''' flag, and the next _consultar clears it. Every database call uses the BancoDeDados held in
''' _BDados.
''' </summary>
Public Class CheckSumTabelaBO
#Region "Propriedades"
    Private _nmTabela As String
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    Private _icFoiAtualizado As Boolean
    Private _idConexaoCarregada As Integer
#End Region

    ''' <summary>
    ''' The object starts as not updated and bound to the given database handle, which each CRUD
    ''' method passes on to the DAL.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _icFoiAtualizado = False
        _BDados = BDados
    End Sub

    Public Property NmTabela As String
        Get
            Return _nmTabela
        End Get
        Set(valor As String)
            ' Only a real change of name raises the updated flag, so assigning the same value
            ' leaves FoiAtualizado untouched; NoCheckSum's setter never raises it.
            If (_nmTabela <> valor) Then
                _nmTabela = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(valor As Integer)
            _noCheckSum = valor
        End Set
    End Property

    Public Property NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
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

    Public Sub Limpar()
        _nmTabela = String.Empty
        _noCheckSum = 0
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' True only if NmTabela was changed to a different value since construction or since the last
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub


#Region "CRUD"
    Friend Sub _consultar()
        ' The name is the lookup key, so it must be set before any database access; by VB string
        ' comparison a name that was never assigned (Nothing) also equals String.Empty and is
        ' rejected here.
        If (Me.NmTabela = String.Empty) Then
            Throw New Exception("Erro na consulta da CheckSumTabela, não foi informado o código para pesquisa")
        End If

        Dim CheckSumTabelaDAL = FabricaDeDados.FabricarCheckSumTabelaDAL()
        Dim dr As Common.DbDataReader = Nothing
        Try
            dr = CheckSumTabelaDAL._consultar(BDados, Me.NmTabela)
            ' If no row matches, the fields keep their current values, and the updated flag is
            ' still cleared below.
            If (dr.Read()) Then

                ' DBNull columns become an empty string or zero, so the assignment never fails on
                ' a null column.
                If Not dr("Nm_Tabela") Is DBNull.Value Then
                    Me.NmTabela = dr("Nm_Tabela")
                Else
                    Me.NmTabela = String.Empty
                End If

                If Not dr("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = dr("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If


                If Not dr("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = dr("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' Cleared after loading because copying the row through the property setters above may
            ' have raised the flag.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' dr stays Nothing when the DAL call itself throws; otherwise the reader is closed
            ' even if Read or a column conversion fails.
            If (Not dr Is Nothing) Then
                dr.Close()
            End If
        End Try

    End Sub

    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
                Me._alterar()
            Else 'Apenas por segurança
                Dim dal As ICheckSumTabelaDAL = FabricaDeDados.FabricarCheckSumTabelaDAL()
                If (dal._existe(BDados, Me.NmTabela)) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try
            Dim CheckSumTabelaDAL = FabricaDeDados.FabricarCheckSumTabelaDAL()
            Me._validar()
            CheckSumTabelaDAL._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            Me._validar()
            Dim CheckSumTabelaDAL = FabricaDeDados.FabricarCheckSumTabelaDAL()
            ' The update is skipped when the stored row already holds the same name and checksum.
            If (Me._registroFoiAlterado()) Then
                CheckSumTabelaDAL._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim CheckSumTabelaDAL = FabricaDeDados.FabricarCheckSumTabelaDAL()
            CheckSumTabelaDAL._excluir(BDados, Me.NmTabela)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries the key, and reloading it replaces its fields with the stored values,
        ' so the comparison is current object against database row.
        Dim objetoConsulta As CheckSumTabelaBO = Me._clonarObjeto()
        objetoConsulta._consultar()
        Return Not Me._objetoEIgual(objetoConsulta)
    End Function

    Friend Function _clonarObjeto() As CheckSumTabelaBO
        Dim objetoNovo As New CheckSumTabelaBO(BDados)
        With objetoNovo
            .NmTabela = NmTabela
            .NoCheckSum = NoCheckSum
        End With

        Return objetoNovo
    End Function

    Friend Function _objetoEIgual(ByVal CheckSumTabelaBO As CheckSumTabelaBO) As Boolean
        With CheckSumTabelaBO
            ' Equality is judged on NmTabela and NoCheckSum alone.
            If (.NmTabela <> Me.NmTabela) Then
                Return False
            ElseIf (.NoCheckSum <> Me.NoCheckSum) Then
                Return False
            End If
        End With
        Return True
    End Function


#End Region


#Region "Privado"
    Private Function _consultarIdentificadorCheckSumTabela(ByRef dal As ICheckSumTabelaDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim CheckSumTabelaDAL = FabricaDeDados.FabricarCheckSumTabelaDAL()
        Dim listaException As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False


        ' While synchronizing, validation returns at once and can never throw.
        If (Me.IcSincronizando) Then Return

        If icErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da CheckSumTabela {0}"), Nothing, listaException)
        End If
    End Sub

#End Region


End Class
