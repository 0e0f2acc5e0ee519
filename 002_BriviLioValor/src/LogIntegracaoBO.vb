' Keeps one LogIntegracao record in memory and moves it to and from the database through an
' ILogIntegracaoDAL made by FabricaDeDados, keyed by IdIntegracao. The tracked setters raise a
' changed flag, and _consultar clears it after loading a row. _salvar chooses insert or update
' from NoEdicaoObjeto. When the mode is neither, it asks the DAL whether the key exists. Both
' write paths run _validar first, which in edit mode compares the loaded NoCheckSum with the
' stored one to refuse stale writes, and an update is sent only when a fresh reload differs from
' the in-memory values.
Imports BriviLio.Valor.Comum

Public Class LogIntegracaoBO


#Region " Atributos "

    Private _conexao As Common.DbConnection
    Private _dsChave As String
    Private _dsEvento As String
    Private _hrSincronizacao As DateTime
    Private _idIntegracao As Int32
    Private _nmTabela As String
    Private _noCheckSum As Int32

    ''' <summary>
    ''' Decides the path taken by _salvar and whether _validar runs the checksum check; setting it
    ''' does not raise the changed flag.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so neither the checksum check nor any later check runs.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by the tracked setters only on a real change, reset at the end of _consultar, and
    ''' read through FoiAtualizado.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False


#End Region


