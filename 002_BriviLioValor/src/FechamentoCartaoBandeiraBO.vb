''' <summary>
''' Represents one row identified by three integer codes (card brand, card closing, user person),
''' carrying a sale value, a synchronized flag, a brand name and a checksum, and persists it through
''' a DAL obtained from FabricaDeDados. Setters of the tracked fields raise a dirty flag, which
''' `_consultar` clears after loading the row from the database. `_salvar` chooses insert or update
''' from NoEdicaoObjeto, or asks the DAL whether the row exists when neither mode is set. Before any
''' write, `_validar` checks the required keys and, for updates, compares checksums to reject stale
''' data. An update then runs only if a freshly reloaded clone differs from this instance. The
''' BancoDeDados reference passed to the constructor is shared with clones and with every DAL call.
''' </summary>
Public Class FechamentoCartaoBandeiraBO

#Region "Atributos Privados"
    Private _conexao As System.Data.Common.DbConnection

    Private _cdBandeiraCartao As Integer
    Private _cdFechamentoCartao As Integer
    Private _cdPessoaUsuaria As Integer
    ''' <summary>
    ''' Stored state of the row; distinct from `_icSincronizando` below, which only controls whether
    ''' validation runs.
    ''' </summary>
    Private _icSincronizado As Boolean
    Private _vlVenda As Decimal
    Private _nmBandeiraCartao As String
    ''' <summary>
    ''' Checksum read with the row; on updates `_validar` compares it with the database value to
    ''' detect concurrent changes.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, `_validar` returns at once, skipping both the checksum check and the
    ''' required-field checks.
    ''' </summary>
    Private _icSincronizando As Boolean
#End Region

#Region "Atributos de Estado"
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' A Boolean initialised to Nothing starts as False; setters turn it on, and only `_consultar`
    ''' turns it off.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
#End Region

#Region "Construtor"
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Propriedades Públicas"
    Public Property CdBandeiraCartao As Integer
        Get
            Return _cdBandeiraCartao
        End Get
        Set(ByVal value As Integer)
            ' The flag is raised only on a real change, so setting 5 when the value is already 5
            ' leaves the object clean.
            If _cdBandeiraCartao <> value Then
                _cdBandeiraCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdFechamentoCartao As Integer
        Get
            Return _cdFechamentoCartao
        End Get
        Set(ByVal value As Integer)
            If _cdFechamentoCartao <> value Then
                _cdFechamentoCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlVenda As Decimal
        Get
            Return _vlVenda
        End Get
        Set(ByVal value As Decimal)
            If _vlVenda <> value Then
                _vlVenda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmBandeiraCartao As String
        Get
            Return _nmBandeiraCartao
        End Get
        Set(ByVal value As String)
            ' VB string inequality treats Nothing and "" as equal, so switching between them does
            ' not mark the object as changed.
            If _nmBandeiraCartao <> value Then
                _nmBandeiraCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This setter and the two that follow store the value without raising the dirty flag.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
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

