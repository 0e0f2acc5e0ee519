' Holds one NBM group record in memory and moves it to and from the database through an
' IGrupoNBMDAL, which is fetched from FabricaDeDados for each operation. _consultar loads the row
' for CdGrupoNBM. _salvar routes to _incluir or _alterar, and both run _validar before writing.
' _alterar writes only when a copy reloaded from the database differs from this object. _validar
' refuses an update whose stored NoCheckSum no longer matches the one loaded, and a successful
' load clears the dirty flag.
Option Explicit On
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum.Tipos
Imports BriviLio.Valor.Comum.Tipos.Extensao

Partial Public Class GrupoNBMBO

    Private _cdGrupoNBM As Integer
    Private _icSincronizado As Boolean

    Private _nmGrupoNBM As String

    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag. Only the setters of the key, IcSincronizado and NmGrupoNBM set it, and only when
    ''' the value really changes. NoCheckSum, NoEdicaoObjeto and IcSincronizando leave it alone, and
    ''' _consultar resets it to False after filling the fields.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property CdGrupoNBM() As Integer
        Get
            Return _cdGrupoNBM
        End Get
        Set(ByVal value As Integer)
            If _cdGrupoNBM = value Then Exit Property
            _cdGrupoNBM = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado = value Then Exit Property
            _icSincronizado = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property NmGrupoNBM() As String
        Get
            Return _nmGrupoNBM
        End Get
        Set(ByVal value As String)
            If _nmGrupoNBM = value Then Exit Property
            _nmGrupoNBM = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Checksum read with the record. In Alterar mode _validar compares it with the value now
    ''' stored, so it must come from the latest _consultar.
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
    ''' Writes the backing fields directly, so the dirty flag, the edit mode and IcSincronizando
    ''' keep their values. The key becomes 0, which _consultar and _validar treat as not informed.
    ''' </summary>
    Public Sub Limpar()

        _cdGrupoNBM = Nothing

        _icSincronizado = Nothing

        _nmGrupoNBM = String.Empty

        _noCheckSum = Nothing

    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()

        ' CdGrupoNBM is an Integer, so comparing it with Nothing tests for 0, and a key of 0 can
        ' never be looked up.
        If CdGrupoNBM = Nothing Then _
        Throw New System.Exception("Erro na consulta da GrupoNBM, não foi informado o código para pesquisa")

        Dim dal As IGrupoNBMDAL
        dal = FabricaDeDados.FabricarGrupoNBMDAL

        Dim dr As System.Data.Common.DbDataReader = Nothing

        Try

            dr = dal._consultar(BDados, CdGrupoNBM)

            ' Only the first row is read. If the key matches no row, every field keeps its
            ' previous value and no error is raised.
            If dr.Read Then

                If Not dr("Cd_GrupoNBM") Is System.DBNull.Value Then
                    CdGrupoNBM = CType(dr("Cd_GrupoNBM"), Integer)
                Else
                    CdGrupoNBM = Nothing
                End If

                If Not dr("Ic_Sincronizado") Is System.DBNull.Value Then
                    IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                Else
                    IcSincronizado = Nothing
                End If

                If Not dr("Nm_GrupoNBM") Is System.DBNull.Value Then
                    NmGrupoNBM = CType(dr("Nm_GrupoNBM"), String)
                Else
                    NmGrupoNBM = String.Empty
                End If

                If Not dr("No_CheckSum") Is System.DBNull.Value Then
                    NoCheckSum = CType(dr("No_CheckSum"), Integer)
                Else
                    NoCheckSum = Nothing
                End If
            End If

            ' Must run after the assignments, because the setters above raise the flag whenever a
            ' loaded value differs from the previous one.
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

            ' Incluir and Alterar are taken at face value. Any other mode asks the DAL whether the
            ' key exists. On that path the checksum test in _validar does not run, because it
            ' needs Alterar mode.
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim dal As IGrupoNBMDAL
                dal = FabricaDeDados.FabricarGrupoNBMDAL()
                If dal._existe(BDados, CdGrupoNBM) Then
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

            Dim dal As IGrupoNBMDAL
            dal = FabricaDeDados.FabricarGrupoNBMDAL

            ' No key is generated here, so an insert with CdGrupoNBM = 0 fails validation unless
            ' IcSincronizando is set.
            _validar()

            dal._incluir(BDados, Me)

        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    Friend Function _alterar() As Object

        Try

            _validar()

            Dim dal As IGrupoNBMDAL
            dal = FabricaDeDados.FabricarGrupoNBMDAL

            ' The update is sent only when the stored copy differs in key, sync flag or name. A
            ' change to NoCheckSum alone is never written.
            If _registroFoiAlterado() = True Then dal._alterar(BDados, Me)

        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    Friend Sub _excluir()

        Try

            Dim dal As IGrupoNBMDAL
            dal = FabricaDeDados.FabricarGrupoNBMDAL

            dal._excluir(BDados, CdGrupoNBM)

        Catch ex As System.Exception
            Throw ex
        End Try

    End Sub

    Friend Function _registroFoiAlterado() As Boolean

        ' The clone carries the current key, so _consultar overwrites its fields with the stored
        ' row. If no row exists, the clone keeps this object's values and compares equal, so the
        ' result is False.
        Dim GrupoNBMBOOriginal As GrupoNBMBO = _clonarObjeto()
        GrupoNBMBOOriginal._consultar()

        Dim isModificado As Boolean = _objetoEIgual(GrupoNBMBOOriginal)

        Return (Not isModificado)

    End Function

    Friend Function _clonarObjeto() As GrupoNBMBO

        Dim ObjetoClonado As GrupoNBMBO
        ObjetoClonado = New GrupoNBMBO(Me.BDados)

        With ObjetoClonado
            .CdGrupoNBM = Me.CdGrupoNBM
            .IcSincronizado = Me.IcSincronizado
            .NmGrupoNBM = Me.NmGrupoNBM
        End With

        Return ObjetoClonado

    End Function

    Friend Function _objetoEIgual(GrupoNBMBO As GrupoNBMBO) As Boolean

        With GrupoNBMBO

            If .CdGrupoNBM <> Me.CdGrupoNBM Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NmGrupoNBM <> Me.NmGrupoNBM Then Return False

        End With

        Return True
    End Function

    Private Function _consultarIdentificadorGrupoNBM(ByRef dal As IGrupoNBMDAL) As Integer

        Return dal._consultarIdentificador(BDados)

    End Function

    Private Sub _validar()

        Dim dal As IGrupoNBMDAL
        dal = FabricaDeDados.FabricarGrupoNBMDAL

        Dim msgValidacao As System.Collections.Generic.List(Of ExceptionValidacaoVO)
        msgValidacao = New System.Collections.Generic.List(Of ExceptionValidacaoVO)

        Dim erro As Boolean = False

        ' While synchronising, every check is skipped, the checksum test included, and no
        ' exception is raised.
        If IcSincronizando Then Exit Sub

        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' Concurrency check: the checksum now stored must equal the one loaded with the
            ' record. For example, loaded 5 and stored 7 means another write happened in between,
            ' and the update is refused.
            Dim NoCheckSumTemp As Integer = dal._obterNoCheckSum(BDados, CdGrupoNBM)
            If (NoCheckSumTemp <> Me.NoCheckSum) Then
                msgValidacao.Add(New ExceptionValidacaoVO("CdGrupoNBM", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If

        If CdGrupoNBM = Nothing Then
            msgValidacao.Add(New ExceptionValidacaoVO("CdGrupoNBM", "Obrigatório"))
            erro = True
        End If

        ' Failed checks are collected first and thrown together. Alterar mode with a stale
        ' checksum and key 0 yields two entries.
        If erro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Grupo NBM {0}", CdGrupoNBM.ToString), Nothing, msgValidacao)
        End If

    End Sub

End Class
