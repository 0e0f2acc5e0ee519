''' <summary>
''' Holds one synchronization record keyed by IdSincronizacao and moves it to and from the database
''' through the DAL that FabricaDeDados creates. _consultar fills the properties from the matching
''' row and then clears the updated flag, which the setters raise whenever a value really changes.
''' _salvar picks insert or update from NoEdicaoObjeto. When neither mode is set, it asks the DAL
''' whether the key already exists. Both paths validate first, and an update is written only when a
''' copy reloaded from the database differs from this object. Every DAL call uses the BancoDeDados
''' in BDados, so the constructor or DefinirBDados must set it before any of these methods run.
''' </summary>
Public Class SincronizacaoBO

#Region "Atributos Privados"

    Private _dsChave As String
    Private _dsEvento As String
    Private _hrSincronizacao As DateTime
    Private _idSincronizacao As Integer
    Private _nmTabela As String
    Private _nmUsuarioDB As String
    Private _noBinaryChecksum As Integer
    Private _noCheckSum As Integer
#End Region

#Region "Atributos Públicos"

    ''' <summary>
    ''' Raised by the property setters when a new value differs from the current one and cleared at
    ''' the end of _consultar, so FoiAtualizado reports the edits made since the last load.
    ''' </summary>
    Private _icFoiAtualizado As Boolean
    ''' <summary>
    ''' Chooses the path _salvar takes: Incluindo inserts, Alterando updates, and any other value
    ''' lets _existe decide.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once and none of the required-field checks run.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' The connection passed to every DAL call made by this object and by the copies _clonarObjeto
    ''' creates.
    ''' </summary>
    Private _BDados As BancoDeDados

    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    Public Property DsChave() As String
        Get
            Return _dsChave
        End Get
        Set(ByVal value As String)
            ' The setters assign and raise the updated flag only when the value differs, so
            ' assigning the same value leaves FoiAtualizado unchanged. For strings, VB's <> treats
            ' Nothing and an empty string as equal.
            If Me._dsChave <> value Then
                Me._dsChave = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsEvento() As String
        Get
            Return _dsEvento
        End Get
        Set(ByVal value As String)
            If Me._dsEvento <> value Then
                Me._dsEvento = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrSincronizacao() As DateTime
        Get
            Return _hrSincronizacao
        End Get
        Set(ByVal value As DateTime)
            If Me._hrSincronizacao <> value Then
                Me._hrSincronizacao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdSincronizacao() As Integer
        Get
            Return _idSincronizacao
        End Get
        Set(ByVal value As Integer)
            If Me._idSincronizacao <> value Then
                Me._idSincronizacao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmTabela() As String
        Get
            Return _nmTabela
        End Get
        Set(ByVal value As String)
            If Me._nmTabela <> value Then
                Me._nmTabela = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmUsuarioDB() As String
        Get
            Return _nmUsuarioDB
        End Get
        Set(ByVal value As String)
            If Me._nmUsuarioDB <> value Then
                Me._nmUsuarioDB = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBinaryChecksum() As Integer
        Get
            Return _noBinaryChecksum
        End Get
        Set(ByVal value As Integer)
            If Me._noBinaryChecksum <> value Then
                Me._noBinaryChecksum = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Unlike the other data setters, this one neither compares nor raises the updated
            ' flag, so a change to NoCheckSum alone never shows in FoiAtualizado.
            Me._noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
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

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Writes the fields directly rather than through the setters. The updated flag,
    ''' NoEdicaoObjeto, IcSincronizando and BDados therefore keep their current values.
    ''' </summary>
    Public Sub Limpar()
        Me._dsChave = String.Empty
        Me._dsEvento = String.Empty
        Me._hrSincronizacao = DateTime.MinValue
        Me._idSincronizacao = 0
        Me._nmTabela = String.Empty
        Me._nmUsuarioDB = String.Empty
        Me._noBinaryChecksum = 0
        Me._noCheckSum = 0

    End Sub

    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    ''' <summary>
    ''' Later DAL calls use the new connection, and _clonarObjeto passes it on to the copies it
    ''' builds.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region "Métodos Internos"

    ''' <summary>
    ''' Reloads every data property from the row for IdSincronizacao. The DAL receives empty strings
    ''' and DateTime.MinValue for its other arguments, and the identifier is the only real value it
    ''' is given.
    ''' </summary>
    Friend Sub _consultar()
        ' Zero means no key was given, so the lookup fails before the database is touched.
        If Me.IdSincronizacao = 0 Then
            Throw New Exception("Erro na consulta da Sincronizacao, não foi informado o código para pesquisa")
        Else
            Dim sincronizacaoDAL As ISincronizacaoDAL
            Dim dr As Common.DbDataReader
            sincronizacaoDAL = FabricaDeDados.FabricarSincronizacaoDAL
            Try
                dr = sincronizacaoDAL._consultar(Me.BDados, "", "", DateTime.MinValue, DateTime.MinValue, Me.IdSincronizacao, "")
                ' Only the first row is read. If none comes back, the properties keep their
                ' earlier values, but the updated flag is still cleared below.
                If dr.Read Then
                    ' Each column maps DBNull to the value Limpar uses (an empty string,
                    ' DateTime.MinValue or 0), so a null column and a cleared object compare
                    ' equal.
                    If dr.Item("Ds_Chave") IsNot DBNull.Value Then
                        Me.DsChave = CStr(dr.Item("Ds_Chave"))
                    Else
                        Me.DsChave = String.Empty
                    End If
                    If dr.Item("Ds_Evento") IsNot DBNull.Value Then
                        Me.DsEvento = CStr(dr.Item("Ds_Evento"))
                    Else
                        Me.DsEvento = String.Empty
                    End If
                    If dr.Item("Hr_Sincronizacao") IsNot DBNull.Value Then
                        Me.HrSincronizacao = CDate(dr.Item("Hr_Sincronizacao"))
                    Else
                        Me.HrSincronizacao = Date.MinValue
                    End If
                    If dr.Item("Id_Sincronizacao") IsNot DBNull.Value Then
                        Me.IdSincronizacao = CInt(dr.Item("Id_Sincronizacao"))
                    Else
                        Me.IdSincronizacao = 0
                    End If
                    If dr.Item("Nm_Tabela") IsNot DBNull.Value Then
                        Me.NmTabela = CStr(dr.Item("Nm_Tabela"))
                    Else
                        Me.NmTabela = String.Empty
                    End If
                    If dr.Item("Nm_UsuarioDB") IsNot DBNull.Value Then
                        Me.NmUsuarioDB = CStr(dr.Item("Nm_UsuarioDB"))
                    Else
                        Me.NmUsuarioDB = String.Empty
                    End If
                    If dr.Item("No_BinaryChecksum") IsNot DBNull.Value Then
                        Me.NoBinaryChecksum = CInt(dr.Item("No_BinaryChecksum"))
                    Else
                        Me.NoBinaryChecksum = 0
                    End If
                    If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        Me.NoCheckSum = CInt(dr.Item("No_CheckSum"))
                    Else
                        Me.NoCheckSum = 0
                    End If

                End If
                ' Loading goes through the setters, which raise the flag. Clearing it here makes
                ' the freshly loaded state count as unchanged.
                Me._icFoiAtualizado = False
            Catch ex As Exception
                Throw ex
            Finally
                ' The reader is closed on success and on failure alike, so no open reader stays on
                ' the connection.
                If Not dr Is Nothing Then
                    dr.Close()
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' With no explicit mode, _existe on the current IdSincronizacao decides: an existing row is
    ''' updated and a missing one is inserted.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
                Me._alterar()
            Else
                Dim sincronizacaoDAL As ISincronizacaoDAL
                sincronizacaoDAL = FabricaDeDados.FabricarSincronizacaoDAL
                If sincronizacaoDAL._existe(Me.BDados, Me.IdSincronizacao) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Validates, passes the whole object to the DAL for insertion, and returns IdSincronizacao as
    ''' it stands after that call. Unless IcSincronizando is set, validation already requires the
    ''' identifier to be nonzero.
    ''' </summary>
    Friend Function _incluir() As Integer
        Dim sincronizacaoDAL As ISincronizacaoDAL
        Try
            sincronizacaoDAL = FabricaDeDados.FabricarSincronizacaoDAL
            Me._validar()
            sincronizacaoDAL._incluir(Me.BDados, Me)
            Return Me.IdSincronizacao

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Dim SincronizacaoDAL As ISincronizacaoDAL
        Try
            ' Validation runs before the database comparison, so an invalid object raises
            ' ErroValidacaoException even when it matches the stored row.
            Me._validar()
            SincronizacaoDAL = FabricaDeDados.FabricarSincronizacaoDAL
            ' The write is skipped when the stored row equals this object in every compared field.
            If Me._registroFoiAlterado Then SincronizacaoDAL._alterar(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Dim sincronizacaoDAL As ISincronizacaoDAL
        Try
            sincronizacaoDAL = FabricaDeDados.FabricarSincronizacaoDAL
            ' Deletes by IdSincronizacao alone, with no validation or existence check first.
            sincronizacaoDAL._excluir(Me.BDados, Me.IdSincronizacao)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds a copy with the same key, reloads that copy from the database and reports a change
    ''' when any compared field differs. Example: DsEvento is edited from "I" to "U" while the
    ''' stored row still holds "I". The reloaded copy holds "I", the comparison fails and True is
    ''' returned. If the key matches no row, the copy keeps the copied values and False is returned.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim SincronizacaoBOTemp As SincronizacaoBO
        SincronizacaoBOTemp = Me._clonarObjeto
        SincronizacaoBOTemp._consultar()
        Return Not Me._objetoEIgual(SincronizacaoBOTemp)
    End Function

    ''' <summary>
    ''' Copies the key and the seven compared fields into a new object on the same connection.
    ''' NoCheckSum is not copied, and these assignments raise the copy's own updated flag.
    ''' </summary>
    Friend Function _clonarObjeto() As SincronizacaoBO
        Dim SincronizacaoBOTemp As New SincronizacaoBO(Me.BDados)
        With SincronizacaoBOTemp
            .DsChave = Me.DsChave
            .DsEvento = Me.DsEvento
            .HrSincronizacao = Me.HrSincronizacao
            .IdSincronizacao = Me.IdSincronizacao
            .NmTabela = Me.NmTabela
            .NmUsuarioDB = Me.NmUsuarioDB
            .NoBinaryChecksum = Me.NoBinaryChecksum
        End With
        Return SincronizacaoBOTemp
    End Function

    ''' <summary>
    ''' Compares the same seven fields the clone copies and returns False at the first mismatch.
    ''' NoCheckSum is not compared, so a checksum difference alone counts as equal.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal SincronizacaoBO As SincronizacaoBO) As Boolean
        With SincronizacaoBO
            If .DsChave <> Me.DsChave Then
                Return False
            ElseIf .DsEvento <> Me.DsEvento Then
                Return False
            ElseIf .HrSincronizacao <> Me.HrSincronizacao Then
                Return False
            ElseIf .IdSincronizacao <> Me.IdSincronizacao Then
                Return False
            ElseIf .NmTabela <> Me.NmTabela Then
                Return False
            ElseIf .NmUsuarioDB <> Me.NmUsuarioDB Then
                Return False
            ElseIf .NoBinaryChecksum <> Me.NoBinaryChecksum Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

