' Keeps one link between a CEST code and an NCM sub-item in memory and moves it to and from the
' database through the DAL that FabricaDeDados builds. The record is identified by the CEST string
' together with the five NCM integer codes. Data setters raise a dirty flag only when a value
' changes, and _consultar loads the first matching row and then clears that flag. _salvar inserts,
' updates, or first checks existence according to NoEdicaoObjeto. An update reaches the DAL only
' when a reloaded clone differs from this object.
Imports BriviLio.Valor.Comum.Enumerador

Imports BriviLio.Valor.Comum.Util
Imports BriviLio.Valor.Comum
Public Class NCMSubItemCESTBO

#Region "[ INICIO - Atributos Privados da Classe ]"

    ''' <summary>
    ''' String part of the key; together with the five codes below it is passed to every lookup,
    ''' existence check and delete.
    ''' </summary>
    Private _cdCEST As String
    Private _cdNCMCapitulo As Integer
    Private _cdNCMItem As Integer
    Private _cdNCMPosicao As Integer
    Private _cdNCMSubItem As Integer
    Private _cdNCMSubPosicao As Integer
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Read from the database but set without change tracking, and left out of both the clone and
    ''' the comparison.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Drives _salvar: Incluir inserts, Alterar updates, and anything else triggers an existence
    ''' check first.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' True makes _validar return at once, skipping validation on insert and update.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by the data setters, cleared at the end of _consultar, and left untouched by Limpar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

#End Region 'Atributos Privados