#Region "Métodos Públicos"

    ''' <summary>
    ''' Writes the fields directly and bypasses the setters, so the dirty flag is left unchanged.
    ''' Integers and the Decimal become 0 and the Boolean becomes False. NoEdicaoObjeto and
    ''' IcSincronizando are not reset.
    ''' </summary>
    Public Sub Limpar()
        _cdBandeiraCartao = Nothing
        _cdFechamentoCartao = Nothing
        _cdPessoaUsuaria = Nothing
        _icSincronizado = Nothing
        _vlVenda = Nothing
        _nmBandeiraCartao = String.Empty
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the database handle that later DAL calls and clones will use.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos Internos"
    Friend Sub _consultar()
        ' All three key parts must be nonzero before the query runs; if any is 0, nothing is read.
        If CdBandeiraCartao = 0 OrElse CdFechamentoCartao = 0 OrElse CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da FechamentoCartaoBandeira, não foi informado o código para pesquisa")
        End If

        Dim dal As IFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarFechamentoCartaoBandeiraDAL
        Dim resultado As Data.Common.DbDataReader = Nothing
        Try
            resultado = dal._consultar(BDados, CdBandeiraCartao, CdFechamentoCartao, CdPessoaUsuaria)
            ' When no row is found, every property keeps the value it had, including the keys that
            ' were searched for.
            If resultado.Read Then


                If resultado("Cd_BandeiraCartao") IsNot DBNull.Value Then
                    ' These assignments go through the setters and raise the dirty flag, which is
                    ' why the flag is cleared after loading.
                    CdBandeiraCartao = resultado("Cd_BandeiraCartao")
                Else
                    CdBandeiraCartao = Nothing
                End If

                If resultado("Cd_FechamentoCartao") IsNot DBNull.Value Then
                    CdFechamentoCartao = resultado("Cd_FechamentoCartao")
                Else
                    CdFechamentoCartao = Nothing
                End If

                If resultado("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = resultado("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = Nothing
                End If

                If resultado("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = resultado("Ic_Sincronizado")
                Else
                    IcSincronizado = Nothing
                End If

                If resultado("Vl_Venda") IsNot DBNull.Value Then
                    VlVenda = resultado("Vl_Venda")
                Else
                    VlVenda = Nothing
                End If

                If resultado("Nm_BandeiraCartao") IsNot DBNull.Value Then
                    NmBandeiraCartao = resultado("Nm_BandeiraCartao")
                Else
                    NmBandeiraCartao = String.Empty
                End If

                If resultado("No_CheckSum") IsNot DBNull.Value Then
                    ' A NULL checksum becomes 0, which `_validar` will then compare against the
                    ' stored checksum.
                    NoCheckSum = resultado("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If

            End If
            ' Cleared whether or not a row was found, so the object reads as unchanged immediately
            ' after any successful query.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed both after a normal load and when the query or a conversion
            ' throws.
            If resultado IsNot Nothing Then
                resultado.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
                _alterar()
            Else
                ' With no explicit edit mode, the existence of the three-part key in the database
                ' decides between update and insert.
                Dim dal As IFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarFechamentoCartaoBandeiraDAL
                If dal._existe(BDados, CdBandeiraCartao, CdFechamentoCartao, CdPessoaUsuaria) Then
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
            Dim dal As IFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarFechamentoCartaoBandeiraDAL
            ' Validation runs before the insert. Unless the edit mode is Alteracao, the checksum
            ' comparison is skipped.
            _validar()

            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' Validation happens first, so a stale checksum aborts the update even when nothing
            ' would be written.
            _validar()
            Dim dal As IFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarFechamentoCartaoBandeiraDAL
            ' Costs an extra database read: the update is sent only when the stored row differs
            ' from this instance.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As IFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarFechamentoCartaoBandeiraDAL
            dal._excluir(BDados, CdBandeiraCartao, CdFechamentoCartao, CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds a clone with the same keys, reloads it from the database and compares them. For
    ''' example, VlVenda 100 in memory against 90 stored makes them differ, so this returns True.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        'Verifica se o registro foi alterado
        Dim fechamentoCartaoBandeiraNoBanco As FechamentoCartaoBandeiraBO = Me._clonarObjeto()
        fechamentoCartaoBandeiraNoBanco._consultar()
        Return Not _objetoEIgual(fechamentoCartaoBandeiraNoBanco)
    End Function

    Friend Function _clonarObjeto() As FechamentoCartaoBandeiraBO
        ' The clone shares this instance's BancoDeDados reference, so its query runs on the same
        ' database handle.
        Dim fechamentoCartaoBandeira As New FechamentoCartaoBandeiraBO(BDados)
        With fechamentoCartaoBandeira
            .CdBandeiraCartao = Me.CdBandeiraCartao
            .CdFechamentoCartao = Me.CdFechamentoCartao
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcSincronizado = Me.IcSincronizado
            .VlVenda = Me.VlVenda
        End With
        Return fechamentoCartaoBandeira
    End Function

    Friend Function _objetoEIgual(ByVal FechamentoCartaoBandeiraBO As FechamentoCartaoBandeiraBO) As Boolean
        With FechamentoCartaoBandeiraBO
            ' Only the three keys, IcSincronizado and VlVenda are compared; the first mismatch
            ' ends the check with False.
            If .CdBandeiraCartao <> Me.CdBandeiraCartao Then
                Return False
            ElseIf .CdFechamentoCartao <> Me.CdFechamentoCartao Then
                Return False
            ElseIf .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            ElseIf .IcSincronizado <> Me.IcSincronizado Then
                Return False
            ElseIf .VlVenda <> Me.VlVenda Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

    Private Function _consultarIdentificadorFechamentoCartaoBandeira(ByRef dal As IFechamentoCartaoBandeiraDAL) As Integer
        ' Delegates directly to the DAL with this instance's database handle.
        Return dal._consultarIdentificador(BDados)
    End Function

#End Region

#Region "Métodos Privados"

    Private Sub _validar()
        Dim dal As IFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarFechamentoCartaoBandeiraDAL
        ' Errors are accumulated so that a single exception reports every failing field at once.
        Dim erro As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False
        If IcSincronizando Then
            Return
        End If
        ' Optimistic concurrency check. If the row was loaded with checksum 7 and the database now
        ' holds 8, it was changed elsewhere, so the update is refused.
        If NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Alteracao Then
            Dim noCheckSumTemp As Integer = dal._obterNoCheckSum(BDados, CdBandeiraCartao, CdFechamentoCartao, CdPessoaUsuaria)
            If noCheckSumTemp <> NoCheckSum Then
                erro.Add(New ExceptionValidacaoVO("CdFechamentoCartaoBandeira", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If

        ' A 0 in any key means the key was not provided; each missing key adds its own
        ' "Obrigatório" entry.
        If CdPessoaUsuaria = 0 Then
            erro.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            existeErro = True
        End If

        If CdFechamentoCartao = 0 Then
            erro.Add(New ExceptionValidacaoVO("CdFechamentoCartao", "Obrigatório"))
            existeErro = True
        End If

        If CdBandeiraCartao = 0 Then
            erro.Add(New ExceptionValidacaoVO("CdBandeiraCartao", "Obrigatório"))
            existeErro = True
        End If

        If existeErro Then
            ' One ErroValidacaoException carries the whole error list; the message embeds
            ' CdPessoaUsuaria, which may itself be the missing 0.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdPessoaUsuaria.ToString), Nothing, erro)
        End If
    End Sub

#End Region

End Class
