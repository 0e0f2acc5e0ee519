' Loads, saves and deletes bank statement entries (ExtratoOFXBO), and imports OFX statement files
' into them. The public query and write methods open the shared BancoDeDados connection and pass
' _acessoPermitido. They then call a DAL made by FabricaDeDados, or a method on the entry itself,
' and close the connection in Finally; the Friend _consultar and _obter leave the connection to
' their caller. Salvar and Excluir first check permission on a short connection, then reopen it
' inside a RequiresNew TransactionScope. SalvarArquivoOFX turns an OFX file into XML, then JSON,
' then typed Root objects, matches the statement to a registered ConBanBO and saves one entry per
' transaction through the list form of Salvar.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports Newtonsoft.Json
Imports System.IO
Imports BriviLio.Valor.OFX
Imports System.Text
Imports BriviLio.Valor.Comum

Public Class ExtratoOFXBP
#Region "Atributos"
    ''' <summary>
    ''' Connection wrapper passed to every DAL call and bound to each ExtratoOFXBO created here. It
    ''' is set once by a constructor and never replaced afterwards.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User handed to Contexto._obterUsuario inside _acessoPermitido and to every ConBanBP built by
    ''' _ConBanBP.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
#End Region

#Region "Métodos Construtores"
    ''' <summary>
    ''' Always throws, so an instance can only come from the module constructor or the Friend
    ''' constructor that takes a BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ExtratoOFXBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the chosen module, with an empty second argument. Only the ten
    ''' modules listed are handled; any other value matches no Case and leaves _BDados as Nothing.
    ''' Both parameters are ByRef, but neither is reassigned here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema,
                   ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoEmpresarial
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoEmpresarial, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.NotaFiscalEletronica
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.NotaFiscalEletronica, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Logistica
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Logistica, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Produtivo
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Produtivo, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Varejo
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Varejo, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ControleLogistico
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ControleLogistico, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Maliote
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Maliote, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Agronomico
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Agronomico, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ProdutorRural
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ProdutorRural, "")
        End Select

        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses an existing BancoDeDados, so this instance and its caller share one connection
    ''' object. Code elsewhere in the assembly can then call the Friend _consultar and _obter on a
    ''' connection it has already opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados,
                   ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Propriedades"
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
#End Region

#Region "Métodos Públicos"


    Public Event AndamentoExtratoOFX(ByVal DsAndamento As String)

    ''' <summary>
    ''' Opens the connection, checks the "Consultar" permission, then turns every row of the DAL
    ''' reader into an ExtratoOFXBO bound to BDados. The zero, empty-string and #12:00:00 AM#
    ''' defaults go to the DAL unchanged, and the DAL decides how each one filters. Returns an empty
    ''' list when no row comes back.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdAgencia As Integer = 0, Optional ByVal CdBanco As Integer = 0,
                              Optional ByVal CdConta As Integer = 0, Optional ByVal CdExtratoOFX As Integer = 0,
                              Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsTipoTransacao As String = "",
                              Optional ByVal DtTransacao As Date = #12:00:00 AM#, Optional NoDocumento As Integer = Nothing) As List(Of ExtratoOFXBO)

        Dim ExtratoOFXDAL As IExtratoOFXDAL = FabricaDeDados.FabricarExtratoOFXDAL()
        Dim DBReader As System.Data.Common.DbDataReader = Nothing
        Dim ListaExtratoOFXBO As New List(Of ExtratoOFXBO)
        Try
            Me.BDados.AbrirConexao()
            ' Runs after AbrirConexao because _acessoPermitido looks the user up through Contexto
            ' with this BDados.
            If (Not Me._acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DBReader = ExtratoOFXDAL._consultar(Me.BDados, CdAgencia, CdBanco, CdConta, CdExtratoOFX, CdPessoaUsuaria, DsTipoTransacao, DtTransacao, NoDocumento)

            While DBReader.Read()
                Dim ExtratoOFXBO As New ExtratoOFXBO(Me.BDados)
                With ExtratoOFXBO
                    ' Every nullable column follows one rule: DBNull becomes 0 for numbers,
                    ' String.Empty for text and Nothing (DateTime.MinValue) for the date, so
                    ' callers never see DBNull. A column absent from the reader makes Item throw
                    ' instead of defaulting.
                    If DBReader.Item("Cd_Agencia") Is DBNull.Value = False Then
                        .CdAgencia = CInt(DBReader.Item("Cd_Agencia"))
                    Else
                        .CdAgencia = 0
                    End If

                    If DBReader.Item("Cd_Banco") Is DBNull.Value = False Then
                        .CdBanco = CInt(DBReader.Item("Cd_Banco"))
                    Else
                        .CdBanco = 0
                    End If

                    If DBReader.Item("Cd_Conta") Is DBNull.Value = False Then
                        .CdConta = CInt(DBReader.Item("Cd_Conta"))
                    Else
                        .CdConta = 0
                    End If

                    If DBReader.Item("Cd_ExtratoOFX") Is DBNull.Value = False Then
                        .CdExtratoOFX = CInt(DBReader.Item("Cd_ExtratoOFX"))
                    Else
                        .CdExtratoOFX = 0
                    End If

                    If DBReader.Item("Cd_PessoaUsuaria") Is DBNull.Value = False Then
                        .CdPessoaUsuaria = CInt(DBReader.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If DBReader.Item("Ds_Historico") Is DBNull.Value = False Then
                        .DsHistorico = CStr(DBReader.Item("Ds_Historico"))
                    Else
                        .DsHistorico = String.Empty
                    End If

                    If DBReader.Item("Ds_IdentificacaoTransacao") Is DBNull.Value = False Then
                        .DsIdentificacaoTransacao = CStr(DBReader.Item("Ds_IdentificacaoTransacao"))
                    Else
                        .DsIdentificacaoTransacao = String.Empty
                    End If

                    If DBReader.Item("Ds_TipoTransacao") Is DBNull.Value = False Then
                        .DsTipoTransacao = CStr(DBReader.Item("Ds_TipoTransacao"))
                    Else
                        .DsTipoTransacao = String.Empty
                    End If

                    If DBReader.Item("Dt_Transacao") Is DBNull.Value = False Then
                        .DtTransacao = CDate(DBReader.Item("Dt_Transacao"))
                    Else
                        .DtTransacao = Nothing
                    End If

                    If DBReader.Item("No_Documento") Is DBNull.Value = False Then
                        ' No_Documento is widened with CLng, while the code columns use CInt, so a
                        ' stored code beyond Integer range would throw OverflowException.
                        .NoDocumento = CLng(DBReader.Item("No_Documento"))
                    Else
                        .NoDocumento = 0
                    End If

                    If DBReader.Item("Vl_Transacao") Is DBNull.Value = False Then
                        .VlTransacao = CDec(DBReader.Item("Vl_Transacao"))
                    Else
                        .VlTransacao = 0
                    End If
                    ' Cd_ConciliacaoOFX and No_CheckSum are mapped here and in Obter, _consultar
                    ' and _obter, but not in ConsultarExtratoOfxNaoConciliado.
                    If DBReader.Item("Cd_ConciliacaoOFX") Is DBNull.Value = False Then
                        .CdConciliacaoOFX = CInt(DBReader.Item("Cd_ConciliacaoOFX"))
                    Else
                        .CdConciliacaoOFX = 0
                    End If

                    If DBReader.Item("No_CheckSum") Is DBNull.Value = False Then
                        .NoCheckSum = CInt(DBReader.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ListaExtratoOFXBO.Add(ExtratoOFXBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed before the reader. The reader is still closed afterwards
            ' whenever the DAL returned one, including when Read or a conversion threw.
            Me.BDados.FecharConexao()
            If DBReader IsNot Nothing Then
                DBReader.Close()
            End If
        End Try

        Return ListaExtratoOFXBO
    End Function

    ''' <summary>
    ''' Needs at least one non-zero key; with both at 0 it throws before any connection is opened.
    ''' Only the first row of the DAL result is used, and Nothing comes back when there is none, so
    ''' callers must test for Nothing.
    ''' </summary>
    Public Function Obter(ByRef CdExtratoOFX As Integer, ByRef CdPessoaUsuaria As Integer) As ExtratoOFXBO

        If CdExtratoOFX = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ExtratoOFX, não foi informado o código para pesquisa")
        End If

        Dim ExtratoOFXDAL As IExtratoOFXDAL = FabricaDeDados.FabricarExtratoOFXDAL()
        Dim DBReader As System.Data.Common.DbDataReader = Nothing
        Dim ExtratoOFXBO As ExtratoOFXBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If (Not Me._acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DBReader = ExtratoOFXDAL._obter(Me.BDados, CdExtratoOFX, CdPessoaUsuaria)

            ' Rows after the first are ignored, even if the two keys match several entries.
            If DBReader.Read() Then
                ExtratoOFXBO = New ExtratoOFXBO(Me.BDados)
                With ExtratoOFXBO
                    If DBReader.Item("Cd_Agencia") Is DBNull.Value = False Then
                        .CdAgencia = CInt(DBReader.Item("Cd_Agencia"))
                    Else
                        .CdAgencia = 0
                    End If

                    If DBReader.Item("Cd_Banco") Is DBNull.Value = False Then
                        .CdBanco = CInt(DBReader.Item("Cd_Banco"))
                    Else
                        .CdBanco = 0
                    End If

                    If DBReader.Item("Cd_Conta") Is DBNull.Value = False Then
                        .CdConta = CInt(DBReader.Item("Cd_Conta"))
                    Else
                        .CdConta = 0
                    End If

                    If DBReader.Item("Cd_ExtratoOFX") Is DBNull.Value = False Then
                        .CdExtratoOFX = CInt(DBReader.Item("Cd_ExtratoOFX"))
                    Else
                        .CdExtratoOFX = 0
                    End If

                    If DBReader.Item("Cd_PessoaUsuaria") Is DBNull.Value = False Then
                        .CdPessoaUsuaria = CInt(DBReader.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If DBReader.Item("Ds_Historico") Is DBNull.Value = False Then
                        .DsHistorico = CStr(DBReader.Item("Ds_Historico"))
                    Else
                        .DsHistorico = String.Empty
                    End If

                    If DBReader.Item("Ds_IdentificacaoTransacao") Is DBNull.Value = False Then
                        .DsIdentificacaoTransacao = CStr(DBReader.Item("Ds_IdentificacaoTransacao"))
                    Else
                        .DsIdentificacaoTransacao = String.Empty
                    End If

                    If DBReader.Item("Ds_TipoTransacao") Is DBNull.Value = False Then
                        .DsTipoTransacao = CStr(DBReader.Item("Ds_TipoTransacao"))
                    Else
                        .DsTipoTransacao = String.Empty
                    End If

                    If DBReader.Item("Dt_Transacao") Is DBNull.Value = False Then
                        .DtTransacao = CDate(DBReader.Item("Dt_Transacao"))
                    Else
                        .DtTransacao = Nothing
                    End If

                    If DBReader.Item("No_Documento") Is DBNull.Value = False Then
                        .NoDocumento = CLng(DBReader.Item("No_Documento"))
                    Else
                        .NoDocumento = 0
                    End If

                    If DBReader.Item("Vl_Transacao") Is DBNull.Value = False Then
                        .VlTransacao = CDec(DBReader.Item("Vl_Transacao"))
                    Else
                        .VlTransacao = 0
                    End If

                    If DBReader.Item("Cd_ConciliacaoOFX") Is DBNull.Value = False Then
                        .CdConciliacaoOFX = CInt(DBReader.Item("Cd_ConciliacaoOFX"))
                    Else
                        .CdConciliacaoOFX = 0
                    End If

                    If DBReader.Item("No_CheckSum") Is DBNull.Value = False Then
                        .NoCheckSum = CInt(DBReader.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If DBReader IsNot Nothing Then
                DBReader.Close()
            End If
        End Try

        Return ExtratoOFXBO
    End Function

    ''' <summary>
    ''' Same filters and row mapping as Consultar, but BDados is never opened or closed here. The
    ''' caller must already hold an open connection, for example inside its own TransactionScope,
    ''' and only the reader is closed in Finally.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdAgencia As Integer = 0, Optional ByVal CdBanco As Integer = 0,
                               Optional ByVal CdConta As Integer = 0, Optional ByVal CdExtratoOFX As Integer = 0,
                               Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsTipoTransacao As String = "",
                               Optional ByVal DtTransacao As Date = #12:00:00 AM#, Optional NoDocumento As Integer = Nothing) As List(Of ExtratoOFXBO)

        Dim ExtratoOFXDAL As IExtratoOFXDAL = FabricaDeDados.FabricarExtratoOFXDAL()
        Dim DBReader As System.Data.Common.DbDataReader = Nothing
        Dim ListaExtratoOFXBO As New List(Of ExtratoOFXBO)
        Try
            If (Not Me._acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DBReader = ExtratoOFXDAL._consultar(Me.BDados, CdAgencia, CdBanco, CdConta, CdExtratoOFX, CdPessoaUsuaria, DsTipoTransacao, DtTransacao, NoDocumento)

            While DBReader.Read()
                Dim ExtratoOFXBO As New ExtratoOFXBO(Me.BDados)
                With ExtratoOFXBO
                    If DBReader.Item("Cd_Agencia") Is DBNull.Value = False Then
                        .CdAgencia = CInt(DBReader.Item("Cd_Agencia"))
                    Else
                        .CdAgencia = 0
                    End If

                    If DBReader.Item("Cd_Banco") Is DBNull.Value = False Then
                        .CdBanco = CInt(DBReader.Item("Cd_Banco"))
                    Else
                        .CdBanco = 0
                    End If

                    If DBReader.Item("Cd_Conta") Is DBNull.Value = False Then
                        .CdConta = CInt(DBReader.Item("Cd_Conta"))
                    Else
                        .CdConta = 0
                    End If

                    If DBReader.Item("Cd_ExtratoOFX") Is DBNull.Value = False Then
                        .CdExtratoOFX = CInt(DBReader.Item("Cd_ExtratoOFX"))
                    Else
                        .CdExtratoOFX = 0
                    End If

                    If DBReader.Item("Cd_PessoaUsuaria") Is DBNull.Value = False Then
                        .CdPessoaUsuaria = CInt(DBReader.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If DBReader.Item("Ds_Historico") Is DBNull.Value = False Then
                        .DsHistorico = CStr(DBReader.Item("Ds_Historico"))
                    Else
                        .DsHistorico = String.Empty
                    End If

                    If DBReader.Item("Ds_IdentificacaoTransacao") Is DBNull.Value = False Then
                        .DsIdentificacaoTransacao = CStr(DBReader.Item("Ds_IdentificacaoTransacao"))
                    Else
                        .DsIdentificacaoTransacao = String.Empty
                    End If

                    If DBReader.Item("Ds_TipoTransacao") Is DBNull.Value = False Then
                        .DsTipoTransacao = CStr(DBReader.Item("Ds_TipoTransacao"))
                    Else
                        .DsTipoTransacao = String.Empty
                    End If

                    If DBReader.Item("Dt_Transacao") Is DBNull.Value = False Then
                        .DtTransacao = CDate(DBReader.Item("Dt_Transacao"))
                    Else
                        .DtTransacao = Nothing
                    End If

                    If DBReader.Item("No_Documento") Is DBNull.Value = False Then
                        .NoDocumento = CLng(DBReader.Item("No_Documento"))
                    Else
                        .NoDocumento = 0
                    End If

                    If DBReader.Item("Vl_Transacao") Is DBNull.Value = False Then
                        .VlTransacao = CDec(DBReader.Item("Vl_Transacao"))
                    Else
                        .VlTransacao = 0
                    End If

                    If DBReader.Item("Cd_ConciliacaoOFX") Is DBNull.Value = False Then
                        .CdConciliacaoOFX = CInt(DBReader.Item("Cd_ConciliacaoOFX"))
                    Else
                        .CdConciliacaoOFX = 0
                    End If

                    If DBReader.Item("No_CheckSum") Is DBNull.Value = False Then
                        .NoCheckSum = CInt(DBReader.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ListaExtratoOFXBO.Add(ExtratoOFXBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            If DBReader IsNot Nothing Then
                DBReader.Close()
            End If
        End Try

        Return ListaExtratoOFXBO
    End Function

    ''' <summary>
    ''' Same as Obter without touching the connection; the caller owns opening and closing BDados.
    ''' Both keys at 0 still throws before the DAL is called.
    ''' </summary>
    Friend Function _obter(ByRef CdExtratoOFX As Integer, ByRef CdPessoaUsuaria As Integer) As ExtratoOFXBO

        If CdExtratoOFX = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ExtratoOFX, não foi informado o código para pesquisa")
        End If

        Dim ExtratoOFXDAL As IExtratoOFXDAL = FabricaDeDados.FabricarExtratoOFXDAL()
        Dim DBReader As System.Data.Common.DbDataReader = Nothing
        Dim ExtratoOFXBO As ExtratoOFXBO = Nothing
        Try
            If (Not Me._acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DBReader = ExtratoOFXDAL._obter(Me.BDados, CdExtratoOFX, CdPessoaUsuaria)

            If DBReader.Read() Then
                ExtratoOFXBO = New ExtratoOFXBO(Me.BDados)
                With ExtratoOFXBO
                    If DBReader.Item("Cd_Agencia") Is DBNull.Value = False Then
                        .CdAgencia = CInt(DBReader.Item("Cd_Agencia"))
                    Else
                        .CdAgencia = 0
                    End If

                    If DBReader.Item("Cd_Banco") Is DBNull.Value = False Then
                        .CdBanco = CInt(DBReader.Item("Cd_Banco"))
                    Else
                        .CdBanco = 0
                    End If

                    If DBReader.Item("Cd_Conta") Is DBNull.Value = False Then
                        .CdConta = CInt(DBReader.Item("Cd_Conta"))
                    Else
                        .CdConta = 0
                    End If

                    If DBReader.Item("Cd_ExtratoOFX") Is DBNull.Value = False Then
                        .CdExtratoOFX = CInt(DBReader.Item("Cd_ExtratoOFX"))
                    Else
                        .CdExtratoOFX = 0
                    End If

                    If DBReader.Item("Cd_PessoaUsuaria") Is DBNull.Value = False Then
                        .CdPessoaUsuaria = CInt(DBReader.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If DBReader.Item("Ds_Historico") Is DBNull.Value = False Then
                        .DsHistorico = CStr(DBReader.Item("Ds_Historico"))
                    Else
                        .DsHistorico = String.Empty
                    End If

                    If DBReader.Item("Ds_IdentificacaoTransacao") Is DBNull.Value = False Then
                        .DsIdentificacaoTransacao = CStr(DBReader.Item("Ds_IdentificacaoTransacao"))
                    Else
                        .DsIdentificacaoTransacao = String.Empty
                    End If

                    If DBReader.Item("Ds_TipoTransacao") Is DBNull.Value = False Then
                        .DsTipoTransacao = CStr(DBReader.Item("Ds_TipoTransacao"))
                    Else
                        .DsTipoTransacao = String.Empty
                    End If

                    If DBReader.Item("Dt_Transacao") Is DBNull.Value = False Then
                        .DtTransacao = CDate(DBReader.Item("Dt_Transacao"))
                    Else
                        .DtTransacao = Nothing
                    End If

                    If DBReader.Item("No_Documento") Is DBNull.Value = False Then
                        .NoDocumento = CLng(DBReader.Item("No_Documento"))
                    Else
                        .NoDocumento = 0
                    End If

                    If DBReader.Item("Vl_Transacao") Is DBNull.Value = False Then
                        .VlTransacao = CDec(DBReader.Item("Vl_Transacao"))
                    Else
                        .VlTransacao = 0
                    End If

                    If DBReader.Item("Cd_ConciliacaoOFX") Is DBNull.Value = False Then
                        .CdConciliacaoOFX = CInt(DBReader.Item("Cd_ConciliacaoOFX"))
                    Else
                        .CdConciliacaoOFX = 0
                    End If

                    If DBReader.Item("No_CheckSum") Is DBNull.Value = False Then
                        .NoCheckSum = CInt(DBReader.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            If DBReader IsNot Nothing Then
                DBReader.Close()
            End If
        End Try

        Return ExtratoOFXBO
    End Function

    ''' <summary>
    ''' Saves only the entries whose FoiAtualizado is True, in one fresh transaction even when the
    ''' caller already has one; the other entries are skipped. An empty list completes an empty
    ''' transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ListExtratoOFXBO As List(Of ExtratoOFXBO))
        Try
            Me.BDados.AbrirConexao()
            If (Not Me._acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed before the TransactionScope is created, so the AbrirConexao inside the scope
            ' opens a connection that can enlist in the new transaction.
            Me.BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                For Each ExtratoOFXBO As ExtratoOFXBO In ListExtratoOFXBO
                    If ExtratoOFXBO.FoiAtualizado Then
                        ' Each entry is rebound to this BDados before _salvar, so it writes
                        ' through the connection that belongs to the transaction even if it was
                        ' built with another BancoDeDados.
                        ExtratoOFXBO.DefinirBDados(Me.BDados)
                        ExtratoOFXBO._salvar()
                    End If
                Next

                ' Reached only if every _salvar returned; an exception skips Complete, and
                ' disposing the scope rolls back the entries already written in this loop.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-entry form of Salvar: the same permission step and RequiresNew transaction, but the
    ''' entry is saved without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef ExtratoOFXBO As ExtratoOFXBO)

        Try
            Me.BDados.AbrirConexao()
            If (Not Me._acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ExtratoOFXBO.DefinirBDados(Me.BDados)
                ExtratoOFXBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Only the permission check uses the connection. The returned ExtratoOFXBO is bound to BDados,
    ''' but Finally has already closed the connection by the time the caller receives it.
    ''' </summary>
    Public Function Novo() As ExtratoOFXBO

        Try
            Me.BDados.AbrirConexao()
            If (Not Me._acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New ExtratoOFXBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one entry with no TransactionScope opened here, after checking "Incluir" on the same
    ''' open connection. Returns whatever integer _incluir produces.
    ''' </summary>
    Public Function Incluir(ByRef ExtratoOFX As ExtratoOFXBO) As Integer

        Try
            Me.BDados.AbrirConexao()
            If (Not Me._acessoPermitido("Incluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ExtratoOFX.DefinirBDados(Me.BDados)
            Return ExtratoOFX._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Like Incluir, but checks "Alterar" and calls _alterar; there is no transaction here either.
    ''' </summary>
    Public Sub Alterar(ByRef ExtratoOFX As ExtratoOFXBO)

        Try
            Me.BDados.AbrirConexao()
            If (Not Me._acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ExtratoOFX.DefinirBDados(Me.BDados)
            ExtratoOFX._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every given entry in one RequiresNew transaction, so if any _excluir throws, none of
    ''' the deletions commit. The permission is checked once for the whole list, on a connection
    ''' closed before the scope opens.
    ''' </summary>
    Public Sub Excluir(ByRef ExtratoOFXBO As List(Of ExtratoOFXBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If (Not Me._acessoPermitido("Excluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                For Each ExtratoOFX As ExtratoOFXBO In ExtratoOFXBO
                    ExtratoOFX.DefinirBDados(Me.BDados)
                    ExtratoOFX._excluir()
                Next

                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-entry form of the list Excluir, with the same permission step and its own RequiresNew
    ''' transaction.
    ''' </summary>
    Public Sub Excluir(ByRef ExtratoOFXBO As ExtratoOFXBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            Me.BDados.AbrirConexao()
            If (Not Me._acessoPermitido("Excluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ExtratoOFXBO.DefinirBDados(Me.BDados)
                ExtratoOFXBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Métodos Privados"
    Private _usuarioSistemaVO As BriviLio.Valor.Comum.UsuarioVO
    ''' <summary>
    ''' Builds a user from the system-user constants on first read and keeps it. Assigning a value
    ''' replaces it, and assigning Nothing makes the next read rebuild the default.
    ''' </summary>
    Public Property UsuarioSistemaVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            If _usuarioSistemaVO Is Nothing Then
                _usuarioSistemaVO = New BriviLio.Valor.Comum.UsuarioVO
                _usuarioSistemaVO.NmUsuario = BriviLio.Valor.Comum.Constante.USUARIOSISTEMA
                _usuarioSistemaVO.DsSenha = BriviLio.Valor.Comum.Constante.SENHAUSUARIOSISTEMA
            End If
            Return _usuarioSistemaVO
        End Get
        Set(ByVal value As BriviLio.Valor.Comum.UsuarioVO)
            _usuarioSistemaVO = value
        End Set
    End Property

    Private _idConexaoCarregada As Integer
    ''' <summary>
    ''' Returns a new ConBanBP on every call, sharing this BDados and usuarioVO, so its queries run
    ''' on this instance's connection. SalvarArquivoOFX relies on this for the account lookup.
    ''' </summary>
    Public Function _ConBanBP() As ConBanBP
        Return New ConBanBP(Me.BDados, Me.usuarioVO)
    End Function


    ''' <summary>
    ''' Returns True for "Consultar", "Incluir", "Alterar", "Excluir" and "Imprimir", and throws
    ''' ErroGenericoException for any other name, so a misspelt method name fails at once instead of
    ''' returning False. The user is fetched through Contexto._obterUsuario before the name is
    ''' checked, so that lookup runs on every call.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim icAcessoPermitido As Boolean = False
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                icAcessoPermitido = True
            Case "Incluir"
                icAcessoPermitido = True
            Case "Alterar"
                icAcessoPermitido = True
            Case "Excluir"
                icAcessoPermitido = True
            Case "Imprimir"
                icAcessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return icAcessoPermitido
    End Function

#End Region

#Region "Métodos Funções Especiais"
    ''' <summary>
    ''' Lists what the DAL's _consultarExtratoOfxNaoConciliado returns for the user between
    ''' DtInicial and DtFinal, optionally narrowed by bank, agency and account; Nothing for an
    ''' Integer is 0. The DAL takes bank, agency and account before the two dates, unlike this
    ''' method's parameter order.
    ''' </summary>
    Public Function ConsultarExtratoOfxNaoConciliado(ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date, _
                                              Optional ByVal CdBanco As Integer = Nothing, Optional ByVal CdAgencia As Integer = Nothing, _
                                              Optional ByVal CdConta As Integer = Nothing) As List(Of ExtratoOFXBO)
        Dim ExtratoOFXDAL As IExtratoOFXDAL = FabricaDeDados.FabricarExtratoOFXDAL()
        Dim DBReader As System.Data.Common.DbDataReader = Nothing
        Dim ListaExtratoOFXBO As New List(Of ExtratoOFXBO)
        Try
            Me.BDados.AbrirConexao()
            If (Not Me._acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DBReader = ExtratoOFXDAL._consultarExtratoOfxNaoConciliado(Me.BDados, CdPessoaUsuaria, CdBanco, CdAgencia, CdConta, DtInicial, DtFinal)

            While DBReader.Read()
                Dim ExtratoOFXBO As New ExtratoOFXBO(Me.BDados)
                ' Only eleven columns are mapped here; CdConciliacaoOFX and NoCheckSum keep
                ' whatever a new ExtratoOFXBO starts with.
                With ExtratoOFXBO
                    If DBReader.Item("Cd_Agencia") Is DBNull.Value = False Then
                        .CdAgencia = CInt(DBReader.Item("Cd_Agencia"))
                    Else
                        .CdAgencia = 0
                    End If

                    If DBReader.Item("Cd_Banco") Is DBNull.Value = False Then
                        .CdBanco = CInt(DBReader.Item("Cd_Banco"))
                    Else
                        .CdBanco = 0
                    End If

                    If DBReader.Item("Cd_Conta") Is DBNull.Value = False Then
                        .CdConta = CInt(DBReader.Item("Cd_Conta"))
                    Else
                        .CdConta = 0
                    End If

                    If DBReader.Item("Cd_ExtratoOFX") Is DBNull.Value = False Then
                        .CdExtratoOFX = CInt(DBReader.Item("Cd_ExtratoOFX"))
                    Else
                        .CdExtratoOFX = 0
                    End If

                    If DBReader.Item("Cd_PessoaUsuaria") Is DBNull.Value = False Then
                        .CdPessoaUsuaria = CInt(DBReader.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If DBReader.Item("Ds_Historico") Is DBNull.Value = False Then
                        .DsHistorico = CStr(DBReader.Item("Ds_Historico"))
                    Else
                        .DsHistorico = String.Empty
                    End If

                    If DBReader.Item("Ds_IdentificacaoTransacao") Is DBNull.Value = False Then
                        .DsIdentificacaoTransacao = CStr(DBReader.Item("Ds_IdentificacaoTransacao"))
                    Else
                        .DsIdentificacaoTransacao = String.Empty
                    End If

                    If DBReader.Item("Ds_TipoTransacao") Is DBNull.Value = False Then
                        .DsTipoTransacao = CStr(DBReader.Item("Ds_TipoTransacao"))
                    Else
                        .DsTipoTransacao = String.Empty
                    End If

                    If DBReader.Item("Dt_Transacao") Is DBNull.Value = False Then
                        .DtTransacao = CDate(DBReader.Item("Dt_Transacao"))
                    Else
                        .DtTransacao = Nothing
                    End If

                    If DBReader.Item("No_Documento") Is DBNull.Value = False Then
                        .NoDocumento = CLng(DBReader.Item("No_Documento"))
                    Else
                        .NoDocumento = 0
                    End If

                    If DBReader.Item("Vl_Transacao") Is DBNull.Value = False Then
                        .VlTransacao = CDec(DBReader.Item("Vl_Transacao"))
                    Else
                        .VlTransacao = 0
                    End If

                End With
                ListaExtratoOFXBO.Add(ExtratoOFXBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If DBReader IsNot Nothing Then
                DBReader.Close()
            End If
        End Try

        Return ListaExtratoOFXBO
    End Function

    ''' <summary>
    ''' Imports one OFX statement file. Text without a closing TRNAMT tag is treated as the SGML
    ''' form and rebuilt line by line into well-formed markup. Header pairs are then stripped, and
    ''' the markup is parsed and mapped into Root. The statement's bank and account must match a
    ''' registered ConBanBO, whose keys are copied onto every entry. A failure before Salvar leaves
    ''' nothing written for this file.
    ''' </summary>
    Public Sub SalvarArquivoOFX(ByVal DsCaminho As String)
        Dim ExtratoOFXDAL As IExtratoOFXDAL = FabricaDeDados.FabricarExtratoOFXDAL()
        Try

            ' This UTF-8 read (the XML form's encoding) is only used as-is when the file already
            ' closes its TRNAMT tags. The repair path re-reads the file through StreamReader in
            ' the code page its header declares (CHARSET:1252) and uses that text instead.
            Dim ArquivoOFX As String = File.ReadAllText(DsCaminho, Encoding.UTF8)
            Dim ArquivoLido As StreamReader = Nothing
            Dim LinhaArquivo As String = String.Empty
            Dim ArquivoNovo As String = String.Empty
            Dim Bandeira As Boolean

            ' This one tag is the only format test: a file that closes TRNAMT anywhere is used
            ' exactly as read, even if other tags stay unclosed.
            If ArquivoOFX.IndexOf("</TRNAMT>") = "-1" Then

                ' The rebuilt text in ArquivoNovo always ends each line with a line feed, whatever
                ' line endings the file used.
                ArquivoLido = New StreamReader(DsCaminho, Encoding.GetEncoding(1252))
                ' The first line is read before the loop, and each pass reads the next one at its
                ' end, so LinhaArquivo always holds the line being classified.
                LinhaArquivo = ArquivoLido.ReadLine()

                ' Each line goes to the first branch that matches. A line that opens BANKID,
                ' ACCTID, TRNTYPE, DTPOSTED, TRNAMT, FITID, CHECKNUM, REFNUM or MEMO without
                ' closing it gets the closing tag appended: "<TRNAMT>-35.50" becomes
                ' "<TRNAMT>-35.50</TRNAMT>". Lines caught by the empty branches after STMTTRN are
                ' dropped entirely. Every other line is copied unchanged.
                Do While (Not ArquivoLido.EndOfStream)
                    'Verifica antes de tudo se é uma linha válida
                    '--------------------------------------------
                    'Bandeira que define se grava no arquivo o conteúdo do MEMO 
                    '(Este campo pode ocupar mais de uma linha no arquivo)

                    If LinhaArquivo.IndexOf("<BANKID>") > -1 AndAlso LinhaArquivo.IndexOf("</BANKID>") = -1 Then
                        ' The tests are substring matches on the raw line, and the leaf-tag
                        ' branches come before the drop list, so lines are closed before drop
                        ' tests such as "CODE>" are reached; "CODE>" matches any tag ending in
                        ' CODE. Reordering the branches changes which lines survive.
                        ArquivoNovo = ArquivoNovo & LinhaArquivo & "</BANKID>" & vbLf
                    ElseIf LinhaArquivo.IndexOf("<ACCTID>") > -1 AndAlso LinhaArquivo.IndexOf("</ACCTID>") = -1 Then
                        ArquivoNovo = ArquivoNovo & LinhaArquivo & "</ACCTID>" & vbLf
                    ElseIf LinhaArquivo.IndexOf("<TRNTYPE>") > -1 AndAlso LinhaArquivo.IndexOf("</TRNTYPE>") = -1 Then
                        ArquivoNovo = ArquivoNovo & LinhaArquivo & "</TRNTYPE>" & vbLf
                    ElseIf LinhaArquivo.IndexOf("<DTPOSTED>") > -1 AndAlso LinhaArquivo.IndexOf("</DTPOSTED>") = -1 Then
                        ArquivoNovo = ArquivoNovo & LinhaArquivo & "</DTPOSTED>" & vbLf
                    ElseIf LinhaArquivo.IndexOf("<TRNAMT>") > -1 AndAlso LinhaArquivo.IndexOf("</TRNAMT>") = -1 Then
                        ArquivoNovo = ArquivoNovo & LinhaArquivo & "</TRNAMT>" & vbLf
                    ElseIf LinhaArquivo.IndexOf("<FITID>") > -1 AndAlso LinhaArquivo.IndexOf("</FITID>") = -1 Then
                        ArquivoNovo = ArquivoNovo & LinhaArquivo & "</FITID>" & vbLf
                    ElseIf LinhaArquivo.IndexOf("<CHECKNUM>") > -1 AndAlso LinhaArquivo.IndexOf("</CHECKNUM>") = -1 Then
                        ArquivoNovo = ArquivoNovo & LinhaArquivo & "</CHECKNUM>" & vbLf
                    ElseIf LinhaArquivo.IndexOf("<REFNUM>") > -1 AndAlso LinhaArquivo.IndexOf("</REFNUM>") = -1 Then
                        ArquivoNovo = ArquivoNovo & LinhaArquivo & "</REFNUM>" & vbLf
                    ElseIf LinhaArquivo.IndexOf("<MEMO>") > -1 AndAlso LinhaArquivo.IndexOf("</MEMO>") = -1 Then
                        ' Bandeira is cleared at each STMTTRN start, so only the first unclosed
                        ' MEMO line of a transaction is kept and a later one in the same
                        ' transaction is dropped, leaving one MEMO element per transaction.
                        If Bandeira = False Then
                            ArquivoNovo = ArquivoNovo & LinhaArquivo & "</MEMO>" & vbLf
                            Bandeira = True
                        End If
                    ElseIf LinhaArquivo.IndexOf("<STMTTRN>") > -1 Then
                        ' Opening a transaction copies its line and re-arms the MEMO branch for
                        ' it.
                        ArquivoNovo = ArquivoNovo & LinhaArquivo & vbLf
                        Bandeira = False

                    ElseIf LinhaArquivo.IndexOf("PAYEEID>") > -1 Then
                    ElseIf LinhaArquivo.IndexOf("SEVERITY>") > -1 Then
                    ElseIf LinhaArquivo.IndexOf("CODE>") > -1 Then
                    ElseIf LinhaArquivo.IndexOf("DTSERVER>") > -1 Then
                    ElseIf LinhaArquivo.IndexOf("LANGUAGE>") > -1 Then
                    ElseIf LinhaArquivo.IndexOf("CURDEF>") > -1 Then
                    ElseIf LinhaArquivo.IndexOf("ACCTTYPE>") > -1 Then
                    ElseIf LinhaArquivo.IndexOf("DTSTART>") > -1 Then
                    ElseIf LinhaArquivo.IndexOf("DTEND>") > -1 Then
                    ElseIf LinhaArquivo.IndexOf("BALAMT>") > -1 Then
                    ElseIf LinhaArquivo.IndexOf("DTASOF>") > -1 Then
                    ElseIf LinhaArquivo.IndexOf("TRNUID>") > -1 Then
                    ElseIf LinhaArquivo.IndexOf("DTACCTUP>") > -1 Then
                    ElseIf LinhaArquivo.IndexOf("ORG>") > -1 Then
                    ElseIf LinhaArquivo.IndexOf("FID>") > -1 Then
                    ElseIf LinhaArquivo.IndexOf("MKTGINFO>") > -1 Then
                    ElseIf LinhaArquivo.IndexOf("</STMTRS>") > -1 Then
                        ' Reaching the statement close stops reading: the still-open STMTTRNRS and
                        ' BANKMSGSRSV1 are closed, and anything after this line in the file is
                        ' discarded.
                        ArquivoNovo = ArquivoNovo & LinhaArquivo & vbLf _
                                    & "</STMTTRNRS>" & vbLf _
                                    & "</BANKMSGSRSV1>" & vbLf
                        Exit Do
                    ElseIf LinhaArquivo.IndexOf("</STMTTRNRS>") > -1 Then
                        ' Reached when a STMTTRNRS close comes without an earlier STMTRS close
                        ' line, so only BANKMSGSRSV1 still needs closing before reading stops.
                        ArquivoNovo = ArquivoNovo & LinhaArquivo & vbLf _
                                    & "</BANKMSGSRSV1>" & vbLf
                        Exit Do
                    Else
                        ArquivoNovo = ArquivoNovo & LinhaArquivo & vbLf
                    End If

                    LinhaArquivo = ArquivoLido.ReadLine()
                Loop

                ' Closed before parsing; only this repair path opens a reader on the file.
                ArquivoLido.Close()

                ' The OFX root is closed last, whether the loop stopped at a statement close or at
                ' the end of the stream.
                ArquivoOFX = ArquivoNovo & "</OFX>"
            End If

            ' Strips the SGML header pairs so that LoadXml sees only markup. Only these exact
            ' spellings, with or without one space after the colon, are removed. Replace runs over
            ' the whole text, so the same strings inside tag content are removed too.
            If ArquivoOFX <> String.Empty Then
                ArquivoOFX = ArquivoOFX.Replace("OFXHEADER: 100", "")
                ArquivoOFX = ArquivoOFX.Replace("OFXHEADER:100", "")

                ArquivoOFX = ArquivoOFX.Replace("DATA: OFXSGML", "")
                ArquivoOFX = ArquivoOFX.Replace("DATA:OFXSGML", "")

                ArquivoOFX = ArquivoOFX.Replace("SECURITY:NONE", "")
                ArquivoOFX = ArquivoOFX.Replace("SECURITY: NONE", "")

                ArquivoOFX = ArquivoOFX.Replace("COMPRESSION:NONE", "")

                ArquivoOFX = ArquivoOFX.Replace("VERSION: 102", "")
                ArquivoOFX = ArquivoOFX.Replace("VERSION:102", "")

                ArquivoOFX = ArquivoOFX.Replace("ENCODING:USASCII", "")
                ArquivoOFX = ArquivoOFX.Replace("ENCODING: USASCII", "")

                ArquivoOFX = ArquivoOFX.Replace("CHARSET:1252", "")
                ArquivoOFX = ArquivoOFX.Replace("CHARSET: 1252", "")

                ArquivoOFX = ArquivoOFX.Replace("COMPRESSION:NONE", "")
                ArquivoOFX = ArquivoOFX.Replace("COMPRESSION: NONE", "")

                ArquivoOFX = ArquivoOFX.Replace("OLDFILEUID:NONE", "")
                ArquivoOFX = ArquivoOFX.Replace("OLDFILEUID: NONE", "")

                ArquivoOFX = ArquivoOFX.Replace("NEWFILEUID:NONE", "")
                ArquivoOFX = ArquivoOFX.Replace("NEWFILEUID: NONE", "")

            End If

            Dim xmlDoc As New XmlDocument()
            ' With no resolver, LoadXml does not fetch external DTDs or entities the file may
            ' reference.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(ArquivoOFX)
            ' Marks each STMTTRN as a JSON array item, so a statement with a single transaction
            ' still gives a list.
            For Each Transacao As XmlElement In xmlDoc.GetElementsByTagName("STMTTRN")
                Transacao.SetAttribute("Array", "http://james.newtonking.com/projects/json", "true")
            Next
            ' SerializeXmlNode turns elements into JSON properties named after the tags, and
            ' DeserializeObject maps those onto Root and its nested classes. A tag missing from
            ' the file leaves the matching object property as Nothing.
            Dim jsonText As String = JsonConvert.SerializeXmlNode(xmlDoc)
            Dim rootJson As BriviLio.Valor.OFX.Root = JsonConvert.DeserializeObject(Of BriviLio.Valor.OFX.Root)(jsonText)
            Dim ListExtratoOFXBO As New List(Of ExtratoOFXBO)
            Dim ExtratoOFXBO As ExtratoOFXBO
            ' BANKID gives the bank code that selects the account-number trimming below and goes
            ' into the account lookup; a result of 0 stops the import.
            Dim CdBanco As Integer = BriviLio.Valor.Comum.Conversor.ParaInteiro.Converter(rootJson.OFX.BANKMSGSRSV1.STMTTRNRS.STMTRS.BANKACCTFROM.BANKID)
            Dim NoConta As String = rootJson.OFX.BANKMSGSRSV1.STMTTRNRS.STMTRS.BANKACCTFROM.ACCTID

            If CdBanco = 0 Then
                Throw New Exception("O código do banco não está especificado no arquivo. Não foi possível importar. ")
            End If

            ' The account number is reduced to the form used for the lookup. Codes 33, 341 and 422
            ' drop the first four characters ("12340000567" gives "0000567"; fewer than four
            ' characters makes Substring throw). Code 237 keeps what follows the first slash
            ' ("1234/56789" gives "56789"; with no slash IndexOf + 1 is 0, so the whole text
            ' stays). Any other code only loses its hyphens ("12345-6" gives "123456").
            If NoConta = String.Empty OrElse NoConta = "0" Then
                Throw New Exception("O número da conta bancária não está especificado no arquivo. Não foi possível importar. ")
            ElseIf CdBanco = 33 Then 'Santander
                NoConta = NoConta.Substring(4)
            ElseIf CdBanco = 237 Then 'Bradesco
                NoConta = NoConta.Substring(NoConta.IndexOf("/") + 1)
            ElseIf CdBanco = 341 Then 'Itau
                NoConta = NoConta.Substring(4)
            ElseIf CdBanco = 422 Then 'Safra
                NoConta = NoConta.Substring(4)
            Else
                NoConta = NoConta.Replace("-", "")
            End If

            ' Opened for the account lookup, which runs through a ConBanBP sharing this BDados;
            ' Salvar later opens and closes the connection itself around its transaction.
            Me.BDados.AbrirConexao()

            ' The trimmed number goes through CInt, so leading zeros vanish ("0000567" is passed
            ' as 567) and non-numeric text throws. The lookup also receives
            ' Contexto.CdPessoaUsuaria.
            Dim oListConBanBO As List(Of ConBanBO) = _ConBanBP()._consultar(0, CdBanco, 0, 0, CInt(NoConta), "", Contexto.CdPessoaUsuaria, "", "", -1)

            If Not oListConBanBO.Count > 0 Then
                Throw New Exception("A conta bancária do arquivo selecionado não está cadastrada (Banco: " & CdBanco & " Conta: " & NoConta & "). ")
            End If

            ' When several accounts match, the first returned is used. Its keys are copied onto
            ' every entry, so the file's own BANKID and ACCTID are never stored.
            Dim oConBanBO As ConBanBO = oListConBanBO(0)

            ' Each transaction becomes a new ExtratoOFXBO bound to BDados; TRNTYPE, FITID and MEMO
            ' have Trim called on them directly, so every transaction must carry those three tags.
            For Each Registro As BriviLio.Valor.OFX.STMTTRN In rootJson.OFX.BANKMSGSRSV1.STMTTRNRS.STMTRS.BANKTRANLIST.STMTTRN
                ExtratoOFXBO = New ExtratoOFXBO(Me.BDados)

                ExtratoOFXBO.CdPessoaUsuaria = oConBanBO.CdPessoaUsuaria
                ExtratoOFXBO.CdBanco = oConBanBO.CdBanco
                ExtratoOFXBO.CdAgencia = oConBanBO.CdAgencia
                ExtratoOFXBO.CdConta = oConBanBO.CdConta
                ' Trimmed and upper-cased, so " debit " is stored as "DEBIT".
                ExtratoOFXBO.DsTipoTransacao = Registro.TRNTYPE.Trim.ToUpper
                'Função para converter as datas do arquivo OFX para o banco de dados
                ExtratoOFXBO.DtTransacao = BriviLio.Valor.Comum.Conversor.ConverterStringParaData.ConverterParaData(Registro.DTPOSTED,
                                                                                                                  "AAAAMMDD")
                ' The decimal mark may be a dot or a comma, so "-35.5", "-35,50" and "50" give
                ' -35.50, -35.50 and 50.00. A doubled minus sign is collapsed to one.
                ExtratoOFXBO.VlTransacao = Decimal.Parse(Registro.TRNAMT.Replace(",", ".").Replace("--", "-"), Globalization.CultureInfo.InvariantCulture)
                ' FITID is kept as the transaction's identifier, trimmed and upper-cased like the
                ' type.
                ExtratoOFXBO.DsIdentificacaoTransacao = Registro.FITID.Trim.ToUpper
                ' CHECKNUM is used when IsNumeric accepts it, REFNUM is the fallback and 0 the
                ' last resort: an empty CHECKNUM with REFNUM "000123" gives 123.
                ExtratoOFXBO.NoDocumento = If(IsNumeric(Registro.CHECKNUM), CLng(Registro.CHECKNUM),
                                           If(IsNumeric(Registro.REFNUM), CLng(Registro.REFNUM), 0))
                ' The memo is trimmed first, then has its accents removed, then is upper-cased.
                ExtratoOFXBO.DsHistorico = BriviLio.Valor.Comum.Texto.RemoveAcentos(Registro.MEMO.Trim).ToUpper

                ListExtratoOFXBO.Add(ExtratoOFXBO)

            Next
            ' Salvar checks the "Alterar" permission and writes only entries whose FoiAtualizado
            ' is True at this point, all in one RequiresNew transaction. If any write fails, none
            ' of this file's entries are committed.
            Call Salvar(ListExtratoOFXBO)
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection opened for the account lookup, also when the import throws
            ' before that point.
            Me.BDados.FecharConexao()
        End Try
    End Sub
#End Region
End Class