#Region " Propriedades "

    Public Property DsChave() As String
        Get
            Return Me._dsChave
        End Get
        Set(ByVal value As String)
            ' The flag goes up only when the value actually differs, so assigning the same value
            ' again leaves FoiAtualizado unchanged; VB string comparison treats Nothing and an
            ' empty string as equal here.
            If Me._dsChave <> value Then
                Me._dsChave = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsEvento() As String
        Get
            Return Me._dsEvento
        End Get
        Set(ByVal value As String)
            If Me._dsEvento <> value Then
                Me._dsEvento = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrSincronizacao() As DateTime
        Get
            Return Me._hrSincronizacao
        End Get
        Set(ByVal value As DateTime)
            If Me._hrSincronizacao <> value Then
                Me._hrSincronizacao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdIntegracao() As Int32
        Get
            Return Me._idIntegracao
        End Get
        Set(ByVal value As Int32)
            If Me._idIntegracao <> value Then
                Me._idIntegracao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmTabela() As String
        Get
            Return Me._nmTabela
        End Get
        Set(ByVal value As String)
            If Me._nmTabela <> value Then
                Me._nmTabela = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Not change-tracked: it carries the checksum read by _consultar so that _validar can compare
    ''' it with the value stored in the database.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return Me._noCheckSum
        End Get
        Set(ByVal value As Int32)
            Me._noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(Value As Boolean)
            Me._icSincronizando = Value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property


#End Region

#Region " Métodos "

    ''' <summary>
    ''' Writes the fields directly rather than through the setters, so the changed flag is not
    ''' touched; Nothing gives DateTime.MinValue and 0 for the date and integer fields.
    ''' NoEdicaoObjeto, IcSincronizando and the database handle are kept.
    ''' </summary>
    Public Sub Limpar()
        Me._dsChave = String.Empty
        Me._dsEvento = String.Empty
        Me._hrSincronizacao = Nothing
        Me._idIntegracao = Nothing
        Me._nmTabela = String.Empty
        Me._noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the handle that every later DAL call on this object receives; the parameter is only
    ''' read, never assigned back.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

    ''' <summary>
    ''' Only code in the same assembly can create instances, and the handle given here is the one
    ''' passed to each DAL method.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub


    '''' <summary>
    '''' Método para consultar o LogIntegracaoBO
    '''' </summary>
    Friend Sub _consultar()

        Dim ILogIntegracaoDAL As ILogIntegracaoDAL
        Dim dr As Common.DbDataReader = Nothing

        ' Comparing an Int32 with Nothing is the same as comparing with 0, so an IdIntegracao of 0
        ' is rejected before any query runs.
        If Me.IdIntegracao = Nothing Then
            Throw New Exception("Erro na consulta da LogIntegracao, não foi informado o código para pesquisa")
        End If

        ILogIntegracaoDAL = FabricaDeDados.FabricarLogIntegracaoDAL()

        Try

            dr = ILogIntegracaoDAL._consultar(Me.BDados, Me.IdIntegracao)

            ' Only the first row is read; if none comes back every field keeps its current value.
            ' A DBNull column becomes an empty string, DateTime.MinValue or 0.
            If dr.Read Then
                If dr("Ds_Chave") IsNot System.DBNull.Value Then
                    Me.DsChave = dr("Ds_Chave")
                Else
                    Me.DsChave = String.Empty
                End If

                If dr("Ds_Evento") IsNot System.DBNull.Value Then
                    Me.DsEvento = dr("Ds_Evento")
                Else
                    Me.DsEvento = String.Empty
                End If

                If dr("Hr_Sincronizacao") IsNot System.DBNull.Value Then
                    Me.HrSincronizacao = dr("Hr_Sincronizacao")
                Else
                    Me.HrSincronizacao = Nothing
                End If

                If dr("Id_Integracao") IsNot System.DBNull.Value Then
                    Me.IdIntegracao = dr("Id_Integracao")
                Else
                    Me.IdIntegracao = Nothing
                End If

                If dr("Nm_Tabela") IsNot System.DBNull.Value Then
                    Me.NmTabela = dr("Nm_Tabela")
                Else
                    Me.NmTabela = String.Empty
                End If

                If dr("No_CheckSum") IsNot System.DBNull.Value Then
                    Me.NoCheckSum = dr("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If


            End If

            ' Reset whether or not a row was found, because the setters above raise the flag while
            ' copying the row in.
            Me._icFoiAtualizado = False

        Catch erro As Exception
            Throw erro
        Finally
            ' The reader is closed on success and on failure alike, so no open reader is left on
            ' the connection.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Incluir inserts and Editar updates; any other mode asks the DAL whether IdIntegracao already
    ''' exists, then updates if it does or inserts if it does not.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Editar Then
                Me._alterar()
            Else
                Dim dal As ILogIntegracaoDAL = FabricaDeDados.FabricarLogIntegracaoDAL()
                If dal._existe(Me.BDados, Me.IdIntegracao) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch erro As Exception
            Throw erro
        End Try
    End Sub

    ''' <summary>
    ''' Validation comes before the insert, so an object that fails never reaches the DAL; the DAL
    ''' receives the whole object.
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim dal As ILogIntegracaoDAL = FabricaDeDados.FabricarLogIntegracaoDAL()
            Me._validar()

            dal._incluir(Me.BDados, Me)

        Catch erro As Exception
            Throw erro
        End Try
    End Function

    ''' <summary>
    ''' After validation, the update is sent only if _registroFoiAlterado finds a difference from
    ''' the stored row, which costs one extra read per save.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()
            Dim dal As ILogIntegracaoDAL = FabricaDeDados.FabricarLogIntegracaoDAL()
            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If

        Catch erro As Exception
            Throw erro
        End Try
    End Function

    ''' <summary>
    ''' Deletes by IdIntegracao alone, with no validation and no checksum check.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As ILogIntegracaoDAL = FabricaDeDados.FabricarLogIntegracaoDAL()
            dal._excluir(Me.BDados, Me.IdIntegracao)
        Catch erro As Exception
            Throw erro
        End Try
    End Sub

    ''' <summary>
    ''' A clone is reloaded instead of this object so the pending edits are not overwritten: the
    ''' clone keeps the same key, _consultar replaces its fields with the stored row, and the two
    ''' are compared. If no row is found, the clone keeps the copied values, compares equal, and
    ''' nothing counts as changed.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objeto As LogIntegracaoBO
        objeto = Me._clonarObjeto()

        objeto._consultar()

        Return Not Me._objetoEIgual(objeto)

    End Function

    ''' <summary>
    ''' Copies, through the setters, the key and the four other fields that _objetoEIgual compares;
    ''' NoCheckSum and the mode fields stay at their defaults on the clone.
    ''' </summary>
    Friend Function _clonarObjeto() As LogIntegracaoBO
        Dim retorno As New LogIntegracaoBO(Me.BDados)

        With retorno
            .DsChave = Me.DsChave
            .DsEvento = Me.DsEvento
            .HrSincronizacao = Me.HrSincronizacao
            .IdIntegracao = Me.IdIntegracao
            .NmTabela = Me.NmTabela
        End With

        Return retorno
    End Function

    ''' <summary>
    ''' Compares the same five fields the clone copies, stopping at the first difference; NoCheckSum
    ''' is ignored. Example: values identical except HrSincronizacao one second apart gives False.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal LogIntegracaoBO As LogIntegracaoBO) As Boolean

        Dim bd = LogIntegracaoBO

        If bd.DsChave <> Me.DsChave Then Return False
        If bd.DsEvento <> Me.DsEvento Then Return False
        If bd.HrSincronizacao <> Me.HrSincronizacao Then Return False
        If bd.IdIntegracao <> Me.IdIntegracao Then Return False
        If bd.NmTabela <> Me.NmTabela Then Return False

        Return True

    End Function

    ''   <summary>
    ''Método utilizado para consultar o Identificador da LogIntegracaoBO
    ''   </summary>
    ''  <param name="dal"></param>
    Private Function _consultarIdentificadorLogIntegracao(ByRef dal As ILogIntegracaoDAL) As Int32
        ' Asks the DAL for an identifier using only this object's database handle; no field of the
        ' object is sent.
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()
        Dim dal As ILogIntegracaoDAL = FabricaDeDados.FabricarLogIntegracaoDAL()
        Dim validacoes As New List(Of ExceptionValidacaoVO)
        Dim icFoiAlterado As Boolean = False

        ' During synchronization all validation is skipped, including the stale-record check.
        If Me.IcSincronizando Then
            Return
        End If

        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Editar Then

            ' Optimistic concurrency check. Example: the object was loaded with checksum 17 and
            ' another save has since stored 18, so the entry is added and the save is refused.
            Dim NoCheckSumBanco = dal._obterNoCheckSum(Me.BDados, Me.IdIntegracao)

            If NoCheckSumBanco <> Me.NoCheckSum Then
                validacoes.Add(New ExceptionValidacaoVO("CdLogIntegracao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icFoiAlterado = True
            End If

        End If

        ' Every collected entry goes into one ErroValidacaoException; here icFoiAlterado only
        ' means that at least one check failed.
        If icFoiAlterado Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdIntegracao.ToString), Nothing, validacoes)
        End If

    End Sub

End Class
