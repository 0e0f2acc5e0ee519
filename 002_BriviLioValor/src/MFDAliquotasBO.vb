' Holds one MFDAliquotas record in memory and moves it to and from the database through an
' IMFDAliquotasDAL that FabricaDeDados builds anew for each operation, always passing the
' BancoDeDados given to the constructor or DefinirBDados. _consultar fills the properties from the
' row keyed by IDCodAliquota, including the NoCheckSum that _validar later compares with the
' stored value. _salvar picks insert or update from NoEdicaoObjeto, and an update is sent only
' when a fresh read of the same key differs in one of the five data fields.
Imports BriviLio.Valor.Comum.Enumerador
Public Class MFDAliquotasBO
    Private _conexao As Data.Common.DbConnection
    Private _aliquota As String
Private _iDCodAliquota As Integer
Private _indice As Byte
Private _tipo As Byte
Private _icSincronizado As Boolean
Private _noCheckSum As Integer
    ''' <summary>
    ''' Edit mode read by _salvar to choose insert or update, and by _validar, which runs the
    ''' checksum check only for Alteracao.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so no checksum comparison happens for either insert or
    ''' update.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag, raised by the data property setters only when a value really changes, cleared at
    ''' the end of _consultar and reported by FoiAtualizado.
    ''' </summary>
    Private _icFoiAtualizado As Boolean

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property Aliquota As String
        Get
            Return _aliquota
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so changing
            ' Nothing to an empty string leaves the dirty flag as it was.
            If (_aliquota <> value) Then
                _aliquota = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IDCodAliquota As Integer
        Get
            Return _iDCodAliquota
        End Get
        Set(value As Integer)
            If (_iDCodAliquota <> value) Then
                _iDCodAliquota = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property Indice As Byte
        Get
            Return _indice
        End Get
        Set(value As Byte)
            If (_indice <> value) Then
                _indice = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property Tipo As Byte
        Get
            Return _tipo
        End Get
        Set(value As Byte)
            If (_tipo <> value) Then
                _tipo = value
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

    ''' <summary>
    ''' Set without touching the dirty flag, and left out of _clonarObjeto and _objetoEIgual; it
    ''' only carries the value read by _consultar into the check in _validar.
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
    ''' Writes the fields directly, so the dirty flag is neither raised nor cleared; numbers become
    ''' 0 and Booleans False, while NoEdicaoObjeto and IcSincronizando keep their values.
    ''' </summary>
    Public Sub Limpar()
        _aliquota = String.Empty
        _iDCodAliquota = Nothing
        _indice = Nothing
        _tipo = Nothing
        _icSincronizado = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' An Integer compared with Nothing is compared with 0, so a key of 0 is rejected before
        ' the DAL is created.
        If IDCodAliquota = Nothing Then
            Throw New Exception("Erro na consulta da MFDAliquotas, não foi informado o código para pesquisa")
        End If
        Dim Dal As IMFDAliquotasDAL = FabricaDeDados.FabricarMFDAliquotasDAL()
        Dim reader As Data.Common.DbDataReader = Nothing

        Try
        reader = Dal._consultar(BDados, IDCodAliquota)

        ' Only the first row is read; with no row the properties keep their current values.
        If (reader.Read()) Then
                            ' DBNull becomes String.Empty, 0 or False, so after loading a null
                            ' column cannot be told apart from a stored empty string, 0 or False.
                            If (reader("Aliquota") IsNot DBNull.Value) Then
                Me.Aliquota = CStr(reader("Aliquota"))
            Else
                Me.Aliquota = String.Empty
            End If
                If (reader("IDCodAliquota") IsNot DBNull.Value) Then
                    Me.IDCodAliquota = CInt(reader("IDCodAliquota"))
                Else
                    Me.IDCodAliquota = Nothing
                End If
            If (reader("Indice") IsNot DBNull.Value) Then
                Me.Indice = CByte(reader("Indice"))
            Else
                Me.Indice = Nothing
            End If
            If (reader("Tipo") IsNot DBNull.Value) Then
                Me.Tipo = CByte(reader("Tipo"))
            Else
                Me.Tipo = Nothing
            End If

            If (reader("Ic_Sincronizado") IsNot DBNull.Value) Then
                Me.IcSincronizado = CBool(reader("Ic_Sincronizado"))
            Else
                Me.IcSincronizado = Nothing
            End If
            If (reader("No_CheckSum") IsNot DBNull.Value) Then
                Me.NoCheckSum = CInt(reader("No_CheckSum"))
            Else
                Me.NoCheckSum = Nothing
            End If
                            End If

        ' Cleared after the setters above, which may have raised it, so a freshly loaded object
        ' reports no pending change.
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
    ''' Inclusao always inserts and Alteracao always updates; any other mode asks the DAL whether
    ''' IDCodAliquota exists and updates or inserts accordingly.
    ''' </summary>
    Friend Sub _salvar()

        Try
            If (NoEdicaoObjeto = TipoEdicao.Inclusao) Then
                Call _incluir()

            ElseIf (NoEdicaoObjeto = TipoEdicao.Alteracao) Then
                Call _alterar()

            Else
Dim dal As IMFDAliquotasDAL = FabricaDeDados.FabricarMFDAliquotasDAL()

                ' On this path NoEdicaoObjeto is not Alteracao, so the validation inside _alterar
                ' skips the checksum comparison.
                If (dal._existe(BDados, IDCodAliquota)) Then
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

            Dim dal As IMFDAliquotasDAL = FabricaDeDados.FabricarMFDAliquotasDAL()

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

            Dim dal As IMFDAliquotasDAL = FabricaDeDados.FabricarMFDAliquotasDAL()

            ' Validation has already run, so a stale checksum throws even when no field differs.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If

                    Catch ex As Exception
            Throw ex

        End Try
    End Function

    Friend Sub _excluir()
        Try

            Dim dal As IMFDAliquotasDAL = FabricaDeDados.FabricarMFDAliquotasDAL()

            ' Deletes by IDCodAliquota alone, with no validation or checksum check.
            dal._excluir(BDados, IDCodAliquota)

    Catch ex As Exception
            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Copies this object, reloads the copy from the database by the same key and compares the two;
    ''' True means at least one compared field differs from the stored row. If the row is missing,
    ''' the copy keeps the copied values, compares equal, and no update is sent.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim voOld As MFDAliquotasBO

        voOld = Me._clonarObjeto()
        voOld._consultar()

        Return Not Me._objetoEIgual(voOld)
    End Function

    ''' <summary>
    ''' Copies the five data fields through the setters onto a new object that shares the same
    ''' BancoDeDados; NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As MFDAliquotasBO
        Dim dst As MFDAliquotasBO

        dst = New MFDAliquotasBO(BDados)

        With dst
            .Aliquota = Me.Aliquota
        .IDCodAliquota = Me.IDCodAliquota
        .Indice = Me.Indice
        .Tipo = Me.Tipo
        .IcSincronizado = Me.IcSincronizado
        End With

        Return dst
    End Function

    ''' <summary>
    ''' Returns False at the first differing field among Aliquota, IDCodAliquota, Indice, Tipo and
    ''' IcSincronizado, and True only when all five match.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal MFDAliquotasBO As MFDAliquotasBO) As Boolean
        With MFDAliquotasBO
            If (.Aliquota <> Me.Aliquota) Then
                Return False

            ElseIf (.IDCodAliquota <> Me.IDCodAliquota) Then
                Return False

            ElseIf (.Indice <> Me.Indice) Then
                Return False

            ElseIf (.Tipo <> Me.Tipo) Then
                Return False

            ElseIf (.IcSincronizado <> Me.IcSincronizado) Then
                Return False

            Else
                Return True
            End If
        End With
    End Function

    ''' <summary>
    ''' Only the database handle reaches the DAL, so the result does not depend on this object's
    ''' fields.
    ''' </summary>
    Private Function _consultarIdentificadorMFDAliquotas(ByRef dal As IMFDAliquotasDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()
        Dim dal As IMFDAliquotasDAL = FabricaDeDados.FabricarMFDAliquotasDAL()
        Dim exceptionValidacao As New List(Of ExceptionValidacaoVO)
        Dim icErrou As Boolean

        icErrou = False

        If (Me.IcSincronizando) Then
            Exit Sub
        End If

        If Me.NoEdicaoObjeto = TipoEdicao.Alteracao Then
                        
            Dim noCheckSum As Integer
noCheckSum = dal._obterNoCheckSum(Me.BDados, Me.IDCodAliquota)

            ' Example: loaded with NoCheckSum 7, if another save has moved the stored value to 8,
            ' the values differ and the update is refused until the record is read again.
            If (noCheckSum <> Me.NoCheckSum) Then
                exceptionValidacao.Add(New ExceptionValidacaoVO("CdMFDAliquotas", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErrou = True
            End If
        End If

        If icErrou Then
            ' The message names the key, so key 15 gives "Erro na validação da 15"; the details
            ' travel in the list passed to the exception.
            Dim Msg = String.Format("Erro na validação da {0}", IDCodAliquota.ToString())

            Throw New ErroValidacaoException(Msg, Nothing, exceptionValidacao)
        End If
    End Sub

End Class
