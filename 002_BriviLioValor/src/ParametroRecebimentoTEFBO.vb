' Holds one TEF receipt parameter row, identified by the combination of CdPessoaUsuaria,
' NmAdquirente and NmBandeira, and moves it between memory and the database through the DAL object
' that FabricaDeDados creates. _consultar fills the properties through tracked setters and clears
' the change flag afterwards. _salvar chooses insert or update from NoEdicaoObjeto, or otherwise
' from an existence check on the three-part key. An update first passes a checksum comparison in
' _validar and is written only when a fresh read of the row differs from the in-memory values in a
' compared field.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.DAL

Public Class ParametroRecebimentoTEFBO

#Region "Atributos"
    Private _conexao As Common.DbConnection
    Private _cdPessoaUsuaria As Integer
    Private _cdTipoRecebimento As Byte
    Private _icSincronizado As Boolean
    Private _nmAdquirente As String
    Private _nmBandeira As String
    Private _noBDFezAtualizacao As Integer
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Set by data setters whose value really changes and cleared after _consultar; FoiAtualizado
    ''' reports it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
#End Region
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#Region "Propriedades"
    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            ' Only a real change raises the flag; the NoCheckSum, NoEdicaoObjeto and
            ' IcSincronizando setters never do.
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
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
    Public Property NmAdquirente As String
        Get
            Return _nmAdquirente
        End Get
        Set(value As String)
            If _nmAdquirente <> value Then
                _nmAdquirente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmBandeira As String
        Get
            Return _nmBandeira
        End Get
        Set(value As String)
            If _nmBandeira <> value Then
                _nmBandeira = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Limpar and _consultar both set -1 when there is no value here, whereas the other numeric
    ''' fields fall back to 0.
    ''' </summary>
    Public Property NoBDFezAtualizacao As Integer
        Get
            Return _noBDFezAtualizacao
        End Get
        Set(value As Integer)
            If _noBDFezAtualizacao <> value Then
                _noBDFezAtualizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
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
            Return _BDados
        End Get
    End Property
#End Region

#Region "Métodos Públicos"
    ''' <summary>
    ''' Bypasses the setters, so the change flag, the edit mode, IcSincronizando and the database
    ''' handle keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = Nothing
        _cdTipoRecebimento = Nothing
        _icSincronizado = Nothing
        _nmAdquirente = String.Empty
        _nmBandeira = String.Empty
        _noBDFezAtualizacao = -1
        _noCheckSum = Nothing

    End Sub
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
       _BDados = BDados
    End Sub

#End Region


