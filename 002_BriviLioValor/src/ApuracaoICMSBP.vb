' Handles the business-layer side of ICMS apuração records, each identified by person, year and
' month. It sits between callers and a data-access object that FabricaDeDados builds fresh on
' every call. Each public method opens the shared BancoDeDados connection, asks _acessoPermitido
' about the named operation, does its work, and closes the connection in a Finally block. The
' Friend and underscore methods leave the connection alone so that a caller that already owns it
' can reuse them. Reads turn each DbDataReader row into an ApuracaoICMSBO bound to the same
' BancoDeDados. Salvar and Excluir reopen the connection inside a new TransactionScope and call
' the BO's own write method, so nothing is kept unless Complete is reached.
Imports System.Transactions

''' <summary>
''' One instance holds a single BancoDeDados and a single UsuarioVO for its whole life. Both are set
''' only by the constructors and read through the read-only properties, so every query, permission
''' lookup and BO made by one instance goes through the same database object.
''' </summary>
Public Class ApuracaoICMSBP

#Region "[ Construtores ]"

    ''' <summary>
    ''' Always throws. An instance can only be built with a module and a user, or with an existing
    ''' BancoDeDados through the Friend overload.
    ''' </summary>
    Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ApuracaoICMSBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a new BancoDeDados for the given module, passing the matched enum value straight
    ''' through with the same second argument in every branch. A new module is supported by adding
    ''' one more Case of the same shape. Both parameters are ByRef, but neither is reassigned here.
    ''' </summary>
    Sub New(ByRef NoModuloSistema As Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Global.BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.Gestao
                Me._BDados = New BancoDeDados(Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.Gestao, "")
            Case Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.FrotaEmpresa
                Me._BDados = New BancoDeDados(Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.FrotaEmpresa, "")
            Case Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.WebValor
                Me._BDados = New BancoDeDados(Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.WebValor, "")
            Case Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.Escrita
                Me._BDados = New BancoDeDados(Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.Escrita, "")
            Case Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.PreDocumento
                Me._BDados = New BancoDeDados(Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.PreDocumento, "")
            ' FrotaPessoal also gets its own BancoDeDados.
            Case Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.FrotaPessoal
                Me._BDados = New BancoDeDados(Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.FrotaPessoal, "")
            ' A module not listed at all leaves BDados as Nothing.
            Case Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.Autonomo
                Me._BDados = New BancoDeDados(Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.Autonomo, "")
            Case Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.Sincronizador
                Me._BDados = New BancoDeDados(Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.Sincronizador, "")
            Case Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.Maintenance
                Me._BDados = New BancoDeDados(Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.Maintenance, "")
            Case Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.PortalOnline
                Me._BDados = New BancoDeDados(Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.PortalOnline, "")
            Case Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.PortalBytewise
                Me._BDados = New BancoDeDados(Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.PortalBytewise, "")
            Case Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.BotCobranca
                Me._BDados = New BancoDeDados(Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.BotCobranca, "")
            Case Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.SuporteJuridico
                Me._BDados = New BancoDeDados(Global.BriviLio.Valor.Comum.Enumerador.ModuloSistema.SuporteJuridico, "")
        End Select
        ' The user is stored exactly as passed. Nothing here checks it; it is only used later,
        ' when _acessoPermitido hands it to Contexto._obterUsuario together with BDados.
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados built elsewhere in the assembly instead of creating one. This object
    ''' then shares that instance's connection state, including any transaction it is open in. The
    ''' Friend _consultar and _obter, and _existe, suit this case because they neither open nor
    ''' close the connection themselves.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Global.BriviLio.Valor.Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "[ Propriedades ]"

    ''' <summary>
    ''' Assigned only in the constructors. It is passed to every DAL call, to the user lookup in
    ''' _acessoPermitido, to each BO created by the reads and Novo, and to every BO given to the
    ''' write methods through DefinirBDados.
    ''' </summary>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Propriedade que armazena o Objeto com as operacões atravez de Consultar, Incluir, Alterar, Excluir, Obter
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    ''' <summary>
    ''' User identity passed to Contexto._obterUsuario on every permission check. Like _BDados, it
    ''' is fixed once the object is built.
    ''' </summary>
    Private _usuarioVO As Global.BriviLio.Valor.Comum.UsuarioVO

    Public ReadOnly Property usuarioVO() As Global.BriviLio.Valor.Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

#End Region

#Region "[ Métodos ]"

#Region " Metodos Microsoft"
    ''' <summary>
    ''' Método Responsável em retornar os dados.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Objeto de Comum.CdPessoaUsuaria</param>
    ''' <param name="NoAno">Objeto de Comum.NoAno</param>
    ''' <param name="NoMes">Objeto de Comum.NoMes</param>
    ''' <returns>List(Of ApuracaoICMSBO)</returns>
    ''' <remarks>Dado que essa função é chamada por layers diferentes das 3 do sistema, não pode ser marcada com o DebuggerStepThroughAttribute pois por algum motivo essa opção para o código quando vc olha o stack de chamadas, para a camada antes da 1a. camada (onde o desenvolvedor começou a explorar o stack).</remarks>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoAno As Integer = 0, Optional ByVal NoMes As Integer = 0) As List(Of ApuracaoICMSBO)
        ' The data-access object comes from the factory on each call and is never stored on the
        ' instance, so separate calls share only BDados.
        Dim _ApuracaoICMSDAL As IApuracaoICMSDAL _
        = Global.BriviLio.Valor.FabricaDeDados.FabricarApuracaoICMSDAL()
        ' Starts as Nothing so the Finally block can tell whether a reader was obtained. This
        ' matters when AbrirConexao, the permission check or the DAL call throws before dr is
        ' assigned.
        Dim dr As Data.Common.DbDataReader = Nothing
        Dim listRet As New List(Of ApuracaoICMSBO)
        Try
            ' The connection is opened before the permission check, so the user lookup inside
            ' _acessoPermitido, which receives BDados, runs on an open connection.
            Me.BDados.AbrirConexao()
            'validar UsuarioVO.
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            With _ApuracaoICMSDAL
                ' The three filters go to the DAL unchanged, and each one defaults to 0 when
                ' omitted. What a 0 filter selects is decided by the DAL query, not here.
                dr = .[_consultar](Me.BDados, CdPessoaUsuaria, NoAno, NoMes)
                ' Each row read gives one new BO. When the reader has no rows, the loop body never
                ' runs and the caller gets an empty list rather than Nothing.
                Do While dr.Read
                    ' Each BO is built with this object's BancoDeDados, so the objects in the
                    ' returned list share the database instance of the BP that read them.
                    Dim obj As New ApuracaoICMSBO(Me.BDados)
                    With obj
                        ' Every column follows the same rule: a database NULL becomes Nothing. If
                        ' the property is a value type, Nothing means that type's default, so a
                        ' NULL key and a stored 0 would then look the same to the caller.
                        If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                            .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                        Else
                            .CdPessoaUsuaria = Nothing
                        End If

                        ' Ic_Sincronizado is the only column whose NULL is turned into an explicit
                        ' False rather than Nothing. A row with no sync flag therefore reads as
                        ' not synchronised.
                        If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                            .IcSincronizado = dr("Ic_Sincronizado")
                        Else
                            .IcSincronizado = False
                        End If

                        If dr("No_Ano") IsNot DBNull.Value Then
                            .NoAno = dr("No_Ano")
                        Else
                            .NoAno = Nothing
                        End If

                        If dr("No_FolhaInicialRegistroEntrada") IsNot DBNull.Value Then
                            .NoFolhaInicialRegistroEntrada = dr("No_FolhaInicialRegistroEntrada")
                        Else
                            .NoFolhaInicialRegistroEntrada = Nothing
                        End If

                        If dr("No_FolhaInicialRegistroSaida") IsNot DBNull.Value Then
                            .NoFolhaInicialRegistroSaida = dr("No_FolhaInicialRegistroSaida")
                        Else
                            .NoFolhaInicialRegistroSaida = Nothing
                        End If

                        If dr("No_Mes") IsNot DBNull.Value Then
                            .NoMes = dr("No_Mes")
                        Else
                            .NoMes = Nothing
                        End If

                        ' Both credit-adjustment columns, the one with 2 in its name and the one
                        ' without, are copied independently. Neither is derived from the other
                        ' here.
                        If dr("Vl_AjusteCredito2ICMS") IsNot DBNull.Value Then
                            .VlAjusteCredito2ICMS = dr("Vl_AjusteCredito2ICMS")
                        Else
                            .VlAjusteCredito2ICMS = Nothing
                        End If

                        If dr("Vl_AjusteCreditoICMS") IsNot DBNull.Value Then
                            .VlAjusteCreditoICMS = dr("Vl_AjusteCreditoICMS")
                        Else
                            .VlAjusteCreditoICMS = Nothing
                        End If

                        If dr("Vl_AjusteDebito2ICMS") IsNot DBNull.Value Then
                            .VlAjusteDebito2ICMS = dr("Vl_AjusteDebito2ICMS")
                        Else
                            .VlAjusteDebito2ICMS = Nothing
                        End If

                        If dr("Vl_AjusteDebitoICMS") IsNot DBNull.Value Then
                            .VlAjusteDebitoICMS = dr("Vl_AjusteDebitoICMS")
                        Else
                            .VlAjusteDebitoICMS = Nothing
                        End If

                        If dr("Vl_ARecolherICMS") IsNot DBNull.Value Then
                            .VlARecolherICMS = dr("Vl_ARecolherICMS")
                        Else
                            .VlARecolherICMS = Nothing
                        End If

                        If dr("Vl_DebitoEspecialICMS") IsNot DBNull.Value Then
                            .VlDebitoEspecialICMS = dr("Vl_DebitoEspecialICMS")
                        Else
                            .VlDebitoEspecialICMS = Nothing
                        End If

                        If dr("Vl_DebitoICMS") IsNot DBNull.Value Then
                            .VlDebitoICMS = dr("Vl_DebitoICMS")
                        Else
                            .VlDebitoICMS = Nothing
                        End If

                        If dr("Vl_DeducoesICMS") IsNot DBNull.Value Then
                            .VlDeducoesICMS = dr("Vl_DeducoesICMS")
                        Else
                            .VlDeducoesICMS = Nothing
                        End If

                        If dr("Vl_EstornoCreditoICMS") IsNot DBNull.Value Then
                            .VlEstornoCreditoICMS = dr("Vl_EstornoCreditoICMS")
                        Else
                            .VlEstornoCreditoICMS = Nothing
                        End If

                        If dr("Vl_EstornoDebitoICMS") IsNot DBNull.Value Then
                            .VlEstornoDebitoICMS = dr("Vl_EstornoDebitoICMS")
                        Else
                            .VlEstornoDebitoICMS = Nothing
                        End If

                        ' The balance columns are copied as stored. No total or balance is
                        ' recomputed here from the debit, credit or adjustment values read above.
                        If dr("Vl_SaldoICMS") IsNot DBNull.Value Then
                            .VlSaldoICMS = dr("Vl_SaldoICMS")
                        Else
                            .VlSaldoICMS = Nothing
                        End If

                        If dr("Vl_SaldoICMSATransportar") IsNot DBNull.Value Then
                            .VlSaldoICMSATransportar = dr("Vl_SaldoICMSATransportar")
                        Else
                            .VlSaldoICMSATransportar = Nothing
                        End If

                        If dr("Vl_SaldoICMSMesAnterior") IsNot DBNull.Value Then
                            .VlSaldoICMSMesAnterior = dr("Vl_SaldoICMSMesAnterior")
                        Else
                            .VlSaldoICMSMesAnterior = Nothing
                        End If

                        If dr("Vl_TotalCreditoICMS") IsNot DBNull.Value Then
                            .VlTotalCreditoICMS = dr("Vl_TotalCreditoICMS")
                        Else
                            .VlTotalCreditoICMS = Nothing
                        End If

                        ' No_CheckSum is copied as read, with NULL becoming Nothing like the other
                        ' columns. No checksum is computed or compared in this method.
                        If dr("No_CheckSum") IsNot DBNull.Value Then
                            .NoCheckSum = dr("No_CheckSum")
                        Else
                            .NoCheckSum = Nothing
                        End If

                    End With
                    ' The BO is added only after all columns are mapped. An exception on any
                    ' column therefore leaves it out, and the whole call fails.
                    listRet.Add(obj)
                Loop
            End With
        Catch ex As Exception
            ' Rethrows the exception. The Finally block still runs first, closing the connection
            ' and any reader.
            Throw ex
        Finally
            ' Closes the connection first and then the reader. When dr is still Nothing, only the
            ' connection is closed.
            Me.BDados.FecharConexao()
            If Not dr Is Nothing Then dr.Close()
        End Try
        ' Reached only when no exception occurred, so a partial list is never returned.
        Return listRet
    End Function

    ''' <summary>
    ''' Método Responsável em retornar um objeto unico de cada vez e seus respectivos dados.
    ''' </summary>         
    ''' <returns>ApuracaoICMSBO</returns>
    ''' <param name="CdPessoaUsuaria">Objeto de Comum.CdPessoaUsuaria</param>
    ''' <param name="NoAno">Objeto de Comum.NoAno</param>
    ''' <param name="NoMes">Objeto de Comum.NoMes</param>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As ApuracaoICMSBO
        ' Comparing an Integer with Nothing compares it with 0, and And evaluates all three tests.
        ' The call is therefore refused only when all three keys are 0: for example, (0, 0, 3)
        ' passes and goes to the DAL.
        If CdPessoaUsuaria = Nothing And NoAno = Nothing And NoMes = Nothing Then
            Throw New Exception("Erro na consulta da ApuracaoICMS, não foi informado o código para pesquisa")
        End If

        Dim _ApuracaoICMSDAL As IApuracaoICMSDAL _
        = Global.BriviLio.Valor.FabricaDeDados.FabricarApuracaoICMSDAL()
        Dim dr As Data.Common.DbDataReader
        ' Stays Nothing when the reader returns no row. A missing record reaches the caller as
        ' Nothing, not as an exception.
        Dim objRet As ApuracaoICMSBO = Nothing
        Try
            ' Opened before the permission check for the same reason as in Consultar: the user
            ' lookup runs on BDados.
            Me.BDados.AbrirConexao()
            'validar UsuarioVO.
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            With _ApuracaoICMSDAL
                ' The keys are ByRef here and are passed straight on to the DAL's _obter.
                dr = .[_obter](Me.BDados, CdPessoaUsuaria, NoAno, NoMes)
                ' Only the first row is read. Any further rows the DAL returns are ignored and
                ' closed with the reader.
                If dr.Read Then
                    ' Uses the same column mapping as Consultar: NULL becomes Nothing, except
                    ' Ic_Sincronizado, which becomes False.
                    Dim obj As New Global.BriviLio.Valor.ApuracaoICMSBO(Me.BDados)
                    With obj
                        If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                            .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                        Else
                            .CdPessoaUsuaria = Nothing
                        End If

                        If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                            .IcSincronizado = dr("Ic_Sincronizado")
                        Else
                            .IcSincronizado = False
                        End If

                        If dr("No_Ano") IsNot DBNull.Value Then
                            .NoAno = dr("No_Ano")
                        Else
                            .NoAno = Nothing
                        End If

                        If dr("No_FolhaInicialRegistroEntrada") IsNot DBNull.Value Then
                            .NoFolhaInicialRegistroEntrada = dr("No_FolhaInicialRegistroEntrada")
                        Else
                            .NoFolhaInicialRegistroEntrada = Nothing
                        End If

                        If dr("No_FolhaInicialRegistroSaida") IsNot DBNull.Value Then
                            .NoFolhaInicialRegistroSaida = dr("No_FolhaInicialRegistroSaida")
                        Else
                            .NoFolhaInicialRegistroSaida = Nothing
                        End If

                        If dr("No_Mes") IsNot DBNull.Value Then
                            .NoMes = dr("No_Mes")
                        Else
                            .NoMes = Nothing
                        End If

                        If dr("Vl_AjusteCredito2ICMS") IsNot DBNull.Value Then
                            .VlAjusteCredito2ICMS = dr("Vl_AjusteCredito2ICMS")
                        Else
                            .VlAjusteCredito2ICMS = Nothing
                        End If

                        If dr("Vl_AjusteCreditoICMS") IsNot DBNull.Value Then
                            .VlAjusteCreditoICMS = dr("Vl_AjusteCreditoICMS")
                        Else
                            .VlAjusteCreditoICMS = Nothing
                        End If

                        If dr("Vl_AjusteDebito2ICMS") IsNot DBNull.Value Then
                            .VlAjusteDebito2ICMS = dr("Vl_AjusteDebito2ICMS")
                        Else
                            .VlAjusteDebito2ICMS = Nothing
                        End If

                        If dr("Vl_AjusteDebitoICMS") IsNot DBNull.Value Then
                            .VlAjusteDebitoICMS = dr("Vl_AjusteDebitoICMS")
                        Else
                            .VlAjusteDebitoICMS = Nothing
                        End If

                        If dr("Vl_ARecolherICMS") IsNot DBNull.Value Then
                            .VlARecolherICMS = dr("Vl_ARecolherICMS")
                        Else
                            .VlARecolherICMS = Nothing
                        End If

                        If dr("Vl_DebitoEspecialICMS") IsNot DBNull.Value Then
                            .VlDebitoEspecialICMS = dr("Vl_DebitoEspecialICMS")
                        Else
                            .VlDebitoEspecialICMS = Nothing
                        End If

                        If dr("Vl_DebitoICMS") IsNot DBNull.Value Then
                            .VlDebitoICMS = dr("Vl_DebitoICMS")
                        Else
                            .VlDebitoICMS = Nothing
                        End If

                        If dr("Vl_DeducoesICMS") IsNot DBNull.Value Then
                            .VlDeducoesICMS = dr("Vl_DeducoesICMS")
                        Else
                            .VlDeducoesICMS = Nothing
                        End If

                        If dr("Vl_EstornoCreditoICMS") IsNot DBNull.Value Then
                            .VlEstornoCreditoICMS = dr("Vl_EstornoCreditoICMS")
                        Else
                            .VlEstornoCreditoICMS = Nothing
                        End If

                        If dr("Vl_EstornoDebitoICMS") IsNot DBNull.Value Then
                            .VlEstornoDebitoICMS = dr("Vl_EstornoDebitoICMS")
                        Else
                            .VlEstornoDebitoICMS = Nothing
                        End If

                        If dr("Vl_SaldoICMS") IsNot DBNull.Value Then
                            .VlSaldoICMS = dr("Vl_SaldoICMS")
                        Else
                            .VlSaldoICMS = Nothing
                        End If

                        If dr("Vl_SaldoICMSATransportar") IsNot DBNull.Value Then
                            .VlSaldoICMSATransportar = dr("Vl_SaldoICMSATransportar")
                        Else
                            .VlSaldoICMSATransportar = Nothing
                        End If

                        If dr("Vl_SaldoICMSMesAnterior") IsNot DBNull.Value Then
                            .VlSaldoICMSMesAnterior = dr("Vl_SaldoICMSMesAnterior")
                        Else
                            .VlSaldoICMSMesAnterior = Nothing
                        End If

                        If dr("Vl_TotalCreditoICMS") IsNot DBNull.Value Then
                            .VlTotalCreditoICMS = dr("Vl_TotalCreditoICMS")
                        Else
                            .VlTotalCreditoICMS = Nothing
                        End If

                        If dr("No_CheckSum") IsNot DBNull.Value Then
                            .NoCheckSum = dr("No_CheckSum")
                        Else
                            .NoCheckSum = Nothing
                        End If

                    End With
                    ' objRet is assigned only after every column has been mapped. An error part
                    ' way through leaves it Nothing, and the exception propagates.
                    objRet = obj
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            ' Same cleanup order as Consultar: the connection is closed, then the reader if one
            ' was obtained.
            Me.BDados.FecharConexao()
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return objRet
    End Function

    ''' <summary>
    ''' Método Responsável em retornar os dados.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Objeto de Comum.CdPessoaUsuaria</param>
    ''' <param name="NoAno">Objeto de Comum.NoAno</param>
    ''' <param name="NoMes">Objeto de Comum.NoMes</param>
    ''' <returns>List(Of ApuracaoICMSBO)</returns>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoAno As Integer = 0, Optional ByVal NoMes As Integer = 0) As List(Of ApuracaoICMSBO)
        ' Unlike Consultar, this version never opens or closes the connection. The caller must
        ' already have BDados open, for example inside a transaction it controls. The reader is
        ' still closed here.
        Dim _ApuracaoICMSDAL As IApuracaoICMSDAL _
        = Global.BriviLio.Valor.FabricaDeDados.FabricarApuracaoICMSDAL()
        Dim dr As Data.Common.DbDataReader = Nothing
        Dim listRet As New List(Of ApuracaoICMSBO)
        Try
            'validar UsuarioVO.
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            With _ApuracaoICMSDAL
                ' The filters and their 0 defaults behave as in Consultar. Only the connection
                ' handling differs.
                dr = .[_consultar](Me.BDados, CdPessoaUsuaria, NoAno, NoMes)
                ' With no rows, an empty list is returned, as in the public version.
                Do While dr.Read
                    ' Each BO receives the caller-owned BancoDeDados, so any later write through
                    ' these objects runs on that same instance.
                    Dim obj As New ApuracaoICMSBO(Me.BDados)
                    With obj
                        If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                            .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                        Else
                            .CdPessoaUsuaria = Nothing
                        End If

                        If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                            .IcSincronizado = dr("Ic_Sincronizado")
                        Else
                            .IcSincronizado = False
                        End If

                        If dr("No_Ano") IsNot DBNull.Value Then
                            .NoAno = dr("No_Ano")
                        Else
                            .NoAno = Nothing
                        End If

                        If dr("No_FolhaInicialRegistroEntrada") IsNot DBNull.Value Then
                            .NoFolhaInicialRegistroEntrada = dr("No_FolhaInicialRegistroEntrada")
                        Else
                            .NoFolhaInicialRegistroEntrada = Nothing
                        End If

                        If dr("No_FolhaInicialRegistroSaida") IsNot DBNull.Value Then
                            .NoFolhaInicialRegistroSaida = dr("No_FolhaInicialRegistroSaida")
                        Else
                            .NoFolhaInicialRegistroSaida = Nothing
                        End If

                        If dr("No_Mes") IsNot DBNull.Value Then
                            .NoMes = dr("No_Mes")
                        Else
                            .NoMes = Nothing
                        End If

                        If dr("Vl_AjusteCredito2ICMS") IsNot DBNull.Value Then
                            .VlAjusteCredito2ICMS = dr("Vl_AjusteCredito2ICMS")
                        Else
                            .VlAjusteCredito2ICMS = Nothing
                        End If

                        If dr("Vl_AjusteCreditoICMS") IsNot DBNull.Value Then
                            .VlAjusteCreditoICMS = dr("Vl_AjusteCreditoICMS")
                        Else
                            .VlAjusteCreditoICMS = Nothing
                        End If

                        If dr("Vl_AjusteDebito2ICMS") IsNot DBNull.Value Then
                            .VlAjusteDebito2ICMS = dr("Vl_AjusteDebito2ICMS")
                        Else
                            .VlAjusteDebito2ICMS = Nothing
                        End If

                        If dr("Vl_AjusteDebitoICMS") IsNot DBNull.Value Then
                            .VlAjusteDebitoICMS = dr("Vl_AjusteDebitoICMS")
                        Else
                            .VlAjusteDebitoICMS = Nothing
                        End If

                        If dr("Vl_ARecolherICMS") IsNot DBNull.Value Then
                            .VlARecolherICMS = dr("Vl_ARecolherICMS")
                        Else
                            .VlARecolherICMS = Nothing
                        End If

                        If dr("Vl_DebitoEspecialICMS") IsNot DBNull.Value Then
                            .VlDebitoEspecialICMS = dr("Vl_DebitoEspecialICMS")
                        Else
                            .VlDebitoEspecialICMS = Nothing
                        End If

                        If dr("Vl_DebitoICMS") IsNot DBNull.Value Then
                            .VlDebitoICMS = dr("Vl_DebitoICMS")
                        Else
                            .VlDebitoICMS = Nothing
                        End If

                        If dr("Vl_DeducoesICMS") IsNot DBNull.Value Then
                            .VlDeducoesICMS = dr("Vl_DeducoesICMS")
                        Else
                            .VlDeducoesICMS = Nothing
                        End If

                        If dr("Vl_EstornoCreditoICMS") IsNot DBNull.Value Then
                            .VlEstornoCreditoICMS = dr("Vl_EstornoCreditoICMS")
                        Else
                            .VlEstornoCreditoICMS = Nothing
                        End If

                        If dr("Vl_EstornoDebitoICMS") IsNot DBNull.Value Then
                            .VlEstornoDebitoICMS = dr("Vl_EstornoDebitoICMS")
                        Else
                            .VlEstornoDebitoICMS = Nothing
                        End If

                        If dr("Vl_SaldoICMS") IsNot DBNull.Value Then
                            .VlSaldoICMS = dr("Vl_SaldoICMS")
                        Else
                            .VlSaldoICMS = Nothing
                        End If

                        If dr("Vl_SaldoICMSATransportar") IsNot DBNull.Value Then
                            .VlSaldoICMSATransportar = dr("Vl_SaldoICMSATransportar")
                        Else
                            .VlSaldoICMSATransportar = Nothing
                        End If

                        If dr("Vl_SaldoICMSMesAnterior") IsNot DBNull.Value Then
                            .VlSaldoICMSMesAnterior = dr("Vl_SaldoICMSMesAnterior")
                        Else
                            .VlSaldoICMSMesAnterior = Nothing
                        End If

                        If dr("Vl_TotalCreditoICMS") IsNot DBNull.Value Then
                            .VlTotalCreditoICMS = dr("Vl_TotalCreditoICMS")
                        Else
                            .VlTotalCreditoICMS = Nothing
                        End If

                        If dr("No_CheckSum") IsNot DBNull.Value Then
                            .NoCheckSum = dr("No_CheckSum")
                        Else
                            .NoCheckSum = Nothing
                        End If

                    End With
                    listRet.Add(obj)
                Loop
            End With
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed. The connection stays in whatever state the caller left
            ' it.
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return listRet
    End Function

    ''' <summary>
    ''' Método Responsável em retornar um objeto unico de cada vez e seus respectivos dados.
    ''' </summary>         
    ''' <returns>ApuracaoICMSBO</returns>
    ''' <param name="CdPessoaUsuaria">Objeto de Comum.CdPessoaUsuaria</param>
    ''' <param name="NoAno">Objeto de Comum.NoAno</param>
    ''' <param name="NoMes">Objeto de Comum.NoMes</param>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As ApuracaoICMSBO
        ' Same guard as Obter: it throws only when all three keys equal 0.
        If CdPessoaUsuaria = Nothing And NoAno = Nothing And NoMes = Nothing Then
            Throw New Exception("Erro na consulta da ApuracaoICMS, não foi informado o código para pesquisa")
        End If

        Dim _ApuracaoICMSDAL As IApuracaoICMSDAL _
        = Global.BriviLio.Valor.FabricaDeDados.FabricarApuracaoICMSDAL()
        Dim dr As Data.Common.DbDataReader
        Dim objRet As ApuracaoICMSBO = Nothing
        Try
            'validar UsuarioVO.
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            With _ApuracaoICMSDAL
                dr = .[_obter](Me.BDados, CdPessoaUsuaria, NoAno, NoMes)
                ' Reads at most one row. When no row exists, the method returns Nothing.
                If dr.Read Then
                    Dim obj As New Global.BriviLio.Valor.ApuracaoICMSBO(Me.BDados)
                    With obj
                        If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                            .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                        Else
                            .CdPessoaUsuaria = Nothing
                        End If

                        If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                            .IcSincronizado = dr("Ic_Sincronizado")
                        Else
                            .IcSincronizado = False
                        End If

                        If dr("No_Ano") IsNot DBNull.Value Then
                            .NoAno = dr("No_Ano")
                        Else
                            .NoAno = Nothing
                        End If

                        If dr("No_FolhaInicialRegistroEntrada") IsNot DBNull.Value Then
                            .NoFolhaInicialRegistroEntrada = dr("No_FolhaInicialRegistroEntrada")
                        Else
                            .NoFolhaInicialRegistroEntrada = Nothing
                        End If

                        If dr("No_FolhaInicialRegistroSaida") IsNot DBNull.Value Then
                            .NoFolhaInicialRegistroSaida = dr("No_FolhaInicialRegistroSaida")
                        Else
                            .NoFolhaInicialRegistroSaida = Nothing
                        End If

                        If dr("No_Mes") IsNot DBNull.Value Then
                            .NoMes = dr("No_Mes")
                        Else
                            .NoMes = Nothing
                        End If

                        If dr("Vl_AjusteCredito2ICMS") IsNot DBNull.Value Then
                            .VlAjusteCredito2ICMS = dr("Vl_AjusteCredito2ICMS")
                        Else
                            .VlAjusteCredito2ICMS = Nothing
                        End If

                        If dr("Vl_AjusteCreditoICMS") IsNot DBNull.Value Then
                            .VlAjusteCreditoICMS = dr("Vl_AjusteCreditoICMS")
                        Else
                            .VlAjusteCreditoICMS = Nothing
                        End If

                        If dr("Vl_AjusteDebito2ICMS") IsNot DBNull.Value Then
                            .VlAjusteDebito2ICMS = dr("Vl_AjusteDebito2ICMS")
                        Else
                            .VlAjusteDebito2ICMS = Nothing
                        End If

                        If dr("Vl_AjusteDebitoICMS") IsNot DBNull.Value Then
                            .VlAjusteDebitoICMS = dr("Vl_AjusteDebitoICMS")
                        Else
                            .VlAjusteDebitoICMS = Nothing
                        End If

                        If dr("Vl_ARecolherICMS") IsNot DBNull.Value Then
                            .VlARecolherICMS = dr("Vl_ARecolherICMS")
                        Else
                            .VlARecolherICMS = Nothing
                        End If

                        If dr("Vl_DebitoEspecialICMS") IsNot DBNull.Value Then
                            .VlDebitoEspecialICMS = dr("Vl_DebitoEspecialICMS")
                        Else
                            .VlDebitoEspecialICMS = Nothing
                        End If

                        If dr("Vl_DebitoICMS") IsNot DBNull.Value Then
                            .VlDebitoICMS = dr("Vl_DebitoICMS")
                        Else
                            .VlDebitoICMS = Nothing
                        End If

                        If dr("Vl_DeducoesICMS") IsNot DBNull.Value Then
                            .VlDeducoesICMS = dr("Vl_DeducoesICMS")
                        Else
                            .VlDeducoesICMS = Nothing
                        End If

                        If dr("Vl_EstornoCreditoICMS") IsNot DBNull.Value Then
                            .VlEstornoCreditoICMS = dr("Vl_EstornoCreditoICMS")
                        Else
                            .VlEstornoCreditoICMS = Nothing
                        End If

                        If dr("Vl_EstornoDebitoICMS") IsNot DBNull.Value Then
                            .VlEstornoDebitoICMS = dr("Vl_EstornoDebitoICMS")
                        Else
                            .VlEstornoDebitoICMS = Nothing
                        End If

                        If dr("Vl_SaldoICMS") IsNot DBNull.Value Then
                            .VlSaldoICMS = dr("Vl_SaldoICMS")
                        Else
                            .VlSaldoICMS = Nothing
                        End If

                        If dr("Vl_SaldoICMSATransportar") IsNot DBNull.Value Then
                            .VlSaldoICMSATransportar = dr("Vl_SaldoICMSATransportar")
                        Else
                            .VlSaldoICMSATransportar = Nothing
                        End If

                        If dr("Vl_SaldoICMSMesAnterior") IsNot DBNull.Value Then
                            .VlSaldoICMSMesAnterior = dr("Vl_SaldoICMSMesAnterior")
                        Else
                            .VlSaldoICMSMesAnterior = Nothing
                        End If

                        If dr("Vl_TotalCreditoICMS") IsNot DBNull.Value Then
                            .VlTotalCreditoICMS = dr("Vl_TotalCreditoICMS")
                        Else
                            .VlTotalCreditoICMS = Nothing
                        End If

                        If dr("No_CheckSum") IsNot DBNull.Value Then
                            .NoCheckSum = dr("No_CheckSum")
                        Else
                            .NoCheckSum = Nothing
                        End If

                    End With
                    objRet = obj
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes only the reader, leaving the connection to the caller, as _consultar does.
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return objRet
    End Function

    ''' <summary>
    ''' Método Responsável em validar os dados e se tudo estiver ok encaminhar para o DataAcess o objeto List(Of ApuracaoICMSBO) para salvamento automático
    ''' </summary>
    ''' <param name="ApuracaoICMSBO">Objeto do tipo ApuracaoICMSBO</param>
    ''' <remarks>Para ocorrer rollback automático deve setar no método a propriedade. SetAbortOnly() da Transaction</remarks>
    Public Sub Salvar(ByRef ApuracaoICMSBO As List(Of ApuracaoICMSBO))
        Try
            ' The first open serves only the permission check. The connection is closed again
            ' before the TransactionScope begins, so the user lookup is not part of the write
            ' transaction.
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            ' RequiresNew starts a separate transaction even if the caller is already inside one.
            ' This batch therefore commits or rolls back independently of any surrounding scope.
            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope so the connection is opened while the new transaction
                ' is ambient and can take part in it.
                Me.BDados.AbrirConexao()
                For Each objBO As ApuracaoICMSBO In ApuracaoICMSBO
                    ' Only BOs whose FoiAtualizado returns True are written; the others are
                    ' skipped. An empty list, or one with no updated items, completes the scope
                    ' without writing anything.
                    If objBO.FoiAtualizado() Then
                        ' Each BO is given this BancoDeDados before _salvar, so its write uses the
                        ' connection opened inside the scope rather than whatever it held before.
                        objBO.DefinirBDados(Me.BDados)
                        objBO._salvar()
                    End If
                Next
                ' Complete is reached only after every _salvar has returned. If any of them
                ' throws, the Using disposes the scope without Complete, and every write in the
                ' batch is rolled back together.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, closing the connection whether
            ' the transaction committed or not.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Método Responsável em validar os dados e se tudo estiver ok encaminhar para o DataAcess o objeto ApuracaoICMSBO para avaliação: incluir ou alterar automático
    ''' </summary>
    ''' <param name="ApuracaoICMSBO">Objeto do tipo ApuracaoICMSBO</param>
    ''' <remarks>Para ocorrer rollback automático deve setar no método a propriedade. SetAbortOnly() da Transaction</remarks>
    Public Sub Salvar(ByRef ApuracaoICMSBO As ApuracaoICMSBO)
        Try
            ' Same order as the list overload: permission check on its own connection, close, then
            ' reopen inside the new scope.
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Unlike the list overload, there is no FoiAtualizado check: the single BO is
                ' always handed to _salvar.
                ApuracaoICMSBO.DefinirBDados(Me.BDados)
                ApuracaoICMSBO._salvar()
                ' Without this call, disposing the scope at End Using discards whatever _salvar
                ' did.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Método Responsável pela preparação para uma nova inclusão
    ''' </summary>         
    ''' <returns>ApuracaoICMSBO</returns>         
    Public Function Novo() As ApuracaoICMSBO
        Try
            ' The connection is opened only for the permission check, which uses the Incluir
            ' operation name.
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The new BO carries this BancoDeDados, but nothing is written to the database here.
            ' The Finally block closes the connection after the return value has been built.
            Return New ApuracaoICMSBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Método Responsável pela inclusão
    ''' </summary>         
    ''' <param name="ApuracaoICMS">Objeto do tipo ApuracaoICMSBO</param>
    Public Function Incluir(ByRef ApuracaoICMS As ApuracaoICMSBO) As Integer
        Try
            ' Opens the connection for both the permission check and the insert.
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' No TransactionScope is created here, unlike Salvar, so the insert runs in whatever
            ' transaction is ambient at the call, if any.
            ApuracaoICMS.DefinirBDados(Me.BDados)
            ' The Integer returned is passed through unchanged from the BO's _incluir.
            Return ApuracaoICMS._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Método Responsável pela alteração
    ''' </summary>         
    ''' <param name="ApuracaoICMS">Objeto do tipo ApuracaoICMSBO</param>
    Public Sub Alterar(ByRef ApuracaoICMS As ApuracaoICMSBO)
        Try
            ' Like Incluir, the permission check and the update share one connection, with no new
            ' TransactionScope.
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ApuracaoICMS.DefinirBDados(Me.BDados)
            ' The BO is bound to this BancoDeDados first, so _alterar writes through this object's
            ' connection.
            ApuracaoICMS._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Método Responsável em excluir
    ''' </summary>
    ''' <param name="ApuracaoICMSBO">Objeto do tipo ApuracaoICMSBO</param>
    ''' <param name="IcSincronizando">Objetivo de saber se é o Administrador excluindo pelo PortalOnline ou via Sincronismo</param>
    Public Sub Excluir(ByRef ApuracaoICMSBO As List(Of ApuracaoICMSBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            ' The permission check uses the Excluir operation name. The connection is then closed
            ' and reopened inside the scope, as in Salvar.
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Every BO in the list is deleted; there is no FoiAtualizado filter here. An empty
                ' list commits an empty transaction.
                For Each objBO As ApuracaoICMSBO In ApuracaoICMSBO
                    objBO.DefinirBDados(Me.BDados)
                    objBO._excluir()
                Next
                ' Reached only when every _excluir returned. One failing delete rolls back the
                ' deletes already made in this batch.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the scope has been disposed.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Método Responsável em excluir
    ''' </summary>
    ''' <param name="ApuracaoICMSBO">Objeto do tipo ApuracaoICMSBO</param>
    ''' <param name="IcSincronizando">Objetivo de saber se é o Administrador excluindo pelo PortalOnline ou via Sincronismo</param>
    Public Sub Excluir(ByRef ApuracaoICMSBO As ApuracaoICMSBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using scope As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reopened inside the RequiresNew scope, so this single delete commits or rolls
                ' back independently of any outer transaction.
                Me.BDados.AbrirConexao()
                ApuracaoICMSBO.DefinirBDados(Me.BDados)
                ' The BO is bound to BDados on the line before, so the delete runs on the
                ' connection opened inside the scope.
                ApuracaoICMSBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    Public Event AndamentoApuracaoICMS(ByVal DsAndamento As String)

    ''' <summary>
    ''' Matches the operation name exactly against the Case strings, including the spelling
    ''' Impremir. Each listed name returns True and any other name throws, so a caller must pass one
    ''' of these literals.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim retorno As Boolean = False
        ' The user is fetched from Contexto, using the stored UsuarioVO and BDados, before the
        ' name is examined. The lookup therefore runs on every call, including Consultar, and
        ' needs BDados to be usable at that point.
        Dim oUsuario As UsuarioBO = Global.BriviLio.Valor.Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                'Consulta sempre deve ser possivel, qualquer usuario pode consultar
                retorno = True
            Case "Incluir"
                retorno = True

            Case "Alterar"
                retorno = True

            Case "Excluir"
                retorno = True

            Case "Impremir"
                retorno = True

            Case Else
                ' An unknown name raises ErroGenericoException, with the operation name included
                ' in the message, instead of returning False.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        ' Reached only through one of the named cases, each of which has set retorno to True.
        Return retorno
    End Function  ' [ End Funcion _acessoPermitido ]

    ''' <summary>
    ''' Opens the connection around _existe and closes it afterwards, even if _existe throws. This
    ''' path does not call _acessoPermitido.
    ''' </summary>
    Public Function Existe(ByVal CdPessoaUsuaria As Global.System.Int32, ByVal NoAno As Global.System.Int32, ByVal NoMes As Global.System.Int32) As Boolean
        Try
            Me.BDados.AbrirConexao()
            Return Me._existe(CdPessoaUsuaria, NoAno, NoMes)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Passes the three keys straight to the DAL and leaves the connection as the caller set it. It
    ''' therefore needs BDados already open, as Existe arranges; it performs no permission check.
    ''' </summary>
    Public Function _existe(ByVal CdPessoaUsuaria As Global.System.Int32, ByVal NoAno As Global.System.Int32, ByVal NoMes As Global.System.Int32) As Boolean
        Dim _ApuracaoICMSDAL As Global.BriviLio.Valor.IApuracaoICMSDAL = Global.BriviLio.Valor.FabricaDeDados.FabricarApuracaoICMSDAL()
        With _ApuracaoICMSDAL
            ' The Boolean comes unchanged from the DAL's _existe for this person, year and month.
            Return .[_existe](Me.BDados, CdPessoaUsuaria, NoAno, NoMes)
        End With
    End Function

#End Region

#End Region

End Class