#End Region

#Region "Métodos Privados"


    Private Function _consultarIdentificadorSincronizacao(ByRef dal As ISincronizacaoDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Gathers every missing required field before throwing, so the caller gets a single
    ''' ErroValidacaoException that lists all of them, not only the first.
    ''' </summary>
    Private Sub _validar()
        Dim sincronizacaoDAL As ISincronizacaoDAL = FabricaDeDados.FabricarSincronizacaoDAL
        Dim exceptionValidacao As New List(Of ExceptionValidacaoVO)
        Dim erroValidacao As Boolean = False
        ' During synchronization every check is bypassed, so rows with a zero identifier or empty
        ' text can reach the DAL.
        If Me.IcSincronizando Then
            Exit Sub
        End If
        ' Zero is the unset identifier. The caller must assign the key before an insert or an
        ' update.
        If Me.IdSincronizacao = 0 Then
            exceptionValidacao.Add(New ExceptionValidacaoVO("IdSincronizacao", "Obrigatório"))
            erroValidacao = True
        End If
        If Me.NmTabela = String.Empty Then
            exceptionValidacao.Add(New ExceptionValidacaoVO("NmTabela", "Obrigatório"))
            erroValidacao = True
        End If
        If Me.DsEvento = String.Empty Then
            exceptionValidacao.Add(New ExceptionValidacaoVO("DsEvento", "Obrigatório"))
            erroValidacao = True
        End If
        If Me.DsChave = String.Empty Then
            exceptionValidacao.Add(New ExceptionValidacaoVO("DsChave", "Obrigatório"))
            erroValidacao = True
        End If
        If erroValidacao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdSincronizacao.ToString), Nothing, exceptionValidacao)
        End If
    End Sub

#End Region

End Class
