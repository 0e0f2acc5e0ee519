' Holds one RecebimentoDeReceita row, keyed by CdPessoaUsuaria, NoRecebimento and NoReceita, and
' persists it through a DAL object that FabricaDeDados creates on each call. The key setters raise
' a change flag only on a real change, and _consultar reloads the row through those setters before
' clearing the flag. _salvar chooses insert or update from NoEdicaoObjeto, or from an existence
' query when the mode is neither, and both paths validate first. An update is written only after
' _validar accepts the checksum and a fresh read of the stored row shows different values.
Imports BriviLio.Valor.Comum

''' <summary>
''' Encapsula a classe de RecebimentoDeReceita para fazer a persistencia e validação dos dados.
''' </summary>
Public Class RecebimentoDeReceitaBO

#Region "Atributos"
    Private _cdPessoaUsuaria As Integer
    Private _icSincronizado As Boolean
    Private _noRecebimento As Integer
    Private _noReceita As Integer
    ''' <summary>
    ''' Checksum from the last _consultar. In update mode, _validar rejects the save when the stored
    ''' value differs.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When true, _validar exits before both the checksum and required-field checks.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Starts False, and FoiAtualizado reports it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer
#End Region 'Atributos


#Region "Construtores"

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region 'Construtores


#Region "Propriedades"

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Integer)
            ' Assigning the value already held does not mark the object as changed.
            If _cdPessoaUsuaria <> Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If _icSincronizado <> Value Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoRecebimento() As Integer
        Get
            Return _noRecebimento
        End Get
        Set(ByVal Value As Integer)
            If _noRecebimento <> Value Then
                _noRecebimento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoReceita() As Integer
        Get
            Return _noReceita
        End Get
        Set(ByVal Value As Integer)
            If _noReceita <> Value Then
                _noReceita = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Value As Integer)
            ' Raises no change flag, and the NoEdicaoObjeto and IcSincronizando setters behave the
            ' same way.
            _noCheckSum = Value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region 'Propriedades


