' Holds one product group record for the TEF domain, key and name only, and persists it through an
' IGrupoProdutoTefDAL obtained from FabricaDeDados on each call. _consultar fills the fields from
' the stored row and clears the dirty flag. _salvar routes to _incluir or _alterar by
' NoEdicaoObjeto, or by asking the DAL whether the key exists. _alterar writes only when a
' reloaded clone differs. _validar checks nothing except the stored checksum, and only in Alterar
' mode.
Option Explicit On
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum.Tipos
Imports BriviLio.Valor.Comum.Tipos.Extensao

Partial Public Class GrupoProdutoTefBO


    Private _conexao As System.Data.Common.DbConnection
    Private _cdGrupoProdutoTef As Integer
    Private _nmGrupoProdutoTef As String


    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag, raised only by a real change to the key or name and cleared at the end of
    ''' _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False


    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub


    Public Property CdGrupoProdutoTef() As Integer
        Get
            Return _cdGrupoProdutoTef
        End Get
        Set(ByVal value As Integer)
            If _cdGrupoProdutoTef = value Then Exit Property
            _cdGrupoProdutoTef = value
            _icFoiAtualizado = True
        End Set
    End Property


    Public Property NmGrupoProdutoTef() As String
        Get
            Return _nmGrupoProdutoTef
        End Get
        Set(ByVal value As String)
            If _nmGrupoProdutoTef = value Then Exit Property
            _nmGrupoProdutoTef = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Checksum loaded with the record. In Alterar mode _validar compares it with the stored value,
    ''' and setting it never raises the dirty flag.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Value As Integer)
            _noCheckSum = Value
        End Set
    End Property


    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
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


    ''' <summary>
    ''' Resets through the backing fields, so the dirty flag, edit mode and IcSincronizando keep
    ''' their values, and the key becomes 0.
    ''' </summary>
    Public Sub Limpar()

        _cdGrupoProdutoTef = Nothing

        _nmGrupoProdutoTef = String.Empty

        _noCheckSum = Nothing

    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub


    Friend Sub _consultar()

        ' Integer compared with Nothing means a test for 0, so key 0 cannot be loaded.
        If CdGrupoProdutoTef = Nothing Then _
        Throw New System.Exception("Erro na consulta da GrupoProdutoTef, não foi informado o código para pesquisa")

        Dim dal As IGrupoProdutoTefDAL
        dal = FabricaDeDados.FabricarGrupoProdutoTefDAL

        Dim dr As System.Data.Common.DbDataReader = Nothing

        Try

            dr = dal._consultar(BDados, CdGrupoProdutoTef)

            ' Only the first row is read. When no row matches, the fields keep their prior values
            ' and no error is raised.
            If dr.Read Then

                If Not dr("Cd_GrupoProdutoTef") Is System.DBNull.Value Then
                    CdGrupoProdutoTef = CType(dr("Cd_GrupoProdutoTef"), Integer)
                Else
                    CdGrupoProdutoTef = Nothing
                End If


                If Not dr("Nm_GrupoProdutoTef") Is System.DBNull.Value Then
                    NmGrupoProdutoTef = CType(dr("Nm_GrupoProdutoTef"), String)
                Else
                    NmGrupoProdutoTef = String.Empty
                End If

                ' A null checksum loads as 0.
                If Not dr("No_CheckSum") Is System.DBNull.Value Then
                    NoCheckSum = CType(dr("No_CheckSum"), Integer)
                Else
                    NoCheckSum = 0
                End If
            End If

            ' Must follow the assignments, since the key and name setters raise the flag whenever
            ' a loaded value differs.
            _icFoiAtualizado = False

        Catch ex As System.Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

    End Sub


    Friend Sub _salvar()

        Try

            ' Incluir and Alterar are obeyed directly. Any other mode asks the DAL whether
            ' CdGrupoProdutoTef exists, and in that case the checksum test is skipped because the
            ' mode is not Alterar.
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim dal As IGrupoProdutoTefDAL
                dal = FabricaDeDados.FabricarGrupoProdutoTefDAL()
                If dal._existe(BDados, CdGrupoProdutoTef) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If

        Catch ex As System.Exception
            Throw ex
        End Try

    End Sub


    Friend Function _incluir() As Integer

        Try

            Dim dal As IGrupoProdutoTefDAL
            dal = FabricaDeDados.FabricarGrupoProdutoTefDAL

            ' No key is generated, and validation does not require one, so the DAL receives
            ' whatever key is set, 0 included.
            _validar()

            dal._incluir(BDados, Me)

        Catch ex As System.Exception
            Throw ex
        End Try

    End Function


    Friend Function _alterar() As Object

        Try

            _validar()

            Dim dal As IGrupoProdutoTefDAL
            dal = FabricaDeDados.FabricarGrupoProdutoTefDAL

            ' With key 0, _registroFoiAlterado calls _consultar on the clone, which throws because
            ' no code was given.
            If _registroFoiAlterado() = True Then dal._alterar(BDados, Me)

        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    Friend Sub _excluir()

        Try

            Dim dal As IGrupoProdutoTefDAL
            dal = FabricaDeDados.FabricarGrupoProdutoTefDAL

            dal._excluir(BDados, CdGrupoProdutoTef)

        Catch ex As System.Exception
            Throw ex
        End Try

    End Sub

    Friend Function _registroFoiAlterado() As Boolean

        ' The clone shares the key, and _consultar replaces its key and name with the stored ones.
        ' A missing row leaves it equal, so no update is sent.
        Dim GrupoProdutoTefBOOriginal As GrupoProdutoTefBO = _clonarObjeto()
        GrupoProdutoTefBOOriginal._consultar()

        Dim isModificado As Boolean = _objetoEIgual(GrupoProdutoTefBOOriginal)

        Return (Not isModificado)

    End Function

    Friend Function _clonarObjeto() As GrupoProdutoTefBO

        Dim ObjetoClonado As GrupoProdutoTefBO
        ObjetoClonado = New GrupoProdutoTefBO(Me.BDados)

        With ObjetoClonado
            .CdGrupoProdutoTef = Me.CdGrupoProdutoTef

            .NmGrupoProdutoTef = Me.NmGrupoProdutoTef

        End With

        Return ObjetoClonado

    End Function

    Friend Function _objetoEIgual(GrupoProdutoTefBO As GrupoProdutoTefBO) As Boolean

        With GrupoProdutoTefBO

            ' Only the key and name are compared. A Nothing name equals an empty one under VB
            ' string comparison.
            If .CdGrupoProdutoTef <> Me.CdGrupoProdutoTef Then Return False

            If .NmGrupoProdutoTef <> Me.NmGrupoProdutoTef Then Return False

        End With

        Return True
    End Function


    Private Function _consultarIdentificadorGrupoProdutoTef(ByRef dal As IGrupoProdutoTefDAL) As Integer

        Return dal._consultarIdentificador(BDados)

    End Function

    Private Sub _validar()

        Dim dal As IGrupoProdutoTefDAL
        dal = FabricaDeDados.FabricarGrupoProdutoTefDAL

        Dim msgValidacao As System.Collections.Generic.List(Of ExceptionValidacaoVO)
        msgValidacao = New System.Collections.Generic.List(Of ExceptionValidacaoVO)

        Dim erro As Boolean = False

        ' While synchronising, validation returns at once and never throws.
        If IcSincronizando Then Exit Sub

        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' Concurrency check: the checksum stored now must equal the one loaded. For example,
            ' loaded 3 and stored 4 means the record changed since it was read, so the update is
            ' refused.
            Dim NoCheckSumTemp As Integer = dal._obterNoCheckSum(BDados, CdGrupoProdutoTef)
            If (NoCheckSumTemp <> Me.NoCheckSum) Then
                msgValidacao.Add(New ExceptionValidacaoVO("CdGrupoProdutoTef", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If

        ' The list holds at most one entry here, the stale-checksum message.
        If erro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdGrupoProdutoTef.ToString), Nothing, msgValidacao)
        End If

    End Sub

End Class