#Region "[ INICIO - Construtor ]"

    ''' <summary>
    ''' Only code in this assembly can construct instances; the handle is shared by all DAL calls
    ''' and by clones.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region 'end Construtor

#Region "[ INICIO - Assessores de atributos geradas ]"
    Public Property CdCEST As String
        Get
            Return _cdCEST
        End Get

        Set(value As String)
            ' Under VB string equality, swapping Nothing for an empty string is not a change, so
            ' the flag stays as it was.
            If _cdCEST = value Then Exit Property
            _cdCEST = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property CdNCMCapitulo As Integer
        Get
            Return _cdNCMCapitulo
        End Get

        Set(value As Integer)
            ' Unchanged values exit early; for example, setting 3 over 3 does not mark the object
            ' dirty.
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
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get

        Set(value As Integer)
            ' Plain assignment: no equality check and no dirty flag.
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
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region 'end Assessores de Atributos

#Region "[ INICIO - Métodos privados da classe ]"

    ''' <summary>
    ''' Writes the fields directly rather than through the setters, so the dirty flag, the edit mode
    ''' and the sync flag survive the reset.
    ''' </summary>
    Public Sub Limpar()
        _cdCEST = String.Empty
        _cdNCMCapitulo = 0
        _cdNCMItem = 0
        _cdNCMPosicao = 0
        _cdNCMSubItem = 0
        _cdNCMSubPosicao = 0
        _icSincronizado = False
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Later DAL calls, and clones made afterwards, use the new handle.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()

        ' Throws only when the CEST code is empty and all five codes are -1. A new object passes:
        ' its CEST is Nothing, which VB equality treats as empty, but its codes are 0, not -1.
        If (Me.CdCEST = String.Empty And Me.CdNCMCapitulo = -1 And Me.CdNCMItem = -1 And Me.CdNCMPosicao = -1 And Me.CdNCMSubItem = -1 And Me.CdNCMSubPosicao = -1) Then
            Throw New Exception("Erro na consulta da NCMSubItemCEST, não foi informado o código para pesquisa")
        End If

        Dim dal As INCMSubItemCESTDAL = FabricaDeDados.FabricarNCMSubItemCESTDAL
        Dim dr As Common.DbDataReader = Nothing

        Try
            dr = dal._consultar(Me.BDados, Me.CdCEST, Me.CdNCMCapitulo, Me.CdNCMItem, Me.CdNCMPosicao, Me.CdNCMSubItem, Me.CdNCMSubPosicao)

            ' Only the first row is used; when no row comes back, the fields stay as they were,
            ' while the flag below is still cleared.
            If (dr.Read()) Then
                ' DBNull becomes an empty string, 0 or False, so null and neutral stored values
                ' cannot be told apart afterwards; the assignments run through the setters and may
                ' raise the dirty flag.
                If (Not dr("Cd_CEST") Is DBNull.Value) Then
                    Me.CdCEST = dr("Cd_CEST")
                Else
                    Me.CdCEST = String.Empty
                End If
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
                If (Not dr("Ic_Sincronizado") Is DBNull.Value) Then
                    Me.IcSincronizado = dr("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = False
                End If
                If (Not dr("No_CheckSum") Is DBNull.Value) Then
                    Me.NoCheckSum = dr("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If

            ' Resets the flag raised by the setters above, so a freshly loaded object reports no
            ' pending change.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' dr is Nothing only when the DAL call threw; otherwise the reader is closed on both
            ' success and failure.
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
                ' Example: with the edit mode set to neither Incluir nor Alterar, a six-part key
                ' the DAL finds leads to _alterar; otherwise _incluir runs.
                Dim dal As INCMSubItemCESTDAL = FabricaDeDados.FabricarNCMSubItemCESTDAL
                If (dal._existe(Me.BDados, Me.CdCEST, Me.CdNCMCapitulo, Me.CdNCMItem, Me.CdNCMPosicao, Me.CdNCMSubItem, Me.CdNCMSubPosicao)) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Friend Function _incluir() As Integer
        Try
            'Fabricar o DAL
            Dim dal As INCMSubItemCESTDAL = FabricaDeDados.FabricarNCMSubItemCESTDAL

            ' Validation comes before the insert; if it throws, the DAL is never called.
            _validar()
            dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Function _alterar()
        Try
            ' Runs before the change check, so validation errors surface even for an unchanged
            ' record.
            _validar()
            'Fabricar o DAL
            Dim dal As INCMSubItemCESTDAL = FabricaDeDados.FabricarNCMSubItemCESTDAL

            ' The DAL update is skipped when the stored row equals this object, at the cost of an
            ' extra read.
            If (_registroFoiAlterado()) Then

                dal._alterar(Me.BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Sub _excluir()
        Try
            'fabricar o dal
            Dim dal As INCMSubItemCESTDAL = FabricaDeDados.FabricarNCMSubItemCESTDAL
            ' Removal depends only on the six-part key; the sync flag and checksum are not
            ' consulted.
            dal._excluir(Me.BDados, Me.CdCEST, Me.CdNCMCapitulo, Me.CdNCMItem, Me.CdNCMPosicao, Me.CdNCMSubItem, Me.CdNCMSubPosicao)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' A clone is reloaded so this object's edits survive; a missing row leaves the clone equal to
    ''' this object and yields False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        Dim objComparar As NCMSubItemCESTBO = _clonarObjeto()
        objComparar._consultar()

        Return Not _objetoEIgual(objComparar)

    End Function

    ''' <summary>
    ''' Copies the key and IcSincronizado through the setters; NoCheckSum, the edit mode and the
    ''' sync flag start at their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As NCMSubItemCESTBO

        Dim objClonado As New NCMSubItemCESTBO(Me.BDados)
        With objClonado
            .CdCEST = Me.CdCEST
            .CdNCMCapitulo = Me.CdNCMCapitulo
            .CdNCMItem = Me.CdNCMItem
            .CdNCMPosicao = Me.CdNCMPosicao
            .CdNCMSubItem = Me.CdNCMSubItem
            .CdNCMSubPosicao = Me.CdNCMSubPosicao
            .IcSincronizado = Me.IcSincronizado
        End With

        Return objClonado

    End Function

    ''' <summary>
    ''' Checks the same seven fields the clone copies, stopping at the first difference; NoCheckSum
    ''' is not compared, and Nothing equals an empty CEST.
    ''' </summary>
    Friend Function _objetoEIgual(NCMSubItemCESTBO As NCMSubItemCESTBO) As Boolean

        With NCMSubItemCESTBO
            If .CdCEST <> Me.CdCEST Then Return False
            If .CdNCMCapitulo <> Me.CdNCMCapitulo Then Return False
            If .CdNCMItem <> Me.CdNCMItem Then Return False
            If .CdNCMPosicao <> Me.CdNCMPosicao Then Return False
            If .CdNCMSubItem <> Me.CdNCMSubItem Then Return False
            If .CdNCMSubPosicao <> Me.CdNCMSubPosicao Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
        End With

        Return True

    End Function

    ''' <summary>
    ''' Returns the DAL's identifier for this database, independent of the object's key values.
    ''' </summary>
    Private Function _consultarIdentificadorNCMSubItemCEST(ByRef dal As INCMSubItemCESTDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Returns at once when IcSincronizando is True; otherwise it throws ErroValidacaoException
    ''' with the error list only if erro is True.
    ''' </summary>
    Private Sub _validar()
        Dim dal As INCMSubItemCESTDAL = FabricaDeDados.FabricarNCMSubItemCESTDAL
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

End Class 'NCMSubItemCESTBO