#Region "Métodos Internos"
    Friend Sub _consultar()

        ' All three key parts are required. A CdPessoaUsuaria of 0, or an adquirente or bandeira
        ' name that is empty or Nothing, throws before the DAL is reached, because VB string
        ' equality treats Nothing and String.Empty alike.
        If CdPessoaUsuaria = Nothing OrElse NmAdquirente = String.Empty OrElse NmBandeira = String.Empty Then
            Throw New Exception("Erro na consulta da ParametroRecebimentoTEF, não foi informado o código para pesquisa")
        End If

        Dim _dAL As IParametroRecebimentoTEFDAL = FabricaDeDados.FabricarParametroRecebimentoTEFDAL
        Dim dr As Common.DbDataReader = Nothing
        Try
            dr = _dAL._consultar(BDados, CdPessoaUsuaria, Nothing, NmAdquirente, NmBandeira)
            ' Only the first row is used. With no row, the properties keep their values, and the
            ' flag is still cleared at the end.
            If dr.Read Then
                If dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                    CdPessoaUsuaria = Nothing
                Else
                    CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                End If
                If dr("Cd_TipoRecebimento") Is DBNull.Value Then
                    CdTipoRecebimento = Nothing
                Else
                    CdTipoRecebimento = CType(dr("Cd_TipoRecebimento"), Byte)
                End If
                If dr("Ic_Sincronizado") Is DBNull.Value Then
                    IcSincronizado = Nothing
                Else
                    IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                End If
                If dr("Nm_Adquirente") Is DBNull.Value Then
                    NmAdquirente = String.Empty
                Else
                    NmAdquirente = CType(dr("Nm_Adquirente"), String)
                End If
                If dr("Nm_Bandeira") Is DBNull.Value Then
                    NmBandeira = String.Empty
                Else
                    NmBandeira = CType(dr("Nm_Bandeira"), String)
                End If
                ' DBNull becomes -1 here rather than 0, matching Limpar.
                If dr("No_BDFezAtualizacao") Is DBNull.Value Then
                    NoBDFezAtualizacao = -1
                Else
                    NoBDFezAtualizacao = CType(dr("No_BDFezAtualizacao"), Integer)
                End If
                If dr("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = Nothing
                Else
                    NoCheckSum = CType(dr("No_CheckSum"), Integer)
                End If

            End If
            ' The loading setters raised the flag, so clearing it makes the loaded state count as
            ' unedited.
            _icFoiAtualizado = False
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Closes the reader on success and on error alike.
            If dr IsNot Nothing Then dr.Close()
        End Try

    End Sub


    Friend Sub _salvar()
        Try
            ' Explicit modes go straight to insert or update; otherwise _existe on the three-part
            ' key decides. On that path NoEdicaoObjeto is not Alterar, so _validar does no
            ' checksum comparison.
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                If FabricaDeDados.FabricarParametroRecebimentoTEFDAL._existe(BDados, CdPessoaUsuaria, NmAdquirente, NmBandeira) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub
    Friend Function _incluir() As Integer
        Try
            Dim _dAL As IParametroRecebimentoTEFDAL = FabricaDeDados.FabricarParametroRecebimentoTEFDAL
            _validar()
            _dAL._incluir(BDados, Me)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function
    Friend Function _alterar()
        Try
            _validar()
            Dim _dAL As IParametroRecebimentoTEFDAL = FabricaDeDados.FabricarParametroRecebimentoTEFDAL
            ' Writes only when the stored row differs in one of the fields that _objetoEIgual
            ' compares.
            If _registroFoiAlterado() Then
                _dAL._alterar(BDados, Me)

            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function
    Friend Sub _excluir()
        Try
            Dim _dAL As IParametroRecebimentoTEFDAL = FabricaDeDados.FabricarParametroRecebimentoTEFDAL
            ' Deletes by the three-part key without running _validar.
            _dAL._excluir(BDados, CdPessoaUsuaria, NmAdquirente, NmBandeira)
        Catch ex As System.Exception

            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' The copy is reloaded from the database with the same key. If no row is found, it keeps the
    ''' in-memory values and the method returns False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim oBO As ParametroRecebimentoTEFBO = _clonarObjeto()
        oBO._consultar()
        Return Not _objetoEIgual(oBO)
    End Function
    Friend Function _clonarObjeto() As ParametroRecebimentoTEFBO
        ' The checksum is not copied; NoBDFezAtualizacao is copied, though _objetoEIgual does not
        ' compare it.
        Dim oBO As New ParametroRecebimentoTEFBO(BDados)
        With oBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdTipoRecebimento = CdTipoRecebimento
            .IcSincronizado = IcSincronizado
            .NmAdquirente = NmAdquirente
            .NmBandeira = NmBandeira
            .NoBDFezAtualizacao = NoBDFezAtualizacao

        End With

        Return oBO
    End Function

    ''' <summary>
    ''' Compares the key parts, CdTipoRecebimento and IcSincronizado. NoBDFezAtualizacao and
    ''' NoCheckSum are not compared, so changing only NoBDFezAtualizacao from 3 to 5 still yields
    ''' True here, and _alterar writes nothing.
    ''' </summary>
    Friend Function _objetoEIgual(ParametroRecebimentoTEFBO As ParametroRecebimentoTEFBO) As Boolean
        With ParametroRecebimentoTEFBO
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
            If .CdTipoRecebimento <> CdTipoRecebimento Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .NmAdquirente <> NmAdquirente Then Return False
            If .NmBandeira <> NmBandeira Then Return False
        End With

        Return True
    End Function
#End Region
#Region "Métodos Privados"
    Private Function _consultarIdentificadorParametroRecebimentoTEF(ByRef dal As IParametroRecebimentoTEFDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function
    Private Sub _validar()
        Dim _dAL As IParametroRecebimentoTEFDAL = FabricaDeDados.FabricarParametroRecebimentoTEFDAL
        Dim itens As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False
        ' Synchronisation skips all validation.
        If IcSincronizando Then Return
        Dim noCheckSumAtual As Integer
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            ' The stored checksum is looked up by the same three-part key. If it differs from the
            ' NoCheckSum loaded by _consultar, the row changed after that read, and the update is
            ' refused.
            noCheckSumAtual = _dAL._obterNoCheckSum(BDados, CdPessoaUsuaria, NmAdquirente, NmBandeira)
            If noCheckSumAtual <> NoCheckSum Then
                itens.Add(New ExceptionValidacaoVO("CdParametroRecebimentoTEF", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If

        If existeErro Then
            ' The exception message names only CdPessoaUsuaria, not the adquirente or the
            ' bandeira.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdPessoaUsuaria.ToString()), Nothing, itens)
        End If
    End Sub

#End Region
End Class
