' Holds one card-receivable record in memory and moves it to and from storage through an
' IRecebivelCartaoDAL that FabricaDeDados builds on each call, always passing the BDados handle
' given to the constructor or to DefinirBDados. Loading goes through _consultar, keyed by
' CdPessoaUsuaria and CdRecebivelCartao. Saving goes through _salvar, which picks insert or update
' from NoEdicaoObjeto or, failing that, from whether the row already exists. Both the insert and
' update paths run _validar first, which in Alteração mode rejects the save when the stored
' checksum no longer matches the one captured at load. Updates are sent only when a freshly read
' copy of the row differs from the in-memory values.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.ExtensionMethods

Public Class RecebivelCartaoBO
    Private _conexao As DbConnection
    Private _cdAdministradoraCartao As Integer
    Private _cdBandeiraCartao As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdRecebivelCartao As Integer
    Private _dtVencimento as Date
    Private _dtVenda as Date
    Private _icAtualizar As Boolean
    Private _icSincronizado As Boolean
    Private _noTipoRecebivelCartao As Integer
    Private _vlAjuste As Decimal
    Private _vlAReceber As Decimal
    Private _vlDesconto As Decimal
    Private _vlJurosAntecipacao As Decimal
    Private _vlRecebido As Decimal
    Private _vlSaldo As Decimal
    ''' <summary>
    ''' Checksum read with the row in _consultar; _validar compares it with the stored one to detect
    ''' a row changed since it was loaded. Its setter does not raise the dirty flag, and
    ''' _clonarObjeto and _objetoEIgual leave it out.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Edit mode set by the caller: Inclusao forces an insert, Alteração forces an update with the
    ''' checksum test, and any other value lets _salvar decide by asking whether the row exists.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so saves made while synchronizing skip the checksum
    ''' test.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag raised by each data-property setter when the value actually changes; _consultar
    ''' clears it after loading, so FoiAtualizado reports edits made since the last load.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

#Region "Construtor"

    ''' <summary>
    ''' Stores the database handle that every DAL call of this object receives; only code in the
    ''' same assembly can create instances.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    Public Property CdAdministradoraCartao() As Integer
        Get
            Return _cdAdministradoraCartao
        End Get
        Set(ByVal value As Integer)
            ' Setters compare before assigning so that writing the same value leaves the dirty
            ' flag untouched; the other data properties below follow the same pattern.
            If _cdAdministradoraCartao <> value Then
                _cdAdministradoraCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdBandeiraCartao() As Integer
        Get
            Return _cdBandeiraCartao
        End Get
        Set(ByVal value As Integer)
            If _cdBandeiraCartao <> value Then
                _cdBandeiraCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria() As Integer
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
    Public Property CdRecebivelCartao() As Integer
        Get
            Return _cdRecebivelCartao
        End Get
        Set(ByVal value As Integer)
            If _cdRecebivelCartao <> value Then
                _cdRecebivelCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtVencimento() As Date
        Get
            Return _dtVencimento
        End Get
        Set(ByVal value As Date)
            If _dtVencimento <> value Then
                _dtVencimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtVenda() As Date
        Get
            Return _dtVenda
        End Get
        Set(ByVal value As Date)
            If _dtVenda <> value Then
                _dtVenda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcAtualizar() As Boolean
        Get
            Return _icAtualizar
        End Get
        Set(ByVal value As Boolean)
            If _icAtualizar <> value Then
                _icAtualizar = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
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
    Public Property NoTipoRecebivelCartao() As Integer
        Get
            Return _noTipoRecebivelCartao
        End Get
        Set(ByVal value As Integer)
            If _noTipoRecebivelCartao <> value Then
                _noTipoRecebivelCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlAjuste() As Decimal
        Get
            Return _vlAjuste
        End Get
        Set(ByVal value As Decimal)
            If _vlAjuste <> value Then
                _vlAjuste = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlAReceber() As Decimal
        Get
            Return _vlAReceber
        End Get
        Set(ByVal value As Decimal)
            If _vlAReceber <> value Then
                _vlAReceber = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlDesconto() As Decimal
        Get
            Return _vlDesconto
        End Get
        Set(ByVal value As Decimal)
            If _vlDesconto <> value Then
                _vlDesconto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlJurosAntecipacao() As Decimal
        Get
            Return _vlJurosAntecipacao
        End Get
        Set(ByVal value As Decimal)
            If _vlJurosAntecipacao <> value Then
                _vlJurosAntecipacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlRecebido() As Decimal
        Get
            Return _vlRecebido
        End Get
        Set(ByVal value As Decimal)
            If _vlRecebido <> value Then
                _vlRecebido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlSaldo() As Decimal
        Get
            Return _vlSaldo
        End Get
        Set(ByVal value As Decimal)
            If _vlSaldo <> value Then
                _vlSaldo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the data properties, this setter and the next two assign without touching the dirty
    ''' flag.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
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

    ''' <summary>
    ''' Resets the key and data fields directly rather than through the properties, so the dirty
    ''' flag is not raised; Nothing yields 0, False or Date.MinValue depending on the type. Edit
    ''' mode, the synchronizing flag, the dirty flag and BDados keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdAdministradoraCartao = Nothing
        _cdBandeiraCartao = Nothing
        _cdPessoaUsuaria = Nothing
        _cdRecebivelCartao = Nothing
        _dtVencimento = Nothing
        _dtVenda = Nothing
        _icAtualizar = Nothing
        _icSincronizado = Nothing
        _noTipoRecebivelCartao = Nothing
        _vlAjuste = Nothing
        _vlAReceber = Nothing
        _vlDesconto = Nothing
        _vlJurosAntecipacao = Nothing
        _vlRecebido = Nothing
        _vlSaldo = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the handle that later DAL calls on this object receive; fields and flags are left
    ''' as they are.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

    Friend Sub _consultar()
        ' Both keys are required; a zero in either, which is also what Limpar leaves, stops the
        ' lookup before any database access.
        If Me.CdPessoaUsuaria = 0 OrElse Me.CdRecebivelCartao = 0 Then
            Throw New Exception("Erro na consulta da RecebivelCartao, não foi informado o código para pesquisa")
        Else
            Dim _dal As IRecebivelCartaoDAL = FabricaDeDados.FabricarRecebivelCartaoDAL()
            Dim reader As DbDataReader = Nothing
            Try
                reader = _dal._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.CdRecebivelCartao)

                ' Only the first row is read; if none comes back, every field keeps its current
                ' value.
                If reader.Read() Then

                    ' Each column goes through its property setter, so loading raises the dirty
                    ' flag until it is cleared below; a NULL column becomes the type's default,
                    ' e.g. a NULL Dt_Venda gives Date.MinValue and a NULL Vl_Saldo gives 0.
                    If Not reader("Cd_AdministradoraCartao") Is DBNull.Value Then Me.CdAdministradoraCartao = reader("Cd_AdministradoraCartao") Else Me.CdAdministradoraCartao = Nothing
                    If Not reader("Cd_BandeiraCartao") Is DBNull.Value Then Me.CdBandeiraCartao = reader("Cd_BandeiraCartao") Else Me.CdBandeiraCartao = Nothing
                    If Not reader("Cd_PessoaUsuaria") Is DBNull.Value Then Me.CdPessoaUsuaria = reader("Cd_PessoaUsuaria") Else Me.CdPessoaUsuaria = Nothing
                    If Not reader("Cd_RecebivelCartao") Is DBNull.Value Then Me.CdRecebivelCartao = reader("Cd_RecebivelCartao") Else Me.CdRecebivelCartao = Nothing
                    If Not reader("Dt_Vencimento") Is DBNull.Value Then Me.DtVencimento = reader("Dt_Vencimento") Else Me.DtVencimento = Nothing
                    If Not reader("Dt_Venda") Is DBNull.Value Then Me.DtVenda = reader("Dt_Venda") Else Me.DtVenda = Nothing
                    If Not reader("Ic_Atualizar") Is DBNull.Value Then Me.IcAtualizar = reader("Ic_Atualizar") Else Me.IcAtualizar = Nothing
                    If Not reader("Ic_Sincronizado") Is DBNull.Value Then Me.IcSincronizado = reader("Ic_Sincronizado") Else Me.IcSincronizado = Nothing
                    If Not reader("No_TipoRecebivelCartao") Is DBNull.Value Then Me.NoTipoRecebivelCartao = reader("No_TipoRecebivelCartao") Else Me.NoTipoRecebivelCartao = Nothing
                    If Not reader("Vl_Ajuste") Is DBNull.Value Then Me.VlAjuste = reader("Vl_Ajuste") Else Me.VlAjuste = Nothing
                    If Not reader("Vl_AReceber") Is DBNull.Value Then Me.VlAReceber = reader("Vl_AReceber") Else Me.VlAReceber = Nothing
                    If Not reader("Vl_Desconto") Is DBNull.Value Then Me.VlDesconto = reader("Vl_Desconto") Else Me.VlDesconto = Nothing
                    If Not reader("Vl_JurosAntecipacao") Is DBNull.Value Then Me.VlJurosAntecipacao = reader("Vl_JurosAntecipacao") Else Me.VlJurosAntecipacao = Nothing
                    If Not reader("Vl_Recebido") Is DBNull.Value Then Me.VlRecebido = reader("Vl_Recebido") Else Me.VlRecebido = Nothing
                    If Not reader("Vl_Saldo") Is DBNull.Value Then Me.VlSaldo = reader("Vl_Saldo") Else Me.VlSaldo = Nothing

                    If Not reader("No_CheckSum") Is DBNull.Value Then
                        Me.NoCheckSum = reader("No_CheckSum")
                    Else
                        Me.NoCheckSum = Nothing
                    End If

                End If

                ' Cleared even when no row was found, so the loaded state counts as unedited
                ' either way.
                _icFoiAtualizado = False

            Catch ex As Exception
                Throw ex
            Finally
                ' The reader is closed on success and failure alike; the check covers a failure
                ' inside the DAL call, before reader has been assigned.
                If Not reader Is Nothing Then reader.Close()
            End Try
        End If
    End Sub

    Friend Sub _salvar()
        Try

            ' Explicit modes skip the existence query; any other mode costs one extra round trip
            ' through _existe.
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then

                Me._incluir()

            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alteração Then

                Me._alterar()

            Else

                Dim _dal As IRecebivelCartaoDAL = FabricaDeDados.FabricarRecebivelCartaoDAL()

                ' An update chosen here runs with a mode other than Alteração, so _validar
                ' performs no checksum test on this path.
                If _dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdRecebivelCartao) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If

            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try
            Dim _dal As IRecebivelCartaoDAL = FabricaDeDados.FabricarRecebivelCartaoDAL()

            ' Validation comes first; outside Alteração mode it raises no error of its own. The
            ' whole object is then passed to the DAL insert.
            Me._validar()

            _dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            Me._validar()

            Dim _dal As IRecebivelCartaoDAL = FabricaDeDados.FabricarRecebivelCartaoDAL()

            ' Skips the DAL update when the stored row already holds the same fifteen compared
            ' values, so saving an unchanged record writes nothing.
            If Me._registroFoiAlterado() Then
                _dal._alterar(Me.BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim _dal As IRecebivelCartaoDAL = FabricaDeDados.FabricarRecebivelCartaoDAL()

            _dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdRecebivelCartao)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Re-reads the stored row into a copy carrying the same keys and compares it with this object.
    ''' If the row is missing, the copy keeps the copied values, compares equal and the result is
    ''' False; zero keys make _consultar throw.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim _copia As RecebivelCartaoBO = Me._clonarObjeto()
        _copia._consultar()
        Return Not Me._objetoEIgual(_copia)
    End Function

    Friend Function _clonarObjeto() As RecebivelCartaoBO
        ' The copy is built on this object's BDados so its reload reads from the same database;
        ' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied.
        Dim _clone As New RecebivelCartaoBO(Me.BDados)
        With _clone
            .CdAdministradoraCartao = Me.CdAdministradoraCartao
            .CdBandeiraCartao = Me.CdBandeiraCartao
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdRecebivelCartao = Me.CdRecebivelCartao
            .DtVencimento = Me.DtVencimento
            .DtVenda = Me.DtVenda
            .IcAtualizar = Me.IcAtualizar
            .IcSincronizado = Me.IcSincronizado
            .NoTipoRecebivelCartao = Me.NoTipoRecebivelCartao
            .VlAjuste = Me.VlAjuste
            .VlAReceber = Me.VlAReceber
            .VlDesconto = Me.VlDesconto
            .VlJurosAntecipacao = Me.VlJurosAntecipacao
            .VlRecebido = Me.VlRecebido
            .VlSaldo = Me.VlSaldo
        End With
        Return _clone
    End Function

    ''' <summary>
    ''' Field-by-field equality over the two keys and the thirteen other values, stopping at the
    ''' first difference; NoCheckSum and the mode flags take no part. Dates must match exactly, time
    ''' of day included.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal RecebivelCartaoBO As RecebivelCartaoBO) As Boolean
        With RecebivelCartaoBO
            If .CdAdministradoraCartao <> Me.CdAdministradoraCartao Then Return False
            If .CdBandeiraCartao <> Me.CdBandeiraCartao Then Return False
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .CdRecebivelCartao <> Me.CdRecebivelCartao Then Return False
            If .DtVencimento <> Me.DtVencimento Then Return False
            If .DtVenda <> Me.DtVenda Then Return False
            If .IcAtualizar <> Me.IcAtualizar Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NoTipoRecebivelCartao <> Me.NoTipoRecebivelCartao Then Return False
            If .VlAjuste <> Me.VlAjuste Then Return False
            If .VlAReceber <> Me.VlAReceber Then Return False
            If .VlDesconto <> Me.VlDesconto Then Return False
            If .VlJurosAntecipacao <> Me.VlJurosAntecipacao Then Return False
            If .VlRecebido <> Me.VlRecebido Then Return False
            If .VlSaldo <> Me.VlSaldo Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' Delegates to the DAL's identifier query for the current BDados and returns its result
    ''' unchanged.
    ''' </summary>
    Private Function _consultarIdentificadorRecebivelCartao(ByRef dal As IRecebivelCartaoDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()

        Dim _dal As IRecebivelCartaoDAL = FabricaDeDados.FabricarRecebivelCartaoDAL()

        Dim _validador As Integer
        Dim _exceptions As New List(Of ExceptionValidacaoVO)
        Dim _existeExcept As Boolean = False

        ' Exits before any check, so an object flagged as synchronizing is never rejected here.
        If Me.IcSincronizando Then Exit Sub

        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alteração Then

            ' Reads the checksum stored now; e.g. loaded with 7 while another save has since
            ' stored 8, the test 8 <> 7 adds an error and the update is refused.
            _validador = _dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.CdRecebivelCartao)

            If _validador <> Me.NoCheckSum Then
                _exceptions.Add(New ExceptionValidacaoVO("CdRecebivelCartao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                _existeExcept = True
            End If

        End If

        ' Errors are collected in a list and thrown together as one ErroValidacaoException whose
        ' message carries CdRecebivelCartao.
        If _existeExcept Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdRecebivelCartao.ToString), Nothing, _exceptions)
        End If

    End Sub

End Class
