' Holds one receipt-type integration record keyed by a Byte receipt-type code and persists it
' through a DAL from FabricaDeDados. Tracked setters raise a change flag on real differences, and
' _consultar loads the row for CdTipoRecebimento and clears the flag. _salvar inserts or updates
' according to NoEdicaoObjeto, or asks the DAL whether the code exists. Updates pass a checksum
' comparison in _validar, then reload a clone and write only when the four compared fields differ.
' CdTipoRecebimento must be non-zero before _consultar.
Imports BriviLio.Valor.Comum
Public Class TipoRecebimentoIntegracaoBO

#Region "Atributos"
    Private _conexao As System.Data.Common.DbConnection
    Private _cdOperadora As Int32
    ''' <summary>
    ''' Lookup key for _consultar, _salvar, _excluir and the checksum query; a database value
    ''' outside 0 to 255 throws OverflowException when assigned.
    ''' </summary>
    Private _cdTipoRecebimento As Byte
    ''' <summary>
    ''' Stored and compared, but in this class it is not used to locate the row.
    ''' </summary>
    Private _cdTipoRecebimentoIntegracao As Int32
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Loaded by _consultar and checked by _validar before an update; its setter does not touch
    ''' _icFoiAtualizado.
    ''' </summary>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Only Alterar enables the checksum check; Incluir and Alterar also bypass the existence query
    ''' in _salvar.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns without any check.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Becomes True on a real change through a tracked setter and returns to False after
    ''' _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

#End Region

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region "Propriedades"

    Public Property CdOperadora As Int32
        Get
            Return _cdOperadora
        End Get
        Set(value As Int32)
            ' Marks a change only on a real difference, so reloading identical values does not
            ' raise the flag.
            If _cdOperadora <> value Then
                _cdOperadora = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoRecebimento As Byte
        Get
            Return _cdTipoRecebimento
        End Get
        Set(value As Byte)
            If _cdTipoRecebimento <> value Then
                _cdTipoRecebimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoRecebimentoIntegracao As Int32
        Get
            Return _cdTipoRecebimentoIntegracao
        End Get
        Set(value As Int32)
            If _cdTipoRecebimentoIntegracao <> value Then
                _cdTipoRecebimentoIntegracao = value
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

    Public Property NoCheckSum As Int32
        Get
            Return _noCheckSum
        End Get
        Set(value As Int32)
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
    ''' Writes the fields directly without the setters, so the change flag and the edit mode stay as
    ''' they were.
    ''' </summary>
    Public Sub Limpar()
        _cdOperadora = 0
        _cdTipoRecebimento = 0
        _cdTipoRecebimentoIntegracao = 0
        _icSincronizado = False
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the database holder used by every later DAL call of this object.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Comportamento"

