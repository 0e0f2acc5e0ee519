' Part of ClienteBP that reads sales restrictions, customer identification fields and customer
' user accounts through DAL objects built by FabricaDeDados. Each reader row is mapped into a
' business object bound to the shared BDados. The bulk save and delete routines first load rows
' with the matching consult function, then rebind each object to BDados and call its own _salvar,
' or _consultar followed by _excluir. Only the UsuarioCliente reads open and close the connection
' themselves and check the "Consultar" permission; the other reads use BDados as it stands. A
' private helper either inserts a vehicle or links an existing one to the customer, refusing a
' different owner.
Partial Public Class ClienteBP

    ''' <summary>
    ''' Delegate type whose handlers receive a single string, DsAndamento.
    ''' </summary>
    Delegate Sub AndamentoClienteEventHandler(ByVal DsAndamento As String)


#Region "RestricaoDeVenda"
    ''' <summary>
    ''' FUNÇÃO PARA RECUPERAR O RestricaoDeVenda
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">CHAVE PRIMARIA DA UsuarioSistema</param>
    ''' <param name="CdCliente">CHAVE PRIMARIA DO CLIENTE</param>
    Friend Function _consultarRestricaoDeVenda(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer) As List(Of RestricaoDeVendaBO)
        ' The DAL comes from the factory, so the query runs against whatever implementation
        ' FabricaDeDados supplies. The reader starts as Nothing so the Finally block can tell
        ' whether the query was ever reached.
        Dim lRestricaoDeVendaDAL As IRestricaoDeVendaDAL = FabricaDeDados.FabricarRestricaoDeVendaDAL()
        Dim dataReader As Common.DbDataReader = Nothing
        Dim lista As New List(Of RestricaoDeVendaBO)

        ' Both keys are required. A zero in either throws before any query runs, so an empty list
        ' only ever means the query found no rows.
        If CdPessoaUsuaria = 0 OrElse CdCliente = 0 Then
            Throw New Exception("Erro na consulta da RestricaoDeVenda, não foi informado o código para pesquisa")
        End If

        Try
            ' The DAL takes the customer code before the user code, the reverse of this method's
            ' parameter order; the trailing 0 is passed through as is.
            dataReader = lRestricaoDeVendaDAL._consultar(BDados, CdCliente, CdPessoaUsuaria, 0)
            ' Each row becomes a new RestricaoDeVendaBO. With no rows the loop body never runs and
            ' an empty list is returned.
            While dataReader.Read
                Dim lRestricaoDeVendaBO As New RestricaoDeVendaBO(BDados)
                With lRestricaoDeVendaBO
                    ' Every column is tested against DBNull before conversion, because CInt, CBool
                    ' and CStr throw on DBNull. Nulls fall back to 0, False or String.Empty.
                    If dataReader.Item("Cd_Cliente") IsNot System.DBNull.Value Then .CdCliente = CInt(dataReader.Item("Cd_Cliente")) Else .CdCliente = 0
                    If dataReader.Item("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then .CdPessoaUsuaria = CInt(dataReader.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If dataReader.Item("Cd_Produto") IsNot System.DBNull.Value Then .CdProduto = CInt(dataReader.Item("Cd_Produto")) Else .CdProduto = 0
                    If dataReader.Item("Ic_Sincronizado") IsNot System.DBNull.Value Then .IcSincronizado = CBool(dataReader.Item("Ic_Sincronizado")) Else .IcSincronizado = False
                    If dataReader.Item("No_PermitirVenda") IsNot System.DBNull.Value Then .NoPermitirVenda = CInt(dataReader.Item("No_PermitirVenda")) Else .NoPermitirVenda = 0
                    If dataReader.Item("Ds_PermitirVenda") IsNot System.DBNull.Value Then .DsPermitirVenda = CStr(dataReader.Item("Ds_PermitirVenda")) Else .DsPermitirVenda = String.Empty
                    If dataReader.Item("Nm_Cliente") IsNot System.DBNull.Value Then .NmCliente = CStr(dataReader.Item("Nm_Cliente")) Else .NmCliente = String.Empty
                    If dataReader.Item("Nm_Produto") IsNot System.DBNull.Value Then .NmProduto = CStr(dataReader.Item("Nm_Produto")) Else .NmProduto = String.Empty
                    If dataReader.Item("No_CheckSum") IsNot System.DBNull.Value Then .NoCheckSum = CInt(dataReader.Item("No_CheckSum")) Else .NoCheckSum = 0
                End With
                ' Rows are appended in the order the reader yields them; no sorting or duplicate
                ' check is done here.
                lista.Add(lRestricaoDeVendaBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader stays Nothing if the factory or DAL call threw, so it is closed only when
            ' it was obtained. It is closed both on success and after an error.
            If Not dataReader Is Nothing Then
                dataReader.Close()
            End If
        End Try
        Return lista
    End Function
#End Region


#Region "UsuarioCliente - Está semanticamente aqui mas fisicamente é do Modulo Controlador"

#Region "IdentificacaoDoCliente"
    ''' <summary>
    ''' Percorre uma lista de IdentificacaoDoCliente para executar a rotina de salvar
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">CHAVE PRIMARIA DO USUARIO SISTEMA</param>
    ''' <param name="CdCliente">CHAVE PRIMARIA DO CLIENTE</param>
    Friend Sub _salvarIdentificacaoDoCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer)
        ' Save-all: loads every identification row for the pair and saves each one again. If
        ' either key is zero, the consult throws and nothing is saved.
        Dim lista As List(Of IdentificacaoDoClienteBO) = _consultarIdentificacaoDoCliente(CdPessoaUsuaria, CdCliente)
        For Each lIdentificacaoDoClienteBO As IdentificacaoDoClienteBO In lista
            With lIdentificacaoDoClienteBO
                ' Each object was constructed with BDados by the consult; DefinirBDados sets it
                ' again right before _salvar so the save uses this instance's BDados.
                .DefinirBDados(BDados)
                ._salvar()
            End With
        Next
    End Sub

    ''' <summary>
    ''' Rotina para Salvar
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">CHAVE PRIMARIA DA PessoaUsuaria</param>
    ''' <param name="CdCliente">CHAVE PRIMARIA DA CLIENTE</param>
    ''' <param name="IdCampoExtraCF">CHAVE PRIMARIA DA IDENTIFICACAO DO CLIENTE</param>
    ''' <param name="NmIdentificacaoDoCliente">NOME DA IDENTIFICACAO DO CLIENTE</param>
    Friend Function _salvarIdentificacaoDoCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal IdCampoExtraCF As String, ByVal NmIdentificacaoDoCliente As String) As IdentificacaoDoClienteBO
        ' Builds a fresh object from the given fields and saves it. The same object is returned,
        ' so the caller sees any state _salvar left on it.
        Dim lIdentificacaoDoClienteBO As New IdentificacaoDoClienteBO(BDados)
        With lIdentificacaoDoClienteBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdCliente = CdCliente
            .IdCampoExtraCF = IdCampoExtraCF
            .NmIdentificacaoDoCliente = NmIdentificacaoDoCliente
            ._salvar()
        End With
        ' No validation is done here; empty or zero keys go straight to _salvar.
        Return lIdentificacaoDoClienteBO
    End Function

    ''' <summary>
    ''' Rotina para Excluir
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">CHAVE PRIMARIA DA PessoaUsuaria</param>
    ''' <param name="CdCliente">CHAVE PRIMARIA DA CLIENTE</param>
    ''' <param name="IdCampoExtraCF">CHAVE PRIMARIA DA IDENTIFICACAO DO CLIENTE</param>
    Friend Sub _excluirIdentificacaoDoCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal IdCampoExtraCF As String)
        Dim lIdentificacaoDoClienteBO As New IdentificacaoDoClienteBO(BDados)
        With lIdentificacaoDoClienteBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdCliente = CdCliente
            .IdCampoExtraCF = IdCampoExtraCF
            ' _consultar runs before _excluir so the object is filled from storage using the three
            ' key fields set above, and the delete then acts on that loaded state.
            ._consultar()
            ._excluir()
        End With
    End Sub

    ''' <summary>
    ''' Percorre uma lista de IdentificacaoDoCliente para executar a rotina de excluir
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">CHAVE PRIMARIA DO USUARIO SISTEMA</param>
    ''' <param name="CdCliente">CHAVE PRIMARIA DO CLIENTE</param>
    Friend Sub _excluirIdentificacaoDoCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer)
        ' Delete-all: each row found for the pair is reloaded and deleted one at a time. A zero
        ' key throws inside the consult before anything is removed.
        Dim lista As List(Of IdentificacaoDoClienteBO) = _consultarIdentificacaoDoCliente(CdPessoaUsuaria, CdCliente)
        For Each lIdentificacaoDoClienteBO As IdentificacaoDoClienteBO In lista
            With lIdentificacaoDoClienteBO
                .DefinirBDados(BDados)
                ._consultar()
                ._excluir()
            End With
        Next
    End Sub

    ''' <summary>
    ''' FUNÇÃO PARA RECUPERAR O IdentificacaoDoCliente
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">CHAVE PRIMARIA DA UsuarioSistema</param>
    ''' <param name="CdCliente">CHAVE PRIMARIA DO CLIENTE</param>
    ''' <param name="IdCampoExtraCF">CHAVE PRIMARIA DA IDENTIFICACAO DO CLIENTE</param>
    Friend Function _obterIdentificacaoDoCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal IdCampoExtraCF As String) As IdentificacaoDoClienteBO
        Dim lIdentificacaoDoClienteDAL As IIdentificacaoDoClienteDAL = FabricaDeDados.FabricarIdentificacaoDoClienteDAL()
        Dim dataReader As Common.DbDataReader = Nothing
        Dim lIdentificacaoDoClienteBO As New IdentificacaoDoClienteBO(BDados)

        ' All three keys must be given. An empty IdCampoExtraCF throws just like a zero code.
        If CdPessoaUsuaria = 0 OrElse CdCliente = 0 OrElse IdCampoExtraCF = String.Empty Then
            Throw New Exception("Erro na consulta da RestricaoDeVenda, não foi informado o código para pesquisa")
        End If
        Try
            ' The specific IdCampoExtraCF is passed here, where the list version passes "" in the
            ' same position.
            dataReader = lIdentificacaoDoClienteDAL._consultar(BDados, CdCliente, CdPessoaUsuaria, IdCampoExtraCF)
            ' Only the first row is read. If none matches, the BO is still returned, holding
            ' BDados and default field values rather than Nothing, so callers must inspect its
            ' fields instead of testing for Nothing.
            If dataReader.Read Then
                With lIdentificacaoDoClienteBO
                    If dataReader.Item("Cd_Cliente") IsNot System.DBNull.Value Then .CdCliente = CInt(dataReader.Item("Cd_Cliente")) Else .CdCliente = 0
                    If dataReader.Item("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then .CdPessoaUsuaria = CInt(dataReader.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If dataReader.Item("Id_CampoExtraCF") IsNot System.DBNull.Value Then .IdCampoExtraCF = CStr(dataReader.Item("Id_CampoExtraCF")) Else .IdCampoExtraCF = String.Empty
                    If dataReader.Item("Ic_Sincronizado") IsNot System.DBNull.Value Then .IcSincronizado = CBool(dataReader.Item("Ic_Sincronizado")) Else .IcSincronizado = False
                    If dataReader.Item("Nm_IdentificacaoDoCliente") IsNot System.DBNull.Value Then .NmIdentificacaoDoCliente = CStr(dataReader.Item("Nm_IdentificacaoDoCliente")) Else .NmIdentificacaoDoCliente = String.Empty
                    ' Same null-to-default mapping as the list version below, so single and list
                    ' reads give identical objects for the same row.
                    If dataReader.Item("No_CheckSum") IsNot System.DBNull.Value Then .NoCheckSum = CInt(dataReader.Item("No_CheckSum")) Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not dataReader Is Nothing Then
                dataReader.Close()
            End If
        End Try
        Return lIdentificacaoDoClienteBO
    End Function

    ''' <summary>
    ''' FUNÇÃO PARA RECUPERAR O IdentificacaoDoCliente
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">CHAVE PRIMARIA DA UsuarioSistema</param>
    ''' <param name="CdCliente">CHAVE PRIMARIA DO CLIENTE</param>
    Friend Function _consultarIdentificacaoDoCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer) As List(Of IdentificacaoDoClienteBO)
        Dim lIdentificacaoDoClienteDAL As IIdentificacaoDoClienteDAL = FabricaDeDados.FabricarIdentificacaoDoClienteDAL()
        Dim dataReader As Common.DbDataReader = Nothing
        Dim lista As New List(Of IdentificacaoDoClienteBO)

        If CdPessoaUsuaria = 0 OrElse CdCliente = 0 Then
            Throw New Exception("Erro na consulta da RestricaoDeVenda, não foi informado o código para pesquisa")
        End If
        Try
            ' The empty string takes the place of the IdCampoExtraCF that
            ' _obterIdentificacaoDoCliente passes; every row the reader returns is collected.
            dataReader = lIdentificacaoDoClienteDAL._consultar(BDados, CdCliente, CdPessoaUsuaria, "")
            While (dataReader.Read)
                Dim lIdentificacaoDoClienteBO As New IdentificacaoDoClienteBO(BDados)
                With lIdentificacaoDoClienteBO
                    If dataReader.Item("Cd_Cliente") IsNot System.DBNull.Value Then .CdCliente = CInt(dataReader.Item("Cd_Cliente")) Else .CdCliente = 0
                    If dataReader.Item("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then .CdPessoaUsuaria = CInt(dataReader.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If dataReader.Item("Id_CampoExtraCF") IsNot System.DBNull.Value Then .IdCampoExtraCF = CStr(dataReader.Item("Id_CampoExtraCF")) Else .IdCampoExtraCF = String.Empty
                    If dataReader.Item("Ic_Sincronizado") IsNot System.DBNull.Value Then .IcSincronizado = CBool(dataReader.Item("Ic_Sincronizado")) Else .IcSincronizado = False
                    If dataReader.Item("Nm_IdentificacaoDoCliente") IsNot System.DBNull.Value Then .NmIdentificacaoDoCliente = CStr(dataReader.Item("Nm_IdentificacaoDoCliente")) Else .NmIdentificacaoDoCliente = String.Empty
                    If dataReader.Item("No_CheckSum") IsNot System.DBNull.Value Then .NoCheckSum = CInt(dataReader.Item("No_CheckSum")) Else .NoCheckSum = 0
                End With
                lista.Add(lIdentificacaoDoClienteBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not dataReader Is Nothing Then
                dataReader.Close()
            End If
        End Try
        Return lista
    End Function
#End Region

#Region "UsuarioCliente"
    ''' <summary>
    ''' Percorre uma lista de UsuarioCliente para executar a rotina de salvar
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">CHAVE PRIMARIA DO USUARIO SISTEMA</param>
    ''' <param name="CdCliente">CHAVE PRIMARIA DO CLIENTE</param>
    Friend Sub _salvarUsuarioCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer)
        ' Same save-all pattern as for identifications. _consultarUsuarioCliente has no zero-key
        ' guard, so zero codes reach the DAL unchanged.
        Dim lista As List(Of UsuarioClienteBO) = _consultarUsuarioCliente(CdPessoaUsuaria, CdCliente)
        For Each lUsuarioClienteBO As UsuarioClienteBO In lista
            With lUsuarioClienteBO
                .DefinirBDados(BDados)
                ._salvar()
            End With
        Next
    End Sub

    ''' <summary>
    ''' Rotina para Salvar
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">CHAVE PRIMARIA DO UsuarioCliente</param>
    ''' <param name="CdCliente">CHAVE PRIMARIA DA Cliente</param>
    ''' <param name="DsEmail">E-MAIL DO UsuarioCliente</param>
    ''' <param name="NoNivelAcesso">NIVEL DE ACESSO DO UsuarioCliente</param>
    ''' <param name="DsCriptoSenha">SENHA CRIPTOGRAFADA DO UsuarioCliente</param>
    ''' <param name="IcAlterarSenhaProximoAcesso">INDICA SE A SENHA DEVE SER ALTERADA NO PRÓXIMO ACESSO</param>
    Friend Function _salvarUsuarioCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal DsEmail As String, ByVal NoNivelAcesso As Integer, ByVal DsCriptoSenha As String, ByVal IcAlterarSenhaProximoAcesso As Boolean) As UsuarioClienteBO
        ' The password arrives already in DsCriptoSenha form and is copied unchanged onto the BO
        ' before _salvar.
        Dim lUsuarioClienteBO As New UsuarioClienteBO(BDados)
        With lUsuarioClienteBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdCliente = CdCliente
            .DsEmail = DsEmail
            .NoNivelAcesso = NoNivelAcesso
            .DsCriptoSenha = DsCriptoSenha
            .IcAlterarSenhaProximoAcesso = IcAlterarSenhaProximoAcesso
            ' _salvar runs once all six fields are set, so the object saved and returned carries
            ' every value passed in.
            ._salvar()
        End With
        Return lUsuarioClienteBO
    End Function

    ''' <summary>
    ''' Ao cadastrar um cliente com permissão de acesso ao Portal do Cliente ele será incluido tambem no Controlador
    ''' </summary>
    Friend Sub _salvarContaPortaClienteNoControlador(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal IdConexaoControlador As Integer, ByVal NmApelidoPortalCliente As String)
        ' The Controlador BP is built with this instance's UsuarioSistemaVO, so the account is
        ' written under the same system user. Nothing is returned to the caller.
        Dim lContaPortalClienteBP As New Controlador.ContaPortalClienteBP(Me.UsuarioSistemaVO)
        lContaPortalClienteBP.SalvarContaPortalClientePeloGerencial(CdPessoaUsuaria, CdCliente, IdConexaoControlador, NmApelidoPortalCliente)
    End Sub

    ''' <summary>
    ''' Função para excluir UsuarioCliente
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">CHAVE PRIMARIA DO UsuarioCliente</param>
    ''' <param name="CdCliente">CHAVE PRIMARIA DA Cliente</param>
    ''' <param name="DsEmail">E-MAIL DO UsuarioCliente</param>
    Friend Sub _excluirUsuarioCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal DsEmail As String)
        Dim lUsuarioClienteBO As New UsuarioClienteBO(BDados)
        With lUsuarioClienteBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdCliente = CdCliente
            .DsEmail = DsEmail
            ' The object is loaded by user, customer and e-mail before deleting, so _excluir acts
            ' on the stored record.
            ._consultar()
            ._excluir()
        End With
    End Sub

    ''' <summary>
    ''' Função para excluir UsuarioCliente
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">CHAVE PRIMARIA DO UsuarioCliente</param>
    ''' <param name="CdCliente">CHAVE PRIMARIA DA Cliente</param>
    Friend Sub _excluirUsuarioCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer)
        ' Each user account of the pair is reloaded and deleted. The consult has already opened
        ' and closed its own connection before this loop runs.
        Dim lista As List(Of UsuarioClienteBO) = _consultarUsuarioCliente(CdPessoaUsuaria, CdCliente)
        For Each lUsuarioClienteBO As UsuarioClienteBO In lista
            With lUsuarioClienteBO
                .DefinirBDados(BDados)
                ._consultar()
                ._excluir()
            End With
        Next
    End Sub

    ''' <summary>
    ''' Função para obter UsuarioCliente
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">CHAVE PRIMARIA DO UsuarioCliente</param>
    ''' <param name="CdCliente">CHAVE PRIMARIA DA Cliente</param>
    ''' <param name="DsEmail">E-MAIL DO UsuarioCliente</param>
    Public Function _obterUsuarioCliente(ByVal CdPessoaUsuaria As Integer, ByRef CdCliente As Integer, ByRef DsEmail As String) As UsuarioClienteBO
        ' Validation happens before the connection opens, and each missing key gets its own
        ' message. CdCliente and DsEmail are ByRef but are only read in this method.
        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da UsuarioCliente, não foi informado o CdPessoaUsuaria para pesquisa")
        End If
        If CdCliente = 0 Then
            Throw New Exception("Erro na consulta da UsuarioCliente, não foi informado o CdCliente para pesquisa")
        End If
        If DsEmail = String.Empty Then
            Throw New Exception("Erro na consulta da UsuarioCliente, não foi informado o DsEmail para pesquisa")
        End If

        Dim lUsuarioClienteDAL As IUsuarioClienteDAL = FabricaDeDados.FabricarUsuarioClienteDAL()
        Dim dataReader As Common.DbDataReader = Nothing

        Dim lUsuarioClienteBO As UsuarioClienteBO = Nothing
        Try
            ' The connection is opened before the permission check, so the Finally block also
            ' closes it when access is refused.
            BDados.AbrirConexao()
            ' When _acessoPermitido("Consultar") is false, ErroGenericoException is thrown and no
            ' query runs.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela de Cliente")
            End If
            dataReader = lUsuarioClienteDAL._obter(BDados, CdCliente, CdPessoaUsuaria, DsEmail)
            ' The result stays Nothing when no row matches, unlike _obterIdentificacaoDoCliente,
            ' which returns a default BO; callers here must test for Nothing.
            If dataReader.Read Then
                Dim lUsuarioClienteBONew As New UsuarioClienteBO(BDados)
                With lUsuarioClienteBONew
                    If dataReader.Item("Cd_Cliente") IsNot System.DBNull.Value Then .CdCliente = CInt(dataReader.Item("Cd_Cliente")) Else .CdCliente = 0
                    If dataReader.Item("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then .CdPessoaUsuaria = CInt(dataReader.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If dataReader.Item("Ds_CriptoSenha") IsNot System.DBNull.Value Then .DsCriptoSenha = CStr(dataReader.Item("Ds_CriptoSenha")) Else .DsCriptoSenha = String.Empty
                    If dataReader.Item("Ds_Email") IsNot System.DBNull.Value Then .DsEmail = CStr(dataReader.Item("Ds_Email")) Else .DsEmail = String.Empty
                    If dataReader.Item("Ic_AlterarSenhaProximoAcesso") IsNot System.DBNull.Value Then .IcAlterarSenhaProximoAcesso = CBool(dataReader.Item("Ic_AlterarSenhaProximoAcesso")) Else .IcAlterarSenhaProximoAcesso = False
                    If dataReader.Item("No_NivelAcesso") IsNot System.DBNull.Value Then .NoNivelAcesso = CInt(dataReader.Item("No_NivelAcesso")) Else .NoNivelAcesso = 0
                    If dataReader.Item("Ds_NivelAcesso") IsNot System.DBNull.Value Then .DsNivelAcesso = CStr(dataReader.Item("Ds_NivelAcesso")) Else .DsNivelAcesso = String.Empty
                End With
                ' The result is assigned only after every field is mapped, so a conversion error
                ' leaves it unset while the exception propagates.
                lUsuarioClienteBO = lUsuarioClienteBONew
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' FecharConexao runs on every path, including refusal and errors, pairing with
            ' AbrirConexao above.
            BDados.FecharConexao()
            If Not dataReader Is Nothing Then
                dataReader.Close()
            End If
        End Try
        Return lUsuarioClienteBO
    End Function

    ''' <summary>
    ''' Função para consultar UsuarioCliente
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">CHAVE PRIMARIA DO UsuarioCliente</param>
    ''' <param name="CdCliente">CHAVE PRIMARIA DA Cliente</param>
    Public Function _consultarUsuarioCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer) As List(Of UsuarioClienteBO)
        Dim lUsuarioClienteDAL As IUsuarioClienteDAL = FabricaDeDados.FabricarUsuarioClienteDAL()
        Dim dataReader As Common.DbDataReader = Nothing

        Dim lista As New List(Of UsuarioClienteBO)
        Try
            ' Unlike the identification consult, this one has no zero-key guard. It opens its own
            ' connection and checks the same "Consultar" permission.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar a Tabela de Cliente")
            End If
            ' "" goes where _obterUsuarioCliente passes a specific DsEmail to _obter. Here the
            ' DAL's _consultar method is used instead.
            dataReader = lUsuarioClienteDAL._consultar(BDados, CdCliente, CdPessoaUsuaria, "")
            While (dataReader.Read)
                Dim lUsuarioClienteBO As New UsuarioClienteBO(BDados)
                With lUsuarioClienteBO
                    If dataReader.Item("Cd_Cliente") IsNot System.DBNull.Value Then .CdCliente = CInt(dataReader.Item("Cd_Cliente")) Else .CdCliente = 0
                    If dataReader.Item("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then .CdPessoaUsuaria = CInt(dataReader.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If dataReader.Item("Ds_CriptoSenha") IsNot System.DBNull.Value Then .DsCriptoSenha = CStr(dataReader.Item("Ds_CriptoSenha")) Else .DsCriptoSenha = String.Empty
                    If dataReader.Item("Ds_Email") IsNot System.DBNull.Value Then .DsEmail = CStr(dataReader.Item("Ds_Email")) Else .DsEmail = String.Empty
                    If dataReader.Item("Ic_AlterarSenhaProximoAcesso") IsNot System.DBNull.Value Then .IcAlterarSenhaProximoAcesso = CBool(dataReader.Item("Ic_AlterarSenhaProximoAcesso")) Else .IcAlterarSenhaProximoAcesso = False
                    If dataReader.Item("No_NivelAcesso") IsNot System.DBNull.Value Then .NoNivelAcesso = CInt(dataReader.Item("No_NivelAcesso")) Else .NoNivelAcesso = 0
                    If dataReader.Item("Ds_NivelAcesso") IsNot System.DBNull.Value Then .DsNivelAcesso = CStr(dataReader.Item("Ds_NivelAcesso")) Else .DsNivelAcesso = String.Empty
                End With
                lista.Add(lUsuarioClienteBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not dataReader Is Nothing Then
                dataReader.Close()
            End If
        End Try
        Return lista
    End Function

#End Region

#End Region

    ''' <summary>
    ''' Incluir Veiculo herdando o Cliente
    ''' </summary>
    Private Function _incluirVeiculo(ByVal CdPessoaUsuaria As Integer, ByVal DsPlaca As String, ByVal CdClliente As Integer, ByVal CdTipoVenda As Integer) As Boolean
        ' The plate string is stored in CdVeiculo, and _existe looks the vehicle up with it
        ' together with CdPessoaUsuaria.
        Dim lVeiculoBO As New VeiculoBO(BDados)
        With lVeiculoBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdVeiculo = DsPlaca
            ' New vehicle: the customer is set only when CdClliente is non-zero, otherwise the BO
            ' keeps its default. The vehicle is then inserted with _incluir.
            If Not ._existe() Then
                If Not CdClliente = 0 Then
                    .CdCliente = CdClliente
                End If
                ' Both branches set NoSituacaoCredito to 2. Only the description text changes
                ' between AcreditoComPlaca and every other sale type.
                If CdTipoVenda = Enumerador.TipoVenda.AcreditoComPlaca Then
                    .DsSituacaoCredito = "INCLUSÃO AUTOMÁTICA P/EMISSÃO DE VENDA ACREDITO COM PLACA"
                    .NoSituacaoCredito = 2
                Else
                    .DsSituacaoCredito = "INCLUSÃO AUTOMÁTICA P/EMISSÃO DE VENDA ACERTADO"
                    .NoSituacaoCredito = 2
                End If
                ._incluir()
            Else
                ' Existing vehicle: it is loaded first so its stored CdCliente can be compared.
                ' For example, a stored 15 with CdClliente 20 throws, while a stored 15 with
                ' CdClliente 15 changes nothing.
                ._consultar()
                If .CdCliente > 0 Then
                    If Not (.CdCliente = CdClliente) Then
                        Throw New Exception("O Veiculo já esta cadastrado e cliente é " & .CdCliente.ToString & " ,e o cliente da S.O " & CdClliente.ToString & " os mesmo não pode ser diferente")
                    End If
                Else
                    ' A vehicle with no customer (0 or less) is linked to CdClliente and saved
                    ' with _alterar, even when CdClliente itself is 0.
                    .CdCliente = CdClliente
                    ._alterar()
                End If
            End If
        End With
        ' Returns True on every path that does not throw; failures surface only as exceptions.
        Return True
    End Function

End Class
