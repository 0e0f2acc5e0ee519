' Keeps one NCM sub-item record in memory and moves it to and from the database through the DAL
' object that FabricaDeDados builds, passing along the BancoDeDados handle it was given. The
' public data properties mark the object as changed only when a stored value actually differs.
' _consultar fills them from the first row the DAL returns and then clears that mark. _salvar
' picks insert or update from NoEdicaoObjeto, or asks the DAL whether the five-code key already
' exists. An update reaches the DAL only after a clone is reloaded from the database and compared
' field by field with this object.
Imports BriviLio.Valor.Comum.Enumerador

Imports BriviLio.Valor.Comum.Util
Imports BriviLio.Valor.Comum
Public Class NCMSubItemBO

#Region "[ INICIO - Atributos Privados da Classe ]"

    ''' <summary>
    ''' The five integer codes below together form the key passed to every DAL lookup, existence
    ''' check and delete in this class.
    ''' </summary>
    Private _cdNCMCapitulo As Integer
    Private _cdNCMItem As Integer
    Private _cdNCMPosicao As Integer
    Private _cdNCMSubItem As Integer
    Private _cdNCMSubPosicao As Integer
    Private _dsNCM As String
    Private _icSincronizado As Boolean
    Private _nmNCMSubItem As String
    Private _dtInicio As Date
    Private _dtFim As Date
    ''' <summary>
    ''' Loaded from the database, but, like the edit mode and sync flag below, setting it never
    ''' marks a change, and it is not compared when deciding whether to update.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the save path in _salvar: Incluir inserts, Alterar updates, and any other value
    ''' defers to an existence check.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' When True, _validar returns immediately, so both insert and update skip validation.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag raised by the change-tracking setters and lowered only at the end of _consultar;
    ''' Limpar does not touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

#End Region 'Atributos Privados

#Region "[ INICIO - Construtor ]"

    ''' <summary>
    ''' Friend constructor, so only code in this assembly creates instances; the stored handle is
    ''' reused for every DAL call and handed on to clones.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region 'end Construtor

