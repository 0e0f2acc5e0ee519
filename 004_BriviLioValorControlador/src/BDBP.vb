' Provides permission-checked read and write access to database registration records (BDBO) and a
' read of tax-rate rows, all going through one BancoDeDados owned by each BDBP instance. Every
' public method opens that connection, calls _acessoPermitido (except ConsultarImpostoIBPT), does
' its work through an IBDDAL from FabricaDeDados or through the BDBO's own
' _salvar/_incluir/_alterar/_excluir, and closes the connection in a Finally block. Reads turn
' each data-reader row into a BDBO bound to the shared BancoDeDados, turning NULL columns into 0
' or String.Empty. Batch saves and deletes run inside a new TransactionScope, so either all of a
' list's changes are committed or none are.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class BDBP
    ''' <summary>
    ''' Created once per BDBP instance; every method here, and every BDBO this class creates or
    ''' receives, is given this same object, so its connection state is shared by all of them.
    ''' </summary>
    Private _BDados As BancoDeDados = FabricaDeDados.BancoDeDadosBriviLio("")
    ''' <summary>
    ''' The user handed to the constructor; only _acessoPermitido reads it, to load the user and the
    ''' user's group.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    Public Sub New(ByVal UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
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

    Public Event AndamentoBD(ByVal DsAndamento As String)

#Region "[ MÉTODOS ]"

    ''' <summary>
    ''' Opens the connection first because _acessoPermitido queries the user and group through it.
    ''' The three arguments go unchanged to the data-access _consultar; their defaults are 0, 0 and
    ''' "". Returns an empty list, never Nothing, when the reader yields no rows.
    ''' </summary>
    Public Function Consultar(Optional ByVal IdBD As Integer = 0, Optional ByVal IdCliente As Integer = 0, Optional ByVal NmFantasiaCliente As String = "") As List(Of BDBO)
        Dim BDAL As IBDDAL = FabricaDeDados.FabricarBDDAL()
        Dim leitor As Common.DbDataReader = Nothing
        Dim listaBD As New List(Of BDBO)()

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            leitor = BDAL._consultar(Me.BDados, IdBD, IdCliente, NmFantasiaCliente)

            While leitor.Read()
                ' Each record gets the shared BancoDeDados, so later calls such as _salvar on it
                ' run against the same connection object.
                Dim obj As New BDBO(Me.BDados)
                With obj
                    If Not IsDBNull(leitor("IdBD")) Then .IdBD = leitor("IdBD") Else .IdBD = 0
                    If Not IsDBNull(leitor("DsConexao")) Then .DsConexao = leitor("DsConexao") Else .DsConexao = String.Empty
                    If Not IsDBNull(leitor("DsFormatoData")) Then .DsFormatoData = leitor("DsFormatoData") Else .DsFormatoData = String.Empty
                    If Not IsDBNull(leitor("IdCliente")) Then .IdCliente = leitor("IdCliente") Else .IdCliente = 0
                    If Not IsDBNull(leitor("NmBD")) Then .NmBD = leitor("NmBD") Else .NmBD = String.Empty
                    If Not IsDBNull(leitor("NmEstanciaBD")) Then .NmEstanciaBD = leitor("NmEstanciaBD") Else .NmEstanciaBD = String.Empty
                    If Not IsDBNull(leitor("NmFantasiaCliente")) Then .NmFantasiaCliente = leitor("NmFantasiaCliente") Else .NmFantasiaCliente = String.Empty
                    If Not IsDBNull(leitor("NoTipoBD")) Then .NoTipoBD = leitor("NoTipoBD") Else .NoTipoBD = 0
                    If Not IsDBNull(leitor("NoPorta")) Then .NoPorta = leitor("NoPorta") Else .NoPorta = 0
                    If Not IsDBNull(leitor("NoLocalidadeBD")) Then .NoLocalidadeBD = leitor("NoLocalidadeBD") Else .NoLocalidadeBD = 0
                    If Not IsDBNull(leitor("NmApelido")) Then .NmApelido = leitor("NmApelido") Else .NmApelido = String.Empty
                    ' A NULL No_CheckSum becomes 0, so a zero here cannot be told apart from a
                    ' missing value.
                    If Not IsDBNull(leitor("No_CheckSum")) Then
                        .NoCheckSum = leitor("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                listaBD.Add(obj)
            End While
        Catch ex As Exception
            ' Any failure, including the permission exception, propagates to the caller; the
            ' Finally block still closes the connection and the reader.
            Throw ex
        Finally
            ' Runs on success and on failure; the reader is closed only if the data-access call
            ' got as far as returning it.
            Me.BDados.FecharConexao()
            If Not leitor Is Nothing Then
                leitor.Close()
            End If
        End Try
        Return listaBD
    End Function

    ''' <summary>
    ''' Returns the first row the data-access _obter yields for IdBD, or Nothing when there is no
    ''' row, so callers must test for Nothing.
    ''' </summary>
    Public Function Obter(ByRef IdBD As Integer) As BDBO
        ' Comparing an Integer with Nothing compares it with 0, so both tests reject only zero;
        ' negative ids pass through to the query.
        If IdBD = Nothing OrElse IdBD = 0 Then
            Throw New Exception("Erro na consulta da BD, não foi informado o código para pesquisa")
        End If

        Dim BDAL As IBDDAL = FabricaDeDados.FabricarBDDAL()
        Dim leitor As Common.DbDataReader = Nothing
        Dim BD As BDBO = Nothing

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            leitor = BDAL._obter(Me.BDados, IdBD)

            ' Only the first row is read; any further rows the reader holds are ignored.
            If leitor.Read() Then
                Dim obj As New BDBO(Me.BDados)
                With obj
                    If Not IsDBNull(leitor("IdBD")) Then .IdBD = leitor("IdBD") Else .IdBD = 0
                    If Not IsDBNull(leitor("DsConexao")) Then .DsConexao = leitor("DsConexao") Else .DsConexao = String.Empty
                    If Not IsDBNull(leitor("DsFormatoData")) Then .DsFormatoData = leitor("DsFormatoData") Else .DsFormatoData = String.Empty
                    If Not IsDBNull(leitor("IdCliente")) Then .IdCliente = leitor("IdCliente") Else .IdCliente = 0
                    If Not IsDBNull(leitor("NmBD")) Then .NmBD = leitor("NmBD") Else .NmBD = String.Empty
                    If Not IsDBNull(leitor("NmEstanciaBD")) Then .NmEstanciaBD = leitor("NmEstanciaBD") Else .NmEstanciaBD = String.Empty
                    If Not IsDBNull(leitor("NmFantasiaCliente")) Then .NmFantasiaCliente = leitor("NmFantasiaCliente") Else .NmFantasiaCliente = String.Empty
                    If Not IsDBNull(leitor("NoTipoBD")) Then .NoTipoBD = leitor("NoTipoBD") Else .NoTipoBD = 0
                    If Not IsDBNull(leitor("NoPorta")) Then .NoPorta = leitor("NoPorta") Else .NoPorta = 0
                    If Not IsDBNull(leitor("NoLocalidadeBD")) Then .NoLocalidadeBD = leitor("NoLocalidadeBD") Else .NoLocalidadeBD = 0
                    If Not IsDBNull(leitor("NmApelido")) Then .NmApelido = leitor("NmApelido") Else .NmApelido = String.Empty
                    If Not IsDBNull(leitor("No_CheckSum")) Then
                        .NoCheckSum = leitor("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                BD = obj
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not leitor Is Nothing Then
                leitor.Close()
            End If
        End Try
        Return BD
    End Function

    ''' <summary>
    ''' Same steps and result as Consultar, including the permission check, but visible only within
    ''' the assembly.
    ''' </summary>
    Friend Function _consultar(Optional ByVal IdBD As Integer = 0, Optional ByVal IdCliente As Integer = 0, Optional ByVal NmFantasiaCliente As String = "") As List(Of BDBO)
        Dim BDAL As IBDDAL = FabricaDeDados.FabricarBDDAL()
        Dim leitor As Common.DbDataReader = Nothing
        Dim listaBD As New List(Of BDBO)()

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            leitor = BDAL._consultar(Me.BDados, IdBD, IdCliente, NmFantasiaCliente)

            While leitor.Read()
                Dim obj As New BDBO(Me.BDados)
                With obj
                    If Not IsDBNull(leitor("IdBD")) Then .IdBD = leitor("IdBD") Else .IdBD = 0
                    If Not IsDBNull(leitor("DsConexao")) Then .DsConexao = leitor("DsConexao") Else .DsConexao = String.Empty
                    If Not IsDBNull(leitor("DsFormatoData")) Then .DsFormatoData = leitor("DsFormatoData") Else .DsFormatoData = String.Empty
                    If Not IsDBNull(leitor("IdCliente")) Then .IdCliente = leitor("IdCliente") Else .IdCliente = 0
                    If Not IsDBNull(leitor("NmBD")) Then .NmBD = leitor("NmBD") Else .NmBD = String.Empty
                    If Not IsDBNull(leitor("NmEstanciaBD")) Then .NmEstanciaBD = leitor("NmEstanciaBD") Else .NmEstanciaBD = String.Empty
                    If Not IsDBNull(leitor("NmFantasiaCliente")) Then .NmFantasiaCliente = leitor("NmFantasiaCliente") Else .NmFantasiaCliente = String.Empty
                    If Not IsDBNull(leitor("NoTipoBD")) Then .NoTipoBD = leitor("NoTipoBD") Else .NoTipoBD = 0
                    If Not IsDBNull(leitor("NoPorta")) Then .NoPorta = leitor("NoPorta") Else .NoPorta = 0
                    If Not IsDBNull(leitor("NoLocalidadeBD")) Then .NoLocalidadeBD = leitor("NoLocalidadeBD") Else .NoLocalidadeBD = 0
                    If Not IsDBNull(leitor("NmApelido")) Then .NmApelido = leitor("NmApelido") Else .NmApelido = String.Empty
                    If Not IsDBNull(leitor("No_CheckSum")) Then
                        .NoCheckSum = leitor("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                listaBD.Add(obj)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not leitor Is Nothing Then
                leitor.Close()
            End If
        End Try
        Return listaBD
    End Function

    ''' <summary>
    ''' Same steps and result as Obter, visible only within the assembly; zero still throws and no
    ''' row still returns Nothing.
    ''' </summary>
    Friend Function _obter(ByRef IdBD As Integer) As BDBO
        If IdBD = Nothing OrElse IdBD = 0 Then
            Throw New Exception("Erro na consulta da BD, não foi informado o código para pesquisa")
        End If

        Dim BDAL As IBDDAL = FabricaDeDados.FabricarBDDAL()
        Dim leitor As Common.DbDataReader = Nothing
        Dim BD As BDBO = Nothing

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            leitor = BDAL._obter(Me.BDados, IdBD)

            If leitor.Read() Then
                Dim obj As New BDBO(Me.BDados)
                With obj
                    If Not IsDBNull(leitor("IdBD")) Then .IdBD = leitor("IdBD") Else .IdBD = 0
                    If Not IsDBNull(leitor("DsConexao")) Then .DsConexao = leitor("DsConexao") Else .DsConexao = String.Empty
                    If Not IsDBNull(leitor("DsFormatoData")) Then .DsFormatoData = leitor("DsFormatoData") Else .DsFormatoData = String.Empty
                    If Not IsDBNull(leitor("IdCliente")) Then .IdCliente = leitor("IdCliente") Else .IdCliente = 0
                    If Not IsDBNull(leitor("NmBD")) Then .NmBD = leitor("NmBD") Else .NmBD = String.Empty
                    If Not IsDBNull(leitor("NmEstanciaBD")) Then .NmEstanciaBD = leitor("NmEstanciaBD") Else .NmEstanciaBD = String.Empty
                    If Not IsDBNull(leitor("NmFantasiaCliente")) Then .NmFantasiaCliente = leitor("NmFantasiaCliente") Else .NmFantasiaCliente = String.Empty
                    If Not IsDBNull(leitor("NoTipoBD")) Then .NoTipoBD = leitor("NoTipoBD") Else .NoTipoBD = 0
                    If Not IsDBNull(leitor("NoPorta")) Then .NoPorta = leitor("NoPorta") Else .NoPorta = 0
                    If Not IsDBNull(leitor("NoLocalidadeBD")) Then .NoLocalidadeBD = leitor("NoLocalidadeBD") Else .NoLocalidadeBD = 0
                    If Not IsDBNull(leitor("NmApelido")) Then .NmApelido = leitor("NmApelido") Else .NmApelido = String.Empty
                    If Not IsDBNull(leitor("No_CheckSum")) Then
                        .NoCheckSum = leitor("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                BD = obj
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not leitor Is Nothing Then
                leitor.Close()
            End If
        End Try
        Return BD
    End Function


    ''' <summary>
    ''' Saves only the records whose FoiAtualizado() returns True; unchanged records are skipped and
    ''' do not touch the database.
    ''' </summary>
    Public Sub Salvar(ByRef BDBO As List(Of BDBO))
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The permission check used a connection opened outside any transaction; closing it
            ' here lets the connection be reopened inside the new scope so the writes run under
            ' that transaction.
            Me.BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any transaction the caller may
            ' already have. If any _salvar throws, Complete is never reached and disposing the
            ' scope rolls back every record saved so far in this loop.
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                For Each obj As BDBO In BDBO
                    If obj.FoiAtualizado() Then
                        ' Rebinds each record to this instance's BancoDeDados before saving, so a
                        ' record obtained through another BDBP still writes through the connection
                        ' opened just above.
                        obj.DefinirBDados(Me.BDados)
                        obj._salvar()
                    End If
                Next

                ' Must be the last step inside the Using block; without it the scope rolls back on
                ' Dispose even when every save succeeded.
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record form of the list Salvar: same permission check, close-and-reopen and new
    ''' transaction, but it calls _salvar without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef BDBO As BDBO)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                BDBO.DefinirBDados(Me.BDados)
                BDBO._salvar()
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty BDBO bound to the shared BancoDeDados after an "Alterar" permission check.
    ''' The Finally block runs before the caller receives the object, so the connection is already
    ''' closed by then.
    ''' </summary>
    Public Function Novo() As BDBO
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New BDBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever Integer the record's _incluir produces. Unlike Salvar and Excluir, this
    ''' runs on the plain connection with no TransactionScope of its own, so it joins any ambient
    ''' transaction the caller has open.
    ''' </summary>
    Public Function Incluir(ByRef BD As BDBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            BD.DefinirBDados(Me.BDados)
            Return BD._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Like Incluir, this binds the record to the shared BancoDeDados and writes without opening
    ''' its own TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef BD As BDBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            BD.DefinirBDados(Me.BDados)
            BD._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every record in the list with no FoiAtualizado filter, all inside one new
    ''' transaction, so a failure on any record undoes the deletions already made in the loop.
    ''' </summary>
    Public Sub Excluir(ByRef BDBO As List(Of BDBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            ' Same pattern as Salvar: close the connection used for the permission check, then
            ' reopen it inside the new scope so the deletions run under that transaction.
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                For Each obj As BDBO In BDBO
                    obj.DefinirBDados(Me.BDados)
                    obj._excluir()
                Next

                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-record deletion under its own new transaction, with the same permission check and
    ''' close-and-reopen order as the list form.
    ''' </summary>
    Public Sub Excluir(ByRef BDBO As BDBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                BDBO.DefinirBDados(Me.BDados)
                BDBO._excluir()

                ' Deletion is committed only once _excluir returns; an exception skips this line
                ' and the scope rolls back on Dispose.
                transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Needs the connection already open, because both user and group are loaded through the shared
    ''' BancoDeDados; every caller opens it before calling. Either lookup can throw, which aborts
    ''' the calling method. The result depends only on dsMetodo: the five names listed return True,
    ''' and any other name throws instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Permitido As Boolean = False
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.BDados, _usuarioVO)
        Dim GrupoUsuarioBO As GrupoUsuarioBO = Contexto._obterGrupoUsuario(Me.BDados, UsuarioBO.IdGrupoUsuario)
        Select Case dsMetodo
            Case "Consultar" : Permitido = True
            Case "Incluir" : Permitido = True
            Case "Alterar" : Permitido = True
            Case "Excluir" : Permitido = True
            Case "Imprimir" : Permitido = True
            ' An unrecognised method name is a hard error, for example "Gravar" throws with the
            ' name in the message rather than denying access quietly.
            Case Else : Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return Permitido
    End Function

#End Region

#Region "[ CONSULTAS ]"

    ''' <summary>
    ''' Reads the tax-rate rows through the data-access layer with no permission check, unlike the
    ''' methods above. It returns an empty list when there are no rows.
    ''' </summary>
    Public Function ConsultarImpostoIBPT() As List(Of BriviLio.Valor.Comum.ImpostoIBPTVO)
        Dim BDAL As IBDDAL = FabricaDeDados.FabricarBDDAL()
        Dim leitor As Common.DbDataReader = Nothing
        Dim listaImpostoIBPTVO As New List(Of BriviLio.Valor.Comum.ImpostoIBPTVO)()

        Try
            Me.BDados.AbrirConexao()
            leitor = BDAL._consultarImpostoIBPT(Me.BDados)

            While leitor.Read()
                Dim obj As New BriviLio.Valor.Comum.ImpostoIBPTVO()
                With obj
                    ' CInt and CDec convert whatever type the provider returns, so a value that
                    ' cannot be converted throws and the whole read fails.
                    If Not IsDBNull(leitor("codigo")) Then .CdNCM = CInt(leitor("codigo")) Else .CdNCM = 0
                    ' A NULL "ex" becomes -1 rather than 0, keeping an absent value apart from a
                    ' stored 0; for example, a row with ex NULL and municipal 2.5 gives NoEx = -1
                    ' and TxAliquotaMunicipal = 2.5.
                    If Not IsDBNull(leitor("ex")) Then .NoEx = CInt(leitor("ex")) Else .NoEx = -1
                    If Not IsDBNull(leitor("tipo")) Then .NoTipo = CInt(leitor("tipo")) Else .NoTipo = 0
                    ' Each NULL rate defaults to zero, so a missing federal, state or municipal
                    ' rate reads the same as a 0 percent rate.
                    If Not IsDBNull(leitor("nacionalfederal")) Then .TxAliquotaFederalSeProdutoNacional = CDec(leitor("nacionalfederal")) Else .TxAliquotaFederalSeProdutoNacional = 0.0
                    If Not IsDBNull(leitor("importadosfederal")) Then .TxAliquotaFederalSeProdutoImportado = CDec(leitor("importadosfederal")) Else .TxAliquotaFederalSeProdutoImportado = 0.0
                    If Not IsDBNull(leitor("estadual")) Then .TxAliquotaEstadual = CDec(leitor("estadual")) Else .TxAliquotaEstadual = 0.0
                    If Not IsDBNull(leitor("municipal")) Then .TxAliquotaMunicipal = CDec(leitor("municipal")) Else .TxAliquotaMunicipal = 0.0
                End With

                listaImpostoIBPTVO.Add(obj)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not leitor Is Nothing Then
                leitor.Close()
            End If
        End Try
        Return listaImpostoIBPTVO
    End Function

#End Region

End Class
