' Represents one release-key row and persists it through an IChaveLiberacaoDAL from
' FabricaDeDados, on the BancoDeDados it holds. Loading identifies the row by release date plus
' series number. The existence check, delete and checksum lookup pass NoSerie alone. Data setters
' raise a change flag that _consultar clears. _salvar chooses insert or update, and _validar
' enforces the required date and series plus, on update, a checksum match with the stored row.
' _alterar then writes only when a reloaded copy differs from this object.
Imports BriviLio.Valor.Comum
Imports System.Data.Common

Public Class ChaveLiberacaoBO
    Private _dsChaveLiberacao As String
    Private _dtLiberacao As Date
    Private _icSincronizado As Boolean
    Private _noSerie As String
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Change flag. It starts False, the four data setters set it when a value differs, _consultar
    ''' clears it, and FoiAtualizado returns it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = 0
    Private _idConexaoCarregada As Integer
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub
    Public Property DsChaveLiberacao() As String
        Get
            Return Me._dsChaveLiberacao
        End Get
        Set(ByVal value As String)
            If Me._dsChaveLiberacao <> value Then
                Me._dsChaveLiberacao = value
                Me._icFoiAtualizado = 1
            End If
        End Set
    End Property
    Public Property DtLiberacao() As Date
        Get
            Return Me._dtLiberacao
        End Get
        Set(ByVal value As Date)
            ' Date values are compared by value, so reassigning the same instant does not mark the
            ' object as changed.
            If Me._dtLiberacao <> value Then
                Me._dtLiberacao = value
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
    Public Property NoSerie() As String
        Get
            Return Me._noSerie
        End Get
        Set(ByVal value As String)
            If Me._noSerie <> value Then
                Me._noSerie = value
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
    ''' Nothing assigns the Date type's default value, which _consultar and _validar treat as no
    ''' date. The change flag and edit mode stay as they were.
    ''' </summary>
    Public Sub Limpar()
        Me._dsChaveLiberacao = String.Empty
        Me._dtLiberacao = Nothing
        Me._icSincronizado = 0
        Me._noSerie = String.Empty
        Me._noCheckSum = 0
    End Sub
    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub
    Friend Sub _consultar()
        ' Both parts are required. The default Date counts as missing, and a Nothing series
        ' compares equal to String.Empty, so it fails as well.
        If Me.DtLiberacao = Nothing OrElse Me.NoSerie = String.Empty Then Throw New Exception("Erro na consulta da ChaveLiberacao, não foi informado o código para pesquisa")
        Dim Dal As IChaveLiberacaoDAL = FabricaDeDados.FabricarChaveLiberacaoDAL()
        Dim Consulta As DbDataReader = Nothing
        Try
            Consulta = Dal._consultar(Me.BDados, Me.DtLiberacao, Me.NoSerie)
            ' Only the first row is read. A DBNull date becomes the default Date and other DBNull
            ' columns become empty text, False or 0. With no row, the current values are kept.
            If Consulta.Read Then
                If Not Consulta("Ds_ChaveLiberacao") Is DBNull.Value Then Me.DsChaveLiberacao = Consulta("Ds_ChaveLiberacao") Else Me.DsChaveLiberacao = String.Empty
                If Not Consulta("Dt_Liberacao") Is DBNull.Value Then Me.DtLiberacao = Consulta("Dt_Liberacao") Else Me.DtLiberacao = Nothing
                If Not Consulta("Ic_Sincronizado") Is DBNull.Value Then Me.IcSincronizado = Consulta("Ic_Sincronizado") Else Me.IcSincronizado = 0
                If Not Consulta("No_Serie") Is DBNull.Value Then Me.NoSerie = Consulta("No_Serie") Else Me.NoSerie = String.Empty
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
    ''' An explicit edit mode decides directly. Otherwise existence is tested by NoSerie only,
    ''' without the date.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim Dal As IChaveLiberacaoDAL = FabricaDeDados.FabricarChaveLiberacaoDAL()
                If Dal._existe(Me.BDados, Me.NoSerie) Then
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
            Dim Dal As IChaveLiberacaoDAL = FabricaDeDados.FabricarChaveLiberacaoDAL()
            _validar()
            Dal._incluir(Me.BDados, Me)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function
    Friend Function _alterar()
        Try
            _validar()
            Dim Dal As IChaveLiberacaoDAL = FabricaDeDados.FabricarChaveLiberacaoDAL()
            If _registroFoiAlterado() Then Dal._alterar(Me.BDados, Me)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function
    Friend Sub _excluir()
        Try
            Dim Dal As IChaveLiberacaoDAL = FabricaDeDados.FabricarChaveLiberacaoDAL()
            ' Deletion is keyed by NoSerie alone.
            Dal._excluir(Me.BDados, Me.NoSerie)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub
    Friend Function _registroFoiAlterado() As Boolean
        ' Copies the four data fields into a fresh object on the same BDados and reloads it by
        ' date and series. If no row matches, the copy stays equal to this object and no update is
        ' sent.
        Dim Registro As ChaveLiberacaoBO = _clonarObjeto()
        Registro._consultar()
        Return Not _objetoEIgual(Registro)
    End Function
    Friend Function _clonarObjeto() As ChaveLiberacaoBO
        Dim Retorno As New ChaveLiberacaoBO(Me.BDados)
        With Retorno
            .DsChaveLiberacao = Me.DsChaveLiberacao
            .DtLiberacao = Me.DtLiberacao
            .IcSincronizado = Me.IcSincronizado
            .NoSerie = Me.NoSerie
        End With
        Return Retorno
    End Function
    ''' <summary>
    ''' Returns False at the first differing field. The checksum, edit mode and synchronizing marker
    ''' are not compared.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ChaveLiberacaoBO As ChaveLiberacaoBO) As Boolean
        With ChaveLiberacaoBO
            If .DsChaveLiberacao <> Me.DsChaveLiberacao Then Return False
            If .DtLiberacao <> Me.DtLiberacao Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NoSerie <> Me.NoSerie Then Return False
        End With
        Return True
    End Function
    Private Function _consultarIdentificadorChaveLiberacao(ByRef dal As IChaveLiberacaoDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function
    Private Sub _validar()
        Dim Dal As IChaveLiberacaoDAL = FabricaDeDados.FabricarChaveLiberacaoDAL()
        Dim Erros As New List(Of ExceptionValidacaoVO)
        Dim Retorno As Integer
        Dim _icErro As Boolean = False
        ' Synchronizing objects leave before the checksum and required-field checks.
        If Me.IcSincronizando Then Exit Sub
        'Se o objeto estiver sendo alterado, valida se já houve alguma modificação na tabela em relação ao seu SELECT, para assim validar alguns campos antes de enviar ao banco de dados
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' The stored checksum is looked up by NoSerie. Example: loaded with NoCheckSum 5 and
            ' the database now returns 6, so the out-of-date error is recorded under DtLiberacao.
            Retorno = CInt(Dal._obterNoCheckSum(Me.BDados, Me.NoSerie))
            If Retorno <> Me.NoCheckSum Then
                Erros.Add(New ExceptionValidacaoVO("DtLiberacao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                _icErro = True
            End If
        End If
        ' Catches the default Date, whether it was left unset or came from a DBNull column.
        If Me.DtLiberacao = Nothing Then
            Erros.Add(New ExceptionValidacaoVO("DtLiberacao", "Obrigatório"))
            _icErro = True
        End If
        ' Nothing and empty text both fail, because VB compares them as equal.
        If Me.NoSerie = Nothing Then
            Erros.Add(New ExceptionValidacaoVO("NoSerie", "Obrigatório"))
            _icErro = True
        End If
        ' All collected errors are thrown together. The message includes DtLiberacao formatted
        ' with the current culture.
        If _icErro Then Throw New ErroValidacaoException(String.Format("Erro na validação da Chave Liberação {0}", Me.DtLiberacao.ToString), Nothing, Erros)
    End Sub
End Class