#Region "[ INICIO - Assessores de atributos geradas ]"
    Public Property CdNCMCapitulo As Integer
        Get
            Return _cdNCMCapitulo
        End Get

        Set(value As Integer)
            ' Returns early when the value is unchanged, so reassigning the same code does not
            ' mark the object dirty; for example, setting 5 over 5 leaves FoiAtualizado as it was.
            If _cdNCMCapitulo = value Then Exit Property
            _cdNCMCapitulo = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property CdNCMItem As Integer
        Get
            Return _cdNCMItem
        End Get

        Set(value As Integer)
            If _cdNCMItem = value Then Exit Property
            _cdNCMItem = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property CdNCMPosicao As Integer
        Get
            Return _cdNCMPosicao
        End Get

        Set(value As Integer)
            If _cdNCMPosicao = value Then Exit Property
            _cdNCMPosicao = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property CdNCMSubItem As Integer
        Get
            Return _cdNCMSubItem
        End Get

        Set(value As Integer)
            If _cdNCMSubItem = value Then Exit Property
            _cdNCMSubItem = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property CdNCMSubPosicao As Integer
        Get
            Return _cdNCMSubPosicao
        End Get

        Set(value As Integer)
            If _cdNCMSubPosicao = value Then Exit Property
            _cdNCMSubPosicao = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property DsNCM As String
        Get
            Return _dsNCM
        End Get

        Set(value As String)
            ' VB string equality treats Nothing and an empty string as equal, so replacing Nothing
            ' with an empty string does not raise the dirty flag.
            If _dsNCM = value Then Exit Property
            _dsNCM = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get

        Set(value As Boolean)
            If _icSincronizado = value Then Exit Property
            _icSincronizado = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property NmNCMSubItem As String
        Get
            Return _nmNCMSubItem
        End Get

        Set(value As String)
            If _nmNCMSubItem = value Then Exit Property
            _nmNCMSubItem = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property DtInicio As Date
        Get
            Return _dtInicio
        End Get

        Set(value As Date)
            ' Date equality compares the full value including time of day, so the same day with a
            ' different time counts as a change.
            If _dtInicio = value Then Exit Property
            _dtInicio = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property DtFim As Date
        Get
            Return _dtFim
        End Get

        Set(value As Date)
            If _dtFim = value Then Exit Property
            _dtFim = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get

        Set(value As Integer)
            ' No equality check and no dirty flag here, unlike the data properties above.
            _noCheckSum = value
        End Set
    End Property
    Public Property NoEdicaoObjeto As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get

        Set(value As TipoEdicao)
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
    ''' <summary>
    ''' Read-only; after construction, DefinirBDados is the only way in this class to change the
    ''' handle.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region 'end Assessores de Atributos

#Region "[ INICIO - Métodos privados da classe ]"

    ''' <summary>
    ''' Resets the data fields directly, bypassing the setters, so the dirty flag, the edit mode and
    ''' the sync flag keep their current values.
    ''' </summary>
    Public Sub Limpar()
        _cdNCMCapitulo = 0
        _cdNCMItem = 0
        _cdNCMPosicao = 0
        _cdNCMSubItem = 0
        _cdNCMSubPosicao = 0
        _dsNCM = String.Empty
        _icSincronizado = False
        _dtInicio = Nothing
        _dtFim = Nothing
        _nmNCMSubItem = String.Empty
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the database handle; later DAL calls and any clones made afterwards use the new
    ''' one.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()

        ' Refuses only when every code is -1; a fresh object whose codes are all 0 passes this
        ' check and is queried with zeros.
        If (Me.CdNCMCapitulo = -1 And Me.CdNCMItem = -1 And Me.CdNCMPosicao = -1 And Me.CdNCMSubItem = -1 And Me.CdNCMSubPosicao = -1) Then
            Throw New Exception("Erro na consulta da NCMSubItem, não foi informado o código para pesquisa")
        End If

        Dim dal As INCMSubItemDAL = FabricaDeDados.FabricarNCMSubItemDAL
        Dim dr As Common.DbDataReader = Nothing

        Try
            dr = dal._consultar(Me.BDados, Me.CdNCMCapitulo, Me.CdNCMItem, Me.CdNCMPosicao, Me.CdNCMSubItem, Me.CdNCMSubPosicao, "", "")

            ' Only the first row is read; if none comes back, the fields keep the values they
            ' already had, and the dirty flag is still cleared below.
            If (dr.Read()) Then
                ' Each column maps DBNull to a neutral value (0, an empty string, False or the
                ' Date default), so after loading, a null column and a stored zero look the same;
                ' the assignments go through the setters and may raise the dirty flag.
                If (Not dr("Cd_NCMCapitulo") Is DBNull.Value) Then
                    Me.CdNCMCapitulo = dr("Cd_NCMCapitulo")
                Else
                    Me.CdNCMCapitulo = 0
                End If
                If (Not dr("Cd_NCMItem") Is DBNull.Value) Then
                    Me.CdNCMItem = dr("Cd_NCMItem")
                Else
                    Me.CdNCMItem = 0
                End If
                If (Not dr("Cd_NCMPosicao") Is DBNull.Value) Then
                    Me.CdNCMPosicao = dr("Cd_NCMPosicao")
                Else
                    Me.CdNCMPosicao = 0
                End If
                If (Not dr("Cd_NCMSubItem") Is DBNull.Value) Then
                    Me.CdNCMSubItem = dr("Cd_NCMSubItem")
                Else
                    Me.CdNCMSubItem = 0
                End If
                If (Not dr("Cd_NCMSubPosicao") Is DBNull.Value) Then
                    Me.CdNCMSubPosicao = dr("Cd_NCMSubPosicao")
                Else
                    Me.CdNCMSubPosicao = 0
                End If
                If (Not dr("Ds_NCM") Is DBNull.Value) Then
                    Me.DsNCM = dr("Ds_NCM")
                Else
                    Me.DsNCM = String.Empty
                End If
                If (Not dr("Ic_Sincronizado") Is DBNull.Value) Then
                    Me.IcSincronizado = dr("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = False
                End If
                If (Not dr("Nm_NCMSubItem") Is DBNull.Value) Then
                    Me.NmNCMSubItem = dr("Nm_NCMSubItem")
                Else
                    Me.NmNCMSubItem = String.Empty
                End If
                If (Not dr("Dt_Inicio") Is DBNull.Value) Then
                    Me.DtInicio = dr("Dt_Inicio")
                Else
                    Me.DtInicio = Nothing
                End If
                If (Not dr("Dt_Fim") Is DBNull.Value) Then
                    Me.DtFim = dr("Dt_Fim")
                Else
                    Me.DtFim = Nothing
                End If
                If (Not dr("No_CheckSum") Is DBNull.Value) Then
                    Me.NoCheckSum = dr("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If

            ' Clearing the flag after all assignments makes a freshly loaded object report
            ' FoiAtualizado as False, even though the setters raised it while loading.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' dr is still Nothing if dal._consultar itself threw, hence the check; otherwise the
            ' reader is closed whether or not reading the columns failed.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

    Friend Sub _salvar()
        Try

            If NoEdicaoObjeto = TipoEdicao.Incluir Then
                _incluir()
            Else If NoEdicaoObjeto = TipoEdicao.Alterar Then
                _alterar()
            Else
                ' Example: when the edit mode is neither Incluir nor Alterar, a key the DAL
                ' reports as existing leads to _alterar, and a missing one leads to _incluir.
                Dim dal As INCMSubItemDAL = FabricaDeDados.FabricarNCMSubItemDAL
                If (dal._existe(Me.BDados, Me.CdNCMCapitulo, Me.CdNCMItem, Me.CdNCMPosicao, Me.CdNCMSubItem, Me.CdNCMSubPosicao)) Then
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
    ''' Validates first and then hands the whole object to the DAL for insertion; if validation
    ''' throws, the DAL is never called.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            'Fabricar o DAL
            Dim dal As INCMSubItemDAL = FabricaDeDados.FabricarNCMSubItemDAL

            _validar()
            dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Validation runs before the change check, so an invalid object fails here even when nothing
    ''' differs from the stored row.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            'Fabricar o DAL
            Dim dal As INCMSubItemDAL = FabricaDeDados.FabricarNCMSubItemDAL

            ' Skips the DAL update when the stored row already matches this object, at the cost of
            ' one extra database read per update.
            If (_registroFoiAlterado()) Then

                dal._alterar(Me.BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Deletes by the five-code key alone; the other field values play no part.
    ''' </summary>
    Friend Sub _excluir()
        Try
            'fabricar o dal
            Dim dal As INCMSubItemDAL = FabricaDeDados.FabricarNCMSubItemDAL
            dal._excluir(Me.BDados, Me.CdNCMCapitulo, Me.CdNCMItem, Me.CdNCMPosicao, Me.CdNCMSubItem, Me.CdNCMSubPosicao)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' A copy is reloaded rather than this object, so the in-memory edits are not overwritten. If
    ''' the key finds no row, the copy keeps this object's values, compares equal, and the result is
    ''' False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        Dim objComparar As NCMSubItemBO = _clonarObjeto()
        objComparar._consultar()

        Return Not _objetoEIgual(objComparar)

    End Function

    ''' <summary>
    ''' Copies the key and the compared data fields through the setters; NoCheckSum, NoEdicaoObjeto
    ''' and IcSincronizando are not copied, so the clone starts with their default values.
    ''' </summary>
    Friend Function _clonarObjeto() As NCMSubItemBO

        Dim objClonado As New NCMSubItemBO(Me.BDados)
        With objClonado
            .CdNCMCapitulo = Me.CdNCMCapitulo
            .CdNCMItem = Me.CdNCMItem
            .CdNCMPosicao = Me.CdNCMPosicao
            .CdNCMSubItem = Me.CdNCMSubItem
            .CdNCMSubPosicao = Me.CdNCMSubPosicao
            .DsNCM = Me.DsNCM
            .IcSincronizado = Me.IcSincronizado
            .NmNCMSubItem = Me.NmNCMSubItem
            .DtInicio = Me.DtInicio
            .DtFim = Me.DtFim
        End With

        Return objClonado

    End Function

    ''' <summary>
    ''' Compares exactly the fields the clone copies and stops at the first difference; NoCheckSum
    ''' is ignored, and strings use VB equality, so Nothing and an empty string count as equal.
    ''' </summary>
    Friend Function _objetoEIgual(NCMSubItemBO As NCMSubItemBO) As Boolean

        With NCMSubItemBO
            If .CdNCMCapitulo <> Me.CdNCMCapitulo Then Return False
            If .CdNCMItem <> Me.CdNCMItem Then Return False
            If .CdNCMPosicao <> Me.CdNCMPosicao Then Return False
            If .CdNCMSubItem <> Me.CdNCMSubItem Then Return False
            If .CdNCMSubPosicao <> Me.CdNCMSubPosicao Then Return False
            If .DsNCM <> Me.DsNCM Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NmNCMSubItem <> Me.NmNCMSubItem Then Return False
            If .DtInicio <> Me.DtInicio Then Return False
            If .DtFim <> Me.DtFim Then Return False
        End With

        Return True

    End Function

    ''' <summary>
    ''' Asks the DAL for an identifier on this object's database; none of the object's codes are
    ''' passed.
    ''' </summary>
    Private Function _consultarIdentificadorNCMSubItem(ByRef dal As INCMSubItemDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Builds an empty error list and a flag. When IcSincronizando is True it returns before the
    ''' check; otherwise it throws ErroValidacaoException carrying the list only if erro is True.
    ''' </summary>
    Private Sub _validar()
        Dim dal As INCMSubItemDAL = FabricaDeDados.FabricarNCMSubItemDAL
        Dim listaErro As New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = False

        'Se estiver sincronizando não faz validação
        If Me.IcSincronizando Then
            Exit Sub
        End If

        If erro Then
            Throw New ErroValidacaoException("Erro na validação da " & Me.CdNCMSubItem.ToString(), Nothing, listaErro)
        End If

    End Sub

#End Region 'end Métodos privados da classe

End Class 'NCMSubItemBO
