' Holds one NCM sub-position row, keyed by chapter, position and sub-position codes, and moves it
' to and from the database through the DAL that FabricaDeDados returns. The DAL calls use the
' BancoDeDados given at construction or later through DefinirBDados. The setters for the codes and
' IcSincronizado raise a private dirty flag, which _consultar clears after loading. _salvar picks
' insert or update from NoEdicaoObjeto and falls back to an existence check when neither is set.
' Both paths run _validar first, and an update reaches the DAL only when a freshly loaded copy of
' the stored row differs from this object.
Imports BriviLio.Valor.Comum

Public Class NCMSubPosicaoBO
#Region "Propriedades e SetGet"
    Public Property CdNCMCapitulo As Int32
        Get
            Return _cdNCMCapitulo
        End Get
        Set(value As Int32)
            ' Assigning the value already held leaves the dirty flag alone, so FoiAtualizado
            ' reports only real changes to the codes and IcSincronizado.
            If _cdNCMCapitulo <> value Then
                _cdNCMCapitulo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _cdNCMCapitulo As Int32

    Public Property CdNCMPosicao As Int32
        Get
            Return _cdNCMPosicao
        End Get
        Set(value As Int32)
            If _cdNCMPosicao <> value Then
                _cdNCMPosicao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _cdNCMPosicao As Int32

    Public Property CdNCMSubPosicao As Int32
        Get
            Return _cdNCMSubPosicao
        End Get
        Set(value As Int32)
            If _cdNCMSubPosicao <> value Then
                _cdNCMSubPosicao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Private _cdNCMSubPosicao As Int32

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
    Private _icSincronizado As Boolean

    Public Property NoCheckSum As Int32
        Get
            Return _noCheckSum
        End Get
        Set(value As Int32)
            ' NoCheckSum, NoEdicaoObjeto and IcSincronizando are written without touching the
            ' dirty flag, so changing only these never makes FoiAtualizado return True.
            _noCheckSum = value
        End Set
    End Property
    Private _noCheckSum As Int32

    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    Private _noEdicaoObjeto As Enumerador.TipoEdicao

    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Dirty flag read by FoiAtualizado; the four tracked setters set it and the end of _consultar
    ''' clears it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
#End Region

    ''' <summary>
    ''' Friend, so only code in the same assembly creates instances; the BancoDeDados reference is
    ''' kept and handed to every DAL call and to clones.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#Region "Metodos da Classe"
    ''' <summary>
    ''' Writes the backing fields directly, so the dirty flag and NoEdicaoObjeto keep their current
    ''' values; the numeric fields become 0 and IcSincronizado becomes False.
    ''' </summary>
    Public Sub Limpar()
        _cdNCMCapitulo = Nothing
        _cdNCMPosicao = Nothing
        _cdNCMSubPosicao = Nothing
        _icSincronizado = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads the row that matches the three codes into this object through the tracked setters,
    ''' then clears the dirty flag.
    ''' </summary>
    Friend Sub _consultar()
        ' Rejected only when all three codes are -1; a new object that still holds 0 in each code
        ' goes on to the query.
        If Me.CdNCMCapitulo = -1 AndAlso Me.CdNCMPosicao = -1 AndAlso Me.CdNCMSubPosicao = -1 Then
            Throw New Exception("Erro na consulta da NCMSubPosicao, não foi informado o código para pesquisa")
        End If

        Dim dal As INCMSubPosicaoDAL = FabricaDeDados.FabricarNCMSubPosicaoDAL()

        Dim DataReader As System.Data.Common.DbDataReader = Nothing

        Try
            With dal
                DataReader = ._consultar(Me.BDados, Me.CdNCMCapitulo, Me.CdNCMPosicao, Me.CdNCMSubPosicao)
                ' When no row matches, the properties keep their current values, but the dirty
                ' flag is still cleared below.
                If DataReader.Read Then

                    ' Database nulls become 0 or False instead of leaving the previous value in
                    ' place.
                    If DataReader("Cd_NCMCapitulo") IsNot DBNull.Value Then
                        Me.CdNCMCapitulo = CType(DataReader("Cd_NCMCapitulo"), Int32)
                    Else
                        Me.CdNCMCapitulo = 0
                    End If
                    If DataReader("Cd_NCMPosicao") IsNot DBNull.Value Then
                        Me.CdNCMPosicao = CType(DataReader("Cd_NCMPosicao"), Int32)
                    Else
                        Me.CdNCMPosicao = 0
                    End If
                    If DataReader("Cd_NCMSubPosicao") IsNot DBNull.Value Then
                        Me.CdNCMSubPosicao = CType(DataReader("Cd_NCMSubPosicao"), Int32)
                    Else
                        Me.CdNCMSubPosicao = 0
                    End If
                    If DataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        Me.IcSincronizado = CType(DataReader("Ic_Sincronizado"), Boolean)
                    Else
                        Me.IcSincronizado = False
                    End If
                    If DataReader("No_CheckSum") IsNot DBNull.Value Then
                        Me.NoCheckSum = CType(DataReader("No_CheckSum"), Int32)
                    Else
                        Me.NoCheckSum = 0
                    End If

                End If
                Me._icFoiAtualizado = False
            End With
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs even when a cast above fails, so once the reader was obtained it is closed on
            ' every exit path.
            If DataReader IsNot Nothing Then DataReader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' An explicit Incluir or Alterar mode is followed without asking the database; any other mode
    ''' asks the DAL whether the key exists, then updates if it does and inserts if it does not.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                If FabricaDeDados.FabricarNCMSubPosicaoDAL()._existe(Me.BDados, Me.CdNCMCapitulo, Me.CdNCMPosicao, Me.CdNCMSubPosicao) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Int32
        Try
            Dim dal As INCMSubPosicaoDAL = FabricaDeDados.FabricarNCMSubPosicaoDAL()
            Me._validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            Me._validar()
            Dim dal As INCMSubPosicaoDAL = FabricaDeDados.FabricarNCMSubPosicaoDAL()
            ' Skips the DAL update when the stored row already matches, at the cost of one extra
            ' query per save.
            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As INCMSubPosicaoDAL = FabricaDeDados.FabricarNCMSubPosicaoDAL()
            dal._excluir(Me.BDados, Me.CdNCMCapitulo, Me.CdNCMPosicao, Me.CdNCMSubPosicao)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Copies the keys and IcSincronizado into a new object, reloads that copy from the database
    ''' and compares the two. Example: local IcSincronizado True and stored False gives True. If no
    ''' row is found, the copy keeps the copied values and the result is False. NoCheckSum takes no
    ''' part in the comparison.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objetoAnterior As NCMSubPosicaoBO = Me._clonarObjeto
        objetoAnterior._consultar()
        Return Not Me._objetoEIgual(objetoAnterior)
    End Function

    ''' <summary>
    ''' Copies through the setters, so the copy starts with its dirty flag raised; NoCheckSum,
    ''' NoEdicaoObjeto and IcSincronizando are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As NCMSubPosicaoBO
        Dim objetoDestino As BriviLio.Valor.NCMSubPosicaoBO = New NCMSubPosicaoBO(Me.BDados)

        With objetoDestino
            .CdNCMCapitulo = Me.CdNCMCapitulo
            .CdNCMPosicao = Me.CdNCMPosicao
            .CdNCMSubPosicao = Me.CdNCMSubPosicao
            .IcSincronizado = Me.IcSincronizado
        End With

        Return objetoDestino
    End Function

    ''' <summary>
    ''' Checks the three codes and then IcSincronizado, and returns False at the first difference.
    ''' </summary>
    Friend Function _objetoEIgual(NCMSubPosicaoBO As NCMSubPosicaoBO) As Boolean
        With NCMSubPosicaoBO
            If .CdNCMCapitulo <> Me.CdNCMCapitulo Then
                Return False
            ElseIf .CdNCMPosicao <> Me.CdNCMPosicao Then
                Return False
            ElseIf .CdNCMSubPosicao <> Me.CdNCMSubPosicao Then
                Return False
            ElseIf .IcSincronizado <> Me.IcSincronizado Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

    Private Function _consultarIdentificadorNCMSubPosicao(ByRef dal As INCMSubPosicaoDAL) As Int32
        ' Passes this object's BancoDeDados to the given DAL and returns its result unchanged.
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()
        Dim dal As INCMSubPosicaoDAL = FabricaDeDados.FabricarNCMSubPosicaoDAL()
        Dim ListaDeExceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
        Dim icPossuiErro As Boolean = False

        ' While IcSincronizando is set, the method returns before the error check, so no
        ' ErroValidacaoException can be raised.
        If Me.IcSincronizando Then
            Return
        End If

        If icPossuiErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdNCMSubPosicao.ToString), Nothing, ListaDeExceptionValidacaoVO)
        End If
    End Sub
#End Region

End Class
