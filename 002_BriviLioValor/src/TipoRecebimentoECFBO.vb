' Holds one ECF receipt-type record and moves it between callers and the data layer obtained from
' FabricaDeDados. Tracked setters raise a change flag only on a real difference, and _consultar
' fills the object by its code and then clears that flag. _salvar chooses between insert and
' update. Before writing, an update runs _validar's checksum check, then reloads a clone and
' writes only if the four compared fields differ. CdTipoRecebimentoECF must be set before
' _consultar, and NoEdicaoObjeto decides which save path runs.
Imports BriviLio.Valor.Comum
Public Class TipoRecebimentoECFBO

#Region "Atributos"
    ''' <summary>
    ''' Record key; 0 means not set, which both _consultar and _validar reject.
    ''' </summary>
    Private _cdTipoRecebimentoECF As Int32
    Private _icSincronizado As Boolean
    Private _nmTipoRecebimentoECF As String
    ''' <summary>
    ''' Takes part in the change comparison in _objetoEIgual but not in the concurrency check, which
    ''' uses _noCheckSum.
    ''' </summary>
    Private _noChecksumPAF As Int32
    ''' <summary>
    ''' Checksum read by _consultar; _validar compares it with the stored value before an update.
    ''' </summary>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Selects the save path in _salvar; only Alterar makes _validar run the checksum check.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns immediately, skipping both the checksum and the key checks.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Set by tracked setters on a real change and reset to False at the end of _consultar;
    ''' FoiAtualizado returns it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer

#End Region

    ''' <summary>
    ''' Friend constructor: instances are created inside this assembly with the database holder they
    ''' use for every DAL call.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region "Propriedades"

    Public Property CdTipoRecebimentoECF As Int32
        Get
            Return _cdTipoRecebimentoECF
        End Get
        Set(value As Int32)
            ' Marks a change only when the value differs, so reassigning the same code during a
            ' reload leaves the flag untouched.
            If _cdTipoRecebimentoECF <> value Then
                _cdTipoRecebimentoECF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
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

    Public Property NmTipoRecebimentoECF As String
        Get
            Return _nmTipoRecebimentoECF
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between them does not flag a change.
            If _nmTipoRecebimentoECF <> value Then
                _nmTipoRecebimentoECF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoChecksumPAF As Int32
        Get
            Return _noChecksumPAF
        End Get
        Set(value As Int32)
            If _noChecksumPAF <> value Then
                _noChecksumPAF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum As Int32
        Get
            Return _noCheckSum
        End Get
        Set(value As Int32)
            ' Untracked: assigning the checksum never sets _icFoiAtualizado.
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

#Region "Metodos"
    ''' <summary>
    ''' Writes the fields directly instead of using the setters, so _icFoiAtualizado keeps its
    ''' current value; NoEdicaoObjeto, IcSincronizando and BDados are not reset.
    ''' </summary>
    Public Sub Limpar()
        _cdTipoRecebimentoECF = 0
        _icSincronizado = False
        _nmTipoRecebimentoECF = String.Empty
        _noChecksumPAF = 0
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the database holder that every later DAL call of this object uses.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Comportamento"

