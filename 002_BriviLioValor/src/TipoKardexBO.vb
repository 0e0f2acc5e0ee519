' Loads, saves and deletes one TipoKardex record (code, description, sync flag, checksum), always
' through an ITipoKardexDAL taken from FabricaDeDados and the BancoDeDados handle given to the
' constructor or DefinirBDados. _consultar fills the object from the row keyed by CdTipoKardex and
' keeps that row's checksum. _salvar then inserts or updates according to NoEdicaoObjeto, or asks
' the DAL whether the row exists when the mode is neither. An update first checks the stored
' checksum against the loaded one, then is skipped when a fresh read shows the same code,
' description and sync flag. Property setters raise a change flag that FoiAtualizado reports and
' _consultar clears.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Public Class TipoKardexBO
#Region "Atributos"
    Private _conexao As Common.DbConnection
    Private _cdTipoKardex As Integer
    Private _dsTipoKardex As String
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Checksum copied from the row by _consultar; _validar compares it with the current database
    ''' value before an update, and unlike the data setters its setter never raises the change flag.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Decides the path in _salvar (incluir, alterar, or neither so that an existence check
    ''' chooses) and whether _validar performs the checksum comparison.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so saves made while synchronizing skip the checksum
    ''' check.
    ''' </summary>
    Private _icSincronizando As Boolean
#End Region

#Region "Construtor"
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Propriedades"    

    Public Property CdTipoKardex() As Integer
        Get
            Return _cdTipoKardex
        End Get
        Set(ByVal value As Integer)
            ' The flag is raised only on a real change: setting 5 over 5 leaves FoiAtualizado as
            ' it was; the description and sync flag setters follow the same rule.
            If Not _cdTipoKardex = value Then
                _cdTipoKardex = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsTipoKardex() As [String]
        Get
            Return _dsTipoKardex
        End Get
        Set(ByVal value As [String])
            If Not _dsTipoKardex = value Then
                _dsTipoKardex = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property
#End Region

#Region "Propriedades BDados"
    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

