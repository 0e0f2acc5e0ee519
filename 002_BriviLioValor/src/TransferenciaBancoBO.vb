' Holds one bank transfer record in memory and moves it to and from storage through an
' ITransferenciaBancoDAL, which each method obtains from FabricaDeDados when it runs. The record
' is identified by the pair CdPessoaUsuaria and CdTransferenciaBanco. _consultar fills the object
' from the first row the DAL returns for that pair. _salvar chooses between _incluir and _alterar
' using NoEdicaoObjeto, or by asking whether the key already exists, and _excluir deletes by the
' key. Both write paths run _validar first, which collects every missing required field and any
' checksum mismatch into one ErroValidacaoException. Property setters raise a dirty flag only when
' a value really changes, and a finished _consultar lowers it again.
Imports BriviLio.Valor.Comum


Public Class TransferenciaBancoBO

#Region "Atributos"


    Private _cdPessoaUsuaria As Integer
    Private _cdTransferenciaBanco As Integer
    Private _dtTransferenciaBanco As Date
    Private _icSincronizado As Boolean
    Private _noLanCcBancariaDestino As Integer
    Private _noLanCcBancariaOrigem As Integer
    Private _vlLancamento As Decimal
    Private _dsHistorico As String
    Private _icConciliadoOrigem As Boolean
    Private _icConciliadoDestino As Boolean
    Private _cdBancoOrigem As Integer
    Private _cdAgenciaOrigem As Integer
    Private _cdContaOrigem As String
    Private _cdBancoDestino As Integer
    Private _cdAgenciaDestino As Integer
    Private _cdContaDestino As String
    ''' <summary>
    ''' Version stamp loaded by _consultar. Before an update, _validar compares it with the stored
    ''' value, so it must come from a recent load. Setting it never marks the object as changed.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the write path in _salvar and turns on the checksum check in _validar. Any value
    ''' other than Incluindo or Alterando makes _salvar ask the DAL whether the key exists.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once and skips both the checksum check and the required-field
    ''' checks.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag. Any property setter whose value differs from the current one raises it, and only
    ''' the end of _consultar lowers it. Limpar writes the fields directly and leaves it untouched.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer

