' Holds one batch record of a CNAB240 file, identified by the file code, batch code and
' user-person code, and moves it between memory and storage through an ILoteArquivoCNAB240DAL
' obtained from FabricaDeDados. _consultar fills the properties from a data reader and then clears
' the change flag. _salvar routes to _incluir or _alterar by NoEdicaoObjeto or, failing that, by
' whether the key already exists. Before writing, _validar checks NoCheckSum against the stored
' checksum in edit mode, and _alterar skips the update when a freshly loaded clone matches every
' compared field. All calls use the BancoDeDados given to the constructor or to DefinirBDados.
Imports BriviLio.Valor.Comum


''' <summary>
''' Classe responsavel pela captura dos dados informados no ambiente de usuario
'''  
''' </summary>
Public Class LoteArquivoCNAB240BO


#Region "Declaracoes"

    Private _conexao As System.Data.Common.DbConnection
    Private _cdArquivoCNAB240 As Integer
    Private _cdLoteArquivoCNAB240 As Integer
    Private _cdPessoaUsuaria As Integer
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Minus one marks "no value" here, as set by Limpar and by _consultar when the column is null;
    ''' the other numeric fields use zero instead.
    ''' </summary>
    Private _noBDFezAtualizacao As Integer
    Private _noFormaLancamento As Integer
    Private _noIndicativoFormaDebito As Integer
    Private _noTipoServico As Integer
    ''' <summary>
    ''' Checksum loaded with the record; in edit mode _validar compares it with the stored value to
    ''' refuse changes made on an outdated copy.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Decides in _salvar whether to insert, update or first check for an existing row, and turns
    ''' on the checksum check in _validar.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' While True, _validar returns at once, so no validation runs.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Starts as False; each tracked property setter raises it on a real change, and a completed
    ''' _consultar lowers it again.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

#End Region

    ''' <summary>
    ''' Only code in the same assembly can create the object; the given BancoDeDados is kept for
    ''' every later DAL call.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region "Propriedades"

    ''' <summary>
    ''' Each setter in this pattern raises the change flag only when the new value differs, so
    ''' assigning the current value leaves FoiAtualizado as it was.
    ''' </summary>
    Public Property CdArquivoCNAB240() As Integer
        Get
            Return _cdArquivoCNAB240
        End Get
        Set(ByVal value As Integer)
            If Not _cdArquivoCNAB240.Equals(value) Then
                _cdArquivoCNAB240 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdLoteArquivoCNAB240() As Integer
        Get
            Return _cdLoteArquivoCNAB240
        End Get
        Set(ByVal value As Integer)
            If Not _cdLoteArquivoCNAB240.Equals(value) Then
                _cdLoteArquivoCNAB240 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If Not _cdPessoaUsuaria.Equals(value) Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Not _icSincronizado.Equals(value) Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBDFezAtualizacao() As Integer
        Get
            Return _noBDFezAtualizacao
        End Get
        Set(ByVal value As Integer)
            If Not _noBDFezAtualizacao.Equals(value) Then
                _noBDFezAtualizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoFormaLancamento() As Integer
        Get
            Return _noFormaLancamento
        End Get
        Set(ByVal value As Integer)
            If Not _noFormaLancamento.Equals(value) Then
                _noFormaLancamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoIndicativoFormaDebito() As Integer
        Get
            Return _noIndicativoFormaDebito
        End Get
        Set(ByVal value As Integer)
            If Not _noIndicativoFormaDebito.Equals(value) Then
                _noIndicativoFormaDebito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoServico() As Integer
        Get
            Return _noTipoServico
        End Get
        Set(ByVal value As Integer)
            If Not _noTipoServico.Equals(value) Then
                _noTipoServico = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the data properties, setting NoCheckSum, NoEdicaoObjeto or IcSincronizando never
    ''' marks the object as changed.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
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

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Writes the fields directly, so the change flag, NoEdicaoObjeto, IcSincronizando and BDados
    ''' keep their current values.
    ''' </summary>
    Public Sub Limpar()

        _cdArquivoCNAB240 = Nothing
        _cdLoteArquivoCNAB240 = Nothing
        _cdPessoaUsuaria = Nothing
        _icSincronizado = Nothing
        _noBDFezAtualizacao = -1
        _noFormaLancamento = Nothing
        _noIndicativoFormaDebito = Nothing
        _noTipoServico = Nothing
        _noCheckSum = Nothing

    End Sub

    ''' <summary>
    ''' Reports whether a tracked property changed since creation or since the last completed
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the BancoDeDados used by later queries and saves.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' Zero counts as not informed: with CdArquivoCNAB240 = 5, CdLoteArquivoCNAB240 = 0 and
        ' CdPessoaUsuaria = 3 the first condition fails and the exception is thrown; all three
        ' keys must be non-zero.
        If Not (Me.CdArquivoCNAB240 <> Nothing AndAlso Me.CdLoteArquivoCNAB240 <> Nothing) OrElse Me.CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da LoteArquivoCNAB240, não foi informado o código para pesquisa")
        End If
        Dim oDAL As ILoteArquivoCNAB240DAL
        Dim oResultado As System.Data.Common.DbDataReader = Nothing
        oDAL = FabricaDeDados.FabricarLoteArquivoCNAB240DAL
        Try
            oResultado = oDAL._consultar(Me.BDados, Me.CdArquivoCNAB240, Me.CdLoteArquivoCNAB240, Me.CdPessoaUsuaria)
            ' Only the first row is read; when no row comes back the properties keep the values
            ' they had, including the keys used for the search.
            If oResultado.Read Then
                ' Values are assigned through the property setters, which raise the change flag,
                ' so the flag is cleared only after all columns are copied.
                If Not oResultado("Cd_ArquivoCNAB240") Is System.DBNull.Value Then
                    Me.CdArquivoCNAB240 = CInt(oResultado("Cd_ArquivoCNAB240"))
                Else
                    Me.CdArquivoCNAB240 = Nothing
                End If
                If Not oResultado("Cd_LoteArquivoCNAB240") Is System.DBNull.Value Then
                    Me.CdLoteArquivoCNAB240 = CInt(oResultado("Cd_LoteArquivoCNAB240"))
                Else
                    Me.CdLoteArquivoCNAB240 = Nothing
                End If
                If Not oResultado("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                    Me.CdPessoaUsuaria = CInt(oResultado("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If Not oResultado("Ic_Sincronizado") Is System.DBNull.Value Then
                    Me.IcSincronizado = CBool(oResultado("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = Nothing
                End If
                If Not oResultado("No_BDFezAtualizacao") Is System.DBNull.Value Then
                    Me.NoBDFezAtualizacao = CInt(oResultado("No_BDFezAtualizacao"))
                Else
                    ' A null update column becomes -1, matching Limpar, while other null columns
                    ' become zero or False.
                    Me.NoBDFezAtualizacao = -1
                End If
                If Not oResultado("No_FormaLancamento") Is System.DBNull.Value Then
                    Me.NoFormaLancamento = CInt(oResultado("No_FormaLancamento"))
                Else
                    Me.NoFormaLancamento = Nothing
                End If
                If Not oResultado("No_IndicativoFormaDebito") Is System.DBNull.Value Then
                    Me.NoIndicativoFormaDebito = CInt(oResultado("No_IndicativoFormaDebito"))
                Else
                    Me.NoIndicativoFormaDebito = Nothing
                End If
                If Not oResultado("No_TipoServico") Is System.DBNull.Value Then
                    Me.NoTipoServico = CInt(oResultado("No_TipoServico"))
                Else
                    Me.NoTipoServico = Nothing
                End If
                If Not oResultado("No_CheckSum") Is System.DBNull.Value Then
                    Me.NoCheckSum = CInt(oResultado("No_CheckSum"))
                Else
                    Me.NoCheckSum = Nothing
                End If
            End If
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether reading and conversion succeed or fail.
            If Not oResultado Is Nothing Then
                oResultado.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Editar Then
                _alterar()
            Else
                ' With any other edit mode the choice comes from storage: an existing row with the
                ' three keys is updated, otherwise a new one is inserted; since NoEdicaoObjeto is
                ' not Editar here, _validar skips the checksum check.
                If FabricaDeDados.FabricarLoteArquivoCNAB240DAL._existe(Me.BDados, Me.CdArquivoCNAB240, Me.CdLoteArquivoCNAB240, Me.CdPessoaUsuaria) Then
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
            Dim oDAL As ILoteArquivoCNAB240DAL = FabricaDeDados.FabricarLoteArquivoCNAB240DAL

            ' A zero batch code means none was assigned, so a new identifier is requested from the
            ' DAL before validation and insert.
            If Me.CdLoteArquivoCNAB240 = Nothing Then
                Me.CdLoteArquivoCNAB240 = _consultarIdentificadorLoteArquivoCNAB240(oDAL)
            End If

            _validar()
            oDAL._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        ' Returns the batch code, either the one supplied or the one just obtained.
        Return Me.CdLoteArquivoCNAB240
    End Function

    Friend Function _alterar()
        Try
            Dim oDAL As ILoteArquivoCNAB240DAL
            ' Validation runs before the comparison, so a stale checksum raises an error even when
            ' nothing would be written.
            _validar()
            oDAL = FabricaDeDados.FabricarLoteArquivoCNAB240DAL
            ' When storage already matches, no update is sent; leaving here returns Nothing
            ' instead of the batch code, since the function has no declared return type.
            If Not _registroFoiAlterado() Then Exit Function
            oDAL._alterar(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return Me.CdLoteArquivoCNAB240
    End Function

    Friend Sub _excluir()
        Dim oDal As ILoteArquivoCNAB240DAL
        Try
            oDal = FabricaDeDados.FabricarLoteArquivoCNAB240DAL
            ' Deletes by the three keys only, with no validation or change check.
            oDal._excluir(Me.BDados, Me.CdArquivoCNAB240, Me.CdLoteArquivoCNAB240, Me.CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds a clone with the same keys, reloads it from storage and reports a change when any
    ''' compared field differs from this object.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim oBOClassificador As LoteArquivoCNAB240BO
        oBOClassificador = Me._clonarObjeto
        ' The reload replaces the clone's copied values with stored ones; if no row matches, the
        ' clone keeps the copied values and the result is "not changed".
        oBOClassificador._consultar()
        Return Not Me._objetoEIgual(oBOClassificador)
    End Function

    ''' <summary>
    ''' The copy shares this object's BancoDeDados and takes the key and data values, but not
    ''' NoCheckSum, NoEdicaoObjeto or IcSincronizando.
    ''' </summary>
    Friend Function _clonarObjeto() As LoteArquivoCNAB240BO
        Dim oLoteArquivoCNAB240BOAlterar As New LoteArquivoCNAB240BO(Me.BDados)
        With oLoteArquivoCNAB240BOAlterar
            .CdArquivoCNAB240 = Me.CdArquivoCNAB240
            .CdLoteArquivoCNAB240 = Me.CdLoteArquivoCNAB240
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcSincronizado = Me.IcSincronizado
            .NoBDFezAtualizacao = Me.NoBDFezAtualizacao
            .NoFormaLancamento = Me.NoFormaLancamento
            .NoIndicativoFormaDebito = Me.NoIndicativoFormaDebito
            .NoTipoServico = Me.NoTipoServico
        End With
        Return oLoteArquivoCNAB240BOAlterar
    End Function

    ''' <summary>
    ''' Compares the three keys plus IcSincronizado, NoFormaLancamento, NoIndicativoFormaDebito and
    ''' NoTipoServico; NoBDFezAtualizacao and NoCheckSum are left out, so a difference only there
    ''' counts as equal.
    ''' </summary>
    Friend Function _objetoEIgual(LoteArquivoCNAB240BO As LoteArquivoCNAB240BO) As Boolean
        Dim oLoteArquivoCNAB240 As LoteArquivoCNAB240BO
        oLoteArquivoCNAB240 = LoteArquivoCNAB240BO
        With oLoteArquivoCNAB240
            If Not .CdArquivoCNAB240 = Me.CdArquivoCNAB240 Then
                Return False
            End If
            If Not .CdLoteArquivoCNAB240 = Me.CdLoteArquivoCNAB240 Then
                Return False
            End If
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then
                Return False
            End If
            If Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            End If
            If Not .NoFormaLancamento = Me.NoFormaLancamento Then
                Return False
            End If
            If Not .NoIndicativoFormaDebito = Me.NoIndicativoFormaDebito Then
                Return False
            End If
            If Not .NoTipoServico = Me.NoTipoServico Then
                Return False
            End If

        End With
        Return True
    End Function

    ''' <summary>
    ''' Delegates to the DAL's identifier query on the current BancoDeDados.
    ''' </summary>
    Private Function _consultarIdentificadorLoteArquivoCNAB240(ByRef dal As ILoteArquivoCNAB240DAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()
        Dim oDal As ILoteArquivoCNAB240DAL = FabricaDeDados.FabricarLoteArquivoCNAB240DAL
        Dim oErros As New List(Of ExceptionValidacaoVO)
        Dim oExisteErro As Boolean = False
        Dim oNoCheckSum As Integer

        ' Objects being synchronized skip validation completely.
        If Me.IcSincronizando = True Then Exit Sub

        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Editar Then
            ' In edit mode the stored checksum for the same three keys must equal the one loaded
            ' with the record; for example a loaded NoCheckSum of 7 against a stored 8 is treated
            ' as an outdated record and the change is refused.
            oNoCheckSum = oDal._obterNoCheckSum(BDados, Me.CdArquivoCNAB240, Me.CdLoteArquivoCNAB240, Me.CdPessoaUsuaria)
            If Not oNoCheckSum = Me.NoCheckSum Then
                oErros.Add(New ExceptionValidacaoVO("CdLoteArquivoCNAB240", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                oExisteErro = True
            End If
        End If

        If oExisteErro Then
            ' All collected errors travel in one ErroValidacaoException whose message includes the
            ' batch code.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdLoteArquivoCNAB240.ToString), Nothing, oErros)
        End If

    End Sub

End Class
