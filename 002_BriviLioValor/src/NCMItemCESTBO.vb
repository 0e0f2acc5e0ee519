' Holds one row that links a CEST code to an NCM item key made of chapter, position, subposition
' and item, and moves it to and from the database through the INCMItemCESTDAL that FabricaDeDados
' builds on each call. The key and IcSincronizado setters raise a dirty flag only when the value
' really changes, and _consultar clears that flag after loading a row. _salvar chooses insert or
' update from NoEdicaoObjeto, and otherwise asks the DAL whether the full key exists. Updates
' validate first, then reload the stored row through a clone and write only when the compared
' fields differ.
Imports BriviLio.Valor.Comum.Utilidade
Imports System.Transactions
Imports BriviLio.Valor.Comum.Enumerador

Public Class NCMItemCESTBO
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Private _cdCEST As String
    Private _cdNCMCapitulo As Integer
    Private _cdNCMItem As Integer
    Private _cdNCMPosicao As Integer
    Private _cdNCMSubPosicao As Integer
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' The NoCheckSum setter never raises the dirty flag, and neither do the NoEdicaoObjeto and
    ''' IcSincronizando setters. The checksum is loaded from the database, but clone and comparison
    ''' do not use it.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' The same handle is passed to every DAL call and to each clone made by _clonarObjeto.
    ''' DefinirBDados can replace it later.
    ''' </summary>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Dirty flag: set by the key and IcSincronizado setters on a real change, and cleared only at
    ''' the end of _consultar. Limpar leaves it as it was.
    ''' </summary>
    Private _icFoiAtualizado As Boolean

    Public Property CdCEST As String
        Get
            Return _cdCEST
        End Get
        Set(ByVal value As String)
            ' VB string <> treats Nothing and String.Empty as equal, so switching between them
            ' does not mark the object dirty. The same rule applies in _objetoEIgual.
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

    Public Property CdNCMItem As Integer
        Get
            Return _cdNCMItem
        End Get
        Set(ByVal value As Integer)
            If _cdNCMItem <> value Then
                _cdNCMItem = value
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

    Public Property CdNCMSubPosicao As Integer
        Get
            Return _cdNCMSubPosicao
        End Get
        Set(ByVal value As Integer)
            If _cdNCMSubPosicao <> value Then
                _cdNCMSubPosicao = value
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
    ''' Writes the fields directly, so the dirty flag, edit mode, sync flag and database handle keep
    ''' their values. Integers return to 0 and the sync flag to False.
    ''' </summary>
    Public Sub Limpar()
        _cdCEST = String.Empty
        _cdNCMCapitulo = Nothing
        _cdNCMItem = Nothing
        _cdNCMPosicao = Nothing
        _cdNCMSubPosicao = Nothing
        _icSincronizado = Nothing
        _noCheckSum = Nothing

    End Sub

    Public Function FoiAtualizado() As Boolean

        Return Me._icFoiAtualizado
    End Function

    ''' <summary>
    ''' Only later calls are affected. Clones that already exist keep the handle they were given.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Uso interno da Controladora, não pode ser exposto, o contrato deve ser executado pela Controlador
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _consultar()

        ' Refuses to query only when every key is at 0 or below and the CEST is empty, with Nothing
        ' counting as empty. A single informed key is enough for the query to run.
        If Me.CdCEST = String.Empty AndAlso Me.CdNCMCapitulo <= 0 AndAlso Me.CdNCMItem <= 0 AndAlso Me.CdNCMPosicao <= 0 AndAlso Me.CdNCMSubPosicao <= 0 Then
            Throw New Exception("Erro na consulta da NCMItemCEST, não foi informado o código para pesquisa")
        End If

        Dim INCMItemCESTDAL As INCMItemCESTDAL = FabricaDeDados.FabricarNCMItemCESTDAL
        Dim drDadosGerais As Common.DbDataReader = Nothing

        Try
            ' The DAL receives all five keys. Which of them it filters on is decided there.
            drDadosGerais = INCMItemCESTDAL._consultar(Me.BDados, Me.CdCEST, Me.CdNCMCapitulo, Me.CdNCMItem, Me.CdNCMPosicao, Me.CdNCMSubPosicao)

            ' Only the first row is read. When no row comes back, the fields keep the values used
            ' for the search, and the dirty flag is still cleared below.
            If drDadosGerais.Read Then
                ' DBNull becomes String.Empty for the CEST and 0 or False for the other fields,
                ' because Nothing on a value type is its default.
                If (drDadosGerais("Cd_CEST") IsNot DBNull.Value) Then Me.CdCEST = drDadosGerais("Cd_CEST") Else Me.CdCEST = String.Empty
                If (drDadosGerais("Cd_NCMCapitulo") IsNot DBNull.Value) Then Me.CdNCMCapitulo = drDadosGerais("Cd_NCMCapitulo") Else Me.CdNCMCapitulo = Nothing
                If (drDadosGerais("Cd_NCMItem") IsNot DBNull.Value) Then Me.CdNCMItem = drDadosGerais("Cd_NCMItem") Else Me.CdNCMItem = Nothing
                If (drDadosGerais("Cd_NCMPosicao") IsNot DBNull.Value) Then Me.CdNCMPosicao = drDadosGerais("Cd_NCMPosicao") Else Me.CdNCMPosicao = Nothing
                If (drDadosGerais("Cd_NCMSubPosicao") IsNot DBNull.Value) Then Me.CdNCMSubPosicao = drDadosGerais("Cd_NCMSubPosicao") Else Me.CdNCMSubPosicao = Nothing
                If (drDadosGerais("Ic_Sincronizado") IsNot DBNull.Value) Then Me.IcSincronizado = drDadosGerais("Ic_Sincronizado") Else Me.IcSincronizado = Nothing
                If (drDadosGerais("No_CheckSum") IsNot DBNull.Value) Then Me.NoCheckSum = drDadosGerais("No_CheckSum") Else Me.NoCheckSum = Nothing

            End If

            ' Loading goes through the setters, which mark the object dirty. Clearing the flag
            ' after the load makes a freshly read object report FoiAtualizado as False.
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' If the DAL call throws, the reader is still Nothing and nothing is closed. Otherwise
            ' the reader is closed on success and on failure alike.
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

            ' Incluir always inserts and Alterar always updates. Any other value asks _existe with
            ' the five keys, so an object whose row is stored gets updated and one whose row is
            ' missing gets inserted.
            If Me.NoEdicaoObjeto = TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
                _alterar()
            Else
                If FabricaDeDados.FabricarNCMItemCESTDAL._existe(Me.BDados, Me.CdCEST, Me.CdNCMCapitulo, Me.CdNCMItem, Me.CdNCMPosicao, Me.CdNCMSubPosicao) Then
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
            Dim INCMItemCESTDAL As INCMItemCESTDAL = FabricaDeDados.FabricarNCMItemCESTDAL

            ' Validation runs before the DAL call, so a validation error stops the insert.
            _validar()

            INCMItemCESTDAL._incluir(Me.BDados, Me)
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
            Dim INCMItemCESTDAL As INCMItemCESTDAL = FabricaDeDados.FabricarNCMItemCESTDAL

            ' Example: Me has IcSincronizado True while the stored row has False. The clone loads
            ' False, the comparison fails and the update runs. If only NoCheckSum differs, nothing
            ' is written.
            If _registroFoiAlterado() Then
                INCMItemCESTDAL._alterar(Me.BDados, Me)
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
            Dim INCMItemCESTDAL As INCMItemCESTDAL = FabricaDeDados.FabricarNCMItemCESTDAL
            INCMItemCESTDAL._excluir(Me.BDados, Me.CdCEST, Me.CdNCMCapitulo, Me.CdNCMItem, Me.CdNCMPosicao, Me.CdNCMSubPosicao)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Uso interno da Controladora, não pode ser exposto, o contrato deve ser executado pela Controlador
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone starts with this object's keys and IcSincronizado, and _consultar overwrites
        ' them with the stored row. If no row is found, the clone keeps the copied values,
        ' compares equal, and no update follows.
        Dim objetoClone As NCMItemCESTBO = Me._clonarObjeto()

        objetoClone._consultar()

        Return Not (Me._objetoEIgual(objetoClone))
    End Function

    Friend Function _clonarObjeto() As NCMItemCESTBO
        Dim clone As New NCMItemCESTBO(Me.BDados)

        With clone
            .CdCEST = Me.CdCEST
            .CdNCMCapitulo = Me.CdNCMCapitulo
            .CdNCMItem = Me.CdNCMItem
            .CdNCMPosicao = Me.CdNCMPosicao
            .CdNCMSubPosicao = Me.CdNCMSubPosicao
            ' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied. The dirty flag these
            ' setters raise on the clone is cleared when _consultar loads it.
            .IcSincronizado = Me.IcSincronizado
        End With

        Return clone
    End Function

    ''' <summary>
    ''' Compares the five keys and IcSincronizado one by one and returns False at the first
    ''' mismatch. NoCheckSum is not compared.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal NCMItemCESTBO As NCMItemCESTBO) As Boolean
        With NCMItemCESTBO

            If Not (.CdCEST = Me.CdCEST) Then
                Return False
            End If
            If Not (.CdNCMCapitulo = Me.CdNCMCapitulo) Then
                Return False
            End If
            If Not (.CdNCMItem = Me.CdNCMItem) Then
                Return False
            End If
            If Not (.CdNCMPosicao = Me.CdNCMPosicao) Then
                Return False
            End If
            If Not (.CdNCMSubPosicao = Me.CdNCMSubPosicao) Then
                Return False
            End If
            If Not (.IcSincronizado = Me.IcSincronizado) Then
                Return False
            End If

            Return True
        End With
    End Function

    Private Function _consultarIdentificadorNCMItemCEST(ByRef dal As INCMItemCESTDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)

    End Function

    Private Sub _validar()

        Dim INCMItemCESTDAL As INCMItemCESTDAL = FabricaDeDados.FabricarNCMItemCESTDAL
        Dim exValidacoes As New List(Of ExceptionValidacaoVO)
        Dim icErroEncontrado As Boolean = False

        ' While IcSincronizando is True, the checks are skipped entirely, so synchronised data
        ' reaches the DAL without them.
        If IcSincronizando Then
            Return
        End If

        If icErroEncontrado Then
            ' The exception carries the collected exValidacoes list, and its message includes the
            ' item code.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdNCMItem.ToString), Nothing, exValidacoes)
        End If
    End Sub

End Class
