' Holds one MensagemModuloSistema record (message, reply, completion flag, computer and module
' names) and reads or writes it through an IMensagemModuloSistemaDAL that FabricaDeDados builds
' anew for each operation. Unlike a keyed record, every DAL call here receives only the
' BancoDeDados, or fixed arguments, and never a field of this object. Which row is read, checked,
' updated or deleted is therefore decided inside the DAL. _consultar loads the row and its
' NoCheckSum, and _salvar chooses insert or update from NoEdicaoObjeto. An update is skipped when
' a fresh read shows no change.
Imports BriviLio.Valor.Comum.Enumerador
Public Class MensagemModuloSistemaBO
    Private _dsMensagem As String
Private _dsRespostaMensagem As String
Private _icConcluido As Boolean
Private _icSincronizado As Boolean
Private _nmComputador As String
Private _nmModuloSistema As String
Private _noCheckSum As Integer
    ''' <summary>
    ''' Edit mode that decides the branch in _salvar and enables the checksum comparison in _validar
    ''' only for Alteracao.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' When True, _validar returns before any check.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag raised by the data setters on a real change and cleared at the end of _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean
    Private _idConexaoCarregada As Integer

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property DsMensagem As String
        Get
            Return _dsMensagem
        End Get
        Set(value As String)
            ' Nothing and an empty string compare equal in VB, so switching between them does not
            ' mark the object as changed.
            If (_dsMensagem <> value) Then
                _dsMensagem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsRespostaMensagem As String
        Get
            Return _dsRespostaMensagem
        End Get
        Set(value As String)
            If (_dsRespostaMensagem <> value) Then
                _dsRespostaMensagem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcConcluido As Boolean
        Get
            Return _icConcluido
        End Get
        Set(value As Boolean)
            If (_icConcluido <> value) Then
                _icConcluido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If (_icSincronizado <> value) Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmComputador As String
        Get
            Return _nmComputador
        End Get
        Set(value As String)
            If (_nmComputador <> value) Then
                _nmComputador = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmModuloSistema As String
        Get
            Return _nmModuloSistema
        End Get
        Set(value As String)
            If (_nmModuloSistema <> value) Then
                _nmModuloSistema = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Does not raise the dirty flag and is neither cloned nor compared; it only holds the value
    ''' loaded by _consultar for the check in _validar.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Assigns fields directly, so the dirty flag is untouched; Booleans become False, the checksum
    ''' 0, and the text fields empty.
    ''' </summary>
    Public Sub Limpar()
        _dsMensagem = String.Empty