#Region "Database"
    Friend Sub _consultar()
        ' Without a code there is nothing to look up, so a plain Exception is thrown before any
        ' DAL is created.
        If CdTipoRecebimentoECF = 0 Then
            Throw New Exception("Erro na consulta da TipoRecebimentoECF, não foi informado o código para pesquisa")
        End If
        Dim dal As ITipoRecebimentoECFDAL = FabricaDeDados.FabricarTipoRecebimentoECFDAL
        Dim dr As Data.Common.DbDataReader = Nothing
        Try
            dr = dal._consultar(BDados, CdTipoRecebimentoECF)
            ' Only the first row is read; if none comes back, every property keeps its current
            ' value.
            If dr.Read Then
                ' Each DBNull column falls back to 0, False or String.Empty. Because values go
                ' through the properties, the setters' change tracking runs here.
                If dr("Cd_TipoRecebimentoECF") IsNot DBNull.Value Then
                    CdTipoRecebimentoECF = dr("Cd_TipoRecebimentoECF")
                Else
                    CdTipoRecebimentoECF = 0
                End If
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = dr("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If
                If dr("Nm_TipoRecebimentoECF") IsNot DBNull.Value Then
                    NmTipoRecebimentoECF = dr("Nm_TipoRecebimentoECF")
                Else
                    NmTipoRecebimentoECF = String.Empty
                End If
                If dr("No_ChecksumPAF") IsNot DBNull.Value Then
                    NoChecksumPAF = dr("No_ChecksumPAF")
                Else
                    NoChecksumPAF = 0
                End If
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = dr("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If
            End If
            ' Runs whether or not a row was found, so the object always reports unchanged right
            ' after a lookup.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closing in Finally releases the reader even when a column read or conversion throws.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' Any mode other than Incluir or Alterar asks the DAL whether the code exists. In that
            ' case _validar skips the checksum check, because the mode is not Alterar.
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim dal As ITipoRecebimentoECFDAL = FabricaDeDados.FabricarTipoRecebimentoECFDAL
                If dal._existe(BDados, CdTipoRecebimentoECF) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Int32
        Try
            Dim dal As ITipoRecebimentoECFDAL = FabricaDeDados.FabricarTipoRecebimentoECFDAL
            ' Validation comes first, so a zero code raises ErroValidacaoException and nothing is
            ' inserted.
            _validar()
            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            _validar()
            Dim dal As ITipoRecebimentoECFDAL = FabricaDeDados.FabricarTipoRecebimentoECFDAL
            ' Writes only when the stored row differs from this object; _validar has already
            ' passed at this point.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As ITipoRecebimentoECFDAL = FabricaDeDados.FabricarTipoRecebimentoECFDAL
            dal._excluir(BDados, CdTipoRecebimentoECF)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone starts with this object's values, then _consultar overwrites them from the
        ' database. Example: stored name A, here B; the clone reads A, equality fails and the
        ' update runs. If no row exists, the clone keeps these values and no update is made.
        Dim tipoRecebimentoECF As TipoRecebimentoECFBO = _clonarObjeto()
        tipoRecebimentoECF._consultar()
        Return Not _objetoEIgual(tipoRecebimentoECF)
    End Function

    ''' <summary>
    ''' Copies the key and the three other compared fields; the clone shares this object's BDados.
    ''' </summary>
    Friend Function _clonarObjeto() As TipoRecebimentoECFBO
        Dim tipoRecebimentoECF As New TipoRecebimentoECFBO(BDados)

        With tipoRecebimentoECF
            .CdTipoRecebimentoECF = CdTipoRecebimentoECF
            .IcSincronizado = IcSincronizado
            .NmTipoRecebimentoECF = NmTipoRecebimentoECF
            .NoChecksumPAF = NoChecksumPAF
        End With

        Return tipoRecebimentoECF
    End Function

    Friend Function _objetoEIgual(TipoRecebimentoECFBO As TipoRecebimentoECFBO) As Boolean

        With TipoRecebimentoECFBO
            ' Compares four fields in order and stops at the first difference; NoCheckSum is not
            ' part of equality.
            If .CdTipoRecebimentoECF <> CdTipoRecebimentoECF Then
                Return False
            ElseIf .IcSincronizado <> IcSincronizado Then
                Return False
            ElseIf .NmTipoRecebimentoECF <> NmTipoRecebimentoECF Then
                Return False
            ElseIf .NoChecksumPAF <> NoChecksumPAF Then
                Return False
            End If
        End With

        Return True
    End Function

    Private Function _consultarIdentificadorTipoRecebimentoECF(ByRef dal As ITipoRecebimentoECFDAL) As Int32
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim dal As ITipoRecebimentoECFDAL = FabricaDeDados.FabricarTipoRecebimentoECFDAL
        Dim listaExcecoes As New List(Of ExceptionValidacaoVO)
        Dim bolOcorreuExcecao As Boolean = False
        Dim noCheckSumAtual As Int32

        If IcSincronizando Then Return
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            ' Optimistic concurrency check. Example: 5 was loaded here, another save then changed
            ' the stored value to 6, and since 6 <> 5 the outdated-record error is added.
            noCheckSumAtual = dal._obterNoCheckSum(BDados, CdTipoRecebimentoECF)
            If Not noCheckSumAtual = NoCheckSum Then
                listaExcecoes.Add(New ExceptionValidacaoVO("CdTipoRecebimentoECF", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                bolOcorreuExcecao = True
            End If
        End If

        If CdTipoRecebimentoECF = 0 Then
            listaExcecoes.Add(New ExceptionValidacaoVO("CdTipoRecebimentoECF", "Obrigatório"))
            bolOcorreuExcecao = True
        End If

        ' Errors are collected first, so a single ErroValidacaoException can carry both the
        ' outdated-record and the missing-key entries.
        If bolOcorreuExcecao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Tipo Recebimento ECF {0}", CdTipoRecebimentoECF.ToString), Nothing, listaExcecoes)
        End If
    End Sub

#End Region

#End Region

End Class
