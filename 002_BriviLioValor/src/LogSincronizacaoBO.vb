' Holds one sync log record in memory and moves it to and from storage through the data-access
' object that FabricaDeDados builds, always passing the BancoDeDados given to the constructor or
' later to DefinirBDados. Most property setters raise a dirty flag only when the value really
' changes. _consultar reloads a row by IdSincronizacao and then clears that flag, so FoiAtualizado
' reports only edits made after the last load. _salvar picks insert or update from NoEdicaoObjeto
' and falls back to an existence check. Both paths run _validar first, and an update writes only
' when a freshly loaded clone differs from this object.
Imports BriviLio.Valor.Comum

Public Class LogSincronizacaoBO


#Region "Atributos"

    Private _dsChave As String
    Private _dsEvento As String
    Private _hrSincronizacao As DateTime
    Private _idSincronizacao As Integer
    Private _nmTabela As String
    Private _nmUsuarioDB As String
    Private _noBinaryChecksum As Integer
    Private _hrSincronizou As DateTime
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the branch taken in _salvar; _objetoEIgual does not compare it and Limpar does not
    ''' reset it.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns before any check runs.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag: the change-checking setters raise it, and only the end of _consultar clears it;
    ''' Limpar leaves it as it is.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False


#End Region

#Region "Propriedades"

    Public Property DsChave As String
        Get
            Return _dsChave
        End Get
        Set(value As String)
            ' VB string <> treats Nothing and an empty string as equal, so assigning String.Empty
            ' to a never-set field does not raise the flag. For example, if DsChave is "A",
            ' assigning "A" leaves the flag alone and assigning "B" sets it.
            If _dsChave <> value Then
                _dsChave = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsEvento As String
        Get
            Return _dsEvento
        End Get
        Set(value As String)
            If _dsEvento <> value Then
                _dsEvento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrSincronizacao As DateTime
        Get
            Return _hrSincronizacao
        End Get
        Set(value As DateTime)
            If _hrSincronizacao <> value Then
                _hrSincronizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdSincronizacao As Integer
        Get
            Return _idSincronizacao
        End Get
        Set(value As Integer)
            If _idSincronizacao <> value Then
                _idSincronizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmTabela As String
        Get
            Return _nmTabela
        End Get
        Set(value As String)
            If _nmTabela <> value Then
                _nmTabela = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmUsuarioDB As String
        Get
            Return _nmUsuarioDB
        End Get
        Set(value As String)
            If _nmUsuarioDB <> value Then
                _nmUsuarioDB = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBinaryChecksum As Integer
        Get
            Return _noBinaryChecksum
        End Get
        Set(value As Integer)
            If _noBinaryChecksum <> value Then
                _noBinaryChecksum = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrSincronizou As DateTime
        Get
            Return _hrSincronizou
        End Get
        Set(value As DateTime)
            If _hrSincronizou <> value Then
                _hrSincronizou = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the setters above, NoCheckSum, NoEdicaoObjeto and IcSincronizando store their value
    ''' without comparing it and never touch the dirty flag.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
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

#End Region

#Region "Construtores"

    ''' <summary>
    ''' Friend, so only code in this assembly creates instances; the BDados given here is used by
    ''' every data call until DefinirBDados replaces it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Writes the fields directly and bypasses the setters, so the dirty flag, NoEdicaoObjeto,
    ''' IcSincronizando and BDados keep their values; assigning Nothing to the Integer fields stores
    ''' 0.
    ''' </summary>
    Public Sub Limpar()
        _dsChave = String.Empty
        _dsEvento = String.Empty

        _hrSincronizacao = DateTime.MinValue
        _idSincronizacao = Nothing
        _nmTabela = String.Empty
        _nmUsuarioDB = String.Empty
        _noBinaryChecksum = Nothing
        _hrSincronizou = DateTime.MinValue
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    '''Utilizado para verificar se o objeto deve ser enviado as outras tabelas
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    '''<summary>
    '''Utilizado para definir outro banco de dados se for necessário
    '''</summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' Later DAL calls, and any clones made afterwards by _clonarObjeto, use the new value.
        _BDados = BDados
    End Sub

#End Region



#Region "M"

    Friend Sub _consultar()
        ' For an Integer, comparing with Nothing tests for 0, so an id of 0 counts as not given
        ' and the lookup is refused.
        If IdSincronizacao = Nothing Then
            Throw New Exception("Erro na consulta da LogSincronizacao, não foi informado o código para pesquisa")
        End If

        Dim DAL As ILogSincronizacaoDAL = FabricaDeDados.FabricarLogSincronizacaoDAL

        Dim Dr As Common.DbDataReader = Nothing

        Try
            With DAL
                ' Only IdSincronizacao is passed as a real filter; empty strings and
                ' DateTime.MinValue fill the other parameters. Only the first returned row is
                ' read.
                Dr = ._consultar(BDados, "", "", DateTime.MinValue, DateTime.MinValue, IdSincronizacao, "")

                ' If no row comes back, every property keeps its current value.
                If Dr.Read = True Then


                    ' Each column is assigned through its property, so loaded values raise the
                    ' dirty flag. A DBNull column becomes an empty string, DateTime.MinValue or 0.
                    If Dr.Item("Ds_Chave") IsNot DBNull.Value Then
                        DsChave = CStr(Dr.Item("Ds_Chave"))
                    Else
                        DsChave = String.Empty
                    End If

                    If Dr.Item("Ds_Evento") IsNot DBNull.Value Then
                        DsEvento = CStr(Dr.Item("Ds_Evento"))
                    Else
                        DsEvento = String.Empty
                    End If

                    If Dr.Item("Hr_Sincronizacao") IsNot DBNull.Value Then
                        HrSincronizacao = CDate(Dr.Item("Hr_Sincronizacao"))
                    Else
                        HrSincronizacao = DateTime.MinValue
                    End If

                    If Dr.Item("Id_Sincronizacao") IsNot DBNull.Value Then
                        IdSincronizacao = CInt(Dr.Item("Id_Sincronizacao"))
                    Else
                        IdSincronizacao = Nothing
                    End If

                    If Dr.Item("Nm_Tabela") IsNot DBNull.Value Then
                        NmTabela = CStr(Dr.Item("Nm_Tabela"))
                    Else
                        NmTabela = String.Empty
                    End If

                    If Dr.Item("Nm_UsuarioDB") IsNot DBNull.Value Then
                        NmUsuarioDB = CStr(Dr.Item("Nm_UsuarioDB"))
                    Else
                        NmUsuarioDB = String.Empty
                    End If

                    If Dr.Item("No_BinaryChecksum") IsNot DBNull.Value Then
                        NoBinaryChecksum = CInt(Dr.Item("No_BinaryChecksum"))
                    Else
                        NoBinaryChecksum = Nothing
                    End If

                    If Dr.Item("Hr_Sincronizou") IsNot DBNull.Value Then
                        HrSincronizou = CDate(Dr.Item("Hr_Sincronizou"))
                    Else
                        HrSincronizou = DateTime.MinValue
                    End If

                    If Dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        NoCheckSum = CInt(Dr.Item("No_CheckSum"))
                    Else
                        NoCheckSum = Nothing
                    End If

                End If
            End With

            ' Cleared after loading so the setter calls above are not counted as edits; this also
            ' happens when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether loading succeeded or threw.
            If Dr IsNot Nothing Then
                Dr.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' Example: if NoEdicaoObjeto is neither Incluir nor Alterar and IdSincronizacao is 42,
            ' _existe decides the branch. If row 42 is found the record is updated, otherwise it
            ' is inserted.
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                If FabricaDeDados.FabricarLogSincronizacaoDAL._existe(BDados, IdSincronizacao) = True Then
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

            Dim DAL As ILogSincronizacaoDAL = FabricaDeDados.FabricarLogSincronizacaoDAL

            ' Validation runs before the DAL call, so an object missing required fields reaches
            ' storage only while IcSincronizando is True.
            _validar()

            With DAL
                ._incluir(BDados, Me)
            End With

            ' Returns the id as this object holds it after the DAL call.
            Return IdSincronizacao

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' Validation comes before the comparison, so an invalid object throws even when
            ' nothing changed.
            _validar()

            Dim DAL As ILogSincronizacaoDAL = FabricaDeDados.FabricarLogSincronizacaoDAL


            'consulta o registro atualmente gravado no banco de dados
            If _registroFoiAlterado() = True Then

                ' Writes only when the stored row differs in one of the fields _objetoEIgual
                ' checks; a change only in NoCheckSum is never written by this path.
                With DAL
                    ._alterar(BDados, Me)
                End With

            Else
                'Não foi alterado nada, não faz nada
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try

            Dim DAL As ILogSincronizacaoDAL = FabricaDeDados.FabricarLogSincronizacaoDAL

            With DAL
                ' Deletes by IdSincronizacao alone, without running _validar.
                ._excluir(BDados, IdSincronizacao)
            End With

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        Dim objBanco As LogSincronizacaoBO

        ' The clone starts as a copy of this object and is then overwritten from storage. If no
        ' row is found, it keeps the copied values, compares equal, and _alterar writes nothing.
        objBanco = _clonarObjeto()
        objBanco._consultar()

        Return Not _objetoEIgual(objBanco)
    End Function

    Friend Function _clonarObjeto() As LogSincronizacaoBO
        ' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied, and the clone shares this
        ' object's BDados.
        Dim clone = New LogSincronizacaoBO(BDados)

        With clone
            .DsChave = Me.DsChave
            .DsEvento = Me.DsEvento
            .HrSincronizacao = Me.HrSincronizacao
            .IdSincronizacao = Me.IdSincronizacao
            .NmTabela = Me.NmTabela
            .NmUsuarioDB = Me.NmUsuarioDB
            .NoBinaryChecksum = Me.NoBinaryChecksum
            .HrSincronizou = Me.HrSincronizou
        End With
        Return clone
    End Function

    Friend Function _objetoEIgual(LogSincronizacaoBO As LogSincronizacaoBO) As Boolean
        ' Compares eight fields in order and returns False at the first difference; NoCheckSum,
        ' NoEdicaoObjeto and IcSincronizando are ignored. String fields use VB comparison, so
        ' Nothing equals an empty string here too.
        With LogSincronizacaoBO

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

            ElseIf .HrSincronizou <> Me.HrSincronizou Then
                Return False
            End If
        End With

        Return True
    End Function

#End Region


    ''' <summary>
    ''' Asks the DAL for an identifier using the current BDados and returns it unchanged.
    ''' </summary>
    Private Function _consultarIdentificadorLogSincronizacao(ByRef dal As ILogSincronizacaoDAL) As Integer
        With dal
            Return ._consultarIdentificador(BDados)
        End With
    End Function

    Private Sub _validar()
        Dim DAL As ILogSincronizacaoDAL = FabricaDeDados.FabricarLogSincronizacaoDAL
        Dim lista As New Generic.List(Of ExceptionValidacaoVO)

        Dim icExisteErro As Boolean = False

        If IcSincronizando = True Then
            Exit Sub
        End If

        ' Every required field is checked before throwing, so one exception lists all that are
        ' missing. An id of 0 counts as missing, and so does an empty or Nothing string.
        If IdSincronizacao = Nothing Then
            lista.Add(New ExceptionValidacaoVO("IdSincronizacao", "Obrigatório"))
            icExisteErro = True
        End If

        If NmTabela = String.Empty Then
            lista.Add(New ExceptionValidacaoVO("NmTabela", "Obrigatório"))
            icExisteErro = True
        End If

        If DsEvento = String.Empty Then
            lista.Add(New ExceptionValidacaoVO("DsEvento", "Obrigatório"))
            icExisteErro = True
        End If

        If DsChave = String.Empty Then
            lista.Add(New ExceptionValidacaoVO("DsChave", "Obrigatório"))
            icExisteErro = True
        End If

        If icExisteErro = True Then
            ' The message includes the id, which reads 0 when the id itself was the missing field.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", IdSincronizacao.ToString), Nothing, lista)
        End If
    End Sub

End Class