_dsRespostaMensagem = String.Empty
_icConcluido = Nothing
_nmComputador = String.Empty
_nmModuloSistema = String.Empty
_noCheckSum = Nothing
_icSincronizado = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' No field guards this read, because the arguments are always two empty strings and -1,
    ''' whatever this object holds.
    ''' </summary>
    Friend Sub _consultar()
        Dim dal As IMensagemModuloSistemaDAL = FabricaDeDados.FabricarMensagemModuloSistemaDAL()
        Dim reader As Data.Common.DbDataReader = Nothing

        Try
            reader = dal._consultar(BDados, "", "", -1)
            ' Only the first row counts; with none, the properties keep their current values.
            If (reader.Read()) Then
                If (reader("Ds_Mensagem") IsNot DBNull.Value) Then
                    Me.DsMensagem = CStr(reader("Ds_Mensagem"))
                Else
                    Me.DsMensagem = String.Empty
                End If
                If (reader("Ds_RespostaMensagem") IsNot DBNull.Value) Then
                    Me.DsRespostaMensagem = CStr(reader("Ds_RespostaMensagem"))
                Else
                    Me.DsRespostaMensagem = String.Empty
                End If
                ' A null completion flag becomes False, the same as a stored False.
                If (reader("Ic_Concluido") IsNot DBNull.Value) Then
                    Me.IcConcluido = CBool(reader("Ic_Concluido"))
                Else
                    Me.IcConcluido = Nothing
                End If
                If (reader("Nm_Computador") IsNot DBNull.Value) Then
                    Me.NmComputador = CStr(reader("Nm_Computador"))
                Else
                    Me.NmComputador = String.Empty
                End If
                If (reader("Nm_ModuloSistema") IsNot DBNull.Value) Then
                    Me.NmModuloSistema = CStr(reader("Nm_ModuloSistema"))
                Else
                    Me.NmModuloSistema = String.Empty
                End If
                If (reader("No_CheckSum") IsNot DBNull.Value) Then
                    Me.NoCheckSum = CInt(reader("No_CheckSum"))
                Else
                    Me.NoCheckSum = Nothing
                End If
            End If

            ' Cleared after the setters above, so a freshly loaded object reports no pending
            ' change.
            _icFoiAtualizado = False
       Catch ex As Exception
            Throw ex

        Finally
            If (reader IsNot Nothing) Then
                reader.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Inclusao inserts and Alteracao updates; any other mode updates when the DAL reports an
    ''' existing row and inserts otherwise.
    ''' </summary>
    Friend Sub _salvar()

        Try
            If (NoEdicaoObjeto = TipoEdicao.Inclusao) Then
                Call _incluir()

            ElseIf (NoEdicaoObjeto = TipoEdicao.Alteracao) Then
                Call _alterar()

            Else
                Dim dal As IMensagemModuloSistemaDAL = FabricaDeDados.FabricarMensagemModuloSistemaDAL()

                ' The existence check receives no field of this object, only the database handle.
                If (dal._existe(BDados)) Then
                    ' NoEdicaoObjeto is not Alteracao here, so the checksum comparison in _validar
                    ' is skipped on this path.
                    Call _alterar()

                Else
                    Call _incluir()
                End If
            End If

                Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Friend Function _incluir() As Integer
        Try

            Dim dal As IMensagemModuloSistemaDAL = FabricaDeDados.FabricarMensagemModuloSistemaDAL()

            ' Validation throws before the DAL insert when it fails.
            Call _validar()

            dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex

        End Try
    End Function
    Friend Function _alterar()
        Try

            Call _validar()

            Dim dal As IMensagemModuloSistemaDAL = FabricaDeDados.FabricarMensagemModuloSistemaDAL()

            ' Runs after validation, so a stale checksum throws even when nothing differs.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If

                    Catch ex As Exception
            Throw ex

        End Try
    End Function

    Friend Sub _excluir()
        Try

            Dim dal As IMensagemModuloSistemaDAL = FabricaDeDados.FabricarMensagemModuloSistemaDAL()

            ' Deletion passes only the database handle, with no validation.
            dal._excluir(BDados)

    Catch ex As Exception
            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' The copy's _consultar ignores the copied values and reloads by the fixed arguments, so the
    ''' comparison is against whichever row the DAL returns for them. When no row comes back, the
    ''' copy stays equal to this object and no update is sent.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim voOld As MensagemModuloSistemaBO

        voOld = Me._clonarObjeto()
        voOld._consultar()

        Return Not Me._objetoEIgual(voOld)
    End Function

    ''' <summary>
    ''' Copies the six data fields onto a new object sharing the same BancoDeDados; NoCheckSum,
    ''' NoEdicaoObjeto and IcSincronizando stay at their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As MensagemModuloSistemaBO
        Dim dst As MensagemModuloSistemaBO

        dst = New MensagemModuloSistemaBO(BDados)

        With dst
            .DsMensagem = Me.DsMensagem
        .DsRespostaMensagem = Me.DsRespostaMensagem
        .IcConcluido = Me.IcConcluido
        .NmComputador = Me.NmComputador
        .NmModuloSistema = Me.NmModuloSistema
        .IcSincronizado = Me.IcSincronizado
        End With

        Return dst
    End Function

    ''' <summary>
    ''' Returns False at the first of the six data fields that differs, True when all match;
    ''' NoCheckSum is not compared.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal MensagemModuloSistemaBO As MensagemModuloSistemaBO) As Boolean
        With MensagemModuloSistemaBO
            If (.DsMensagem <> Me.DsMensagem) Then
                Return False
            ElseIf (.DsRespostaMensagem <> Me.DsRespostaMensagem) Then
                Return False
            ElseIf (.IcConcluido <> Me.IcConcluido) Then
                Return False
            ElseIf (.NmComputador <> Me.NmComputador) Then
                Return False
            ElseIf (.NmModuloSistema <> Me.NmModuloSistema) Then
                Return False
            ElseIf (.IcSincronizado <> Me.IcSincronizado) Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

    ''' <summary>
    ''' Only the database handle is passed, so the result does not depend on this object's fields.
    ''' </summary>
    Private Function _consultarIdentificadorMensagemModuloSistema(ByRef dal As IMensagemModuloSistemaDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()
        Dim dal As IMensagemModuloSistemaDAL = FabricaDeDados.FabricarMensagemModuloSistemaDAL()
        Dim exceptionValidacao As New List(Of ExceptionValidacaoVO)
        Dim icErrou As Boolean

        icErrou = False

        If (Me.IcSincronizando) Then
            Exit Sub
        End If

        If Me.NoEdicaoObjeto = TipoEdicao.Alteracao Then
            Dim noCheckSum As Integer
            ' The stored checksum is fetched without any key from this object.
            noCheckSum = dal._obterNoCheckSum(Me.BDados)
            ' Example: if _consultar loaded 12 and the stored value is now 13, one validation
            ' entry is added and the save is refused.
            If (noCheckSum <> Me.NoCheckSum) Then
                exceptionValidacao.Add(New ExceptionValidacaoVO("CdMensagemModuloSistema", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErrou = True
            End If
        End If

        If icErrou Then
            ' With no placeholders, String.Format returns the text unchanged, so the message names
            ' no particular record.
            Dim Msg = String.Format("Erro na validação da Mensagem Modulo Sistema")

            Throw New ErroValidacaoException(Msg, Nothing, exceptionValidacao)
        End If
    End Sub
End Class