#End Region

    ''' <summary>
    ''' Friend, so instances are created inside this assembly with the database context they pass to
    ''' every DAL call.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region "Publico"
    ''' <summary>
    ''' Every data property follows this pattern: the setter compares before assigning. Writing the
    ''' same value back, for example 7 over 7, leaves the dirty flag as it was.
    ''' </summary>
    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTransferenciaBanco As Integer
        Get
            Return _cdTransferenciaBanco
        End Get
        Set(value As Integer)
            If Not _cdTransferenciaBanco = value Then
                _cdTransferenciaBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtTransferenciaBanco As Date
        Get
            Return _dtTransferenciaBanco
        End Get
        Set(value As Date)
            If _dtTransferenciaBanco <> value Then
                _dtTransferenciaBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoLanCcBancariaDestino As Integer
        Get
            Return _noLanCcBancariaDestino
        End Get
        Set(value As Integer)
            If Not _noLanCcBancariaDestino = value Then
                _noLanCcBancariaDestino = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoLanCcBancariaOrigem As Integer
        Get
            Return _noLanCcBancariaOrigem
        End Get
        Set(value As Integer)
            If Not _noLanCcBancariaOrigem = value Then
                _noLanCcBancariaOrigem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlLancamento As Decimal
        Get
            Return _vlLancamento
        End Get
        Set(value As Decimal)
            If _vlLancamento <> value Then
                _vlLancamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsHistorico As String
        Get
            Return _dsHistorico
        End Get
        Set(value As String)
            If Not _dsHistorico = value Then
                _dsHistorico = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcConciliadoOrigem As Boolean
        Get
            Return _icConciliadoOrigem
        End Get
        Set(value As Boolean)
            If Not _icConciliadoOrigem = value Then
                _icConciliadoOrigem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcConciliadoDestino As Boolean
        Get
            Return _icConciliadoDestino
        End Get
        Set(value As Boolean)
            If Not _icConciliadoDestino = value Then
                _icConciliadoDestino = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdBancoOrigem As Integer
        Get
            Return _cdBancoOrigem
        End Get
        Set(value As Integer)
            If Not _cdBancoOrigem = value Then
                _cdBancoOrigem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdAgenciaOrigem As Integer
        Get
            Return _cdAgenciaOrigem
        End Get
        Set(value As Integer)
            If Not _cdAgenciaOrigem = value Then
                _cdAgenciaOrigem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdContaOrigem As String
        Get
            Return _cdContaOrigem
        End Get
        Set(value As String)
            If _cdContaOrigem <> value Then
                _cdContaOrigem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdBancoDestino As Integer
        Get
            Return _cdBancoDestino
        End Get
        Set(value As Integer)
            If Not _cdBancoDestino = value Then
                _cdBancoDestino = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdAgenciaDestino As Integer
        Get
            Return _cdAgenciaDestino
        End Get
        Set(value As Integer)
            If Not _cdAgenciaDestino = value Then
                _cdAgenciaDestino = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdContaDestino As String
        Get
            Return _cdContaDestino
        End Get
        Set(value As String)
            If _cdContaDestino <> value Then
                _cdContaDestino = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the data properties above, this setter and the two after it do not raise the dirty
    ''' flag. Loading or changing the checksum, the edit mode or the sync state alone never makes
    ''' FoiAtualizado return True.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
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
    ''' Resets the record fields to their defaults by writing the backing fields. The dirty flag,
    ''' edit mode, sync state and database context therefore keep their current values. Strings
    ''' become String.Empty rather than Nothing.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = Nothing
        _cdTransferenciaBanco = Nothing
        _dtTransferenciaBanco = Nothing
        _icSincronizado = Nothing
        _noLanCcBancariaDestino = Nothing
        _noLanCcBancariaOrigem = Nothing
        _vlLancamento = Nothing
        _dsHistorico = String.Empty
        _icConciliadoOrigem = Nothing
        _icConciliadoDestino = Nothing
        _cdBancoOrigem = Nothing
        _cdAgenciaOrigem = Nothing
        _cdContaOrigem = String.Empty
        _cdBancoDestino = Nothing
        _cdAgenciaDestino = Nothing
        _cdContaDestino = String.Empty
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the context that later DAL calls and later clones will use.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads the record for the current key through the DAL's reader and overwrites the properties
    ''' with values from the first row.
    ''' </summary>
    Friend Sub _consultar()
        ' Comparing an Integer with Nothing compares it with 0. A key of 0 in either part
        ' therefore counts as not informed, and the lookup throws before the DAL is touched.
        If (CdPessoaUsuaria = Nothing OrElse CdTransferenciaBanco = Nothing) Then
            Throw New Exception("Erro na consulta da TransferenciaBanco, não foi informado o código para pesquisa")
        Else
            Dim dalTransferenciaBanco As ITransferenciaBancoDAL = FabricaDeDados.FabricarTransferenciaBancoDAL()
            Dim dr As Data.Common.DbDataReader = Nothing
            Try
                dr = dalTransferenciaBanco._consultar(BDados, CdPessoaUsuaria, CdTransferenciaBanco, Nothing, Nothing, Nothing, Nothing)
                ' Only the first row is read. When no row comes back, every property keeps its
                ' previous value, yet the dirty flag is still cleared below.
                If (dr.Read()) Then
                    ' A DBNull column becomes the type's default through the setter: 0 for
                    ' numbers, False for flags, the zero Date for dates. These are the same values
                    ' that the required-field checks in _validar treat as missing.
                    If (Not dr("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        CdPessoaUsuaria = Nothing
                    End If

                    If (Not dr("Cd_TransferenciaBanco") Is DBNull.Value) Then
                        CdTransferenciaBanco = CInt(dr("Cd_TransferenciaBanco"))
                    Else
                        CdTransferenciaBanco = Nothing
                    End If

                    If (Not dr("Dt_TransferenciaBanco") Is DBNull.Value) Then
                        DtTransferenciaBanco = CDate(dr("Dt_TransferenciaBanco"))
                    Else
                        DtTransferenciaBanco = Nothing
                    End If

                    If (Not dr("Ic_Sincronizado") Is DBNull.Value) Then
                        IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        IcSincronizado = Nothing
                    End If

                    If (Not dr("No_LanCcBancariaDestino") Is DBNull.Value) Then
                        NoLanCcBancariaDestino = CInt(dr("No_LanCcBancariaDestino"))
                    Else
                        NoLanCcBancariaDestino = Nothing
                    End If

                    If (Not dr("No_LanCcBancariaOrigem") Is DBNull.Value) Then
                        NoLanCcBancariaOrigem = CInt(dr("No_LanCcBancariaOrigem"))
                    Else
                        NoLanCcBancariaOrigem = Nothing
                    End If


                    ' Assigned through a setter that does not touch the dirty flag, so the loaded
                    ' value becomes the version that _validar compares later.
                    If (Not dr("No_CheckSum") Is DBNull.Value) Then
                        Me.NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        Me.NoCheckSum = Nothing
                    End If

                End If

                ' Runs after the setters above, which may have raised the flag, so a freshly
                ' loaded object reports FoiAtualizado as False.
                _icFoiAtualizado = False

            Catch ex_TransferenciaBanco As Exception
                Throw ex_TransferenciaBanco
            Finally
                ' Closes the reader on success and on error. dr stays Nothing if the DAL call
                ' itself threw.
                If Not dr Is Nothing Then dr.Close()
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Routes a save by edit mode. With neither Incluindo nor Alterando set, _existe on the current
    ''' key decides, so the object updates an existing row or inserts a new one.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If (NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo) Then
                Me._incluir()
            ElseIf (NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando) Then
                Me._alterar()
            Else
                Dim dalTransferenciaBanco As ITransferenciaBancoDAL = FabricaDeDados.FabricarTransferenciaBancoDAL()
                If (dalTransferenciaBanco._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdTransferenciaBanco)) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex_TransferenciaBanco As Exception
            Throw ex_TransferenciaBanco
        End Try
    End Sub

    ''' <summary>
    ''' Inserts the record and returns its transfer code, generating that code first when none is
    ''' set.
    ''' </summary>
    Friend Function _incluir() As Integer ' TransferenciaBanco
        Try
            Dim dalTransferenciaBanco As ITransferenciaBancoDAL = FabricaDeDados.FabricarTransferenciaBancoDAL()

            ' A code of 0 is replaced by one from the DAL before validation runs, so the
            ' CdTransferenciaBanco required check in _validar passes for new records. A nonzero
            ' code set by the caller is kept as given.
            If Me.CdTransferenciaBanco = Nothing Then
                Me.CdTransferenciaBanco = _consultarIdentificadorTransferenciaBanco(dalTransferenciaBanco)
            End If

            _validar()
            dalTransferenciaBanco._incluir(BDados, Me)
        Catch ex_TransferenciaBanco As Exception
            Throw ex_TransferenciaBanco
        End Try
        Return CdTransferenciaBanco
    End Function
    ''' <summary>
    ''' Validates first, so a stale checksum or a missing field throws before any read or write. It
    ''' then writes only when the stored row differs from this object.
    ''' </summary>
    Friend Function _alterar() 'TransferenciaBanco
        Try
            _validar()
            Dim dalTransferenciaBanco As ITransferenciaBancoDAL = FabricaDeDados.FabricarTransferenciaBancoDAL()

            ' Costs one extra query to load a copy. When no compared field differs, no update is
            ' sent.
            If _registroFoiAlterado() Then
                dalTransferenciaBanco._alterar(BDados, Me)
            End If
        Catch ex_TransferenciaBanco As Exception
            Throw ex_TransferenciaBanco
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the two key values only; no validation or checksum check runs first.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dalTransferenciaBanco As ITransferenciaBancoDAL = FabricaDeDados.FabricarTransferenciaBancoDAL()
            dalTransferenciaBanco._excluir(BDados, Me.CdPessoaUsuaria, Me.CdTransferenciaBanco)
        Catch ex_TransferenciaBanco As Exception
            Throw ex_TransferenciaBanco
        End Try
    End Sub

    ''' <summary>
    ''' Builds a copy with the same key, reloads it from storage and reports whether this object
    ''' differs from what is stored. If the key is not found, the copy keeps the values cloned from
    ''' this object, the comparison finds them equal, and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim TransferenciaBancoBDO As TransferenciaBancoBO = Me._clonarObjeto()
        TransferenciaBancoBDO._consultar()
        Return Not Me._objetoEIgual(TransferenciaBancoBDO)
    End Function

    ''' <summary>
    ''' Copies the key and four other data fields into a new object that shares the same context.
    ''' All other fields, including the edit mode, stay at their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As TransferenciaBancoBO
        Dim TransferenciaBancoBDO As New TransferenciaBancoBO(BDados)
        With TransferenciaBancoBDO
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdTransferenciaBanco = Me.CdTransferenciaBanco
            .DtTransferenciaBanco = Me.DtTransferenciaBanco
            .IcSincronizado = Me.IcSincronizado
            .NoLanCcBancariaDestino = Me.NoLanCcBancariaDestino
            .NoLanCcBancariaOrigem = Me.NoLanCcBancariaOrigem
        End With
        Return TransferenciaBancoBDO
    End Function

    ''' <summary>
    ''' Compares the six fields the clone carries and returns False at the first difference. Other
    ''' fields, such as VlLancamento or DsHistorico, do not affect the result.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal TransferenciaBancoBO As TransferenciaBancoBO) As Boolean

        With TransferenciaBancoBO
            If (Not .CdPessoaUsuaria = Me.CdPessoaUsuaria) Then
                Return False
            ElseIf (Not .CdTransferenciaBanco = Me.CdTransferenciaBanco) Then
                Return False
            ElseIf (Not .DtTransferenciaBanco = Me.DtTransferenciaBanco) Then
                Return False
            ElseIf (Not .IcSincronizado = Me.IcSincronizado) Then
                Return False
            ElseIf (Not .NoLanCcBancariaDestino = Me.NoLanCcBancariaDestino) Then
                Return False
            ElseIf (Not .NoLanCcBancariaOrigem = Me.NoLanCcBancariaOrigem) Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

    ''' <summary>
    ''' Asks the DAL for a new transfer code. _incluir calls it only when the code is 0.
    ''' </summary>
    Private Function _consultarIdentificadorTransferenciaBanco(ByRef dal As ITransferenciaBancoDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Collects every failed rule into a list and throws one ErroValidacaoException holding all of
    ''' them, so the caller sees each problem at once.
    ''' </summary>
    Private Sub _validar()
        Dim dalTransferenciaBanco As ITransferenciaBancoDAL = FabricaDeDados.FabricarTransferenciaBancoDAL()
        Dim listaErrosValidacao As New System.Collections.Generic.List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False

        ' While synchronising, every rule below is bypassed, including the checksum comparison.
        If (Me.IcSincronizando = True) Then Exit Sub

        ' For updates, the checksum held since the last _consultar must equal the stored one. For
        ' example, if the object holds 5 and the DAL now reports 6, the update is refused.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
            Dim noCheckSumAtual As Integer = dalTransferenciaBanco._obterNoCheckSum(BDados, CdPessoaUsuaria, CdTransferenciaBanco)
            If Me.NoCheckSum <> noCheckSumAtual Then
                listaErrosValidacao.Add(New ExceptionValidacaoVO("CdTransferenciaBanco", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If
        ' Zero codes and the zero Date count as missing, because comparing with Nothing compares
        ' with the type's default.
        If Me.CdTransferenciaBanco = Nothing Then
            listaErrosValidacao.Add(New ExceptionValidacaoVO("CdTransferenciaBanco", "Obrigatório"))
            existeErro = True
        End If
        If Me.DtTransferenciaBanco = Nothing Then
            listaErrosValidacao.Add(New ExceptionValidacaoVO("DtTransferenciaBanco", "Obrigatório"))
            existeErro = True
        End If
        If Me.NoLanCcBancariaOrigem = Nothing Then
            listaErrosValidacao.Add(New ExceptionValidacaoVO("NoLanCcBancariaOrigem", "Obrigatório"))
            existeErro = True
        End If
        If Me.NoLanCcBancariaDestino = Nothing Then
            listaErrosValidacao.Add(New ExceptionValidacaoVO("NoLanCcBancariaDestino", "Obrigatório"))
            existeErro = True
        End If
        ' The message carries the transfer code, which reads 0 when that code was missing.
        If existeErro = True Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Transferência Banco {0}", Me.CdTransferenciaBanco.ToString()), Nothing, listaErrosValidacao)
        End If
    End Sub

#End Region

End Class
