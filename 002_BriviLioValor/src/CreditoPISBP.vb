' Business-layer service for PIS credit records that wraps a data-access object from
' FabricaDeDados with connection handling, a permission check and, for batch writes, transactions.
' A BancoDeDados is chosen by module in the public constructor or passed in through the Friend
' constructor, and every method works through it. Public methods open its connection, call
' _acessoPermitido, do their work and close the connection in Finally. Reads turn each
' DbDataReader row into a CreditoPISBO bound to the same BDados. Writes hand a CreditoPISBO this
' BDados through DefinirBDados before calling its own _salvar, _incluir, _alterar or _excluir,
' while the Friend _consultar and _obter leave opening and closing to the caller.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class CreditoPISBP


#Region " Método Construtor "
    ''' <summary>
    ''' Always throws, so a usable instance must come from a constructor that supplies a module or a
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CreditoPISBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module through the eleven Case branches; a module value
    ''' not listed leaves BDados as Nothing. Neither ByRef argument is reassigned here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Contabildiade : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Contabildiade)
            Case Enumerador.ModuloSistema.ContasAPagar : _BDados = New BancoDeDados(Enumerador.ModuloSistema.ContasAPagar)
            Case Enumerador.ModuloSistema.ContasAReceber : _BDados = New BancoDeDados(Enumerador.ModuloSistema.ContasAReceber)
            Case Enumerador.ModuloSistema.Creditos : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Creditos)
            Case Enumerador.ModuloSistema.EFD : _BDados = New BancoDeDados(Enumerador.ModuloSistema.EFD)
            Case Enumerador.ModuloSistema.EstoqueMensal : _BDados = New BancoDeDados(Enumerador.ModuloSistema.EstoqueMensal)
            Case Enumerador.ModuloSistema.Expedicao : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Expedicao)
            Case Enumerador.ModuloSistema.Imposto : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Imposto)
            Case Enumerador.ModuloSistema.NotasFiscais : _BDados = New BancoDeDados(Enumerador.ModuloSistema.NotasFiscais)
            Case Enumerador.ModuloSistema.Tributario : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Tributario)
            Case Enumerador.ModuloSistema.RegrasDeCreditos : _BDados = New BancoDeDados(Enumerador.ModuloSistema.RegrasDeCreditos)
        End Select

        ' Kept for _acessoPermitido, which passes it to Contexto._obterUsuario on every public
        ' call.
        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Takes an existing BancoDeDados instead of creating one, so code in the same assembly can
    ''' share a single database object, which is what the connection-less _consultar and _obter
    ''' expect.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

    ''' <summary>
    ''' Read-only auto-properties; the constructors write their backing fields _BDados and
    ''' _usuarioVO directly, and nothing in this class replaces them afterwards.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
    Public ReadOnly Property usuarioVO As UsuarioVO


    Public Event AndamentoCreditoPIS(DsAndamento As String)

    ''' <summary>
    ''' Returns every row the data-access query yields for the given filters as a new list; an empty
    ''' result gives an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(
        Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoAnoApuracao As Integer = 0, Optional ByVal NoAnoCredito As Integer = 0, Optional ByVal NoMesApuracao As Integer = 0, Optional ByVal NoMesCredito As Integer = 0) As List(Of CreditoPISBO)

        Dim _creditoPISdal As ICreditoPISDAL = FabricaDeDados.FabricarCreditoPISDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim Lista As New List(Of CreditoPISBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido looks
            ' up the user through the same BDados.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' Arguments left out arrive as 0 and are forwarded unchanged; how a zero filter is
            ' treated is decided by the data-access layer, not here.
            dr = _creditoPISdal._consultar(Me.BDados, CdPessoaUsuaria, NoAnoApuracao, NoAnoCredito, NoMesApuracao, NoMesCredito)
            Do While dr.Read()
                Dim CreditoPIS As New CreditoPISBO(Me.BDados)
                With CreditoPIS
                    ' Each column maps to one property: DBNull becomes Nothing, the default value
                    ' of that property's type, and any other value goes through CInt, CBool or
                    ' CDec, so a value that cannot convert throws and discards the whole list
                    ' being built.
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(dr("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                    If dr("No_AnoApuracao") IsNot DBNull.Value Then .NoAnoApuracao = CInt(dr("No_AnoApuracao")) Else .NoAnoApuracao = Nothing
                    If dr("No_AnoCredito") IsNot DBNull.Value Then .NoAnoCredito = CInt(dr("No_AnoCredito")) Else .NoAnoCredito = Nothing
                    If dr("No_MesApuracao") IsNot DBNull.Value Then .NoMesApuracao = CInt(dr("No_MesApuracao")) Else .NoMesApuracao = Nothing
                    If dr("No_MesCredito") IsNot DBNull.Value Then .NoMesCredito = CInt(dr("No_MesCredito")) Else .NoMesCredito = Nothing
                    If dr("Vl_Credito") IsNot DBNull.Value Then .VlCredito = CDec(dr("Vl_Credito")) Else .VlCredito = Nothing
                    If dr("Vl_CreditoDisponivelParaUtilizacao") IsNot DBNull.Value Then .VlCreditoDisponivelParaUtilizacao = CDec(dr("Vl_CreditoDisponivelParaUtilizacao")) Else .VlCreditoDisponivelParaUtilizacao = Nothing
                    If dr("Vl_CreditoExtemporaneo") IsNot DBNull.Value Then .VlCreditoExtemporaneo = CDec(dr("Vl_CreditoExtemporaneo")) Else .VlCreditoExtemporaneo = Nothing
                    If dr("Vl_CreditoPeriodoFuturo") IsNot DBNull.Value Then .VlCreditoPeriodoFuturo = CDec(dr("Vl_CreditoPeriodoFuturo")) Else .VlCreditoPeriodoFuturo = Nothing
                    If dr("Vl_CreditoUtilizadoEmPeriodosAnteriores") IsNot DBNull.Value Then .VlCreditoUtilizadoEmPeriodosAnteriores = CDec(dr("Vl_CreditoUtilizadoEmPeriodosAnteriores")) Else .VlCreditoUtilizadoEmPeriodosAnteriores = Nothing
                    If dr("Vl_CreditoUtilizadoNessePeriodo") IsNot DBNull.Value Then .VlCreditoUtilizadoNessePeriodo = CDec(dr("Vl_CreditoUtilizadoNessePeriodo")) Else .VlCreditoUtilizadoNessePeriodo = Nothing
                    If dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dr("No_CheckSum")) Else .NoCheckSum = Nothing
                End With
                Lista.Add(CreditoPIS)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and failure alike, so the connection is closed and the reader
            ' released even when the permission check or a conversion throws.
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return Lista
    End Function

    ''' <summary>
    ''' Looks up a single record by its five key parts and returns Nothing when the query yields no
    ''' row. The ByRef arguments are only read.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer,
                   ByRef NoAnoApuracao As Integer,
                   ByRef NoAnoCredito As Integer,
                   ByRef NoMesApuracao As Integer,
                   ByRef NoMesCredito As Integer) As CreditoPISBO
        ' The And operator evaluates all five comparisons and the guard fires only when every key
        ' part is zero: (0,0,0,0,0) throws, while (15,0,0,0,0) goes on to the query.
        If CdPessoaUsuaria = Nothing And NoAnoApuracao = Nothing And NoAnoCredito = Nothing And NoMesApuracao = Nothing And NoMesCredito = Nothing Then Throw New Exception("Erro na consulta da CreditoPIS, não foi informado o código para pesquisa")

        Dim _CreditoPISdal As ICreditoPISDAL = FabricaDeDados.FabricarCreditoPISDAL()
        Dim dr As Common.DbDataReader
        Dim CreditoPIS As CreditoPISBO = Nothing
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = _CreditoPISdal._obter(Me.BDados, CdPessoaUsuaria, NoAnoApuracao, NoAnoCredito, NoMesApuracao, NoMesCredito)

            ' Only the first row is mapped; any further rows the reader holds are ignored.
            If dr.Read Then
                Dim Registro As New CreditoPISBO(Me.BDados)
                With Registro
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(dr("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                    If dr("No_AnoApuracao") IsNot DBNull.Value Then .NoAnoApuracao = CInt(dr("No_AnoApuracao")) Else .NoAnoApuracao = Nothing
                    If dr("No_AnoCredito") IsNot DBNull.Value Then .NoAnoCredito = CInt(dr("No_AnoCredito")) Else .NoAnoCredito = Nothing
                    If dr("No_MesApuracao") IsNot DBNull.Value Then .NoMesApuracao = CInt(dr("No_MesApuracao")) Else .NoMesApuracao = Nothing
                    If dr("No_MesCredito") IsNot DBNull.Value Then .NoMesCredito = CInt(dr("No_MesCredito")) Else .NoMesCredito = Nothing
                    If dr("Vl_Credito") IsNot DBNull.Value Then .VlCredito = CDec(dr("Vl_Credito")) Else .VlCredito = Nothing
                    If dr("Vl_CreditoDisponivelParaUtilizacao") IsNot DBNull.Value Then .VlCreditoDisponivelParaUtilizacao = CDec(dr("Vl_CreditoDisponivelParaUtilizacao")) Else .VlCreditoDisponivelParaUtilizacao = Nothing
                    If dr("Vl_CreditoExtemporaneo") IsNot DBNull.Value Then .VlCreditoExtemporaneo = CDec(dr("Vl_CreditoExtemporaneo")) Else .VlCreditoExtemporaneo = Nothing
                    If dr("Vl_CreditoPeriodoFuturo") IsNot DBNull.Value Then .VlCreditoPeriodoFuturo = CDec(dr("Vl_CreditoPeriodoFuturo")) Else .VlCreditoPeriodoFuturo = Nothing
                    If dr("Vl_CreditoUtilizadoEmPeriodosAnteriores") IsNot DBNull.Value Then .VlCreditoUtilizadoEmPeriodosAnteriores = CDec(dr("Vl_CreditoUtilizadoEmPeriodosAnteriores")) Else .VlCreditoUtilizadoEmPeriodosAnteriores = Nothing
                    If dr("Vl_CreditoUtilizadoNessePeriodo") IsNot DBNull.Value Then .VlCreditoUtilizadoNessePeriodo = CDec(dr("Vl_CreditoUtilizadoNessePeriodo")) Else .VlCreditoUtilizadoNessePeriodo = Nothing
                    If dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dr("No_CheckSum")) Else .NoCheckSum = Nothing
                End With
                CreditoPIS = Registro
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return CreditoPIS

    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection, so BDados must
    ''' already be open, as happens when it is shared through the Friend constructor. The permission
    ''' check still runs against that open connection, and the reader is still closed in Finally.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoAnoApuracao As Integer = 0, Optional ByVal NoAnoCredito As Integer = 0, Optional ByVal NoMesApuracao As Integer = 0, Optional ByVal NoMesCredito As Integer = 0) As List(Of CreditoPISBO)

        Dim _creditoPISdal As ICreditoPISDAL = FabricaDeDados.FabricarCreditoPISDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim Lista As New List(Of CreditoPISBO)
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = _creditoPISdal._consultar(Me.BDados, CdPessoaUsuaria, NoAnoApuracao, NoAnoCredito, NoMesApuracao, NoMesCredito)
            Do While dr.Read()
                Dim CreditoPIS As New CreditoPISBO(Me.BDados)
                With CreditoPIS
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(dr("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                    If dr("No_AnoApuracao") IsNot DBNull.Value Then .NoAnoApuracao = CInt(dr("No_AnoApuracao")) Else .NoAnoApuracao = Nothing
                    If dr("No_AnoCredito") IsNot DBNull.Value Then .NoAnoCredito = CInt(dr("No_AnoCredito")) Else .NoAnoCredito = Nothing
                    If dr("No_MesApuracao") IsNot DBNull.Value Then .NoMesApuracao = CInt(dr("No_MesApuracao")) Else .NoMesApuracao = Nothing
                    If dr("No_MesCredito") IsNot DBNull.Value Then .NoMesCredito = CInt(dr("No_MesCredito")) Else .NoMesCredito = Nothing
                    If dr("Vl_Credito") IsNot DBNull.Value Then .VlCredito = CDec(dr("Vl_Credito")) Else .VlCredito = Nothing
                    If dr("Vl_CreditoDisponivelParaUtilizacao") IsNot DBNull.Value Then .VlCreditoDisponivelParaUtilizacao = CDec(dr("Vl_CreditoDisponivelParaUtilizacao")) Else .VlCreditoDisponivelParaUtilizacao = Nothing
                    If dr("Vl_CreditoExtemporaneo") IsNot DBNull.Value Then .VlCreditoExtemporaneo = CDec(dr("Vl_CreditoExtemporaneo")) Else .VlCreditoExtemporaneo = Nothing
                    If dr("Vl_CreditoPeriodoFuturo") IsNot DBNull.Value Then .VlCreditoPeriodoFuturo = CDec(dr("Vl_CreditoPeriodoFuturo")) Else .VlCreditoPeriodoFuturo = Nothing
                    If dr("Vl_CreditoUtilizadoEmPeriodosAnteriores") IsNot DBNull.Value Then .VlCreditoUtilizadoEmPeriodosAnteriores = CDec(dr("Vl_CreditoUtilizadoEmPeriodosAnteriores")) Else .VlCreditoUtilizadoEmPeriodosAnteriores = Nothing
                    If dr("Vl_CreditoUtilizadoNessePeriodo") IsNot DBNull.Value Then .VlCreditoUtilizadoNessePeriodo = CDec(dr("Vl_CreditoUtilizadoNessePeriodo")) Else .VlCreditoUtilizadoNessePeriodo = Nothing
                    If dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dr("No_CheckSum")) Else .NoCheckSum = Nothing
                End With
                Lista.Add(CreditoPIS)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return Lista
    End Function

    ''' <summary>
    ''' Connection-less twin of Obter: same all-zero guard, same first-row mapping, same Nothing
    ''' when no row, with opening and closing the connection left to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer,
                   ByRef NoAnoApuracao As Integer,
                   ByRef NoAnoCredito As Integer,
                   ByRef NoMesApuracao As Integer,
                   ByRef NoMesCredito As Integer) As CreditoPISBO
        If CdPessoaUsuaria = Nothing And NoAnoApuracao = Nothing And NoAnoCredito = Nothing And NoMesApuracao = Nothing And NoMesCredito = Nothing Then Throw New Exception("Erro na consulta da CreditoPIS, não foi informado o código para pesquisa")

        Dim _CreditoPISdal As ICreditoPISDAL = FabricaDeDados.FabricarCreditoPISDAL()
        Dim dr As Common.DbDataReader
        Dim CreditoPIS As CreditoPISBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = _CreditoPISdal._obter(Me.BDados, CdPessoaUsuaria, NoAnoApuracao, NoAnoCredito, NoMesApuracao, NoMesCredito)

            If dr.Read Then
                Dim Registro As New CreditoPISBO(Me.BDados)
                With Registro
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(dr("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                    If dr("No_AnoApuracao") IsNot DBNull.Value Then .NoAnoApuracao = CInt(dr("No_AnoApuracao")) Else .NoAnoApuracao = Nothing
                    If dr("No_AnoCredito") IsNot DBNull.Value Then .NoAnoCredito = CInt(dr("No_AnoCredito")) Else .NoAnoCredito = Nothing
                    If dr("No_MesApuracao") IsNot DBNull.Value Then .NoMesApuracao = CInt(dr("No_MesApuracao")) Else .NoMesApuracao = Nothing
                    If dr("No_MesCredito") IsNot DBNull.Value Then .NoMesCredito = CInt(dr("No_MesCredito")) Else .NoMesCredito = Nothing
                    If dr("Vl_Credito") IsNot DBNull.Value Then .VlCredito = CDec(dr("Vl_Credito")) Else .VlCredito = Nothing
                    If dr("Vl_CreditoDisponivelParaUtilizacao") IsNot DBNull.Value Then .VlCreditoDisponivelParaUtilizacao = CDec(dr("Vl_CreditoDisponivelParaUtilizacao")) Else .VlCreditoDisponivelParaUtilizacao = Nothing
                    If dr("Vl_CreditoExtemporaneo") IsNot DBNull.Value Then .VlCreditoExtemporaneo = CDec(dr("Vl_CreditoExtemporaneo")) Else .VlCreditoExtemporaneo = Nothing
                    If dr("Vl_CreditoPeriodoFuturo") IsNot DBNull.Value Then .VlCreditoPeriodoFuturo = CDec(dr("Vl_CreditoPeriodoFuturo")) Else .VlCreditoPeriodoFuturo = Nothing
                    If dr("Vl_CreditoUtilizadoEmPeriodosAnteriores") IsNot DBNull.Value Then .VlCreditoUtilizadoEmPeriodosAnteriores = CDec(dr("Vl_CreditoUtilizadoEmPeriodosAnteriores")) Else .VlCreditoUtilizadoEmPeriodosAnteriores = Nothing
                    If dr("Vl_CreditoUtilizadoNessePeriodo") IsNot DBNull.Value Then .VlCreditoUtilizadoNessePeriodo = CDec(dr("Vl_CreditoUtilizadoNessePeriodo")) Else .VlCreditoUtilizadoNessePeriodo = Nothing
                    If dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dr("No_CheckSum")) Else .NoCheckSum = Nothing
                End With
                CreditoPIS = Registro
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return CreditoPIS

    End Function

    ''' <summary>
    ''' Saves a batch of records in one transaction, writing only the ones marked as changed.
    ''' </summary>
    Public Sub Salvar(ByRef CreditoPISBO As List(Of CreditoPISBO))
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' The connection used for the permission check is closed and reopened inside the
            ' scope, because an ADO.NET connection joins an ambient TransactionScope when it is
            ' opened, not afterwards.
            Me.BDados.FecharConexao()
            ' RequiresNew starts a fresh transaction even when the caller is already inside one,
            ' so this batch commits or rolls back on its own.
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each b In CreditoPISBO
                    ' Records whose FoiAtualizado is False are skipped entirely; each one that is
                    ' saved is first rebound to this BDados so its _salvar runs on the connection
                    ' opened inside the scope.
                    If b.FoiAtualizado Then
                        b.DefinirBDados(Me.BDados)
                        b._salvar()
                    End If
                Next
                ' Reached only when every _salvar succeeded; an exception leaves the Using block
                ' without Complete, and disposing the scope then rolls back all saves made in this
                ' batch.
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection that was reopened inside the scope, whether the batch
            ' committed or not.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record form of the batch Salvar with the same check, close, reopen-in-scope order,
    ''' but it saves without looking at FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef CreditoPISBO As CreditoPISBO)
        Try
            Me.BDados.AbrirConexao()


            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            Me.BDados.FecharConexao()

            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                CreditoPISBO.DefinirBDados(Me.BDados)
                CreditoPISBO._salvar()

                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Checks the "Incluir" permission and hands back an empty CreditoPISBO bound to BDados. The
    ''' Finally closes the connection after the return value is built, so the new object holds a
    ''' closed BancoDeDados until later work opens it again.
    ''' </summary>
    Public Function Novo() As CreditoPISBO
        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Return New CreditoPISBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record on the plain connection, without a TransactionScope, and returns whatever
    ''' Integer the record's _incluir produces, unchanged.
    ''' </summary>
    Public Function Incluir(ByRef CreditoPIS As CreditoPISBO) As Integer
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            CreditoPIS.DefinirBDados(Me.BDados)
            Return CreditoPIS._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one record directly on the open connection; unlike Salvar it opens no
    ''' TransactionScope, so a failure inside _alterar is not rolled back here.
    ''' </summary>
    Public Sub Alterar(ByRef CreditoPIS As CreditoPISBO)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            CreditoPIS.DefinirBDados(Me.BDados)
            CreditoPIS._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every record in the list, with no FoiAtualizado filter, inside one RequiresNew
    ''' transaction: if any _excluir throws, Complete is skipped and all deletes in the batch roll
    ''' back. An empty list commits an empty transaction. IcSincronizando is not read in this
    ''' method.
    ''' </summary>
    Public Overloads Sub Excluir(ByRef CreditoPISBO As List(Of CreditoPISBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()
            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each b In CreditoPISBO
                    b.DefinirBDados(Me.BDados)
                    b._excluir()
                Next
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record delete following the same check, close, reopen-in-scope, Complete order as the
    ''' batch form.
    ''' </summary>
    Public Overloads Sub Excluir(ByRef CreditoPISBO As CreditoPISBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            Me.BDados.FecharConexao()

            Using tx As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                CreditoPISBO.DefinirBDados(Me.BDados)
                CreditoPISBO._excluir()

                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Returns whether the named operation is allowed, after loading the user for usuarioVO through
    ''' BDados, which is why each public caller opens the connection before calling it.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim autorizado As Boolean = False

        Dim Usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' The decision rests on the operation name alone: each of the five listed names yields
        ' True, e.g. "Consultar" returns True, while any other string, such as "Listar", throws
        ' ErroGenericoException with that name in the message.
        Select Case dsMetodo
            Case "Consultar" : autorizado = True
            Case "Incluir" : autorizado = True
            Case "Alterar" : autorizado = True
            Case "Excluir" : autorizado = True
            Case "Imprimir" : autorizado = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return autorizado
    End Function


End Class
