' Holds one CEST record (code, description, sync flag, checksum) and moves it to and from the
' database through an ICESTDAL built by FabricaDeDados, on the BancoDeDados given at construction.
' Public data setters raise a change flag, and _consultar clears it after loading a row. _salvar
' picks insert or update from NoEdicaoObjeto, or else from whether the code already exists in the
' database. An update first reloads a copy from the database and writes only when the in-memory
' fields differ from it. Exceptions from the data layer are rethrown to the caller.
Imports BriviLio.Valor.Comum
Imports System.Data.Common

Public Class CESTBO
    Private _cdCEST As String
    Private _dsCEST As String
    Private _icSincronizado As Boolean
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Change flag. It starts False, because 0 converts to False. The CdCEST, DsCEST and
    ''' IcSincronizado setters set it only when the value really differs, _consultar resets it, and
    ''' FoiAtualizado reports it. NoCheckSum, NoEdicaoObjeto and IcSincronizando never touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = 0
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub
    Public Property CdCEST() As String
        Get
            Return Me._cdCEST
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and "" as equal, so assigning "" to a fresh
            ' object leaves the flag False.
            If Me._cdCEST <> value Then
                Me._cdCEST = value
                Me._icFoiAtualizado = 1
            End If
        End Set
    End Property
    Public Property DsCEST() As String
        Get
            Return Me._dsCEST
        End Get
        Set(ByVal value As String)
            If Me._dsCEST <> value Then
                Me._dsCEST = value
                Me._icFoiAtualizado = 1
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return Me._icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Me._icSincronizado <> value Then
                Me._icSincronizado = value
                Me._icFoiAtualizado = 1
            End If
        End Set
    End Property
    Public Property NoCheckSum() As Integer
        Get
            Return Me._noCheckSum
        End Get
        Set(ByVal value As Integer)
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
        Set(ByVal value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
    ''' <summary>
    ''' Writes the fields directly rather than through the setters. The change flag, NoEdicaoObjeto,
    ''' IcSincronizando and BDados therefore keep their values.
    ''' </summary>
    Public Sub Limpar()
        Me._cdCEST = String.Empty
        Me._dsCEST = String.Empty
        Me._icSincronizado = 0
        Me._noCheckSum = 0
    End Sub
    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub
    Friend Sub _consultar()
        ' CdCEST must be filled before loading. Nothing fails this test too, because VB compares
        ' it equal to String.Empty.
        If Me.CdCEST = String.Empty Then Throw New Exception("Erro na consulta da CEST, não foi informado o código para pesquisa")
        Dim Dal As ICESTDAL = FabricaDeDados.FabricarCESTDAL()
        Dim Consulta As DbDataReader = Nothing
        Try
            Consulta = Dal._consultar(Me.BDados, Me.CdCEST, "")
            ' Only the first row is read, and DBNull columns become empty text, False or 0. With
            ' no row, the fields keep their current values and the flag below is still cleared.
            If Consulta.Read Then
                If Not Consulta("Cd_CEST") Is DBNull.Value Then Me.CdCEST = Consulta("Cd_CEST") Else Me.CdCEST = String.Empty
                If Not Consulta("Ds_CEST") Is DBNull.Value Then Me.DsCEST = Consulta("Ds_CEST") Else Me.DsCEST = String.Empty
                If Not Consulta("Ic_Sincronizado") Is DBNull.Value Then Me.IcSincronizado = Consulta("Ic_Sincronizado") Else Me.IcSincronizado = 0
                If Not Consulta("No_CheckSum") Is DBNull.Value Then Me.NoCheckSum = Consulta("No_CheckSum") Else Me.NoCheckSum = 0
            End If
            ' Cleared after loading, because the setters above raised the flag while copying the
            ' row in.
            Me._icFoiAtualizado = 0
        Catch ex As Exception
            Throw ex
        Finally
            If Not Consulta Is Nothing Then Consulta.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Incluir inserts and Alterar updates directly. Any other edit mode asks the database whether
    ''' CdCEST exists: an existing code is updated, a new one is inserted.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim Dal As ICESTDAL = FabricaDeDados.FabricarCESTDAL()
                If Dal._existe(Me.BDados, Me.CdCEST) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub
    Friend Function _incluir() As Integer
        Try
            Dim Dal As ICESTDAL = FabricaDeDados.FabricarCESTDAL()
            _validar()
            Dal._incluir(Me.BDados, Me)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function
    Friend Function _alterar()
        Try
            _validar()
            Dim Dal As ICESTDAL = FabricaDeDados.FabricarCESTDAL()
            ' The update is sent only when the stored row differs from this object, so saving
            ' unchanged data costs one read and no write.
            If _registroFoiAlterado() Then Dal._alterar(Me.BDados, Me)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function
    Friend Sub _excluir()
        Try
            Dim Dal As ICESTDAL = FabricaDeDados.FabricarCESTDAL()
            Dal._excluir(Me.BDados, Me.CdCEST)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub
    Friend Function _registroFoiAlterado() As Boolean
        ' Copies the key and compared fields into a fresh object that shares BDados, then reloads
        ' that copy from the database and compares the two. NoCheckSum is neither copied nor
        ' compared. If the row is missing, the copy keeps the in-memory values and the result is
        ' False, so no update is sent.
        Dim Registro As CESTBO = _clonarObjeto()
        Registro._consultar()
        Return Not _objetoEIgual(Registro)
    End Function
    Friend Function _clonarObjeto() As CESTBO
        Dim Retorno As New CESTBO(Me.BDados)
        With Retorno
            .CdCEST = Me.CdCEST
            .DsCEST = Me.DsCEST
            .IcSincronizado = Me.IcSincronizado
        End With
        Return Retorno
    End Function
    Friend Function _objetoEIgual(ByVal CESTBO As CESTBO) As Boolean
        With CESTBO
            If .CdCEST <> Me.CdCEST Then Return False
            If .DsCEST <> Me.DsCEST Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
        End With
        Return True
    End Function
    Private Function _consultarIdentificadorCEST(ByRef dal As ICESTDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function
    Private Sub _validar()
        Dim Dal As ICESTDAL = FabricaDeDados.FabricarCESTDAL()
        Dim Erros As New List(Of ExceptionValidacaoVO)
        Dim _icErro As Boolean = False
        ' Objects marked as synchronizing leave before any check.
        If Me.IcSincronizando Then Exit Sub
        If _icErro Then Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdCEST), Nothing, Erros)
    End Sub
End Class
