' Business layer for certificate records: it turns rows read through an ICertificadoDAL, made by
' FabricaDeDados, into CertificadoBO objects, and it hands its own BancoDeDados to objects being
' saved, inserted, changed or deleted. Every public method brackets its work with
' BDados.AbrirConexao and BDados.FecharConexao in a Try/Finally. Most of them run _acessoPermitido
' right after opening, and that resolves the user from the stored UsuarioVO. Batch saves and all
' deletes run inside a new TransactionScope, so a failure part way leaves none of the changes
' applied. The Friend variants _consultar and _obter skip opening and closing, so callers that
' already manage BDados can use them.
Imports System.Transactions
Public Class CertificadoBP
    ''' <summary>
    ''' One BancoDeDados for the whole instance: every method opens and closes it, and it is passed
    ''' into each CertificadoBO built or saved here.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Kept only so _acessoPermitido can resolve the current user through Contexto._obterUsuario.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    Sub New()
        ' Always throws, so an instance can only exist through a constructor that says which
        ' system module, and so which database, to use.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CertificadoBP sem informar o módulo do Sistema")
    End Sub
    Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module builds a BancoDeDados for that same module with an empty second
        ' argument. A module value not listed here matches no Case, so _BDados stays Nothing.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Admin
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Admin, "")
            Case Comum.Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PDV, "")
            Case Comum.Enumerador.ModuloSistema.PDVRetaguarda
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PDVRetaguarda, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.CRM
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CRM, "")
            Case Comum.Enumerador.ModuloSistema.FiscoCompras
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FiscoCompras, "")
            Case Comum.Enumerador.ModuloSistema.ValorControllerMysql
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorControllerMysql, "")
            Case Comum.Enumerador.ModuloSistema.ValorControllerPostgres
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorControllerPostgres, "")
            Case Comum.Enumerador.ModuloSistema.ValorControllerIBExpert
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorControllerIBExpert, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Friend overload that reuses a BancoDeDados the caller already holds, so this object and the
    ''' caller work through the same instance rather than a new one per module.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
    '--------------------------------------------------------------------------------
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
    '--------------------------------------------------------------------------------
    Public Event AndamentoCertificado(DsAndamento As String)
    '--------------------------------------------------------------------------------
    Public Function Consultar(Optional CdPessoaUsuaria As Integer = 0, Optional DsCertificado As String = "") As List(Of CertificadoBO)
        ' Opens BDados, checks the "Consultar" permission, then reads every row the DAL returns
        ' for the filters. Defaults of 0 and "" are passed to the DAL as they stand, and how they
        ' filter is decided there.
        Dim CertificadoDAL As ICertificadoDAL = FabricaDeDados.FabricarCertificadoDAL
        Dim CertificadoDR As Common.DbDataReader = Nothing
        Dim ListCertificadoBO As New List(Of CertificadoBO)
        Dim CertificadoBO As CertificadoBO
        Try
            BDados.AbrirConexao()
            ' The check comes after opening because _acessoPermitido hands BDados to
            ' Contexto._obterUsuario to look the user up.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            CertificadoDR = CertificadoDAL._consultar(BDados, CdPessoaUsuaria, DsCertificado)
            While CertificadoDR.Read
                CertificadoBO = New CertificadoBO(BDados)
                With CertificadoBO
                    ' Each column is tested for DBNull before assignment. NULL becomes Nothing for
                    ' CdPessoaUsuaria and IcSincronizado, String.Empty for text and 0 for the
                    ' checksum. Example: a row with Ds_Token2 NULL and No_CheckSum 123 gives
                    ' DsToken2 = "" and NoCheckSum = 123.
                    If CertificadoDR.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CertificadoDR.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If CertificadoDR.Item("Ds_Certificado") IsNot DBNull.Value Then
                        .DsCertificado = CertificadoDR.Item("Ds_Certificado")
                    Else
                        .DsCertificado = String.Empty
                    End If
                    If CertificadoDR.Item("Ds_Token1") IsNot DBNull.Value Then
                        .DsToken1 = CertificadoDR.Item("Ds_Token1")
                    Else
                        .DsToken1 = String.Empty
                    End If
                    If CertificadoDR.Item("Ds_Token2") IsNot DBNull.Value Then
                        .DsToken2 = CertificadoDR.Item("Ds_Token2")
                    Else
                        .DsToken2 = String.Empty
                    End If
                    If CertificadoDR.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CertificadoDR.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If CertificadoDR.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CertificadoDR.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' An empty result set leaves the While loop at once, so the caller gets an empty
                ' list, never Nothing.
                ListCertificadoBO.Add(CertificadoBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on any exception, including a failed permission check, so the
            ' open in the Try is always matched by a close.
            BDados.FecharConexao()
            If CertificadoDR IsNot Nothing Then CertificadoDR.Close()
        End Try
        Return ListCertificadoBO
    End Function
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef DsCertificado As String) As CertificadoBO
        ' The test uses And, so it throws only when both keys are missing. (0, "") throws, while
        ' (0, "ABC") or (5, "") go on to the DAL.
        If CdPessoaUsuaria = 0 And DsCertificado = String.Empty Then
            Throw New Exception("Erro na consulta da Certificado, não foi informado o código para pesquisa")
        End If
        Dim CertificadoDAL As ICertificadoDAL = FabricaDeDados.FabricarCertificadoDAL
        Dim CertificadoDR As Common.DbDataReader = Nothing
        Dim CertificadoBO As CertificadoBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            CertificadoDR = CertificadoDAL._obter(BDados, CdPessoaUsuaria, DsCertificado)
            ' Only the first row is read. When the DAL returns no rows, CertificadoBO stays
            ' Nothing and the method returns Nothing instead of throwing.
            If CertificadoDR.Read Then
                CertificadoBO = New CertificadoBO(BDados)
                With CertificadoBO
                    If CertificadoDR.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CertificadoDR.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If CertificadoDR.Item("Ds_Certificado") IsNot DBNull.Value Then
                        .DsCertificado = CertificadoDR.Item("Ds_Certificado")
                    Else
                        .DsCertificado = String.Empty
                    End If
                    If CertificadoDR.Item("Ds_Token1") IsNot DBNull.Value Then
                        .DsToken1 = CertificadoDR.Item("Ds_Token1")
                    Else
                        .DsToken1 = String.Empty
                    End If
                    If CertificadoDR.Item("Ds_Token2") IsNot DBNull.Value Then
                        .DsToken2 = CertificadoDR.Item("Ds_Token2")
                    Else
                        .DsToken2 = String.Empty
                    End If
                    If CertificadoDR.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CertificadoDR.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If CertificadoDR.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CertificadoDR.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If CertificadoDR IsNot Nothing Then CertificadoDR.Close()
        End Try
        Return CertificadoBO
    End Function
    ''' <summary>
    ''' Same row mapping and permission check as Consultar, but it never calls AbrirConexao or
    ''' FecharConexao. BDados must already be usable when this is called, and it stays as it was
    ''' afterwards.
    ''' </summary>
    Friend Function _consultar(Optional CdPessoaUsuaria As Integer = 0, Optional DsCertificado As String = "") As List(Of CertificadoBO)
        Dim CertificadoDAL As ICertificadoDAL = FabricaDeDados.FabricarCertificadoDAL
        Dim CertificadoDR As Common.DbDataReader = Nothing
        Dim ListCertificadoBO As New List(Of CertificadoBO)
        Dim CertificadoBO As CertificadoBO


        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            CertificadoDR = CertificadoDAL._consultar(BDados, CdPessoaUsuaria, DsCertificado)
            While CertificadoDR.Read
                CertificadoBO = New CertificadoBO(BDados)
                With CertificadoBO
                    If CertificadoDR.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CertificadoDR.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If CertificadoDR.Item("Ds_Certificado") IsNot DBNull.Value Then
                        .DsCertificado = CertificadoDR.Item("Ds_Certificado")
                    Else
                        .DsCertificado = String.Empty
                    End If
                    If CertificadoDR.Item("Ds_Token1") IsNot DBNull.Value Then
                        .DsToken1 = CertificadoDR.Item("Ds_Token1")
                    Else
                        .DsToken1 = String.Empty
                    End If
                    If CertificadoDR.Item("Ds_Token2") IsNot DBNull.Value Then
                        .DsToken2 = CertificadoDR.Item("Ds_Token2")
                    Else
                        .DsToken2 = String.Empty
                    End If
                    If CertificadoDR.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CertificadoDR.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If CertificadoDR.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CertificadoDR.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ListCertificadoBO.Add(CertificadoBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here. The connection's state belongs to the caller.
            If CertificadoDR IsNot Nothing Then CertificadoDR.Close()
        End Try
        Return ListCertificadoBO
    End Function
    ''' <summary>
    ''' Friend twin of Obter with the same key rule (throws only when both keys are missing), but it
    ''' leaves BDados open or closed as the caller had it.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef DsCertificado As String) As CertificadoBO
        If CdPessoaUsuaria = 0 And DsCertificado = String.Empty Then
            Throw New Exception("Erro na consulta da Certificado, não foi informado o código para pesquisa")
        End If
        Dim CertificadoDAL As ICertificadoDAL = FabricaDeDados.FabricarCertificadoDAL
        Dim CertificadoDR As Common.DbDataReader = Nothing
        Dim CertificadoBO As CertificadoBO = Nothing
        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            CertificadoDR = CertificadoDAL._obter(BDados, CdPessoaUsuaria, DsCertificado)
            ' Returns Nothing when no row matches, as Obter does.
            If CertificadoDR.Read Then
                CertificadoBO = New CertificadoBO(BDados)
                With CertificadoBO
                    If CertificadoDR.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CertificadoDR.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If CertificadoDR.Item("Ds_Certificado") IsNot DBNull.Value Then
                        .DsCertificado = CertificadoDR.Item("Ds_Certificado")
                    Else
                        .DsCertificado = String.Empty
                    End If
                    If CertificadoDR.Item("Ds_Token1") IsNot DBNull.Value Then
                        .DsToken1 = CertificadoDR.Item("Ds_Token1")
                    Else
                        .DsToken1 = String.Empty
                    End If
                    If CertificadoDR.Item("Ds_Token2") IsNot DBNull.Value Then
                        .DsToken2 = CertificadoDR.Item("Ds_Token2")
                    Else
                        .DsToken2 = String.Empty
                    End If
                    If CertificadoDR.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CertificadoDR.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If CertificadoDR.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CertificadoDR.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If CertificadoDR IsNot Nothing Then CertificadoDR.Close()
        End Try
        Return CertificadoBO
    End Function
    '--------------------------------------------------------------------------------
    Public Sub Salvar(ByRef CertificadoBO As List(Of CertificadoBO))

        Try
            ' The connection is opened only for the permission check and closed again before the
            ' scope starts. The reopen inside the new TransactionScope means every _salvar call
            ' below runs under that scope.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            ' RequiresNew starts its own transaction even if the caller is already inside one, so
            ' this batch commits or rolls back independently of any outer scope.
            Using ts As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each Certificado As CertificadoBO In CertificadoBO
                    ' Only items whose FoiAtualizado returns True are written. The others are
                    ' skipped and not handed BDados. An empty list, or one with no updated items,
                    ' completes the scope with nothing written.
                    If Certificado.FoiAtualizado() Then
                        Certificado.DefinirBDados(BDados)
                        Certificado._salvar()
                    End If
                Next
                ' Reached only if every save succeeded. If any _salvar throws, Complete is skipped
                ' and disposing the scope rolls back the saves already done in this batch.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Single-item overload with the same close, scope and reopen sequence. There is no
    ''' FoiAtualizado filter here, so the object is always passed to _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef CertificadoBO As CertificadoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using ts As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                CertificadoBO.DefinirBDados(BDados)
                CertificadoBO._salvar()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    '--------------------------------------------------------------------------------
    Public Function Novo() As CertificadoBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The connection is opened only so the "Incluir" permission can be checked. The
            ' returned object is bound to this BDados but nothing is written to the database.
            Novo = New CertificadoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    '--------------------------------------------------------------------------------
    Public Function Incluir(ByRef Certificado As CertificadoBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            Certificado.DefinirBDados(BDados)
            Incluir = Certificado._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    '--------------------------------------------------------------------------------
    Public Sub Alterar(ByRef Certificado As CertificadoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The object is bound to this instance's BDados before _alterar, so the update runs on
            ' the connection opened just above.
            Certificado.DefinirBDados(BDados)
            Certificado._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    '--------------------------------------------------------------------------------
    Public Sub Excluir(ByRef CertificadoBO As List(Of CertificadoBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            ' As in Salvar, the connection is closed after the permission check and reopened
            ' inside the scope, so the deletes run under the new transaction.
            Using ts As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each Certificado As CertificadoBO In CertificadoBO
                    Certificado.DefinirBDados(BDados)
                    Certificado._excluir()
                Next
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item delete with the same permission, scope and reopen sequence as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef CertificadoBO As CertificadoBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using ts As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                CertificadoBO.DefinirBDados(BDados)
                CertificadoBO._excluir()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    '--------------------------------------------------------------------------------
    Private Function _acessoPermitido(dsMetodo As String) As Boolean
        Dim lnAcessoPermitido As Boolean = False
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        ' Five names are recognised, and each yields True. Any other name throws. For example
        ' "Imprimir" returns True, while "Listar" throws with a message that contains "Listar".
        ' Every call in this class passes a recognised name.
        Select Case dsMetodo
            Case "Consultar"
                lnAcessoPermitido = True
            Case "Incluir"
                lnAcessoPermitido = True
            Case "Alterar"
                lnAcessoPermitido = True
            Case "Excluir"
                lnAcessoPermitido = True
            Case "Imprimir"
                lnAcessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return lnAcessoPermitido
    End Function

    ''' <summary>
    ''' Uses OrElse, so it throws if either the person code is 0 or the computer name is empty; a
    ''' series of "" is still allowed. Unlike Obter, both of those keys are required.
    ''' </summary>
    Public Function ObterCertificado(ByRef CdPessoaUsuaria As Integer, ByRef NmComputador As String, ByRef DsSerie As String) As CertificadoBO
        If CdPessoaUsuaria = 0 OrElse NmComputador = String.Empty Then
            Throw New Exception("Erro na consulta da Certificado, não foi informado o código para pesquisa")
        End If
        Dim CertificadoDAL As ICertificadoDAL = FabricaDeDados.FabricarCertificadoDAL
        Dim CertificadoDR As Common.DbDataReader = Nothing
        Dim CertificadoBO As CertificadoBO = Nothing
        Try
            BDados.AbrirConexao()

            ' First lookup is by person, computer name and series. From that row the method reads
            ' No_VersaoTLS and sets NoVersaoTLS instead of IcSincronizado.
            CertificadoDR = CertificadoDAL._obterCertificadoComBaseNoCompatador(BDados, CdPessoaUsuaria, NmComputador, DsSerie)
            If CertificadoDR.Read Then
                CertificadoBO = New CertificadoBO(BDados)
                With CertificadoBO
                    If CertificadoDR.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CertificadoDR.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If CertificadoDR.Item("Ds_Certificado") IsNot DBNull.Value Then
                        .DsCertificado = CertificadoDR.Item("Ds_Certificado")
                    Else
                        .DsCertificado = String.Empty
                    End If
                    If CertificadoDR.Item("Ds_Token1") IsNot DBNull.Value Then
                        .DsToken1 = CertificadoDR.Item("Ds_Token1")
                    Else
                        .DsToken1 = String.Empty
                    End If
                    If CertificadoDR.Item("Ds_Token2") IsNot DBNull.Value Then
                        .DsToken2 = CertificadoDR.Item("Ds_Token2")
                    Else
                        .DsToken2 = String.Empty
                    End If
                    If CertificadoDR.Item("No_VersaoTLS") IsNot DBNull.Value Then
                        .NoVersaoTLS = CertificadoDR.Item("No_VersaoTLS")
                    Else
                        .NoVersaoTLS = Nothing
                    End If
                    If CertificadoDR.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CertificadoDR.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            Else
                ' Fallback when the computer-specific lookup finds no row. The first reader is
                ' closed before the variable is reused, because the Finally block closes only the
                ' reader the variable holds at the end.
                If CertificadoDR IsNot Nothing Then CertificadoDR.Close()
                ' Queries by person code with an empty description and keeps only the first row.
                ' For example, if person 7 has no row for this computer but has two general rows,
                ' the first one the DAL returns is used.
                CertificadoDR = CertificadoDAL._consultar(BDados, CdPessoaUsuaria, "")
                If CertificadoDR.Read Then
                    CertificadoBO = New CertificadoBO(BDados)
                    ' This branch sets neither NoVersaoTLS nor IcSincronizado, so on a fallback
                    ' result those properties keep whatever defaults CertificadoBO gives them.
                    With CertificadoBO
                        If CertificadoDR.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                            .CdPessoaUsuaria = CertificadoDR.Item("Cd_PessoaUsuaria")
                        Else
                            .CdPessoaUsuaria = Nothing
                        End If
                        If CertificadoDR.Item("Ds_Certificado") IsNot DBNull.Value Then
                            .DsCertificado = CertificadoDR.Item("Ds_Certificado")
                        Else
                            .DsCertificado = String.Empty
                        End If
                        If CertificadoDR.Item("Ds_Token1") IsNot DBNull.Value Then
                            .DsToken1 = CertificadoDR.Item("Ds_Token1")
                        Else
                            .DsToken1 = String.Empty
                        End If
                        If CertificadoDR.Item("Ds_Token2") IsNot DBNull.Value Then
                            .DsToken2 = CertificadoDR.Item("Ds_Token2")
                        Else
                            .DsToken2 = String.Empty
                        End If
                        If CertificadoDR.Item("No_CheckSum") IsNot DBNull.Value Then
                            .NoCheckSum = CertificadoDR.Item("No_CheckSum")
                        Else
                            .NoCheckSum = 0
                        End If
                    End With
                End If
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If CertificadoDR IsNot Nothing Then CertificadoDR.Close()
        End Try
        ' Returns Nothing when neither the computer-specific lookup nor the fallback finds a row.
        Return CertificadoBO
    End Function
End Class
