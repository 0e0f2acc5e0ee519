' Holds one loyalty-account record in memory and moves it to and from the database through an
' IContaFidelidadeDAL built by FabricaDeDados, using the BancoDeDados given to the constructor.
' Property setters raise a change flag only when a value really changes. _consultar loads a row
' and then clears that flag, so freshly loaded data counts as unchanged. _salvar picks insert or
' update from NoEdicaoObjeto, or asks the DAL whether the key exists when the mode is neither.
' Updates run _validar first, which in Alterar mode compares the stored checksum with NoCheckSum,
' and are written only when a copy reread from the database differs from this object.
Imports BriviLio.Valor.Comum

Public Class ContaFidelidadeBO

#Region "Atributos"
    Private _conexao As Common.DbConnection
    Private _cdClienteFidelidade As Int32
    Private _cdContaFidelidade As Int32
    Private _cdVeiculo As String
    Private _noTipoContaFidelidade As Int32
    Private _icSincronizado As Boolean
    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    Private _icFoiAtualizado As Boolean
#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Each tracked setter assigns and sets _icFoiAtualizado only when the new value differs, so
    ''' assigning an equal value leaves FoiAtualizado as it was.
    ''' </summary>
    Public Property [CdClienteFidelidade]() As Int32
        Get
            Return _cdClienteFidelidade
        End Get
        Set(ByVal value As Int32)
            If _cdClienteFidelidade <> value Then
                _cdClienteFidelidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property [CdContaFidelidade]() As Int32
        Get
            Return _cdContaFidelidade
        End Get
        Set(ByVal value As Int32)
            If _cdContaFidelidade <> value Then
                _cdContaFidelidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property [CdVeiculo]() As String
        Get
            Return _cdVeiculo
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between the two does not mark the object as changed.
            If _cdVeiculo <> value Then
                _cdVeiculo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property [NoTipoContaFidelidade]() As Int32
        Get
            Return _noTipoContaFidelidade
        End Get
        Set(ByVal value As Int32)
            If _noTipoContaFidelidade <> value Then
                _noTipoContaFidelidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property [IcSincronizado]() As Boolean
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
    ''' <summary>
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando assign without touching the change flag, so
    ''' setting them never makes FoiAtualizado return True.
    ''' </summary>
    Public Property [NoCheckSum]() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)

            _noCheckSum = value

        End Set
    End Property
    Public Property [NoEdicaoObjeto]() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property [IcSincronizando]() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    Public ReadOnly Property [BDados]() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Métodos"
    ''' <summary>
    ''' Resets the record fields to 0, False or an empty string, but leaves the change flag, edit
    ''' mode, sync flag and database reference as they were.
    ''' </summary>
    Public Sub Limpar()
        _cdClienteFidelidade = Nothing
        _cdContaFidelidade = Nothing
        _cdVeiculo = String.Empty
        _noTipoContaFidelidade = Nothing
        _icSincronizado = Nothing
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' True once any tracked property has changed since the object was built or last loaded by
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Friend constructor, so instances are created inside this assembly; the database reference
    ''' given here is passed to every DAL call and to clones.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Fills this object from the row whose code is CdContaFidelidade; the code must be set first,
    ''' because 0 counts as not informed and raises an exception.
    ''' </summary>
    Friend Sub _consultar()

        If Me.CdContaFidelidade = 0 Then
            Throw New Exception("Erro na consulta da ContaFidelidade, não foi informado o código para pesquisa")
        End If

        Dim dal As IContaFidelidadeDAL = FabricaDeDados.FabricarContaFidelidadeDAL()

        Dim drContaFidelidade As Common.DbDataReader = Nothing
        Try
            ' Only the first row is read. When none comes back, the fields keep their current
            ' values, but the change flag is still cleared below.
            drContaFidelidade = dal._consultar(Me.BDados, Nothing, CdContaFidelidade, "", Nothing)
            If drContaFidelidade.Read() Then

                ' Each column is tested for DBNull and falls back to 0, False or an empty string,
                ' and is assigned through the property so the setter's comparison applies.
                If Not drContaFidelidade("Cd_ClienteFidelidade") Is System.DBNull.Value Then
                    Me.CdClienteFidelidade = drContaFidelidade("Cd_ClienteFidelidade")
                Else
                    Me.CdClienteFidelidade = Nothing
                End If

                If Not drContaFidelidade("Cd_ContaFidelidade") Is System.DBNull.Value Then
                    Me.CdContaFidelidade = drContaFidelidade("Cd_ContaFidelidade")
                Else
                    Me.CdContaFidelidade = Nothing
                End If

                If Not drContaFidelidade("Cd_Veiculo") Is System.DBNull.Value Then
                    Me.CdVeiculo = drContaFidelidade("Cd_Veiculo")
                Else
                    Me.CdVeiculo = String.Empty
                End If

                If Not drContaFidelidade("No_TipoContaFidelidade") Is System.DBNull.Value Then
                    Me.NoTipoContaFidelidade = drContaFidelidade("No_TipoContaFidelidade")
                Else
                    Me.NoTipoContaFidelidade = Nothing
                End If

                If Not drContaFidelidade("Ic_Sincronizado") Is System.DBNull.Value Then
                    Me.IcSincronizado = drContaFidelidade("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If

                If Not drContaFidelidade("No_CheckSum") Is System.DBNull.Value Then
                    Me.NoCheckSum = drContaFidelidade("No_CheckSum")
                Else
                    Me.NoCheckSum = Nothing
                End If

            End If
            ' Cleared after the property assignments above, which may have set it, so a freshly
            ' loaded object reports no pending changes.
            _icFoiAtualizado = False
        Catch e As Exception
            Throw e
        Finally
            ' The reader is closed even when reading throws, so the connection is not left holding
            ' an open reader.
            If Not drContaFidelidade Is Nothing Then
                drContaFidelidade.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Explicit Incluir or Alterar modes are obeyed. Any other mode falls back to a DAL existence
    ''' check on CdContaFidelidade to choose between update and insert.
    ''' </summary>
    Friend Sub _salvar()

        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                '<summary>
                'quando o objeto é instanciado passando um valor no comstrutor e são  atribuido
                'varias vezes valor o objeto ele muda o estado da edicao como alteração, neste caso
                'foi criado esta tratativa
                '</summary>
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                ' In this branch NoEdicaoObjeto is not Alterar, so _validar skips its checksum
                ' comparison even when _alterar runs.
                If FabricaDeDados.FabricarContaFidelidadeDAL()._existe(Me.BDados, CdContaFidelidade) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch e As Exception
            Throw e
        End Try

    End Sub

    ''' <summary>
    ''' When no code was set, a new identifier is taken from the DAL before validating and
    ''' inserting. The value returned is the code the record was inserted with.
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim dal As IContaFidelidadeDAL = FabricaDeDados.FabricarContaFidelidadeDAL()

            If Me.CdContaFidelidade = 0 Then
                Me.CdContaFidelidade = _consultarIdentificadorContaFidelidade(dal)
            End If

            _validar()

            dal._incluir(Me.BDados, Me)
        Catch e As Exception
            Throw e
        End Try

        Return Me.CdContaFidelidade
    End Function

    ''' <summary>
    ''' Validates, then writes only if the stored row differs from this object. With no declared
    ''' return type, it returns the code after an update and Nothing when there was nothing to
    ''' write.
    ''' </summary>
    Friend Function _alterar()
        Try

            _validar()

            Dim dal As IContaFidelidadeDAL = FabricaDeDados.FabricarContaFidelidadeDAL()

            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            Else
                Exit Function
            End If

        Catch e As Exception
            Throw e
        End Try
        Return Me.CdContaFidelidade

    End Function

    Friend Sub _excluir()
        Try
            Dim dal As IContaFidelidadeDAL = FabricaDeDados.FabricarContaFidelidadeDAL()

            dal._excluir(Me.BDados, Me.CdContaFidelidade)
        Catch e As Exception
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' Builds a copy carrying the same key, reloads the copy from the database and compares. If the
    ''' row is not found, the copy keeps the copied values and compares equal.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim contaFidelidadeBOAuxiliar As ContaFidelidadeBO = Me._clonarObjeto
        contaFidelidadeBOAuxiliar._consultar()
        Return Not Me._objetoEIgual(contaFidelidadeBOAuxiliar)
    End Function

    ''' <summary>
    ''' Copies only the five fields that _objetoEIgual compares. NoCheckSum and NoEdicaoObjeto are
    ''' not copied, so the clone starts in the default edit mode.
    ''' </summary>
    Friend Function _clonarObjeto() As ContaFidelidadeBO
        Dim contaFidelidadeBOClonado As New ContaFidelidadeBO(Me.BDados)
        With contaFidelidadeBOClonado
            .CdClienteFidelidade = Me.CdClienteFidelidade
            .CdContaFidelidade = Me.CdContaFidelidade

            .CdVeiculo = Me.CdVeiculo
            .NoTipoContaFidelidade = Me.NoTipoContaFidelidade
            .IcSincronizado = Me.IcSincronizado
        End With
        Return contaFidelidadeBOClonado
    End Function

    ''' <summary>
    ''' Compares client, account, vehicle, account type and sync flag in that order and stops at the
    ''' first difference; NoCheckSum plays no part.
    ''' </summary>
    Friend Function _objetoEIgual(ContaFidelidadeBO As ContaFidelidadeBO) As Boolean
        With ContaFidelidadeBO
            If Not .CdClienteFidelidade = Me.CdClienteFidelidade Then
                Return False
            ElseIf Not .CdContaFidelidade = Me.CdContaFidelidade Then
                Return False
            ElseIf Not .CdVeiculo = Me.CdVeiculo Then
                Return False
            ElseIf Not .NoTipoContaFidelidade = Me.NoTipoContaFidelidade Then
                Return False
            ElseIf Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

    Private Function _consultarIdentificadorContaFidelidade(ByRef dal As IContaFidelidadeDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Collects validation failures into a list and throws a single ErroValidacaoException that
    ''' holds all of them; nothing is checked while IcSincronizando is True.
    ''' </summary>
    Private Sub _validar()

        Dim dal As IContaFidelidadeDAL = FabricaDeDados.FabricarContaFidelidadeDAL()

        Dim ListaDeErros As New List(Of ExceptionValidacaoVO)

        Dim Base_RaiseException As Boolean = False

        'obtendo o nocheksum do registro que esta na base de dados
        '<observação>
        '   caso foi excluido o registro da base de dados, ou foi editado, o método esta levantando uma excessão personalizada
        '   ao usuário informando que é preciso atualizar o objeto antes de salvar
        '</observação>
        Dim _noCheckSum As Int32

        If Me.IcSincronizando Then Exit Sub

        ' Only in Alterar mode, the checksum read from the database must equal NoCheckSum. For
        ' example, stored 17 against a loaded 15 means the row changed after this object read it,
        ' and the update is refused.
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            _noCheckSum = dal._obterNoCheckSum(Me.BDados, Me.CdContaFidelidade)
            If Not _noCheckSum = Me.NoCheckSum Then
                ListaDeErros.Add(New ExceptionValidacaoVO("CdContaFidelidade", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                Base_RaiseException = True
            End If
        End If

        If Base_RaiseException Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdContaFidelidade.ToString), Nothing, ListaDeErros)
        End If

    End Sub

#End Region

End Class