#Region "Metodos"

    ''' <summary>
    ''' Resets only the data fields; NoEdicaoObjeto, IcSincronizando, the database handle and the
    ''' change flag keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdTipoKardex = 0
        _dsTipoKardex = [String].Empty
        _icSincronizado = False
        ' Nothing assigned to an Integer gives 0.
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' Set by the key, description and sync flag setters and cleared at the end of _consultar, so
    ''' it reports changes made since the last load.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' A code of 0 means no code was given, so the lookup is refused before any database call.
        If Me.CdTipoKardex = 0 Then
            Throw New Exception("Erro na consulta da TipoKardex, não foi informado o código para pesquisa")
        End If
        Dim _dal As ITipoKardexDAL = FabricaDeDados.FabricarTipoKardexDAL()
        Dim _reader As DbDataReader = Nothing
        Try
            _reader = _dal._consultar(Me.BDados, Me.CdTipoKardex, "")
            ' Only the first row is used; when there is none, every field keeps its previous value
            ' and no error is raised.
            If _reader.Read() Then
                If Not _reader("Cd_TipoKardex") Is DBNull.Value Then
                    Me.CdTipoKardex = CInt(_reader("Cd_TipoKardex"))
                Else
                    Me.CdTipoKardex = 0
                End If

                If Not _reader("Ds_TipoKardex") Is DBNull.Value Then
                    Me.DsTipoKardex = CStr(_reader("Ds_TipoKardex"))
                Else
                    Me.DsTipoKardex = [String].Empty
                End If

                If Not _reader("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = CBool(_reader("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = False
                End If

                If Not _reader("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CInt(_reader("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If

            End If
            ' Cleared after loading because the setters above raised the flag while copying the
            ' database values.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on every exit, including exceptions from the DAL or from the conversions, so
            ' the reader is always closed once it was opened.
            If Not (_reader Is Nothing) Then
                _reader.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.incluir Then
                Me._incluir()
            Else
                If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.alterar Then
                    _alterar()
                Else
                    ' Mode is neither incluir nor alterar: the DAL's existence check on
                    ' CdTipoKardex picks update or insert, and in this branch _validar skips the
                    ' checksum because the mode is not alterar.
                    Dim _dal As ITipoKardexDAL = FabricaDeDados.FabricarTipoKardexDAL()
                    If _dal._existe(Me.BDados, Me.CdTipoKardex) Then
                        Me._alterar()
                    Else
                        Me._incluir()
                    End If
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try
            Dim _dal As ITipoKardexDAL = FabricaDeDados.FabricarTipoKardexDAL()

            ' A code of 0 asks the DAL for a new identifier before validation and insert, so the
            ' row is written with that key and the same key is returned.
            If Me.CdTipoKardex = 0 Then
                Me.CdTipoKardex = Me._consultarIdentificadorTipoKardex(_dal)
            End If

            ' Validar
            Me._validar()

            ' Incluir
            _dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
        Return Me.CdTipoKardex
    End Function


    Friend Function _alterar()
        Try
            ' Validar
            Me._validar()

            Dim _dal As ITipoKardexDAL = FabricaDeDados.FabricarTipoKardexDAL()
            ' Validation runs before this test, so a stale checksum fails even when nothing
            ' differs; after that the update is skipped when a fresh read matches the current
            ' values.
            If Not _registroFoiAlterado() Then
                Exit Function
            End If

            ' Alterar
            _dal._alterar(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return Me.CdTipoKardex
    End Function

    Friend Sub _excluir()
        Try
            Dim _dal As ITipoKardexDAL = FabricaDeDados.FabricarTipoKardexDAL()
            _dal._excluir(Me.BDados, Me.CdTipoKardex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone takes the current key, description and sync flag, then _consultar overwrites
        ' them with the stored row; if no row is found the clone keeps the copied values, compares
        ' equal, and the record counts as unchanged.
        Dim _TipoKardexBObj As TipoKardexBO = Me._clonarObjeto()
        _TipoKardexBObj._consultar()
        Return Not _objetoEIgual(_TipoKardexBObj)
    End Function

    Friend Function _clonarObjeto() As TipoKardexBO
        Dim _BDados As BancoDeDados = Me.BDados
        Dim _TipoKardexBObj As New TipoKardexBO(_BDados)
        With _TipoKardexBObj
            .CdTipoKardex = Me.CdTipoKardex
            .DsTipoKardex = Me.DsTipoKardex
            .IcSincronizado = Me.IcSincronizado
        End With
        Return _TipoKardexBObj
    End Function

    Friend Function _objetoEIgual(ByVal TipoKardexBObj As TipoKardexBO) As Boolean
        With TipoKardexBObj
            ' Only key, description and sync flag take part; checksum and edit mode are ignored.
            If Not .CdTipoKardex = Me.CdTipoKardex Then Return False
            If Not .DsTipoKardex = Me.DsTipoKardex Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorTipoKardex(ByRef dal As ITipoKardexDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()
        ' Em caso de alteração, verifica se o checksum ainda esta batendo
        Dim _dal As ITipoKardexDAL = FabricaDeDados.FabricarTipoKardexDAL()
        Dim _erros As New List(Of ExceptionValidacaoVO)
        Dim _icTemErros As Boolean = False
        ' Returns before any check while synchronizing, so nothing is thrown.
        If Me.IcSincronizando Then Exit Sub

        ' Valida se registro esta atualizado com o banco de dados
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.alterar Then
            Dim _noCheckSumBD As Integer = _dal._obterNoCheckSum(Me.BDados, Me.CdTipoKardex)
            ' Example: _consultar loaded checksum 17 and another save has since moved the database
            ' value to 18; the mismatch adds one error for CdTipoKardex, and the exception below
            ' carries the list.
            If Not (_noCheckSumBD = Me.NoCheckSum) Then
                _erros.Add(New ExceptionValidacaoVO("CdTipoKardex", "Esta alteração não é permitido pois o registro esta desatualizado '" & _
                                                                                                "Obtenha uma nova pesquisa antes de alteralo'"))
                _icTemErros = True
            End If
        End If
        If _icTemErros Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdTipoKardex.ToString), Nothing, _erros)
        End If
    End Sub
#End Region

End Class
