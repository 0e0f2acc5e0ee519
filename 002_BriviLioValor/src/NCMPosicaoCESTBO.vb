' Holds one row linking a CEST code to an NCM chapter and position, and loads and stores it
' through the INCMPosicaoCESTDAL that FabricaDeDados builds on each call. The CEST, key and
' IcSincronizado setters raise a dirty flag only when the value changes, and _consultar clears it
' after loading. _salvar inserts or updates by NoEdicaoObjeto, or else by an existence check on
' CEST, chapter and position. Before an update the object is validated and compared with the
' stored row, reloaded through a clone, and the DAL is called only when they differ.
Imports BriviLio.Valor.Comum.Utilidade
Imports System.Transactions
Imports BriviLio.Valor.Comum.Enumerador

Public Class NCMPosicaoCESTBO
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Private _cdCEST As String
    Private _cdNCMCapitulo As Integer
    Private _cdNCMPosicao As Integer
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Setting the checksum does not mark the object dirty, and the checksum is left out of clone
    ''' and comparison.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Raised by the CEST, key and IcSincronizado setters on a real change, and cleared only at the
    ''' end of _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean

    Public Property CdCEST As String
        Get
            Return _cdCEST
        End Get
        Set(ByVal value As String)
            ' In VB string comparison Nothing equals String.Empty, so replacing one with the other
            ' leaves the dirty flag untouched.
            If _cdCEST <> value Then
                _cdCEST = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdNCMCapitulo As Integer
        Get
            Return _cdNCMCapitulo
        End Get
        Set(ByVal value As Integer)
            If _cdNCMCapitulo <> value Then
                _cdNCMCapitulo = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdNCMPosicao As Integer
        Get
            Return _cdNCMPosicao
        End Get
        Set(ByVal value As Integer)
            If _cdNCMPosicao <> value Then
                _cdNCMPosicao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Assigns fields directly: the CEST to String.Empty, integers to 0 and the sync flag to False.
    ''' The dirty flag, edit mode and handle are not touched.
    ''' </summary>
    Public Sub Limpar()
        _cdCEST = String.Empty
        _cdNCMCapitulo = Nothing
        _cdNCMPosicao = Nothing
        _icSincronizado = Nothing
        _noCheckSum = Nothing

    End Sub

    Public Function FoiAtualizado() As Boolean

        Return Me._icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Uso interno da Controladora, não pode ser exposto, o contrato deve ser executado pela Controlador
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _consultar()

        ' Refuses to query only when the CEST is empty or Nothing and both chapter and
        ' position are not informed (0, as left by New or Limpar, or -1). Any one informed
        ' key lets the query run.
        If Me.CdCEST = String.Empty AndAlso Me.CdNCMCapitulo <= 0 AndAlso Me.CdNCMPosicao <= 0 Then
            Throw New Exception("Erro na consulta da NCMPosicaoCEST, não foi informado o código para pesquisa")
        End If

        Dim INCMPosicaoCESTDAL As INCMPosicaoCESTDAL = FabricaDeDados.FabricarNCMPosicaoCESTDAL
        Dim drDadosGerais As Common.DbDataReader = Nothing

        Try
            ' The DAL receives the CEST together with chapter and position. Which of them filter
            ' the search is decided there.
            drDadosGerais = INCMPosicaoCESTDAL._consultar(Me.BDados, Me.CdCEST, Me.CdNCMCapitulo, Me.CdNCMPosicao)

            ' Only the first row is read. If none is returned, the search values stay and the flag
            ' is still cleared.
            If drDadosGerais.Read Then
                ' A DBNull CEST becomes String.Empty, and the numeric and boolean columns become 0
                ' or False.
                If (drDadosGerais("Cd_CEST") IsNot DBNull.Value) Then Me.CdCEST = drDadosGerais("Cd_CEST") Else Me.CdCEST = String.Empty
                If (drDadosGerais("Cd_NCMCapitulo") IsNot DBNull.Value) Then Me.CdNCMCapitulo = drDadosGerais("Cd_NCMCapitulo") Else Me.CdNCMCapitulo = Nothing
                If (drDadosGerais("Cd_NCMPosicao") IsNot DBNull.Value) Then Me.CdNCMPosicao = drDadosGerais("Cd_NCMPosicao") Else Me.CdNCMPosicao = Nothing
                If (drDadosGerais("Ic_Sincronizado") IsNot DBNull.Value) Then Me.IcSincronizado = drDadosGerais("Ic_Sincronizado") Else Me.IcSincronizado = Nothing
                If (drDadosGerais("No_CheckSum") IsNot DBNull.Value) Then Me.NoCheckSum = drDadosGerais("No_CheckSum") Else Me.NoCheckSum = Nothing

            End If

            ' The setters mark the object dirty during the load, so the flag is reset last to
            ' report a freshly read object as unchanged.
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closed in every outcome once the DAL has returned a reader. If the DAL call throws,
            ' there is nothing to close.
            If drDadosGerais IsNot Nothing Then
                drDadosGerais.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Uso interno da Controladora, não pode ser exposto, o contrato deve ser executado pela Controlador
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _salvar()
        Try

            ' Incluir always inserts and Alterar always updates. Any other edit mode asks _existe
            ' with CEST, chapter and position, and updates when the row is stored or inserts when
            ' it is not.
            If Me.NoEdicaoObjeto = TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
                _alterar()
            Else
                If FabricaDeDados.FabricarNCMPosicaoCESTDAL._existe(Me.BDados, Me.CdCEST, Me.CdNCMCapitulo, Me.CdNCMPosicao) Then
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
    ''' Uso interno da Controladora, não pode ser exposto, o contrato deve ser executado pela Controlador
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _incluir() As Integer

        Try
            Dim INCMPosicaoCESTDAL As INCMPosicaoCESTDAL = FabricaDeDados.FabricarNCMPosicaoCESTDAL

            ' Runs before the insert, so a validation error stops the DAL call.
            _validar()

            INCMPosicaoCESTDAL._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Uso interno da Controladora, não pode ser exposto, o contrato deve ser executado pela Controlador
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _alterar()

        Try
            _validar()
            Dim INCMPosicaoCESTDAL As INCMPosicaoCESTDAL = FabricaDeDados.FabricarNCMPosicaoCESTDAL

            ' Example: this object has CEST A while the stored row for the same search has CEST B.
            ' The reloaded clone differs and the update is sent. Equal values skip the write.
            If _registroFoiAlterado() Then
                INCMPosicaoCESTDAL._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uso interno da Controladora, não pode ser exposto, o contrato deve ser executado pela Controlador
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _excluir()
        Try
            Dim INCMPosicaoCESTDAL As INCMPosicaoCESTDAL = FabricaDeDados.FabricarNCMPosicaoCESTDAL
            INCMPosicaoCESTDAL._excluir(Me.BDados, Me.CdCEST, Me.CdNCMCapitulo, Me.CdNCMPosicao)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Uso interno da Controladora, não pode ser exposto, o contrato deve ser executado pela Controlador
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone starts from this object's values and _consultar replaces them with the stored
        ' row. Without a stored row the two compare equal and no update follows.
        Dim objetoClone As NCMPosicaoCESTBO = Me._clonarObjeto()

        objetoClone._consultar()

        Return Not (Me._objetoEIgual(objetoClone))
    End Function

    Friend Function _clonarObjeto() As NCMPosicaoCESTBO
        Dim clone As New NCMPosicaoCESTBO(Me.BDados)

        With clone
            .CdCEST = Me.CdCEST
            .CdNCMCapitulo = Me.CdNCMCapitulo
            .CdNCMPosicao = Me.CdNCMPosicao
            ' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied. The dirty flag raised
            ' by these setters on the clone is cleared by its _consultar.
            .IcSincronizado = Me.IcSincronizado
        End With

        Return clone
    End Function

    Friend Function _objetoEIgual(ByVal NCMPosicaoCESTBO As NCMPosicaoCESTBO) As Boolean
        With NCMPosicaoCESTBO

            ' Compares CEST, chapter, position and sync flag in order and returns False at the
            ' first difference. For the CEST, Nothing and String.Empty count as equal.
            If Not (.CdCEST = Me.CdCEST) Then
                Return False
            End If
            If Not (.CdNCMCapitulo = Me.CdNCMCapitulo) Then
                Return False
            End If
            If Not (.CdNCMPosicao = Me.CdNCMPosicao) Then
                Return False
            End If
            If Not (.IcSincronizado = Me.IcSincronizado) Then
                Return False
            End If

            Return True
        End With
    End Function

    Private Function _consultarIdentificadorNCMPosicaoCEST(ByRef dal As INCMPosicaoCESTDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)

    End Function

    Private Sub _validar()

        Dim INCMPosicaoCESTDAL As INCMPosicaoCESTDAL = FabricaDeDados.FabricarNCMPosicaoCESTDAL
        Dim exValidacoes As New List(Of ExceptionValidacaoVO)
        Dim icErroEncontrado As Boolean = False

        ' While synchronising, no check runs.
        If IcSincronizando Then
            Return
        End If

        If icErroEncontrado Then
            ' The exception carries the exValidacoes list, with the position code in its message.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdNCMPosicao.ToString), Nothing, exValidacoes)
        End If
    End Sub

End Class
