''' <summary>
''' Holds one daily card-receivable movement row, keyed by card administrator, card brand, user
''' person and movement date, and moves it to and from the database through a DAL obtained from
''' FabricaDeDados on each call. Property setters mark the object dirty only when a value actually
''' changes, and _consultar loads a row and then clears that mark. _salvar chooses insert or update
''' from NoEdicaoObjeto, or from whether the key already exists. Updates go through _validar, which
''' compares the stored checksum with NoCheckSum, and are written only when a reloaded copy differs
''' from this object. The BancoDeDados handle given at construction is passed to every DAL call.
''' </summary>
Public Class MovimentoDiarioRecebivelCartaoBO
    Private _conexao As Common.DbConnection
    Private _cdAdministradoraCartao As Integer
    Private _cdBandeiraCartao As Integer
    Private _cdPessoaUsuaria As Integer
    Private _dtMovimento As Date
    Private _icAtualizar As Boolean
    Private _icSincronizado As Boolean
    Private _vlAjusteRecebimento As Decimal
    Private _vlAjusteVenda As Decimal
    Private _vlDescontoRecebimento As Decimal
    Private _vlDescontoVenda As Decimal
    Private _vlJurosAntecipacaoRecebimento As Decimal
    Private _vlJurosAntecipacaoVenda As Decimal
    Private _vlRecebidoSemVenda As Decimal
    Private _vlSaldoFinal As Decimal
    Private _vlSaldoInicial As Decimal
    Private _vlTotalRecebidoAntecipado As Decimal
    Private _vlTotalRecebidoNaData As Decimal
    Private _vlVenda As Decimal
    Private _noCheckSum As Integer

    ''' <summary>
    ''' Edit mode. _salvar uses it to choose between _incluir, _alterar or an existence check, and
    ''' _validar runs the checksum comparison only when it is Alterar.
    ''' </summary>
    Dim _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so inserts and updates made while synchronizing skip
    ''' the checksum comparison.
    ''' </summary>
    Dim _icSincronizando As Boolean

    ''' <summary>
    ''' Database handle passed as the first argument to every DAL call; copies made by _clonarObjeto
    ''' share the same handle.
    ''' </summary>
    Private _BDados As BancoDeDados


    ''' <summary>
    ''' Friend, so instances are created only inside this assembly. The handle is the only state set
    ''' here; every other field starts at its type default.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property CdAdministradoraCartao() As Integer
        Get
            Return _cdAdministradoraCartao
        End Get
        Set(ByVal value As Integer)
            ' Assigning the current value returns early, so only a real change sets
            ' _icFoiAtualizado. Every key, flag and amount setter below follows the same pattern.
            If _cdAdministradoraCartao = value Then Exit Property
            _cdAdministradoraCartao = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property CdBandeiraCartao() As Integer
        Get
            Return _cdBandeiraCartao
        End Get
        Set(ByVal value As Integer)
            If _cdBandeiraCartao = value Then Exit Property
            _cdBandeiraCartao = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If _cdPessoaUsuaria = value Then Exit Property
            _cdPessoaUsuaria = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property DtMovimento() As Date
        Get
            Return _dtMovimento
        End Get
        Set(ByVal value As Date)
            ' Date comparison includes the time part, so a value that differs only in hours counts
            ' as a change.
            If _dtMovimento = value Then Exit Property
            _dtMovimento = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property IcAtualizar() As Boolean
        Get
            Return _icAtualizar
        End Get
        Set(ByVal value As Boolean)
            If _icAtualizar = value Then Exit Property
            _icAtualizar = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado = value Then Exit Property
            _icSincronizado = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlAjusteRecebimento() As Decimal
        Get
            Return _vlAjusteRecebimento
        End Get
        Set(ByVal value As Decimal)
            ' With VlAjusteRecebimento at 12.50, setting 12.50 again leaves FoiAtualizado as it
            ' was, while 12.51 sets it to True. Decimal equality ignores trailing zeros, so 12.5
            ' counts as the same value.
            If _vlAjusteRecebimento = value Then Exit Property
            _vlAjusteRecebimento = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlAjusteVenda() As Decimal
        Get
            Return _vlAjusteVenda
        End Get
        Set(ByVal value As Decimal)
            If _vlAjusteVenda = value Then Exit Property
            _vlAjusteVenda = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlDescontoRecebimento() As Decimal
        Get
            Return _vlDescontoRecebimento
        End Get
        Set(ByVal value As Decimal)
            If _vlDescontoRecebimento = value Then Exit Property
            _vlDescontoRecebimento = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlDescontoVenda() As Decimal
        Get
            Return _vlDescontoVenda
        End Get
        Set(ByVal value As Decimal)
            If _vlDescontoVenda = value Then Exit Property
            _vlDescontoVenda = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlJurosAntecipacaoRecebimento() As Decimal
        Get
            Return _vlJurosAntecipacaoRecebimento
        End Get
        Set(ByVal value As Decimal)
            If _vlJurosAntecipacaoRecebimento = value Then Exit Property
            _vlJurosAntecipacaoRecebimento = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlJurosAntecipacaoVenda() As Decimal
        Get
            Return _vlJurosAntecipacaoVenda
        End Get
        Set(ByVal value As Decimal)
            If _vlJurosAntecipacaoVenda = value Then Exit Property
            _vlJurosAntecipacaoVenda = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlRecebidoSemVenda() As Decimal
        Get
            Return _vlRecebidoSemVenda
        End Get
        Set(ByVal value As Decimal)
            If _vlRecebidoSemVenda = value Then Exit Property
            _vlRecebidoSemVenda = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlSaldoFinal() As Decimal
        Get
            Return _vlSaldoFinal
        End Get
        Set(ByVal value As Decimal)
            If _vlSaldoFinal = value Then Exit Property
            _vlSaldoFinal = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlSaldoInicial() As Decimal
        Get
            Return _vlSaldoInicial
        End Get
        Set(ByVal value As Decimal)
            If _vlSaldoInicial = value Then Exit Property
            _vlSaldoInicial = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlTotalRecebidoAntecipado() As Decimal
        Get
            Return _vlTotalRecebidoAntecipado
        End Get
        Set(ByVal value As Decimal)
            If _vlTotalRecebidoAntecipado = value Then Exit Property
            _vlTotalRecebidoAntecipado = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlTotalRecebidoNaData() As Decimal
        Get
            Return _vlTotalRecebidoNaData
        End Get
        Set(ByVal value As Decimal)
            If _vlTotalRecebidoNaData = value Then Exit Property
            _vlTotalRecebidoNaData = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlVenda() As Decimal
        Get
            Return _vlVenda
        End Get
        Set(ByVal value As Decimal)
            If _vlVenda = value Then Exit Property
            _vlVenda = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Unlike the value properties, the checksum setter does not mark the object as
            ' changed. It only carries the number loaded by _consultar so that _validar can
            ' compare it.
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            NoEdicaoObjeto = _noEdicaoObjeto
        End Get
        Set(ByVal Value As Comum.Enumerador.TipoEdicao)
            ' Changing the edit mode does not touch _icFoiAtualizado.
            _noEdicaoObjeto = Value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            IcSincronizando = _icSincronizando
        End Get
        Set(ByVal Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets the key, flags, amounts and checksum to their defaults, so _consultar rejects the
    ''' object until the key is set again, because zero codes and Date.MinValue fail its check. The
    ''' dirty flag, edit mode, sync flag and database handle are left as they are.
    ''' </summary>
    Public Sub Limpar()
        _cdAdministradoraCartao = 0
        _cdBandeiraCartao = 0
        _cdPessoaUsuaria = 0
        _dtMovimento = Date.MinValue
        _icAtualizar = False
        _icSincronizado = False
        _vlAjusteRecebimento = 0
        _vlAjusteVenda = 0
        _vlDescontoRecebimento = 0
        _vlDescontoVenda = 0
        _vlJurosAntecipacaoRecebimento = 0
        _vlJurosAntecipacaoVenda = 0
        _vlRecebidoSemVenda = 0
        _vlSaldoFinal = 0
        _vlSaldoInicial = 0
        _vlTotalRecebidoAntecipado = 0
        _vlTotalRecebidoNaData = 0
        _vlVenda = 0
        _noCheckSum = 0

    End Sub

    ''' <summary>
    ''' Dirty flag. Any value setter that receives a different value sets it, and _consultar clears
    ''' it after loading.
    ''' </summary>
    Dim _icFoiAtualizado As Boolean = False
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the database handle used by all later DAL calls and by any copies made from now on.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' An Integer compared with Nothing is compared with 0. A zero in any of the three codes,
        ' or a date left at Date.MinValue, therefore stops the query before the DAL is reached.
        If Me.CdAdministradoraCartao = Nothing OrElse Me.CdBandeiraCartao = Nothing OrElse Me.CdPessoaUsuaria = Nothing OrElse Me.DtMovimento = Date.MinValue Then
            Throw New Exception("Erro na consulta da MovimentoDiarioRecebivelCartao, não foi informado o código para pesquisa")
        End If

        Dim MovimentoDiarioRecebivelCartaoDAL = FabricaDeDados.FabricarMovimentoDiarioRecebivelCartaoDAL()
        Dim drMovimentoDiarioRecebivelCartao As Common.DbDataReader = Nothing

        Try
            With MovimentoDiarioRecebivelCartaoDAL
                ' The reader is opened with the four key fields, and only its first row is read.
                drMovimentoDiarioRecebivelCartao = ._consultar(BDados, CdAdministradoraCartao, CdBandeiraCartao, CdPessoaUsuaria, DtMovimento)
                ' When no row matches, every property keeps its current value and the dirty flag
                ' is still cleared below.
                If drMovimentoDiarioRecebivelCartao.Read Then
                    ' Each column is mapped through its property setter, so a DBNull becomes 0,
                    ' False or Date.MinValue. These setters raise the dirty flag whenever the
                    ' loaded value differs from the current one.
                    If drMovimentoDiarioRecebivelCartao.Item("Cd_AdministradoraCartao") IsNot DBNull.Value Then Me.CdAdministradoraCartao = CInt(drMovimentoDiarioRecebivelCartao.Item("Cd_AdministradoraCartao")) Else Me.CdAdministradoraCartao = Nothing
                    If drMovimentoDiarioRecebivelCartao.Item("Cd_BandeiraCartao") IsNot DBNull.Value Then Me.CdBandeiraCartao = CInt(drMovimentoDiarioRecebivelCartao.Item("Cd_BandeiraCartao")) Else Me.CdBandeiraCartao = Nothing
                    If drMovimentoDiarioRecebivelCartao.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then Me.CdPessoaUsuaria = CInt(drMovimentoDiarioRecebivelCartao.Item("Cd_PessoaUsuaria")) Else Me.CdPessoaUsuaria = Nothing
                    If drMovimentoDiarioRecebivelCartao.Item("Dt_Movimento") IsNot DBNull.Value Then Me.DtMovimento = CDate(drMovimentoDiarioRecebivelCartao.Item("Dt_Movimento")) Else Me.DtMovimento = Date.MinValue
                    If drMovimentoDiarioRecebivelCartao.Item("Ic_Atualizar") IsNot DBNull.Value Then Me.IcAtualizar = CBool(drMovimentoDiarioRecebivelCartao.Item("Ic_Atualizar")) Else Me.IcAtualizar = False
                    If drMovimentoDiarioRecebivelCartao.Item("Ic_Sincronizado") IsNot DBNull.Value Then Me.IcSincronizado = CBool(drMovimentoDiarioRecebivelCartao.Item("Ic_Sincronizado")) Else Me.IcSincronizado = False
                    If drMovimentoDiarioRecebivelCartao.Item("Vl_AjusteRecebimento") IsNot DBNull.Value Then Me.VlAjusteRecebimento = CDec(drMovimentoDiarioRecebivelCartao.Item("Vl_AjusteRecebimento")) Else Me.VlAjusteRecebimento = 0
                    If drMovimentoDiarioRecebivelCartao.Item("Vl_AjusteVenda") IsNot DBNull.Value Then Me.VlAjusteVenda = CDec(drMovimentoDiarioRecebivelCartao.Item("Vl_AjusteVenda")) Else Me.VlAjusteVenda = 0
                    If drMovimentoDiarioRecebivelCartao.Item("Vl_DescontoRecebimento") IsNot DBNull.Value Then Me.VlDescontoRecebimento = CDec(drMovimentoDiarioRecebivelCartao.Item("Vl_DescontoRecebimento")) Else Me.VlDescontoRecebimento = 0
                    If drMovimentoDiarioRecebivelCartao.Item("Vl_DescontoVenda") IsNot DBNull.Value Then Me.VlDescontoVenda = CDec(drMovimentoDiarioRecebivelCartao.Item("Vl_DescontoVenda")) Else Me.VlDescontoVenda = 0
                    If drMovimentoDiarioRecebivelCartao.Item("Vl_JurosAntecipacaoRecebimento") IsNot DBNull.Value Then Me.VlJurosAntecipacaoRecebimento = CDec(drMovimentoDiarioRecebivelCartao.Item("Vl_JurosAntecipacaoRecebimento")) Else Me.VlJurosAntecipacaoRecebimento = 0
                    If drMovimentoDiarioRecebivelCartao.Item("Vl_JurosAntecipacaoVenda") IsNot DBNull.Value Then Me.VlJurosAntecipacaoVenda = CDec(drMovimentoDiarioRecebivelCartao.Item("Vl_JurosAntecipacaoVenda")) Else Me.VlJurosAntecipacaoVenda = 0
                    If drMovimentoDiarioRecebivelCartao.Item("Vl_RecebidoSemVenda") IsNot DBNull.Value Then Me.VlRecebidoSemVenda = CDec(drMovimentoDiarioRecebivelCartao.Item("Vl_RecebidoSemVenda")) Else Me.VlRecebidoSemVenda = 0
                    If drMovimentoDiarioRecebivelCartao.Item("Vl_SaldoFinal") IsNot DBNull.Value Then Me.VlSaldoFinal = CDec(drMovimentoDiarioRecebivelCartao.Item("Vl_SaldoFinal")) Else Me.VlSaldoFinal = 0
                    If drMovimentoDiarioRecebivelCartao.Item("Vl_SaldoInicial") IsNot DBNull.Value Then Me.VlSaldoInicial = CDec(drMovimentoDiarioRecebivelCartao.Item("Vl_SaldoInicial")) Else Me.VlSaldoInicial = 0
                    If drMovimentoDiarioRecebivelCartao.Item("Vl_TotalRecebidoAntecipado") IsNot DBNull.Value Then Me.VlTotalRecebidoAntecipado = CDec(drMovimentoDiarioRecebivelCartao.Item("Vl_TotalRecebidoAntecipado")) Else Me.VlTotalRecebidoAntecipado = 0
                    If drMovimentoDiarioRecebivelCartao.Item("Vl_TotalRecebidoNaData") IsNot DBNull.Value Then Me.VlTotalRecebidoNaData = CDec(drMovimentoDiarioRecebivelCartao.Item("Vl_TotalRecebidoNaData")) Else Me.VlTotalRecebidoNaData = 0
                    If drMovimentoDiarioRecebivelCartao.Item("Vl_Venda") IsNot DBNull.Value Then Me.VlVenda = CDec(drMovimentoDiarioRecebivelCartao.Item("Vl_Venda")) Else Me.VlVenda = 0
                    If drMovimentoDiarioRecebivelCartao.Item("No_CheckSum") IsNot DBNull.Value Then Me.NoCheckSum = CInt(drMovimentoDiarioRecebivelCartao.Item("No_CheckSum")) Else Me.NoCheckSum = 0
                End If
                ' Cleared after loading so that values just read from the database do not count as
                ' pending changes.
                _icFoiAtualizado = False
            End With
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed in Finally, so it is released whether the read succeeds or
            ' throws.
            If drMovimentoDiarioRecebivelCartao IsNot Nothing Then drMovimentoDiarioRecebivelCartao.Close()
        End Try
    End Sub


    Friend Sub _salvar()
        Try
            ' An explicit Incluir or Alterar mode is used as given. Any other mode falls through
            ' to an existence check by key.
            If Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim _MovimentoDiarioRecebivelCartaoDAL = FabricaDeDados.FabricarMovimentoDiarioRecebivelCartaoDAL()
                With _MovimentoDiarioRecebivelCartaoDAL
                    ' In this branch NoEdicaoObjeto is neither Incluir nor Alterar, so _validar,
                    ' reached through _alterar or _incluir, skips the checksum comparison.
                    If ._existe(BDados, CdAdministradoraCartao, CdBandeiraCartao, CdPessoaUsuaria, DtMovimento) = True Then
                        _alterar()
                    Else
                        _incluir()
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    Friend Function _incluir() As Integer
        Try
            Dim MovimentoDiarioRecebivelCartaoDAL = FabricaDeDados.FabricarMovimentoDiarioRecebivelCartaoDAL()

            ' Validation runs before the DAL is called. Its checksum comparison applies only in
            ' Alterar mode, so an insert in Incluir mode is not blocked by it.
            Me._validar()

            With MovimentoDiarioRecebivelCartaoDAL
                ' The whole object is passed, not just the key, so every property set on it is
                ' available to the DAL.
                ._incluir(Me.BDados, Me)
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    Friend Function _alterar()
        Try
            ' Validation comes before the change check, so a checksum mismatch throws even when
            ' nothing would be written.
            Me._validar()

            Dim MovimentoDiarioRecebivelCartaoDAL = FabricaDeDados.FabricarMovimentoDiarioRecebivelCartaoDAL()
            ' The write is skipped when the stored row already matches. For example, if only
            ' NoCheckSum differs, no update is issued, because _objetoEIgual does not compare it.
            If Me._registroFoiAlterado() = True Then
                With MovimentoDiarioRecebivelCartaoDAL
                    ._alterar(BDados, Me)
                End With
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    Friend Sub _excluir()
        Try
            Dim MovimentoDiarioRecebivelCartaoDAL = FabricaDeDados.FabricarMovimentoDiarioRecebivelCartaoDAL()

            With MovimentoDiarioRecebivelCartaoDAL
                ' Deletes by the four key fields alone, with no validation or checksum comparison.
                ._excluir(BDados, CdAdministradoraCartao, CdBandeiraCartao, CdPessoaUsuaria, DtMovimento)
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Builds a copy with this object's key, reloads the copy from the database and returns True
    ''' when any compared field differs. If the key finds no row, the copy keeps this object's
    ''' values and the result is False. A zero code or unset date makes the copy's _consultar throw.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim MovimentoDiarioRecebivelCartaoBOAntes = Me._clonarObjeto()
        MovimentoDiarioRecebivelCartaoBOAntes._consultar()

        Return Not Me._objetoEIgual(MovimentoDiarioRecebivelCartaoBOAntes)
    End Function


    ''' <summary>
    ''' Copies the key, flags and amounts through the setters onto a new object that shares the same
    ''' handle. Checksum, edit mode and sync flag are not copied. The copy's dirty flag is True
    ''' whenever any copied value differs from its default.
    ''' </summary>
    Friend Function _clonarObjeto() As MovimentoDiarioRecebivelCartaoBO
        Dim MovimentoDiarioRecebivelCartaoBONovo As New MovimentoDiarioRecebivelCartaoBO(BDados)

        With MovimentoDiarioRecebivelCartaoBONovo
            .CdAdministradoraCartao = Me.CdAdministradoraCartao
            .CdBandeiraCartao = Me.CdBandeiraCartao
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DtMovimento = Me.DtMovimento
            .IcAtualizar = Me.IcAtualizar
            .IcSincronizado = Me.IcSincronizado
            .VlAjusteRecebimento = Me.VlAjusteRecebimento
            .VlAjusteVenda = Me.VlAjusteVenda
            .VlDescontoRecebimento = Me.VlDescontoRecebimento
            .VlDescontoVenda = Me.VlDescontoVenda
            .VlJurosAntecipacaoRecebimento = Me.VlJurosAntecipacaoRecebimento
            .VlJurosAntecipacaoVenda = Me.VlJurosAntecipacaoVenda
            .VlRecebidoSemVenda = Me.VlRecebidoSemVenda
            .VlSaldoFinal = Me.VlSaldoFinal
            .VlSaldoInicial = Me.VlSaldoInicial
            .VlTotalRecebidoAntecipado = Me.VlTotalRecebidoAntecipado
            .VlTotalRecebidoNaData = Me.VlTotalRecebidoNaData
            .VlVenda = Me.VlVenda
        End With

        Return MovimentoDiarioRecebivelCartaoBONovo
    End Function


    ''' <summary>
    ''' Compares the same eighteen key, flag and amount fields that _clonarObjeto copies and returns
    ''' False at the first difference. NoCheckSum, the edit mode and the sync flag are not compared.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal MovimentoDiarioRecebivelCartaoBO As MovimentoDiarioRecebivelCartaoBO) As Boolean

        With MovimentoDiarioRecebivelCartaoBO
            If .CdAdministradoraCartao <> Me.CdAdministradoraCartao Then Return False
            If .CdBandeiraCartao <> Me.CdBandeiraCartao Then Return False
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .DtMovimento <> Me.DtMovimento Then Return False
            If .IcAtualizar <> Me.IcAtualizar Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .VlAjusteRecebimento <> Me.VlAjusteRecebimento Then Return False
            If .VlAjusteVenda <> Me.VlAjusteVenda Then Return False
            If .VlDescontoRecebimento <> Me.VlDescontoRecebimento Then Return False
            If .VlDescontoVenda <> Me.VlDescontoVenda Then Return False
            If .VlJurosAntecipacaoRecebimento <> Me.VlJurosAntecipacaoRecebimento Then Return False
            If .VlJurosAntecipacaoVenda <> Me.VlJurosAntecipacaoVenda Then Return False
            If .VlRecebidoSemVenda <> Me.VlRecebidoSemVenda Then Return False
            If .VlSaldoFinal <> Me.VlSaldoFinal Then Return False
            If .VlSaldoInicial <> Me.VlSaldoInicial Then Return False
            If .VlTotalRecebidoAntecipado <> Me.VlTotalRecebidoAntecipado Then Return False
            If .VlTotalRecebidoNaData <> Me.VlTotalRecebidoNaData Then Return False
            If .VlVenda <> Me.VlVenda Then Return False
        End With

        Return True

    End Function


    ''' <summary>
    ''' Asks the given DAL for an identifier using only the database handle; no field of this object
    ''' is passed.
    ''' </summary>
    Private Function _consultarIdentificadorMovimentoDiarioRecebivelCartao(ByRef dal As IMovimentoDiarioRecebivelCartaoDAL) As Integer
        With dal
            Return ._consultarIdentificador(Me.BDados)
        End With
    End Function


    ''' <summary>
    ''' Collects validation failures into a list and throws them together as one
    ''' ErroValidacaoException. The stale-checksum rule is the only rule checked.
    ''' </summary>
    Private Sub _validar()
        Dim _MovimentoDiarioRecebivelCartaoDAL = FabricaDeDados.FabricarMovimentoDiarioRecebivelCartaoDAL()

        Dim excessao As New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = False

        ' While synchronizing, every rule is skipped and nothing is thrown.
        If Me.IcSincronizando = True Then Exit Sub

        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' Optimistic concurrency check: the checksum now stored for this key must equal the
            ' one loaded into NoCheckSum. For example, if the row was read with checksum 7 and the
            ' stored value is now 8, the update is refused.
            If _MovimentoDiarioRecebivelCartaoDAL._obterNoCheckSum(Me.BDados, Me.CdAdministradoraCartao, Me.CdBandeiraCartao, Me.CdPessoaUsuaria, Me.DtMovimento) <> Me.NoCheckSum Then
                excessao.Add(New ExceptionValidacaoVO("CdMovimentoDiarioRecebivelCartao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If

        If erro = True Then
            ' The message carries only the card administrator code; the details are in the list of
            ' ExceptionValidacaoVO entries.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdAdministradoraCartao.ToString), Nothing, excessao)
        End If
    End Sub


End Class