#Region "Database"
    Friend Sub _consultar()
        ' A zero receipt-type code cannot be looked up, so a plain Exception is thrown before the
        ' DAL is created.
        If CdTipoRecebimento = 0 Then
            Throw New Exception("Erro na consulta da TipoRecebimentoIntegracao, não foi informado o código para pesquisa")
        End If
        Dim dal As ITipoRecebimentoIntegracaoDAL = FabricaDeDados.FabricarTipoRecebimentoIntegracaoDAL
        Dim dr As Data.Common.DbDataReader = Nothing
        Try
            ' The query is by CdTipoRecebimento, not by CdTipoRecebimentoIntegracao.
            dr = dal._consultar(BDados, CdTipoRecebimento)
            ' Reads one row at most; with no row, all properties keep their current values.
            If dr.Read Then
                ' A DBNull column becomes 0 or False; the properties are used, so change tracking
                ' runs for each assignment.
                If dr("Cd_Operadora") IsNot DBNull.Value Then
                    CdOperadora = dr("Cd_Operadora")
                Else
                    CdOperadora = 0
                End If
                If dr("Cd_TipoRecebimento") IsNot DBNull.Value Then
                    CdTipoRecebimento = dr("Cd_TipoRecebimento")
                Else
                    CdTipoRecebimento = 0
                End If
                If dr("Cd_TipoRecebimentoIntegracao") IsNot DBNull.Value Then
                    CdTipoRecebimentoIntegracao = dr("Cd_TipoRecebimentoIntegracao")
                Else
                    CdTipoRecebimentoIntegracao = 0
                End If
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = dr("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = dr("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If
            End If
            ' Reached with or without a row, so FoiAtualizado returns False right after any
            ' successful lookup.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closing in Finally releases the reader even when a conversion such as the Byte
            ' assignment throws.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' In the existence-check path the mode is not Alterar, so _validar skips the checksum
            ' comparison.
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim dal As ITipoRecebimentoIntegracaoDAL = FabricaDeDados.FabricarTipoRecebimentoIntegracaoDAL
                If dal._existe(BDados, CdTipoRecebimento) Then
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
            Dim dal As ITipoRecebimentoIntegracaoDAL = FabricaDeDados.FabricarTipoRecebimentoIntegracaoDAL
            ' With a mode other than Alterar, _validar never throws, because no field here is
            ' required.
            _validar()
            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            _validar()
            Dim dal As ITipoRecebimentoIntegracaoDAL = FabricaDeDados.FabricarTipoRecebimentoIntegracaoDAL
            ' Skips the DAL update when the stored row already matches this object.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As ITipoRecebimentoIntegracaoDAL = FabricaDeDados.FabricarTipoRecebimentoIntegracaoDAL
            dal._excluir(BDados, CdTipoRecebimento)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries this object's values and is then overwritten from the database.
        ' Example: CdOperadora is 3 here and 4 in storage; the clone reads 4, _objetoEIgual
        ' returns False and the update runs. With no stored row, the clone stays identical and
        ' nothing is written.
        Dim tipoRecebimentoIntegracao As TipoRecebimentoIntegracaoBO = _clonarObjeto()
        tipoRecebimentoIntegracao._consultar()
        Return Not _objetoEIgual(tipoRecebimentoIntegracao)
    End Function

    ''' <summary>
    ''' Copies the four compared fields; the clone uses this object's BDados.
    ''' </summary>
    Friend Function _clonarObjeto() As TipoRecebimentoIntegracaoBO
        Dim tipoRecebimentoIntegracao As New TipoRecebimentoIntegracaoBO(BDados)

        With tipoRecebimentoIntegracao
            .CdOperadora = CdOperadora
            .CdTipoRecebimento = CdTipoRecebimento
            .CdTipoRecebimentoIntegracao = CdTipoRecebimentoIntegracao
            .IcSincronizado = IcSincronizado
        End With

        Return tipoRecebimentoIntegracao
    End Function

    Friend Function _objetoEIgual(TipoRecebimentoIntegracaoBO As TipoRecebimentoIntegracaoBO) As Boolean

        With TipoRecebimentoIntegracaoBO
            ' The first differing field ends the comparison; NoCheckSum is not part of equality.
            If .CdOperadora <> CdOperadora Then
                Return False
            ElseIf .CdTipoRecebimento <> CdTipoRecebimento Then
                Return False
            ElseIf .CdTipoRecebimentoIntegracao <> CdTipoRecebimentoIntegracao Then
                Return False
            ElseIf .IcSincronizado <> IcSincronizado Then
                Return False
            End If
        End With

        Return True
    End Function

    Private Function _consultarIdentificadorTipoRecebimentoIntegracao(ByRef dal As ITipoRecebimentoIntegracaoDAL) As Int32
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim dal As ITipoRecebimentoIntegracaoDAL = FabricaDeDados.FabricarTipoRecebimentoIntegracaoDAL
        Dim listaExcecoes As New List(Of ExceptionValidacaoVO)
        Dim bolOcorreuExcecao As Boolean = False

        ' Synchronisation saves bypass validation entirely.
        If IcSincronizando Then Return
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            Dim noCheckSumAtual As Int32
            ' The stored checksum is fetched by CdTipoRecebimento. Example: 12 was loaded and 15
            ' is now stored, so the outdated-record entry is added.
            noCheckSumAtual = dal._obterNoCheckSum(BDados, CdTipoRecebimento)
            If Not noCheckSumAtual = NoCheckSum Then
                listaExcecoes.Add(New ExceptionValidacaoVO("CdTipoRecebimentoIntegracao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                bolOcorreuExcecao = True
            End If
        End If

        ' The outdated checksum is the only error this method can raise; the message shows
        ' CdTipoRecebimentoIntegracao.
        If bolOcorreuExcecao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdTipoRecebimentoIntegracao.ToString), Nothing, listaExcecoes)
        End If
    End Sub

#End Region

#End Region

End Class
