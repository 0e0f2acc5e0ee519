''' <summary>
''' Classe Negocial
''' </summary>
Public Class LogLiberacaoBicoBP
    
    ''' <summary>
    ''' Database access object used by every method; the public methods open and close it around
    ''' their own work, while _consultar and _obter use it as the caller left it.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to _acessoPermitido, which resolves it through Contexto._obterUsuario against
    ''' _BDados on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module and a user (public
    ''' constructor) or with an existing BancoDeDados (Friend constructor).
    ''' </summary>
    Public Sub New()

        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LogLiberacaoBicoBP sem informar o módulo do Sistema")

    End Sub
    ''' <summary>
    ''' Builds a BancoDeDados for the given module and keeps the user for later permission checks;
    ''' the ByRef arguments are only read, never reassigned.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
    
        ' Each listed module is passed through unchanged to a new BancoDeDados, always with an
        ' empty second argument; a module value matched by no Case leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Combustivel
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Combustivel, "")
            Case Comum.Enumerador.ModuloSistema.Comum
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Comum, "")
            Case Comum.Enumerador.ModuloSistema.Mercantil
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Mercantil, "")
            Case Comum.Enumerador.ModuloSistema.Supermercado
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Supermercado, "")
            Case Comum.Enumerador.ModuloSistema.Farmacia
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Farmacia, "")
            Case Comum.Enumerador.ModuloSistema.Oficina
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Oficina, "")
            Case Comum.Enumerador.ModuloSistema.Veterinario
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Veterinario, "")
            Case Comum.Enumerador.ModuloSistema.Assistencia
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Assistencia, "")
            Case Comum.Enumerador.ModuloSistema.Hoteleiro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Hoteleiro, "")
            Case Comum.Enumerador.ModuloSistema.Servico
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Servico, "")
            Case Comum.Enumerador.ModuloSistema.Restaurante
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Restaurante, "")
        End Select

        _usuarioVO = UsuarioVO

    End Sub
    ''' <summary>
    ''' Friend constructor that reuses a BancoDeDados the caller already holds. It pairs with
    ''' _consultar and _obter, which work on that object without opening or closing its connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)        
        
        _BDados = BDados        
        _usuarioVO = UsuarioVO

    End Sub
    ''' <summary>
    ''' Exposes the same BancoDeDados instance held in _BDados, so callers and the BO objects
    ''' created here share one connection object.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get        
    End Property
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get        
    End Property
    Public Event AndamentoLogLiberacaoBico(ByVal DsAndamento As String)
    ''' <summary>    
    ''' Consulta as LogLiberacaoBico
    ''' </summary>    
    Public Function Consultar(Optional CdPessoaUsuaria As Integer = Nothing, Optional NoLiberacao As Integer = Nothing) As List(Of LogLiberacaoBicoBO) 
    
        ' The DAL comes from FabricaDeDados on each call. The DAL returns a reader, and every row
        ' is turned into a LogLiberacaoBicoBO bound to this BP's BancoDeDados before being added
        ' to the list.
        Dim LogLiberacaoBicoDAL As ILogLiberacaoBicoDAL
        LogLiberacaoBicoDAL = FabricaDeDados.FabricarLogLiberacaoBicoDAL
        ' Starts as Nothing so the Finally block can tell whether the DAL ever returned a reader,
        ' for example when the permission check throws first.
        Dim reader As Common.DbDataReader = Nothing
        Dim colLogLiberacaoBico As New List(Of LogLiberacaoBicoBO)
        Try 

            ' The connection is opened before the permission check because _acessoPermitido reads
            ' the user through the same BancoDeDados.
            Me.BDados.AbrirConexao
        
            ' Any exception from here on, including this one, goes through Finally, so the
            ' connection is closed even when access is refused.
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")        
            ' Omitted filters arrive as Nothing, which for Integer is 0. For example, Consultar()
            ' passes (0, 0) and Consultar(7) passes (7, 0); how 0 is treated is up to the DAL.
            reader = LogLiberacaoBicoDAL._consultar(Me.BDados, CdPessoaUsuaria, NoLiberacao)

            ' Reads every row the DAL returns; with no rows the loop body never runs and the list
            ' stays empty.
            Do While reader.Read
                Dim LogLiberacaoBico = New LogLiberacaoBicoBO(Me.BDados)
                With LogLiberacaoBico
                    ' Each column is tested for DBNull before conversion, because CType or CInt on
                    ' DBNull.Value would throw; a null column becomes the type's default instead.
                    If Not reader("Cd_Bico") Is DBNull.Value Then
                        ' The conversion to Byte throws an OverflowException if the stored value
                        ' lies outside 0 to 255, and that exception leaves through the Catch.
                        .CdBico = CType(reader("Cd_Bico"),Byte)                                           
                    Else
                        .CdBico = Nothing
                    End If
                    If Not reader("Cd_Caixa") Is DBNull.Value Then
                        .CdCaixa = CInt(reader("Cd_Caixa"))                                           
                    Else
                        .CdCaixa = Nothing
                    End If
                    If Not reader("Cd_Funcionario") Is DBNull.Value Then
                        .CdFuncionario = CType(reader("Cd_Funcionario"),Integer)                                           
                    Else
                        .CdFuncionario = Nothing
                    End If
                    If Not reader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(reader("Cd_PessoaUsuaria"),Integer)                                           
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not reader("Cd_Veiculo") Is DBNull.Value Then
                        .CdVeiculo = CStr(reader("Cd_Veiculo"))                                           
                    Else
                        ' Unlike the numeric columns, a null vehicle code becomes String.Empty, so
                        ' CdVeiculo is never Nothing after loading.
                        .CdVeiculo = String.Empty
                    End If
                    If Not reader("Dt_Liberacao") Is DBNull.Value Then
                        .DtLiberacao = CDate(reader("Dt_Liberacao"))                                           
                    Else
                        ' Nothing assigned to a Date gives the Date type's default value, so a
                        ' null release date cannot be told apart from that default once loaded.
                        .DtLiberacao = Nothing
                    End If
                    If Not reader("Ic_BaixaAutomatica") Is DBNull.Value Then
                        .IcBaixaAutomatica = CBool(reader("Ic_BaixaAutomatica"))                                           
                    Else
                        ' A null flag becomes False, the same as a stored false, because Nothing
                        ' for Boolean is False.
                        .IcBaixaAutomatica = Nothing
                    End If
                    If Not reader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(reader("Ic_Sincronizado"))                                           
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not reader("No_Liberacao") Is DBNull.Value Then
                        .NoLiberacao = CType(reader("No_Liberacao"),Integer)                                           
                    Else
                        ' A null release number becomes 0, which is also the value Obter treats as
                        ' "not informed".
                        .NoLiberacao = Nothing
                    End If
                    If Not reader("No_TipoHardware") Is DBNull.Value Then
                        .NoTipoHardware = CType(reader("No_TipoHardware"),Integer)                                           
                    Else
                        .NoTipoHardware = Nothing
                    End If
                    If Not reader("No_TipoPagamento") Is DBNull.Value Then
                        .NoTipoPagamento = CType(reader("No_TipoPagamento"),Byte)                                           
                    Else
                        .NoTipoPagamento = Nothing
                    End If
                    If Not reader("No_TipoVencimento") Is DBNull.Value Then
                        .NoTipoVencimento = CType(reader("No_TipoVencimento"),Byte)                                           
                    Else
                        .NoTipoVencimento = Nothing
                    End If
                    If Not reader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(reader("No_CheckSum"))                                           
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
                ' Each BO is added only after all its columns are filled, so a conversion failure
                ' on one row leaves earlier rows in the list but the list is never returned.
                colLogLiberacaoBico.Add(LogLiberacaoBico)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed here whether the loop finished or threw, and the reader is
            ' closed after it.
            Me.BDados.FecharConexao
            If Not reader Is Nothing Then
                reader.Close
            End If
        End Try
        ' Returns an empty list, never Nothing, when no row matches.
        Return colLogLiberacaoBico    
    
    End Function
    ''' <summary>    
    ''' Serve para obter somente um LogLiberacaoBico respeitando o IndiceUnico
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoLiberacao As Integer) As LogLiberacaoBicoBO    
        
        ' Nothing for Integer is 0, so the check throws only when both keys are 0. For example,
        ' Obter(0, 5) and Obter(3, 0) pass on to the DAL; Obter(0, 0) throws before any connection
        ' is opened.
        If CdPessoaUsuaria = Nothing And NoLiberacao = Nothing Then             
            Throw New Exception("Erro na consulta da LogLiberacaoBico, não foi informado o código para pesquisa")
        End If
        
        Dim LogLiberacaoBicoDAL As ILogLiberacaoBicoDAL
        LogLiberacaoBicoDAL = FabricaDeDados.FabricarLogLiberacaoBicoDAL
        Dim reader As Common.DbDataReader
        Dim LogLiberacaoBico As LogLiberacaoBicoBO = Nothing
        Try

            Me.BDados.AbrirConexao

            ' The permission check runs after the key check, so calls with both keys at 0 fail
            ' without touching the database.
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
        
            ' The DAL is expected to return rows for the unique index formed by the two keys.
            reader = LogLiberacaoBicoDAL._obter(Me.BDados, CdPessoaUsuaria, NoLiberacao)
        
            ' Only the first row is read; if the reader has no rows the method returns Nothing
            ' rather than throwing.
            If reader.Read Then
                LogLiberacaoBico = New LogLiberacaoBicoBO(Me.BDados)
                With LogLiberacaoBico
                    If Not reader("Cd_Bico") Is DBNull.Value Then
                        .CdBico = CType(reader("Cd_Bico"),Byte)                                           
                    Else
                        .CdBico = Nothing
                    End If
                    If Not reader("Cd_Caixa") Is DBNull.Value Then
                        .CdCaixa = CInt(reader("Cd_Caixa"))                                           
                    Else
                        .CdCaixa = Nothing
                    End If
                    If Not reader("Cd_Funcionario") Is DBNull.Value Then
                        .CdFuncionario = CType(reader("Cd_Funcionario"),Integer)                                           
                    Else
                        .CdFuncionario = Nothing
                    End If
                    If Not reader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(reader("Cd_PessoaUsuaria"),Integer)                                           
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not reader("Cd_Veiculo") Is DBNull.Value Then
                        .CdVeiculo = CStr(reader("Cd_Veiculo"))                                           
                    Else
                        .CdVeiculo = String.Empty
                    End If
                    If Not reader("Dt_Liberacao") Is DBNull.Value Then
                        .DtLiberacao = CDate(reader("Dt_Liberacao"))                                           
                    Else
                        .DtLiberacao = Nothing
                    End If
                    If Not reader("Ic_BaixaAutomatica") Is DBNull.Value Then
                        .IcBaixaAutomatica = CBool(reader("Ic_BaixaAutomatica"))                                           
                    Else
                        .IcBaixaAutomatica = Nothing
                    End If
                    If Not reader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(reader("Ic_Sincronizado"))                                           
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not reader("No_Liberacao") Is DBNull.Value Then
                        .NoLiberacao = CType(reader("No_Liberacao"),Integer)                                           
                    Else
                        .NoLiberacao = Nothing
                    End If
                    If Not reader("No_TipoHardware") Is DBNull.Value Then
                        .NoTipoHardware = CType(reader("No_TipoHardware"),Integer)                                           
                    Else
                        .NoTipoHardware = Nothing
                    End If
                    If Not reader("No_TipoPagamento") Is DBNull.Value Then
                        .NoTipoPagamento = CType(reader("No_TipoPagamento"),Byte)                                           
                    Else
                        .NoTipoPagamento = Nothing
                    End If
                    If Not reader("No_TipoVencimento") Is DBNull.Value Then
                        .NoTipoVencimento = CType(reader("No_TipoVencimento"),Byte)                                           
                    Else
                        .NoTipoVencimento = Nothing
                    End If
                    If Not reader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(reader("No_CheckSum"))                                           
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With        
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed on both success and failure, before the reader is closed.
            Me.BDados.FecharConexao
            If Not reader Is Nothing Then
                reader.Close
            End If
        End Try
        ' Returns Nothing when no row was found, so callers must test the result before using it.
        Return LogLiberacaoBico        
    
    End Function
    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection. The caller must
    ''' already have BDados open, typically within its own transaction, and the connection stays as
    ''' the caller left it.
    ''' </summary>
    Friend Function _consultar(Optional CdPessoaUsuaria As Integer = Nothing, Optional NoLiberacao As Integer = Nothing) As List(Of LogLiberacaoBicoBO)    
        
        Dim LogLiberacaoBicoDAL As ILogLiberacaoBicoDAL
        LogLiberacaoBicoDAL = FabricaDeDados.FabricarLogLiberacaoBicoDAL
        Dim reader As Common.DbDataReader = Nothing
        Dim colLogLiberacaoBico As New List(Of LogLiberacaoBicoBO)
        Try

            ' The permission check still runs, so the caller's open connection must be usable by
            ' Contexto._obterUsuario.
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")        
        
            reader = LogLiberacaoBicoDAL._consultar(Me.BDados, CdPessoaUsuaria, NoLiberacao)
        
            Do While reader.Read
                Dim LogLiberacaoBico = New LogLiberacaoBicoBO(Me.BDados)
                With LogLiberacaoBico
                    If Not reader("Cd_Bico") Is DBNull.Value Then
                        .CdBico = CType(reader("Cd_Bico"),Byte)                                           
                    Else
                        .CdBico = Nothing
                    End If
                    If Not reader("Cd_Caixa") Is DBNull.Value Then
                        .CdCaixa = CInt(reader("Cd_Caixa"))                                           
                    Else
                        .CdCaixa = Nothing
                    End If
                    If Not reader("Cd_Funcionario") Is DBNull.Value Then
                        .CdFuncionario = CType(reader("Cd_Funcionario"),Integer)                                           
                    Else
                        .CdFuncionario = Nothing
                    End If
                    If Not reader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(reader("Cd_PessoaUsuaria"),Integer)                                           
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not reader("Cd_Veiculo") Is DBNull.Value Then
                        .CdVeiculo = CStr(reader("Cd_Veiculo"))                                           
                    Else
                        .CdVeiculo = String.Empty
                    End If
                    If Not reader("Dt_Liberacao") Is DBNull.Value Then
                        .DtLiberacao = CDate(reader("Dt_Liberacao"))                                           
                    Else
                        .DtLiberacao = Nothing
                    End If
                    If Not reader("Ic_BaixaAutomatica") Is DBNull.Value Then
                        .IcBaixaAutomatica = CBool(reader("Ic_BaixaAutomatica"))                                           
                    Else
                        .IcBaixaAutomatica = Nothing
                    End If
                    If Not reader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(reader("Ic_Sincronizado"))                                           
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not reader("No_Liberacao") Is DBNull.Value Then
                        .NoLiberacao = CType(reader("No_Liberacao"),Integer)                                           
                    Else
                        .NoLiberacao = Nothing
                    End If
                    If Not reader("No_TipoHardware") Is DBNull.Value Then
                        .NoTipoHardware = CType(reader("No_TipoHardware"),Integer)                                           
                    Else
                        .NoTipoHardware = Nothing
                    End If
                    If Not reader("No_TipoPagamento") Is DBNull.Value Then
                        .NoTipoPagamento = CType(reader("No_TipoPagamento"),Byte)                                           
                    Else
                        .NoTipoPagamento = Nothing
                    End If
                    If Not reader("No_TipoVencimento") Is DBNull.Value Then
                        .NoTipoVencimento = CType(reader("No_TipoVencimento"),Byte)                                           
                    Else
                        .NoTipoVencimento = Nothing
                    End If
                    If Not reader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(reader("No_CheckSum"))                                           
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                colLogLiberacaoBico.Add(LogLiberacaoBico)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; closing the connection is left to the caller that
            ' opened it.
            If Not reader Is Nothing Then
                reader.Close
            End If
        End Try
        Return colLogLiberacaoBico    
    
    End Function
    ''' <summary>    
    ''' Serve para obter somente um LogLiberacaoBico respeitando o IndiceUnico
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoLiberacao As Integer) As LogLiberacaoBicoBO    
        
        ' Same key rule as Obter: both keys at 0 throw, and any non-zero key lets the lookup
        ' proceed.
        If CdPessoaUsuaria = Nothing And NoLiberacao = Nothing Then             
            Throw New Exception("Erro na consulta da LogLiberacaoBico, não foi informado o código para pesquisa")
        End If
        
        Dim LogLiberacaoBicoDAL As ILogLiberacaoBicoDAL
        LogLiberacaoBicoDAL = FabricaDeDados.FabricarLogLiberacaoBicoDAL
        Dim reader As Common.DbDataReader
        Dim LogLiberacaoBico As LogLiberacaoBicoBO = Nothing
        Try

            ' No connection is opened here, so this Friend variant assumes BDados was opened by
            ' the caller.
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
        
            reader = LogLiberacaoBicoDAL._obter(Me.BDados, CdPessoaUsuaria, NoLiberacao)
        
            If reader.Read Then
                LogLiberacaoBico = New LogLiberacaoBicoBO(Me.BDados)
                With LogLiberacaoBico
                    If Not reader("Cd_Bico") Is DBNull.Value Then
                        .CdBico = CType(reader("Cd_Bico"),Byte)                                           
                    Else
                        .CdBico = Nothing
                    End If
                    If Not reader("Cd_Caixa") Is DBNull.Value Then
                        .CdCaixa = CInt(reader("Cd_Caixa"))                                           
                    Else
                        .CdCaixa = Nothing
                    End If
                    If Not reader("Cd_Funcionario") Is DBNull.Value Then
                        .CdFuncionario = CType(reader("Cd_Funcionario"),Integer)                                           
                    Else
                        .CdFuncionario = Nothing
                    End If
                    If Not reader("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(reader("Cd_PessoaUsuaria"),Integer)                                           
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not reader("Cd_Veiculo") Is DBNull.Value Then
                        .CdVeiculo = CStr(reader("Cd_Veiculo"))                                           
                    Else
                        .CdVeiculo = String.Empty
                    End If
                    If Not reader("Dt_Liberacao") Is DBNull.Value Then
                        .DtLiberacao = CDate(reader("Dt_Liberacao"))                                           
                    Else
                        .DtLiberacao = Nothing
                    End If
                    If Not reader("Ic_BaixaAutomatica") Is DBNull.Value Then
                        .IcBaixaAutomatica = CBool(reader("Ic_BaixaAutomatica"))                                           
                    Else
                        .IcBaixaAutomatica = Nothing
                    End If
                    If Not reader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(reader("Ic_Sincronizado"))                                           
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not reader("No_Liberacao") Is DBNull.Value Then
                        .NoLiberacao = CType(reader("No_Liberacao"),Integer)                                           
                    Else
                        .NoLiberacao = Nothing
                    End If
                    If Not reader("No_TipoHardware") Is DBNull.Value Then
                        .NoTipoHardware = CType(reader("No_TipoHardware"),Integer)                                           
                    Else
                        .NoTipoHardware = Nothing
                    End If
                    If Not reader("No_TipoPagamento") Is DBNull.Value Then
                        .NoTipoPagamento = CType(reader("No_TipoPagamento"),Byte)                                           
                    Else
                        .NoTipoPagamento = Nothing
                    End If
                    If Not reader("No_TipoVencimento") Is DBNull.Value Then
                        .NoTipoVencimento = CType(reader("No_TipoVencimento"),Byte)                                           
                    Else
                        .NoTipoVencimento = Nothing
                    End If
                    If Not reader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(reader("No_CheckSum"))                                           
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With        
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not reader Is Nothing Then
                reader.Close
            End If
        End Try
        ' Returns Nothing when the reader had no row, leaving the caller's connection open.
        Return LogLiberacaoBico        
    
    End Function
    ''' <summary>    
    ''' Serve para salvar vários LogLiberacaoBico
    ''' </summary>
    Public Sub Salvar(ByRef LogLiberacaoBicoBO as List(Of LogLiberacaoBicoBO))
    
        ' Batch save: permission is checked on one connection, then every changed item is saved
        ' inside a single new transaction, so either all saves commit or none do.
        Try
            Me.BDados.AbrirConexao

            ' The user lookup runs outside the transaction created below, so it is not part of the
            ' save transaction.
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
        
            ' The connection is closed before the scope is created so that the next AbrirConexao
            ' happens while the new transaction scope is ambient.
            Me.BDados.FecharConexao

            ' RequiresNew starts a transaction independent of any transaction the caller may
            ' already have, so this batch commits or rolls back on its own.
            Using σScope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                ' Opened inside the scope so the saves below run while the scope's transaction is
                ' current.
                Me.BDados.AbrirConexao
                For Each __item As LogLiberacaoBicoBO In LogLiberacaoBicoBO
                    ' Items whose FoiAtualizado is False are skipped entirely; an empty list or a
                    ' list with no changed items completes the scope having saved nothing.
                    If __item.FoiAtualizado Then
                        ' Each item is bound to this BP's BancoDeDados before saving, replacing
                        ' whatever database object it held, so all saves share the connection
                        ' opened inside the scope.
                        __item.DefinirBDados(Me.BDados)
                        __item._salvar
                    End If
                Next
                σScope.Complete
            End Using
    
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope is disposed; if Complete was not reached because a save threw,
            ' disposing the scope rolls the transaction back before this close.
            Me.BDados.FecharConexao
        End Try
    
    End Sub
    ''' <summary>    
    ''' Serve para salvar um LogLiberacaoBico
    ''' </summary>
    Public Sub Salvar(ByRef LogLiberacaoBicoBO as LogLiberacaoBicoBO)
    
        ' Single-item save follows the batch version: check permission, close, then open again
        ' inside a new transaction and save the one item without testing FoiAtualizado.
        Try
            
            Me.BDados.AbrirConexao

            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
        
            Me.BDados.FecharConexao
            
            Using σScope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao
                ' Binds the item to this BP's database object so _salvar runs on the connection
                ' opened inside the scope.
                LogLiberacaoBicoBO.DefinirBDados(Me.BDados) 
                LogLiberacaoBicoBO._salvar
                σScope.Complete
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao
        End Try
    
    End Sub
    ''' <summary>    
    ''' Serve para criar um novo LogLiberacaoBico
    ''' </summary>
    Public Function Novo() As LogLiberacaoBicoBO
    
        ' Checks the "Alterar" permission, then hands back an empty BO bound to this BP's
        ' BancoDeDados; nothing is written to the database.
        Try
        
            Me.BDados.AbrirConexao

            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
        
            ' The Finally block still runs after this Return, so the connection is closed before
            ' the caller receives the new object.
            Return New LogLiberacaoBicoBO(Me.BDados)
        
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao
        End Try
    
    End Function
    ''' <summary>    
    ''' Serve para incluir um LogLiberacaoBico
    ''' </summary>
    Public Function Incluir(ByRef LogLiberacaoBico as LogLiberacaoBicoBO) As Integer
    
        ' Inserts one record directly on the connection opened for the permission check, without a
        ' TransactionScope, and returns whatever Integer _incluir produces.
        Try
            
            Me.BDados.AbrirConexao

            If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
        
            LogLiberacaoBico.DefinirBDados(Me.BDados)
                
            ' The Finally block closes the connection after _incluir returns, including when it
            ' throws.
            Return LogLiberacaoBico._incluir

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao
        End Try
    
    End Function
    ''' <summary>    
    ''' Serve para alterar um LogLiberacaoBico
    ''' </summary>
    Public Sub Alterar(ByRef LogLiberacaoBico as LogLiberacaoBicoBO)
    
        ' Unlike Salvar, the update runs on the same connection used for the permission check and
        ' without a TransactionScope of its own.
        Try
            Me.BDados.AbrirConexao

            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
        
            LogLiberacaoBico.DefinirBDados(Me.BDados)
                
            LogLiberacaoBico._alterar

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao
        End Try
    
    End Sub
    ''' <summary>    
    ''' Serve para excluir várias LogLiberacaoBico
    ''' </summary>
    Public Sub Excluir(ByRef LogLiberacaoBicoBO as List(Of LogLiberacaoBicoBO), Optional Byval IcSincronizando as boolean = false)
    
        ' Batch delete in one new transaction; unlike the batch Salvar, every item in the list is
        ' deleted, with no FoiAtualizado filter.
        Try
            Me.BDados.AbrirConexao

            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
        
            Me.BDados.FecharConexao

            ' If any _excluir throws, Complete is never called and the deletes already made inside
            ' the scope are rolled back when it is disposed.
            Using σScope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao
                For Each __item As LogLiberacaoBicoBO In LogLiberacaoBicoBO
                
                    __item.DefinirBDados(Me.BDados)
                
                    __item._excluir
                
                Next
                σScope.Complete
            End Using
    
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao
        End Try
    
    End Sub
    ''' <summary>    
    ''' Serve para excluir uma LogLiberacaoBico
    ''' </summary>
    Public Sub Excluir(ByRef LogLiberacaoBicoBO as LogLiberacaoBicoBO, Optional Byval IcSincronizando as boolean = false)
    
        ' Single-item delete with the same shape as the batch version: permission check, close,
        ' then reopen and delete inside a new transaction.
        Try
            Me.BDados.AbrirConexao

            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
        
            Me.BDados.FecharConexao
                        
            Using σScope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao
                LogLiberacaoBicoBO.DefinirBDados(Me.BDados)
                LogLiberacaoBicoBO._excluir
                σScope.Complete
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao
        End Try
    
    End Sub
    ''' <summary>
    ''' Maps the operation name to a permission result; the callers here pass only "Consultar",
    ''' "Incluir", "Alterar" or "Excluir".
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean            

        Dim resul As Boolean = False
        ' Runs before the name is examined, so an exception from the user lookup propagates to the
        ' caller ahead of any permission result.
        Dim usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        ' Each listed name, including "Impremir", yields True; the match is case-sensitive under
        ' the default Option Compare Binary.
        Select Case dsMetodo
            Case "Consultar"
                resul = True
            Case "Incluir"
                resul = True
            Case "Alterar"
                resul = True
            Case "Excluir"
                resul = True            
            Case "Impremir"
                resul = True            
            Case Else
                ' An unrecognised operation name throws instead of returning False, so callers see
                ' ErroGenericoException, not their own "no permission" message.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        ' Returns True for every listed name, since the Case Else path always throws before
        ' reaching this line.
        Return resul
    
    End Function

End Class
