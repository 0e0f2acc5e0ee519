' Holds one carrier-product record in memory and moves it to and from storage through an
' IProdutoTransportadorDAL from FabricaDeDados, using the BancoDeDados given at construction or
' through DefinirBDados. The setters of the six data properties raise a change flag only when the
' value differs, and _consultar fills the object by its code and then clears that flag. _salvar
' picks _incluir or _alterar from NoEdicaoObjeto, or asks the DAL whether the code exists when
' neither mode is set. _alterar writes only when a fresh copy read from storage differs, and
' _validar rejects an edit whose NoCheckSum no longer matches the stored one unless
' IcSincronizando is set.
Imports System.Data.Common
Imports System.Collections.Generic
Imports BriviLio.Valor.Comum

Public Class ProdutoTransportadorBO
    Private _conexao As DbConnection
    Private _cdProdutoTransportador As Integer
    Private _dsEan13 As String
    Private _dsNCM As String
    Private _nmProdutoTransportador As String
    Private _noTipo As Integer
    Private _dsTipo As String
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Set to True by the setters of the six data properties on a real change, and reset only at
    ''' the end of _consultar; the NoCheckSum, NoEdicaoObjeto and IcSincronizando setters and Limpar
    ''' leave it alone.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Public Property CdProdutoTransportador() As Integer
        Get
            Return Me._cdProdutoTransportador
        End Get
        Set(ByVal value As Integer)
            If Not Me._cdProdutoTransportador = value Then
                Me._cdProdutoTransportador = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsEan13() As String
        Get
            Return Me._dsEan13
        End Get
        Set(ByVal value As String)
            ' VB string equality treats Nothing and "" as equal, so assigning "" to a field that
            ' is still Nothing does not mark the object as changed.
            If Not Me._dsEan13 = value Then
                Me._dsEan13 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsNCM() As String
        Get
            Return Me._dsNCM
        End Get
        Set(ByVal value As String)
            If Not Me._dsNCM = value Then
                Me._dsNCM = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmProdutoTransportador() As String
        Get
            Return Me._nmProdutoTransportador
        End Get
        Set(ByVal value As String)
            If Not Me._nmProdutoTransportador = value Then
                Me._nmProdutoTransportador = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoTipo() As Integer
        Get
            Return Me._noTipo
        End Get
        Set(ByVal value As Integer)
            If Not Me._noTipo = value Then
                Me._noTipo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsTipo() As String
        Get
            Return Me._dsTipo
        End Get
        Set(ByVal value As String)
            If Not Me._dsTipo = value Then
                Me._dsTipo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' No change flag here: the checksum is only read back from storage and compared in _validar,
    ''' not treated as record data.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return Me._noCheckSum
        End Get
        Set(ByVal value As Integer)
            Me._noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Writes the fields directly, bypassing the setters, so the change flag, NoEdicaoObjeto,
    ''' IcSincronizando and BDados keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdProdutoTransportador = 0
        _dsEan13 = String.Empty
        _dsNCM = String.Empty
        _nmProdutoTransportador = String.Empty
        _noTipo = 0
        _dsTipo = String.Empty
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' The code is the only search key passed to the DAL, so zero is rejected before any reader
        ' is opened.
        If Me.CdProdutoTransportador = 0 Then
            Throw New Exception("Erro na consulta da ProdutoTransportador, não foi informado o código para pesquisa")
        End If

        Dim dal As IProdutoTransportadorDAL = FabricaDeDados.FabricarProdutoTransportadorDAL()
        Dim dr As DbDataReader = Nothing

        Try
            dr = dal._consultar(BDados, Me.CdProdutoTransportador, "", "", "", 0)

            ' When no row matches, every property keeps its previous value, yet the change flag is
            ' still cleared below.
            If (dr.Read()) Then
                ' Each assignment goes through its setter and may raise the change flag, which is
                ' why the flag is cleared once all columns are loaded.
                If (dr.Item("Cd_ProdutoTransportador") IsNot DBNull.Value) Then Me.CdProdutoTransportador = dr.Item("Cd_ProdutoTransportador") Else Me.CdProdutoTransportador = 0
                If (dr.Item("Ds_Ean13") IsNot DBNull.Value) Then Me.DsEan13 = dr.Item("Ds_Ean13") Else Me.DsEan13 = String.Empty
                If (dr.Item("Ds_NCM") IsNot DBNull.Value) Then Me.DsNCM = dr.Item("Ds_NCM") Else Me.DsNCM = String.Empty
                If (dr.Item("Nm_ProdutoTransportador") IsNot DBNull.Value) Then Me.NmProdutoTransportador = dr.Item("Nm_ProdutoTransportador") Else Me.NmProdutoTransportador = String.Empty
                If (dr.Item("No_Tipo") IsNot DBNull.Value) Then Me.NoTipo = dr.Item("No_Tipo") Else Me.NoTipo = 0
                If (dr.Item("Ds_Tipo") IsNot DBNull.Value) Then Me.DsTipo = dr.Item("Ds_Tipo") Else Me.DsTipo = String.Empty
                If (dr.Item("No_CheckSum") IsNot DBNull.Value) Then Me.NoCheckSum = dr.Item("No_CheckSum") Else Me.NoCheckSum = 0
            End If

            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on every path, including a failed Read or a failed column
            ' conversion.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                ' With no edit mode set, the stored record decides: an existing code is updated,
                ' an unknown one is inserted.
                Dim dal As IProdutoTransportadorDAL = FabricaDeDados.FabricarProdutoTransportadorDAL()
                If (dal._existe(BDados, Me.CdProdutoTransportador) = True) Then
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
            Dim dal As IProdutoTransportadorDAL = FabricaDeDados.FabricarProdutoTransportadorDAL()

            ' An Integer compared to Nothing is compared to 0, so a zero code is replaced by the
            ' next identifier from the DAL before validating and inserting.
            If (Me.CdProdutoTransportador = Nothing) Then Me.CdProdutoTransportador = _consultarIdentificadorProdutoTransportador(dal)

            _validar()
            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            _validar()
            Dim dal As IProdutoTransportadorDAL = FabricaDeDados.FabricarProdutoTransportadorDAL()
            ' Skips the write when the stored row already matches the six data fields, so
            ' re-saving an unchanged object issues no update.
            If (Me._registroFoiAlterado() = True) Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As IProdutoTransportadorDAL = FabricaDeDados.FabricarProdutoTransportadorDAL()
            dal._excluir(BDados, Me.CdProdutoTransportador)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Loads a clone by the same code, leaving this object's pending values untouched, then
    ''' compares it field by field; for example, a difference only in NoCheckSum returns False and
    ''' no update is written.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim bo As ProdutoTransportadorBO = Me._clonarObjeto()
        bo._consultar()

        Return Not Me._objetoEIgual(bo)
    End Function

    Friend Function _clonarObjeto() As ProdutoTransportadorBO
        ' The clone shares this object's BancoDeDados but copies neither NoCheckSum,
        ' NoEdicaoObjeto nor IcSincronizando.
        Dim ProdutoTransportadorBO As New ProdutoTransportadorBO(BDados)

        With ProdutoTransportadorBO
            .CdProdutoTransportador = Me.CdProdutoTransportador
            .DsEan13 = Me.DsEan13
            .DsNCM = Me.DsNCM
            .NmProdutoTransportador = Me.NmProdutoTransportador
            .NoTipo = Me.NoTipo
            .DsTipo = Me.DsTipo
        End With

        Return ProdutoTransportadorBO
    End Function

    Friend Function _objetoEIgual(ProdutoTransportadorBO As ProdutoTransportadorBO) As Boolean
        With ProdutoTransportadorBO
            ' Checks the same six fields the clone copies, returning False at the first
            ' difference; NoCheckSum is not compared.
            If .CdProdutoTransportador <> Me.CdProdutoTransportador Then Return False
            If .DsEan13 <> Me.DsEan13 Then Return False
            If .DsNCM <> Me.DsNCM Then Return False
            If .NmProdutoTransportador <> Me.NmProdutoTransportador Then Return False
            If .NoTipo <> Me.NoTipo Then Return False
            If .DsTipo <> Me.DsTipo Then Return False
        End With

        Return True
    End Function

    Private Function _consultarIdentificadorProdutoTransportador(ByRef dal As IProdutoTransportadorDAL) As Integer
        ' The identifier comes entirely from the DAL, through the same BancoDeDados as the insert
        ' that follows.
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim dal As IProdutoTransportadorDAL = FabricaDeDados.FabricarProdutoTransportadorDAL()
        Dim listaDeErros As New List(Of ExceptionValidacaoVO)()

        Dim icErroValidacao As Boolean = False
        Dim noCheckSumAtual As Integer

        ' While synchronizing, every check below is skipped, including the stale-record checksum.
        If (Me.IcSincronizando = True) Then
            Exit Sub
        End If

        ' The checksum is compared only when the mode is exactly Alterar; an update reached
        ' through _salvar's existence check, with no mode set, does not run it.
        If (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar) Then
            noCheckSumAtual = dal._obterNoCheckSum(BDados, Me.CdProdutoTransportador)
            ' NoCheckSum must equal the value stored now; for example, a stored 7 against a loaded
            ' 6 means another save happened since this object was read, and the edit is refused.
            If noCheckSumAtual <> Me.NoCheckSum Then
                listaDeErros.Add(New ExceptionValidacaoVO("CdProdutoTransportador", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErroValidacao = True
            End If
        End If

        ' Errors are collected into listaDeErros and thrown together as one ErroValidacaoException
        ' whose message carries the record's code.
        If (icErroValidacao = True) Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdProdutoTransportador.ToString()), Nothing, listaDeErros)
        End If
    End Sub

End Class