#Region "Métodos Públicos"

    ''' <summary>
    ''' Writes the backing fields directly, so FoiAtualizado is not affected. Edit mode, the
    ''' synchronising flag and the connection stay as they were set.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = Nothing
        _icSincronizado = Nothing
        _noRecebimento = Nothing
        _noReceita = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados

    End Sub


#End Region 'Métodos Públicos


#Region "Métodos Não Públicos"

    Friend Sub _consultar()

        ' All three key values must be non-zero. For example, NoReceita = 0 throws before the DAL
        ' is called.
        If (Me.CdPessoaUsuaria = Nothing OrElse Me.NoRecebimento = Nothing) OrElse Me.NoReceita = Nothing Then
            Throw New Exception("Erro na consulta da RecebimentoDeReceita, não foi informado o código para pesquisa")
        End If

        Dim dal As IRecebimentoDeReceitaDAL = FabricaDeDados.FabricarRecebimentoDeReceitaDAL
        Dim dr As System.Data.Common.DbDataReader = Nothing

        Try
            dr = dal._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.NoRecebimento, Me.NoReceita)
            ' Only the first returned row is used. With no row, the key values stay as they were.
            If dr.Read Then
                If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If Not dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = CBool(dr.Item("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = Nothing
                End If
                If Not dr.Item("No_Recebimento") Is DBNull.Value Then
                    Me.NoRecebimento = CInt(dr.Item("No_Recebimento"))
                Else
                    Me.NoRecebimento = Nothing
                End If
                If Not dr.Item("No_Receita") Is DBNull.Value Then
                    Me.NoReceita = CInt(dr.Item("No_Receita"))
                Else
                    Me.NoReceita = Nothing
                End If


                If Not dr.Item("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CInt(dr.Item("No_CheckSum"))
                Else
                    Me.NoCheckSum = Nothing
                End If

            End If
            ' Cleared after the setters above raised it, so a loaded object reports no change,
            ' even when no row was found.
            Me._icFoiAtualizado = Nothing

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader on success and on failure.
            If Not dr Is Nothing Then dr.Close()
        End Try

    End Sub


    ''' <summary>
    ''' Insert mode inserts and update mode updates. Any other mode queries the full key, then
    ''' updates when it is found and inserts otherwise.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Insercao Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then

                Me._alterar()

            Else
                Dim dal As IRecebimentoDeReceitaDAL = FabricaDeDados.FabricarRecebimentoDeReceitaDAL
                If dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.NoRecebimento, Me.NoReceita) Then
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
            Dim dal As IRecebimentoDeReceitaDAL = FabricaDeDados.FabricarRecebimentoDeReceitaDAL
            ' Validates before inserting, so the DAL receives only objects that passed the
            ' required-field checks or are flagged as synchronising.
            Me._validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' The checksum and required fields are checked before the database is read for
            ' comparison.
            Me._validar()
            Dim dal As IRecebimentoDeReceitaDAL = FabricaDeDados.FabricarRecebimentoDeReceitaDAL
            ' No write happens when the stored row matches the compared fields.
            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()

        Try
            Dim dal As IRecebimentoDeReceitaDAL = FabricaDeDados.FabricarRecebimentoDeReceitaDAL
            ' Deletes by key, with no validation first.
            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.NoRecebimento, Me.NoReceita)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Reloads a copy with the same key and reports a change when any compared field differs. If no
    ''' row is found, the copy keeps this object's values and no change is reported.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objClone As RecebimentoDeReceitaBO = Me._clonarObjeto
        objClone._consultar()
        Return Not Me._objetoEIgual(objClone)
    End Function

    Friend Function _clonarObjeto() As RecebimentoDeReceitaBO
        ' Copies only the key fields and IcSincronizado; the checksum is not copied.
        Dim x As New RecebimentoDeReceitaBO(Me.BDados)
        With x
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcSincronizado = Me.IcSincronizado
            .NoRecebimento = Me.NoRecebimento
            .NoReceita = Me.NoReceita
        End With
        Return x
    End Function

    ''' <summary>
    ''' Compares the three key fields and IcSincronizado, returning at the first difference.
    ''' NoCheckSum is not compared.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal RecebimentoDeReceitaBO As RecebimentoDeReceitaBO) As Boolean
        With RecebimentoDeReceitaBO
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            End If
            If .IcSincronizado <> Me.IcSincronizado Then
                Return False
            End If
            If .NoRecebimento <> Me.NoRecebimento Then
                Return False
            End If
            If .NoReceita <> Me.NoReceita Then
                Return False
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' Passes the current connection to the DAL identifier query and returns its result.
    ''' </summary>
    Private Function _consultarIdentificadorRecebimentoDeReceita(ByRef dal As IRecebimentoDeReceitaDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Gathers every problem before throwing one ErroValidacaoException. Example: update mode with
    ''' a stale checksum and NoReceita = 0 yields two entries, the first recorded under
    ''' NoRecebimento.
    ''' </summary>
    Private Sub _validar()

        Dim dal As IRecebimentoDeReceitaDAL = FabricaDeDados.FabricarRecebimentoDeReceitaDAL

        Dim validacoes As New List(Of ExceptionValidacaoVO)
        Dim temPendencia As Boolean = False

        If IcSincronizando Then Exit Sub

        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
            ' A mismatch with the stored checksum means the row changed after this object loaded
            ' it.
            If dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.NoRecebimento, Me.NoReceita) <> Me.NoCheckSum Then
                validacoes.Add(New ExceptionValidacaoVO("NoRecebimento", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                temPendencia = True
            End If
        End If
        ' Zero counts as missing for each key field.
        If Me.CdPessoaUsuaria = Nothing Then
            validacoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))

            temPendencia = True
        End If

        If Me.NoRecebimento = Nothing Then
            validacoes.Add(New ExceptionValidacaoVO("NoRecebimento", "Obrigatório"))

            temPendencia = True
        End If

        If Me.NoReceita = Nothing Then
            validacoes.Add(New ExceptionValidacaoVO("NoReceita", "Obrigatório"))

            temPendencia = True
        End If

        If temPendencia Then
            ' NoRecebimento appears in the message even when it is 0.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Rebimento de Receita {0}", Me.NoRecebimento.ToString), Nothing, validacoes)
        End If
    End Sub

#End Region 'Métodos Não Públicos


End Class
