''' <summary>
''' Business logic for PAFECF records, identified by release and version numbers. It builds a
''' BancoDeDados for the chosen system module. Its public methods open that connection, run a
''' permission check, and then either read through the IPAFECFDAL from FabricaDeDados or call the
''' PAFECFBO's own _salvar, _incluir, _alterar or _excluir. They close the connection in Finally.
''' Reads turn each DbDataReader row into a PAFECFBO bound to the same BancoDeDados. Saves and
''' deletes close the connection after the check and reopen it inside a new TransactionScope so the
''' writes commit together, while the Friend _consultar and _obter expect the caller to have opened
''' BDados already.
''' </summary>
Public Class PAFECFBP
    ''' <summary>
    ''' Single database access object shared by every method here and handed to each PAFECFBO built
    ''' or saved by this class; it is set only in a constructor.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User handed to Contexto._obterUsuario on every permission check, together with BDados.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    ''' <summary>
    ''' Construtor Objeto do BP de PAFECF
    ''' </summary>
    Public Sub New()
        ' This constructor always throws, so a caller has to use the overload that names a system
        ' module and a user.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe PAFECFBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Construtor Objeto do BP de PAFECF
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' Each listed module gets a BancoDeDados for that same module with an empty second
        ' argument; a module value not listed here leaves _BDados as Nothing.
        Select Case NoModuloSistema

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CRM
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CRM, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Estoque, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Fiscal, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Frota
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Frota, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.IntegradoDFe
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.IntegradoDFe, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.PDV, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.PDVOffline
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.PDVOffline, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Seguranca
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Seguranca, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Recepcao
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Recepcao, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Medico
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Medico, "")

        End Select

        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Lets code in the same assembly reuse an existing BancoDeDados instead of creating one, which
    ''' suits the Friend _consultar and _obter that run on a connection the caller already opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Evento de andamento do processamento dos arquivos do PAFECF
    ''' </summary>
    Public Event AndamentoPAFECF(ByVal DsAndamento As String)

    ''' <summary>
    ''' Consultar PAFECF
    ''' </summary>
    Public Function Consultar(Optional ByVal NoRelease As Integer = 0,
                              Optional ByVal NoVersao As Integer = 0) As List(Of PAFECFBO)

        ' Both filters default to 0 and are passed unchanged to the DAL, which decides how a zero
        ' filter is applied.
        Dim PAFECFDAL As IPAFECFDAL = FabricaDeDados.FabricarPAFECFDAL()
        Dim DReader As Common.DbDataReader = Nothing
        Dim PAFECFs As New List(Of PAFECFBO)
        Try

            ' The connection is opened before the permission check because _acessoPermitido looks
            ' up the user through BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DReader = PAFECFDAL._consultar(BDados, NoRelease, NoVersao)

            'Enquanto Houver registro
            While DReader.Read

                ' Every row gets its own PAFECFBO bound to the same BDados, so later saves from
                ' that object use this connection.
                Dim PAFECFVO As New PAFECFBO(BDados)

                With PAFECFVO
                    ' Null columns are mapped to defaults instead of being converted: Nothing for
                    ' the installation date, release and version, False for the synchronized flag
                    ' and 0 for the checksum.
                    If DReader("Dt_Instalacao") IsNot DBNull.Value Then
                        .DtInstalacao = CDate(DReader("Dt_Instalacao"))
                    Else
                        .DtInstalacao = Nothing
                    End If

                    If DReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(DReader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If DReader("No_Release") IsNot DBNull.Value Then
                        .NoRelease = CInt(DReader("No_Release"))
                    Else
                        .NoRelease = Nothing
                    End If

                    If DReader("No_Versao") IsNot DBNull.Value Then
                        .NoVersao = CInt(DReader("No_Versao"))
                    Else
                        .NoVersao = Nothing
                    End If

                    If DReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(DReader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                PAFECFs.Add(PAFECFVO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error, so the connection and the reader are both closed even
            ' when the permission check or a conversion throws.
            BDados.FecharConexao()
            If DReader IsNot Nothing Then
                DReader.Close()
            End If
        End Try

        ' An empty list, not Nothing, is returned when no row matches.
        Return PAFECFs

    End Function ' Consultar()  

    ''' <summary>
    ''' Obter PAFECF
    ''' </summary>
    Public Function Obter(ByRef NoRelease As Integer,
                          ByRef NoVersao As Integer) As PAFECFBO

        ' The lookup is refused only when both numbers are zero; for example release 0 with
        ' version 3 still goes to the DAL, but 0 and 0 throws before any connection is opened.
        If NoRelease = 0 And NoVersao = 0 Then
            Throw New Exception("Erro na consulta da PAFECF, não foi informado o código para pesquisa")
        End If


        ' Same permission check and row mapping as Consultar, but for a single record.
        Dim PAFECFDAL As IPAFECFDAL = FabricaDeDados.FabricarPAFECFDAL()
        Dim DReader As Common.DbDataReader
        Dim PAFECFVO As PAFECFBO = Nothing

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DReader = PAFECFDAL._obter(BDados, NoRelease, NoVersao)

            ' Only the first row is read; when there is none, PAFECFVO stays Nothing and that is
            ' what the caller gets back.
            If DReader.Read Then
                PAFECFVO = New PAFECFBO(BDados)

                With PAFECFVO
                    If DReader("Dt_Instalacao") IsNot DBNull.Value Then
                        .DtInstalacao = CDate(DReader("Dt_Instalacao"))
                    Else
                        .DtInstalacao = Nothing
                    End If

                    If DReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(DReader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If DReader("No_Release") IsNot DBNull.Value Then
                        .NoRelease = CInt(DReader("No_Release"))
                    Else
                        .NoRelease = Nothing
                    End If

                    If DReader("No_Versao") IsNot DBNull.Value Then
                        .NoVersao = CInt(DReader("No_Versao"))
                    Else
                        .NoVersao = Nothing
                    End If

                    If DReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(DReader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed here whether or not a row was found; an early exception
            ' before the DAL call leaves DReader as Nothing, which the check below allows for.
            BDados.FecharConexao()
            If DReader IsNot Nothing Then
                DReader.Close()
            End If
        End Try

        Return PAFECFVO

    End Function ' Obter()  

    ''' <summary>
    ''' Consultar PAFECF com banco de dados aberto
    ''' </summary>
    Friend Function _consultar(Optional ByVal NoRelease As Integer = 0,
                               Optional ByVal NoVersao As Integer = 0) As List(Of PAFECFBO)

        ' Same query and mapping as Consultar, but the connection is neither opened nor closed
        ' here, so BDados must already be open when this is called.
        Dim PAFECFDAL As IPAFECFDAL = FabricaDeDados.FabricarPAFECFDAL()
        Dim DReader As Common.DbDataReader = Nothing
        Dim PAFECFs As New List(Of PAFECFBO)
        Try

            ' The permission lookup also runs on the caller's open connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DReader = PAFECFDAL._consultar(BDados, NoRelease, NoVersao)

            'Enquanto Houver registro
            While DReader.Read

                Dim PAFECFVO As New PAFECFBO(BDados)

                With PAFECFVO
                    If DReader("Dt_Instalacao") IsNot DBNull.Value Then
                        .DtInstalacao = CDate(DReader("Dt_Instalacao"))
                    Else
                        .DtInstalacao = Nothing
                    End If

                    If DReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(DReader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If DReader("No_Release") IsNot DBNull.Value Then
                        .NoRelease = CInt(DReader("No_Release"))
                    Else
                        .NoRelease = Nothing
                    End If

                    If DReader("No_Versao") IsNot DBNull.Value Then
                        .NoVersao = CInt(DReader("No_Versao"))
                    Else
                        .NoVersao = Nothing
                    End If

                    If DReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(DReader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                PAFECFs.Add(PAFECFVO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection stays in whatever state the caller left
            ' it, so it can be used again in the same operation.
            If DReader IsNot Nothing Then
                DReader.Close()
            End If
        End Try

        Return PAFECFs

    End Function ' _consultar()  

    ''' <summary>
    ''' Obter PAFECF com banco de dados aberto
    ''' </summary>
    Friend Function _obter(ByRef NoRelease As Integer,
                           ByRef NoVersao As Integer) As PAFECFBO

        ' Same rule as Obter: only the pair 0 and 0 is rejected.
        If NoRelease = 0 And NoVersao = 0 Then
            Throw New Exception("Erro na consulta da PAFECF, não foi informado o código para pesquisa")
        End If

        Dim PAFECFDAL As IPAFECFDAL = FabricaDeDados.FabricarPAFECFDAL()
        Dim DReader As Common.DbDataReader
        Dim PAFECFVO As PAFECFBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The connection is not opened here; the caller must have done so before calling.
            DReader = PAFECFDAL._obter(BDados, NoRelease, NoVersao)

            If DReader.Read Then
                PAFECFVO = New PAFECFBO(BDados)

                With PAFECFVO
                    If DReader("Dt_Instalacao") IsNot DBNull.Value Then
                        .DtInstalacao = CDate(DReader("Dt_Instalacao"))
                    Else
                        .DtInstalacao = Nothing
                    End If

                    If DReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(DReader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If DReader("No_Release") IsNot DBNull.Value Then
                        .NoRelease = CInt(DReader("No_Release"))
                    Else
                        .NoRelease = Nothing
                    End If

                    If DReader("No_Versao") IsNot DBNull.Value Then
                        .NoVersao = CInt(DReader("No_Versao"))
                    Else
                        .NoVersao = Nothing
                    End If

                    If DReader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(DReader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If DReader IsNot Nothing Then
                DReader.Close()
            End If
        End Try

        ' Nothing when no row matched, otherwise the mapped record.
        Return PAFECFVO

    End Function ' _obter()  

    ''' <summary>
    ''' Salvar Lista PAFECF
    ''' </summary>
    Public Sub Salvar(ByRef PAFECFBO As List(Of PAFECFBO))

        ' Saves a list of records as a single unit: the permission check runs on its own
        ' connection, then every changed record is written inside one new transaction.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection is closed before the scope is created so that reopening it inside the
            ' scope enlists it in the new ambient transaction.
            BDados.FecharConexao()
            ' RequiresNew starts a separate transaction even if the caller is already inside one,
            ' so this batch commits or rolls back on its own.
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each PAFECFIt In PAFECFBO

                    ' Records whose FoiAtualizado is False are skipped; a list with no changed
                    ' records still opens and completes an empty transaction.
                    If PAFECFIt.FoiAtualizado Then
                        ' Each record is rebound to this BDados so its _salvar runs on the
                        ' connection enlisted in the scope.
                        PAFECFIt.DefinirBDados(BDados)
                        PAFECFIt._salvar()
                    End If

                Next
                ' Complete is reached only after every record has been saved; if any _salvar
                ' throws, the scope is disposed without it and none of the list's changes are
                ' committed.
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, closing the connection that was
            ' reopened inside it.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Salvar PAFECF
    ''' </summary>
    Public Sub Salvar(ByRef PAFECFBO As PAFECFBO)

        ' Same sequence as the list overload for a single record, but the record is saved even
        ' when FoiAtualizado is False.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                PAFECFBO.DefinirBDados(BDados)
                ' An exception here skips Complete, so disposing the scope rolls the write back.
                PAFECFBO._salvar()
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub ' Salvar()

    ''' <summary>
    ''' Novo PAFECF
    ''' </summary>
    Public Function Novo() As PAFECFBO

        ' Opens the connection only to run the permission check under the "Alterar" name, then
        ' returns an unsaved record bound to BDados.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The Return sits inside Try, so Finally still closes the connection after the new
            ' object is built.
            Return New PAFECFBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function ' Novo()  

    ''' <summary>
    ''' Salvar PAFECF como Nova
    ''' </summary>
    Public Function Incluir(ByRef PAFECF As PAFECFBO) As Integer

        ' Unlike Salvar and Excluir, no TransactionScope is created here; the insert runs directly
        ' on the connection opened for the permission check.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            PAFECF.DefinirBDados(BDados)
            ' The integer from _incluir is passed straight back to the caller.
            Return PAFECF._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function ' Incluir()  

    ''' <summary>
    ''' Alterar PAFECF
    ''' </summary>
    Public Sub Alterar(ByRef PAFECF As PAFECFBO)

        ' Like Incluir, the update runs on the same connection as the permission check, without a
        ' separate transaction scope.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            PAFECF.DefinirBDados(BDados)
            PAFECF._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub ' Alterar()


    ''' <summary>
    ''' Deletar PAFECF
    ''' </summary>
    Public Sub Excluir(ByRef PAFECFBO As List(Of PAFECFBO), Optional ByVal IcSincronizando As Boolean = False)


        ' Deletes a whole list in one new transaction: if any _excluir throws, Complete is never
        ' reached and none of the deletions are kept.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed before the scope so the reopen below enlists in the new transaction, as in
            ' Salvar.
            BDados.FecharConexao()

            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Every record in the list is deleted, changed or not, after being rebound to this
                ' BDados.
                For Each PAFECFIT In PAFECFBO
                    PAFECFIT.DefinirBDados(BDados)
                    PAFECFIT._excluir()
                Next
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub ' Excluir()    

    ''' <summary>
    ''' Excluir PAFECF
    ''' </summary>
    Public Sub Excluir(ByRef PAFECFBO As PAFECFBO, Optional ByVal IcSincronizando As Boolean = False)
        ' Single-record version of the list deletion, using the same close, scope and reopen
        ' sequence.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                PAFECFBO.DefinirBDados(BDados)
                PAFECFBO._excluir()
                ' Reached only if _excluir returns normally; otherwise the scope's disposal
                ' discards the delete.
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub ' Excluir()  

    ''' <summary>
    ''' Maps an operation name to a permission flag; callers must have BDados open because the
    ''' current user is loaded through it first.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim erro As Exception

        Dim permitido As Boolean = False

        ' The user is looked up with the stored usuarioVO and the shared BDados before the name is
        ' checked.
        Dim user As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        ' Each listed name, including "Consultar", "Incluir", "Alterar", "Excluir" and "Impremir",
        ' sets permitido to True; for example "Consultar" returns True, while any other name such
        ' as "Listar" throws an ErroGenericoException whose message ends with "Listar procure o
        ' suporte técnico".
        Select Case dsMetodo

            Case "Consultar"
                permitido = True
            Case "Incluir"
                permitido = True
            Case "Alterar"
                permitido = True
            Case "Excluir"
                permitido = True
            Case "Impremir"
                permitido = True
            Case Else
                erro = New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
                Throw (erro)
        End Select

        Return permitido

    End Function ' Metodo _acessoPermitido 
End Class
