' Holds one results-centre record keyed by CdCentroDeResultado and CdPessoaUsuaria and persists it
' through an ICentroDeResultadoDAL that FabricaDeDados creates for each operation. Setters flag a
' change only when the value differs, and _consultar clears the flag after loading. _salvar picks
' insert or update from NoEdicaoObjeto, probing for the key when neither is set. Updates pass
' validation, which covers a checksum check and required fields, and are sent only when a fresh
' read shows a compared field differs. Every DAL call receives the BancoDeDados supplied through
' the constructor or DefinirBDados.
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Enumerador

Public Class CentroDeResultadoBO

    Private _cdCentroDeResultado As Integer
    Private _cdPessoaUsuaria As Integer
    Private _icSincronizado As Boolean
    Private _nmCentroDeResultado As String
    ''' <summary>
    ''' Checksum from the last load; in Alterar mode _validar requires it to match the one stored
    ''' for the key.
    ''' </summary>
    Private _noCheckSum As Integer

    ''' <summary>
    ''' Edit mode read by _salvar and by _validar's checksum rule.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' When True, _validar exits before any rule, including the required-field checks.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by the data setters on a real change and reset only when _consultar finishes.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    Private _idConexaoCarregada As Integer

    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Public Property CdCentroDeResultado() As Integer
        Get
            Return _cdCentroDeResultado
        End Get
        Set(value As Integer)
            If _cdCentroDeResultado <> value Then
                _cdCentroDeResultado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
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

    Public Property NmCentroDeResultado() As String
        Get
            Return _nmCentroDeResultado
        End Get
        Set(value As String)
            If _nmCentroDeResultado <> value Then
                _nmCentroDeResultado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            ' This setter does not touch the dirty flag, so a new checksum alone is not reported
            ' by FoiAtualizado.
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get

    End Property

    ''' <summary>
    ''' Assigns the backing fields directly, so the dirty flag, edit mode and sync flag are left as
    ''' they were.
    ''' </summary>
    Public Sub Limpar()
        _cdCentroDeResultado = 0
        _cdPessoaUsuaria = 0
        _icSincronizado = False
        _nmCentroDeResultado = String.Empty
        _noCheckSum = False
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)

        _BDados = BDados

    End Sub

    ''' <summary>
    ''' Both key codes must be non-zero, otherwise this throws without querying. DBNull columns map
    ''' to 0, False or String.Empty. When no row comes back, the current values stay as they are and
    ''' the dirty flag is still reset.
    ''' </summary>
    Friend Sub _consultar()
        If CdCentroDeResultado = 0 OrElse CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da CentroDeResultado, não foi informado o código para pesquisa")
        End If

        Dim dal As ICentroDeResultadoDAL
        dal = FabricaDeDados.FabricarCentroDeResultadoDAL
        Dim dr As DbDataReader = Nothing

        Try
            dr = dal._consultar(Me.BDados, CdCentroDeResultado, CdPessoaUsuaria)
            If dr.Read Then
                If dr!Cd_CentroDeResultado IsNot DBNull.Value Then CdCentroDeResultado = dr!Cd_CentroDeResultado Else CdCentroDeResultado = 0
                If dr!Cd_PessoaUsuaria IsNot DBNull.Value Then CdPessoaUsuaria = dr!Cd_PessoaUsuaria Else CdPessoaUsuaria = 0
                If dr!Ic_Sincronizado IsNot DBNull.Value Then IcSincronizado = dr!Ic_Sincronizado Else IcSincronizado = False
                If dr!Nm_CentroDeResultado IsNot DBNull.Value Then NmCentroDeResultado = dr!Nm_CentroDeResultado Else NmCentroDeResultado = String.Empty
                If dr!No_CheckSum IsNot DBNull.Value Then NoCheckSum = dr!No_CheckSum Else NoCheckSum = 0

            End If
            ' Reset last, because copying the row through the setters may have raised it.
            _icFoiAtualizado = False
        Catch err As Exception
            Throw err
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' An explicit Incluir or Alterar decides directly. Otherwise the DAL's existence test decides,
    ''' and because the mode is then not Alterar, validation skips the checksum rule but still
    ''' applies the required fields.
    ''' </summary>
    Friend Sub _salvar()

        Try

            If Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                Dim dalCentroDeResultado As ICentroDeResultadoDAL
                dalCentroDeResultado = FabricaDeDados.FabricarCentroDeResultadoDAL()
                If dalCentroDeResultado._existe(Me.BDados, CdCentroDeResultado, CdPessoaUsuaria) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If

        Catch err As Exception
            Throw err
        End Try

    End Sub


    ''' <summary>
    ''' _validar throws before the DAL insert, so no incomplete row is sent when a required field is
    ''' 0 or empty.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try

            Dim dalCentroDeResultado As ICentroDeResultadoDAL
            dalCentroDeResultado = FabricaDeDados.FabricarCentroDeResultadoDAL()

            _validar()
            dalCentroDeResultado._incluir(Me.BDados, Me)

        Catch err As Exception
            Throw err
        End Try
    End Function

    ''' <summary>
    ''' Validation comes first, so a missing field or a stale checksum throws even when nothing
    ''' differs. The DAL update runs only if the fresh read disagrees.
    ''' </summary>
    Friend Function _alterar()

        Try

            _validar()

            Dim dalCentroDeResultado As ICentroDeResultadoDAL
            dalCentroDeResultado = FabricaDeDados.FabricarCentroDeResultadoDAL()

            If _registroFoiAlterado() Then
                dalCentroDeResultado._alterar(Me.BDados, Me)
            End If
        Catch err As Exception
            Throw err
        End Try
    End Function

    ''' <summary>
    ''' Deletion uses only the two key codes and runs no validation.
    ''' </summary>
    Friend Sub _excluir()

        Try
            Dim dalCentroDeResultado As ICentroDeResultadoDAL
            dalCentroDeResultado = FabricaDeDados.FabricarCentroDeResultadoDAL()
            dalCentroDeResultado._excluir(Me.BDados, CdCentroDeResultado, CdPessoaUsuaria)

        Catch err As Exception
            Throw err
        End Try
    End Sub

    ''' <summary>
    ''' Reloads a copy from the database and compares it with this object. For example, if
    ''' IcSincronizado is True here and False in the stored row, this returns True. If no row
    ''' exists, the copy keeps this object's values and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim centroDeResultado As CentroDeResultadoBO = Me._clonarObjeto
        centroDeResultado._consultar()

        Return Not Me._objetoEIgual(centroDeResultado)
    End Function
    ''' <summary>
    ''' Only the keys, flag and name are copied; NoCheckSum, edit mode and sync flag are left at
    ''' their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As CentroDeResultadoBO
        Dim centroDeResultado As New CentroDeResultadoBO(Me.BDados)
        With centroDeResultado
            .CdCentroDeResultado = Me.CdCentroDeResultado
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcSincronizado = Me.IcSincronizado
            .NmCentroDeResultado = Me.NmCentroDeResultado
        End With
        Return centroDeResultado
    End Function

    ''' <summary>
    ''' Compares the four copied fields and ignores NoCheckSum.
    ''' </summary>
    Friend Function _objetoEIgual(CentroDeResultadoBO As CentroDeResultadoBO) As Boolean
        With CentroDeResultadoBO
            If .CdCentroDeResultado <> Me.CdCentroDeResultado Then Return False
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NmCentroDeResultado <> Me.NmCentroDeResultado Then Return False
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorCentroDeResultado(ByRef dal As ICentroDeResultadoDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Every failing rule adds an entry to erros before the single throw at the end, so one
    ''' exception can report several fields. For example, a CdPessoaUsuaria of 0 with an empty name
    ''' gives two entries.
    ''' </summary>
    Private Sub _validar()

        Dim dal As ICentroDeResultadoDAL
        dal = FabricaDeDados.FabricarCentroDeResultadoDAL

        Dim erros As New List(Of ExceptionValidacaoVO)

        Dim temErro As Boolean = False

        If Me.IcSincronizando Then
            Exit Sub
        End If

        If Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterar Then
            If dal._obterNoCheckSum(Me.BDados, Me.CdCentroDeResultado, Me.CdPessoaUsuaria) <> Me.NoCheckSum Then
                erros.Add(New ExceptionValidacaoVO(NameOf(KardexBO.CdKardex), "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                temErro = True
            End If
        End If

        ' The required-field rules apply in every edit mode, unlike the checksum check above.
        If Me.CdPessoaUsuaria = 0 Then
            erros.Add(New ExceptionValidacaoVO(NameOf(Me.CdPessoaUsuaria), "Obrigatório"))
            temErro = True
        End If

        If Me.CdCentroDeResultado = 0 Then
            erros.Add(New ExceptionValidacaoVO(NameOf(Me.CdCentroDeResultado), "Obrigatório"))
            temErro = True
        End If

        ' A Nothing name also fails here, because VB's = string comparison treats Nothing as equal
        ' to String.Empty.
        If Me.NmCentroDeResultado = String.Empty Then
            erros.Add(New ExceptionValidacaoVO(NameOf(Me.NmCentroDeResultado), "Obrigatório"))
            temErro = True
        End If

        If temErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Kardex {0}", Me.CdCentroDeResultado.ToString), Nothing, erros)
        End If

    End Sub

End Class
