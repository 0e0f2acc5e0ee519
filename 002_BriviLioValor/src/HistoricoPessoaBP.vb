' Wraps data access for person history records behind a permission check and connection handling.
' Reads go through an IHistoricoPessoaDAL produced by FabricaDeDados, which returns a DbDataReader
' over BDados. Each row is copied field by field into a HistoricoPessoaBO, with database NULLs
' replaced by 0, String.Empty, False or Date.MinValue. Writes hand the BancoDeDados to the
' business object through DefinirBDados and let that object's own _salvar, _incluir, _alterar or
' _excluir do the work; list saves and deletions, and single saves and deletions, run inside a new
' TransactionScope. Public methods open the connection, call _acessoPermitido and close the
' connection in Finally, while the Friend _consultar and _obter leave the connection state to the
' caller.
Imports System.Data.Common
Imports System.Transactions
''' <summary>
''' Each instance carries one BancoDeDados and one UsuarioVO, fixed at construction and exposed
''' read-only, and every method routes its database work through that single BancoDeDados.
''' </summary>
Public Class HistoricoPessoaBP
    ''' <summary>
    ''' Connection wrapper used by every method and given to each HistoricoPessoaBO this class
    ''' creates, saves or deletes. It stays Nothing if the module constructor receives a module that
    ''' has no Case below.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User handed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    ''' <summary>
    ''' The parameterless constructor always throws, so an instance can only be built with a module
    ''' or with an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe HistoricoPessoaBP sem informar o módulo do Sistema")
    End Sub
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema,
               ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' Each listed module builds a BancoDeDados for that same module with an empty second
        ' argument; for example, Fiscal gives New BancoDeDados(Fiscal, ""). A module value with no
        ' Case leaves _BDados as Nothing, and the first BDados.AbrirConexao call then raises a
        ' NullReferenceException.
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Estoque, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Conversor
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Conversor, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Fiscal, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.PontoDeVenda
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.PontoDeVenda, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Ativo
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Ativo, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.RestauranteMaitre
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.RestauranteMaitre, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Comanda
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Comanda, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.DFe
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.DFe, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Gerador
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Gerador, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Distribuidora
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Distribuidora, "")
        End Select
        ' The user is stored whichever module branch ran, including when no branch matched.
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados that already exists, so this instance opens and closes the same
    ''' connection object as the code that supplied it; only code in the same assembly can call this
    ''' constructor.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados,
                         ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Every method reads the connection through this property rather than the field, so both
    ''' always refer to the same instance.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoHistoricoPessoa(ByVal DsAndamento As String)

    ''' <summary>
    ''' Returns one HistoricoPessoaBO per row of the reader from HistoricoPessoaDAL._consultar, in
    ''' reader order. When there are no rows, the result is an empty list rather than Nothing.
    ''' </summary>
    Public Function Consultar() As List(Of HistoricoPessoaBO)
        Dim HistoricoPessoaDAL As IHistoricoPessoaDAL = FabricaDeDados.FabricarHistoricoPessoaDAL
        Dim dr As DbDataReader = Nothing
        Dim HistoricoPessoas As New List(Of HistoricoPessoaBO)
        Try
            ' The connection is opened first, so the permission check, which passes BDados to
            ' Contexto._obterUsuario, runs with it already open.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL receives BDados and returns the reader the loop consumes; which rows come
            ' back is decided in the DAL, not here.
            dr = HistoricoPessoaDAL._consultar(BDados)
            While dr.Read
                ' Each new object is bound to the same BDados at creation.
                Dim HistoricoPessoa As HistoricoPessoaBO = New HistoricoPessoaBO(BDados)
                With HistoricoPessoa
' Every column follows one pattern: copy the value when it is not DBNull, otherwise store a type
' default. For example, Cd_Bairro NULL yields CdBairro = 0 and Cd_Bairro 15 yields 15, while text
' columns fall back to String.Empty. dr.Item returns Object, so each assignment relies on implicit
' conversion to the property's type and throws at run time if the stored value cannot convert.
If Not dr.Item("Cd_Bairro") Is DBNull.Value Then
			   .CdBairro	= 	dr.Item("Cd_Bairro")
Else
			   .CdBairro	= 	0
End If
If Not dr.Item("Cd_BairroCob") Is DBNull.Value Then
			   .CdBairroCob	= 	dr.Item("Cd_BairroCob")
Else
			   .CdBairroCob	= 	0
End If
If Not dr.Item("Cd_CgcCpf") Is DBNull.Value Then
			   .CdCgcCpf	= 	dr.Item("Cd_CgcCpf")
Else
			   .CdCgcCpf	= 	String.Empty
End If
If Not dr.Item("Cd_Cidade") Is DBNull.Value Then
			   .CdCidade	= 	dr.Item("Cd_Cidade")
Else
			   .CdCidade	= 	0
End If
If Not dr.Item("Cd_CidadeCob") Is DBNull.Value Then
			   .CdCidadeCob	= 	dr.Item("Cd_CidadeCob")
Else
			   .CdCidadeCob	= 	0
End If
If Not dr.Item("Cd_Ep") Is DBNull.Value Then
			   .CdEp	= 	dr.Item("Cd_Ep")
Else
			   .CdEp	= 	String.Empty
End If
If Not dr.Item("Cd_EpCob") Is DBNull.Value Then
			   .CdEpCob	= 	dr.Item("Cd_EpCob")
Else
			   .CdEpCob	= 	String.Empty
End If
If Not dr.Item("Cd_IEstRg") Is DBNull.Value Then
			   .CdIEstRg	= 	dr.Item("Cd_IEstRg")
Else
			   .CdIEstRg	= 	String.Empty
End If
If Not dr.Item("Cd_IMunicipal") Is DBNull.Value Then
			   .CdIMunicipal	= 	dr.Item("Cd_IMunicipal")
Else
			   .CdIMunicipal	= 	String.Empty
End If
If Not dr.Item("Cd_Pessoa") Is DBNull.Value Then
			   .CdPessoa	= 	dr.Item("Cd_Pessoa")
Else
			   .CdPessoa	= 	0
End If
If Not dr.Item("Cd_Telefone") Is DBNull.Value Then
			   .CdTelefone	= 	dr.Item("Cd_Telefone")
Else
			   .CdTelefone	= 	String.Empty
End If
If Not dr.Item("Cd_TipoLogradouro") Is DBNull.Value Then
			   .CdTipoLogradouro	= 	dr.Item("Cd_TipoLogradouro")
Else
			   .CdTipoLogradouro	= 	0
End If
If Not dr.Item("Cd_UF") Is DBNull.Value Then
			   .CdUF	= 	dr.Item("Cd_UF")
Else
			   .CdUF	= 	0
End If
If Not dr.Item("Cd_UfCob") Is DBNull.Value Then
			   .CdUfCob	= 	dr.Item("Cd_UfCob")
Else
			   .CdUfCob	= 	0
End If
If Not dr.Item("Ds_Complemento") Is DBNull.Value Then
			   .DsComplemento	= 	dr.Item("Ds_Complemento")
Else
			   .DsComplemento	= 	String.Empty
End If
If Not dr.Item("Ds_ComplementoCob") Is DBNull.Value Then
			   .DsComplementoCob	= 	dr.Item("Ds_ComplementoCob")
Else
			   .DsComplementoCob	= 	String.Empty
End If
' Null dates become Date.MinValue, so DtAlteracao, DtFundNasc and DtInclusao cannot tell a missing
' date from that sentinel; code testing for "no date" must compare with Date.MinValue.
If Not dr.Item("Dt_Alteracao") Is DBNull.Value Then
			   .DtAlteracao	= 	dr.Item("Dt_Alteracao")
Else
			   .DtAlteracao	= 	Date.MinValue
End If
If Not dr.Item("Dt_FundNasc") Is DBNull.Value Then
			   .DtFundNasc	= 	dr.Item("Dt_FundNasc")
Else
			   .DtFundNasc	= 	Date.MinValue
End If
If Not dr.Item("Dt_Inclusao") Is DBNull.Value Then
			   .DtInclusao	= 	dr.Item("Dt_Inclusao")
Else
			   .DtInclusao	= 	Date.MinValue
End If
' Flag columns default to False when NULL.
If Not dr.Item("Fl_IssRetido") Is DBNull.Value Then
			   .FlIssRetido	= 	dr.Item("Fl_IssRetido")
Else
			   .FlIssRetido	= 	False
End If
If Not dr.Item("Ic_Sincronizado") Is DBNull.Value Then
			   .IcSincronizado	= 	dr.Item("Ic_Sincronizado")
Else
			   .IcSincronizado	= 	False
End If
If Not dr.Item("Nm_Fantasia") Is DBNull.Value Then
			   .NmFantasia	= 	dr.Item("Nm_Fantasia")
Else
			   .NmFantasia	= 	String.Empty
End If
If Not dr.Item("Nm_Filiacao") Is DBNull.Value Then
			   .NmFiliacao	= 	dr.Item("Nm_Filiacao")
Else
			   .NmFiliacao	= 	String.Empty
End If
If Not dr.Item("Nm_Logradouro") Is DBNull.Value Then
			   .NmLogradouro	= 	dr.Item("Nm_Logradouro")
Else
			   .NmLogradouro	= 	String.Empty
End If
If Not dr.Item("Nm_Pessoa") Is DBNull.Value Then
			   .NmPessoa	= 	dr.Item("Nm_Pessoa")
Else
			   .NmPessoa	= 	String.Empty
End If
If Not dr.Item("No_Imovel") Is DBNull.Value Then
			   .NoImovel	= 	dr.Item("No_Imovel")
Else
			   .NoImovel	= 	0
End If
If Not dr.Item("No_ImovelCob") Is DBNull.Value Then
			   .NoImovelCob	= 	dr.Item("No_ImovelCob")
Else
			   .NoImovelCob	= 	0
End If
If Not dr.Item("No_TipoPessoa") Is DBNull.Value Then
			   .NoTipoPessoa	= 	dr.Item("No_TipoPessoa")
Else
			   .NoTipoPessoa	= 	0
End If
If Not dr.Item("Nm_Pessoa") Is DBNull.Value Then
			   .NmPessoa	= 	dr.Item("Nm_Pessoa")
Else
			   .NmPessoa	= 	String.Empty
End If
' Name columns such as Nm_Bairro, Nm_Cidade and Ds_SiglaUF are read alongside the code columns, so
' the DAL query must return all of them. Asking a DbDataReader for a column name it does not have
' throws, which aborts the whole read.
If Not dr.Item("Nm_Bairro") Is DBNull.Value Then
			   .NmBairro	= 	dr.Item("Nm_Bairro")
Else
			   .NmBairro	= 	String.Empty
End If
If Not dr.Item("Nm_BairroCob") Is DBNull.Value Then
			   .NmBairroCob	= 	dr.Item("Nm_BairroCob")
Else
			   .NmBairroCob	= 	String.Empty
End If
If Not dr.Item("Ds_SiglaUF") Is DBNull.Value Then
			   .DsSiglaUF	= 	dr.Item("Ds_SiglaUF")
Else
			   .DsSiglaUF	= 	String.Empty
End If
If Not dr.Item("Ds_SiglaUFCod") Is DBNull.Value Then
			   .DsSiglaUFCod	= 	dr.Item("Ds_SiglaUFCod")
Else
			   .DsSiglaUFCod	= 	String.Empty
End If
If Not dr.Item("Nm_Cidade") Is DBNull.Value Then
			   .NmCidade	= 	dr.Item("Nm_Cidade")
Else
			   .NmCidade	= 	String.Empty
End If
If Not dr.Item("Nm_CidadeCob") Is DBNull.Value Then
			   .NmCidadeCob	= 	dr.Item("Nm_CidadeCob")
Else
			   .NmCidadeCob	= 	String.Empty
End If
' No_CheckSum is copied as stored, with 0 for NULL; nothing here recomputes or checks it.
If Not dr.Item("No_CheckSum") Is DBNull.Value Then
			   .NoCheckSum		= 	dr.Item("No_CheckSum")
Else
			   .NoCheckSum		= 	0
End If
                End With
                HistoricoPessoas.Add(HistoricoPessoa)
            End While
        Catch ex As Exception
            ' Any failure, including the permission exception, reaches the caller after Finally
            ' has run.
            Throw ex
        Finally
            'ConexaoFinalizar
            BDados.FecharConexao()
            ' dr is still Nothing when the failure happens before the DAL call, such as in the
            ' permission check, which is why it is tested before Close.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        ' Rows already added stay in the list only on success; on an exception nothing is
        ' returned.
        Return HistoricoPessoas
    End Function


''' <summary>
''' Maps at most one row: only the first row of the reader from HistoricoPessoaDAL._obter is read,
''' any further rows are ignored, and with no row the result is Nothing.
''' </summary>
Public Function Obter() As HistoricoPessoaBO
        Dim HistoricoPessoaDAL As IHistoricoPessoaDAL = FabricaDeDados.FabricarHistoricoPessoaDAL
        ' dr has no initializer, but a VB local reference starts as Nothing, so the Finally test
        ' still holds when the exception comes before the DAL call.
        Dim dr As DbDataReader
        'Variavel de Retorno
        Dim HistoricoPessoa As HistoricoPessoaBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = HistoricoPessoaDAL._obter(BDados)
            If dr.Read Then
                HistoricoPessoa = New HistoricoPessoaBO(BDados)
                With HistoricoPessoa
' Same NULL-to-default mapping as Consultar, field for field. A column added or renamed must be
' changed in all four readers in this class to keep them returning identical objects.
If Not dr.Item("Cd_Bairro") Is DBNull.Value Then
			   .CdBairro	= 	dr.Item("Cd_Bairro")
Else
			   .CdBairro	= 	0
End If
If Not dr.Item("Cd_BairroCob") Is DBNull.Value Then
			   .CdBairroCob	= 	dr.Item("Cd_BairroCob")
Else
			   .CdBairroCob	= 	0
End If
If Not dr.Item("Cd_CgcCpf") Is DBNull.Value Then
			   .CdCgcCpf	= 	dr.Item("Cd_CgcCpf")
Else
			   .CdCgcCpf	= 	String.Empty
End If
If Not dr.Item("Cd_Cidade") Is DBNull.Value Then
			   .CdCidade	= 	dr.Item("Cd_Cidade")
Else
			   .CdCidade	= 	0
End If
If Not dr.Item("Cd_CidadeCob") Is DBNull.Value Then
			   .CdCidadeCob	= 	dr.Item("Cd_CidadeCob")
Else
			   .CdCidadeCob	= 	0
End If
If Not dr.Item("Cd_Ep") Is DBNull.Value Then
			   .CdEp	= 	dr.Item("Cd_Ep")
Else
			   .CdEp	= 	String.Empty
End If
If Not dr.Item("Cd_EpCob") Is DBNull.Value Then
			   .CdEpCob	= 	dr.Item("Cd_EpCob")
Else
			   .CdEpCob	= 	String.Empty
End If
If Not dr.Item("Cd_IEstRg") Is DBNull.Value Then
			   .CdIEstRg	= 	dr.Item("Cd_IEstRg")
Else
			   .CdIEstRg	= 	String.Empty
End If
If Not dr.Item("Cd_IMunicipal") Is DBNull.Value Then
			   .CdIMunicipal	= 	dr.Item("Cd_IMunicipal")
Else
			   .CdIMunicipal	= 	String.Empty
End If
If Not dr.Item("Cd_Pessoa") Is DBNull.Value Then
			   .CdPessoa	= 	dr.Item("Cd_Pessoa")
Else
			   .CdPessoa	= 	0
End If
If Not dr.Item("Cd_Telefone") Is DBNull.Value Then
			   .CdTelefone	= 	dr.Item("Cd_Telefone")
Else
			   .CdTelefone	= 	String.Empty
End If
If Not dr.Item("Cd_TipoLogradouro") Is DBNull.Value Then
			   .CdTipoLogradouro	= 	dr.Item("Cd_TipoLogradouro")
Else
			   .CdTipoLogradouro	= 	0
End If
If Not dr.Item("Cd_UF") Is DBNull.Value Then
			   .CdUF	= 	dr.Item("Cd_UF")
Else
			   .CdUF	= 	0
End If
If Not dr.Item("Cd_UfCob") Is DBNull.Value Then
			   .CdUfCob	= 	dr.Item("Cd_UfCob")
Else
			   .CdUfCob	= 	0
End If
If Not dr.Item("Ds_Complemento") Is DBNull.Value Then
			   .DsComplemento	= 	dr.Item("Ds_Complemento")
Else
			   .DsComplemento	= 	String.Empty
End If
If Not dr.Item("Ds_ComplementoCob") Is DBNull.Value Then
			   .DsComplementoCob	= 	dr.Item("Ds_ComplementoCob")
Else
			   .DsComplementoCob	= 	String.Empty
End If
' Date columns again fall back to Date.MinValue when NULL.
If Not dr.Item("Dt_Alteracao") Is DBNull.Value Then
			   .DtAlteracao	= 	dr.Item("Dt_Alteracao")
Else
			   .DtAlteracao	= 	Date.MinValue
End If
If Not dr.Item("Dt_FundNasc") Is DBNull.Value Then
			   .DtFundNasc	= 	dr.Item("Dt_FundNasc")
Else
			   .DtFundNasc	= 	Date.MinValue
End If
If Not dr.Item("Dt_Inclusao") Is DBNull.Value Then
			   .DtInclusao	= 	dr.Item("Dt_Inclusao")
Else
			   .DtInclusao	= 	Date.MinValue
End If
If Not dr.Item("Fl_IssRetido") Is DBNull.Value Then
			   .FlIssRetido	= 	dr.Item("Fl_IssRetido")
Else
			   .FlIssRetido    = 	False
End If
If Not dr.Item("Ic_Sincronizado") Is DBNull.Value Then
			   .IcSincronizado	= 	dr.Item("Ic_Sincronizado")
Else
			   .IcSincronizado    = 	False
End If
If Not dr.Item("Nm_Fantasia") Is DBNull.Value Then
			   .NmFantasia	= 	dr.Item("Nm_Fantasia")
Else
			   .NmFantasia	= 	String.Empty
End If
If Not dr.Item("Nm_Filiacao") Is DBNull.Value Then
			   .NmFiliacao	= 	dr.Item("Nm_Filiacao")
Else
			   .NmFiliacao	= 	String.Empty
End If
If Not dr.Item("Nm_Logradouro") Is DBNull.Value Then
			   .NmLogradouro	= 	dr.Item("Nm_Logradouro")
Else
			   .NmLogradouro	= 	String.Empty
End If
If Not dr.Item("Nm_Pessoa") Is DBNull.Value Then
			   .NmPessoa	= 	dr.Item("Nm_Pessoa")
Else
			   .NmPessoa	= 	String.Empty
End If
If Not dr.Item("No_Imovel") Is DBNull.Value Then
			   .NoImovel	= 	dr.Item("No_Imovel")
Else
			   .NoImovel	= 	0
End If
If Not dr.Item("No_ImovelCob") Is DBNull.Value Then
			   .NoImovelCob	= 	dr.Item("No_ImovelCob")
Else
			   .NoImovelCob	= 	0
End If
If Not dr.Item("No_TipoPessoa") Is DBNull.Value Then
			   .NoTipoPessoa	= 	dr.Item("No_TipoPessoa")
Else
			   .NoTipoPessoa    = 	0
End If
If Not dr.Item("Nm_Pessoa") Is DBNull.Value Then
			   .NmPessoa	= 	dr.Item("Nm_Pessoa")
Else
			   .NmPessoa	= 	String.Empty
End If
If Not dr.Item("Nm_Bairro") Is DBNull.Value Then
			   .NmBairro	= 	dr.Item("Nm_Bairro")
Else
			   .NmBairro	= 	String.Empty
End If
If Not dr.Item("Nm_BairroCob") Is DBNull.Value Then
			   .NmBairroCob	= 	dr.Item("Nm_BairroCob")
Else
			   .NmBairroCob	= 	String.Empty
End If
If Not dr.Item("Ds_SiglaUF") Is DBNull.Value Then
			   .DsSiglaUF	= 	dr.Item("Ds_SiglaUF")
Else
			   .DsSiglaUF	= 	String.Empty
End If
If Not dr.Item("Ds_SiglaUFCod") Is DBNull.Value Then
			   .DsSiglaUFCod	= 	dr.Item("Ds_SiglaUFCod")
Else
			   .DsSiglaUFCod	= 	String.Empty
End If
If Not dr.Item("Nm_Cidade") Is DBNull.Value Then
			   .NmCidade	= 	dr.Item("Nm_Cidade")
Else
			   .NmCidade	= 	String.Empty
End If
If Not dr.Item("Nm_CidadeCob") Is DBNull.Value Then
			   .NmCidadeCob	= 	dr.Item("Nm_CidadeCob")
Else
			   .NmCidadeCob	= 	String.Empty
End If
' No_CheckSum defaults to 0 here as in the other readers.
If Not dr.Item("No_CheckSum") Is DBNull.Value Then
			   .NoCheckSum		= 	dr.Item("No_CheckSum")
Else
			   .NoCheckSum		= 	0
End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            'ConexaoFinalizar
            BDados.FecharConexao()
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        ' Nothing when the reader produced no row.
        Return HistoricoPessoa
    End Function

    ''' <summary>
    ''' Same result as Consultar, but it never calls AbrirConexao or FecharConexao, so the caller
    ''' decides when BDados is open and closed. Both the permission check and the DAL query run on
    ''' whatever state BDados is in at the call.
    ''' </summary>
    Friend Function _consultar() As List(Of HistoricoPessoaBO)
        Dim HistoricoPessoaDAL As IHistoricoPessoaDAL = FabricaDeDados.FabricarHistoricoPessoaDAL
        Dim dr As DbDataReader = Nothing
        Dim HistoricoPessoas As New List(Of HistoricoPessoaBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Uses the same DAL method as Consultar, so both return the same rows for the same
            ' BDados.
            dr = HistoricoPessoaDAL._consultar(BDados)
            While dr.Read
                Dim HistoricoPessoa As HistoricoPessoaBO = New HistoricoPessoaBO(BDados)
                With HistoricoPessoa
' Mapping identical to Consultar: NULL columns take 0, String.Empty, False or Date.MinValue.
If Not dr.Item("Cd_Bairro") Is DBNull.Value Then
			   .CdBairro	= 	dr.Item("Cd_Bairro")
Else
			   .CdBairro	= 	0
End If
If Not dr.Item("Cd_BairroCob") Is DBNull.Value Then
			   .CdBairroCob	= 	dr.Item("Cd_BairroCob")
Else
			   .CdBairroCob	= 	0
End If
If Not dr.Item("Cd_CgcCpf") Is DBNull.Value Then
			   .CdCgcCpf	= 	dr.Item("Cd_CgcCpf")
Else
			   .CdCgcCpf	= 	String.Empty
End If
If Not dr.Item("Cd_Cidade") Is DBNull.Value Then
			   .CdCidade	= 	dr.Item("Cd_Cidade")
Else
			   .CdCidade	= 	0
End If
If Not dr.Item("Cd_CidadeCob") Is DBNull.Value Then
			   .CdCidadeCob	= 	dr.Item("Cd_CidadeCob")
Else
			   .CdCidadeCob	= 	0
End If
If Not dr.Item("Cd_Ep") Is DBNull.Value Then
			   .CdEp	= 	dr.Item("Cd_Ep")
Else
			   .CdEp	= 	String.Empty
End If
If Not dr.Item("Cd_EpCob") Is DBNull.Value Then
			   .CdEpCob	= 	dr.Item("Cd_EpCob")
Else
			   .CdEpCob	= 	String.Empty
End If
If Not dr.Item("Cd_IEstRg") Is DBNull.Value Then
			   .CdIEstRg	= 	dr.Item("Cd_IEstRg")
Else
			   .CdIEstRg	= 	String.Empty
End If
If Not dr.Item("Cd_IMunicipal") Is DBNull.Value Then
			   .CdIMunicipal	= 	dr.Item("Cd_IMunicipal")
Else
			   .CdIMunicipal	= 	String.Empty
End If
If Not dr.Item("Cd_Pessoa") Is DBNull.Value Then
			   .CdPessoa	= 	dr.Item("Cd_Pessoa")
Else
			   .CdPessoa	= 	0
End If
If Not dr.Item("Cd_Telefone") Is DBNull.Value Then
			   .CdTelefone	= 	dr.Item("Cd_Telefone")
Else
			   .CdTelefone	= 	String.Empty
End If
If Not dr.Item("Cd_TipoLogradouro") Is DBNull.Value Then
			   .CdTipoLogradouro	= 	dr.Item("Cd_TipoLogradouro")
Else
			   .CdTipoLogradouro	= 	0
End If
If Not dr.Item("Cd_UF") Is DBNull.Value Then
			   .CdUF	= 	dr.Item("Cd_UF")
Else
			   .CdUF	= 	0
End If
If Not dr.Item("Cd_UfCob") Is DBNull.Value Then
			   .CdUfCob	= 	dr.Item("Cd_UfCob")
Else
			   .CdUfCob	= 	0
End If
If Not dr.Item("Ds_Complemento") Is DBNull.Value Then
			   .DsComplemento	= 	dr.Item("Ds_Complemento")
Else
			   .DsComplemento	= 	String.Empty
End If
If Not dr.Item("Ds_ComplementoCob") Is DBNull.Value Then
			   .DsComplementoCob	= 	dr.Item("Ds_ComplementoCob")
Else
			   .DsComplementoCob	= 	String.Empty
End If
' Null dates become Date.MinValue here too.
If Not dr.Item("Dt_Alteracao") Is DBNull.Value Then
			   .DtAlteracao	= 	dr.Item("Dt_Alteracao")
Else
			   .DtAlteracao	= 	Date.MinValue
End If
If Not dr.Item("Dt_FundNasc") Is DBNull.Value Then
			   .DtFundNasc	= 	dr.Item("Dt_FundNasc")
Else
			   .DtFundNasc	= 	Date.MinValue
End If
If Not dr.Item("Dt_Inclusao") Is DBNull.Value Then
			   .DtInclusao	= 	dr.Item("Dt_Inclusao")
Else
			   .DtInclusao	= 	Date.MinValue
End If
If Not dr.Item("Fl_IssRetido") Is DBNull.Value Then
			   .FlIssRetido	= 	dr.Item("Fl_IssRetido")
Else
			   .FlIssRetido	= 	False
End If
If Not dr.Item("Ic_Sincronizado") Is DBNull.Value Then
			   .IcSincronizado	= 	dr.Item("Ic_Sincronizado")
Else
			   .IcSincronizado	= 	False
End If
If Not dr.Item("Nm_Fantasia") Is DBNull.Value Then
			   .NmFantasia	= 	dr.Item("Nm_Fantasia")
Else
			   .NmFantasia	= 	String.Empty
End If
If Not dr.Item("Nm_Filiacao") Is DBNull.Value Then
			   .NmFiliacao	= 	dr.Item("Nm_Filiacao")
Else
			   .NmFiliacao	= 	String.Empty
End If
If Not dr.Item("Nm_Logradouro") Is DBNull.Value Then
			   .NmLogradouro	= 	dr.Item("Nm_Logradouro")
Else
			   .NmLogradouro	= 	String.Empty
End If
If Not dr.Item("Nm_Pessoa") Is DBNull.Value Then
			   .NmPessoa	= 	dr.Item("Nm_Pessoa")
Else
			   .NmPessoa	= 	String.Empty
End If
If Not dr.Item("No_Imovel") Is DBNull.Value Then
			   .NoImovel	= 	dr.Item("No_Imovel")
Else
			   .NoImovel	= 	0
End If
If Not dr.Item("No_ImovelCob") Is DBNull.Value Then
			   .NoImovelCob	= 	dr.Item("No_ImovelCob")
Else
			   .NoImovelCob	= 	0
End If
If Not dr.Item("No_TipoPessoa") Is DBNull.Value Then
			   .NoTipoPessoa	= 	dr.Item("No_TipoPessoa")
Else
			   .NoTipoPessoa	= 	0
End If
If Not dr.Item("Nm_Pessoa") Is DBNull.Value Then
			   .NmPessoa	= 	dr.Item("Nm_Pessoa")
Else
			   .NmPessoa	= 	String.Empty
End If
If Not dr.Item("Nm_Bairro") Is DBNull.Value Then
			   .NmBairro	= 	dr.Item("Nm_Bairro")
Else
			   .NmBairro	= 	String.Empty
End If
If Not dr.Item("Nm_BairroCob") Is DBNull.Value Then
			   .NmBairroCob	= 	dr.Item("Nm_BairroCob")
Else
			   .NmBairroCob	= 	String.Empty
End If
If Not dr.Item("Ds_SiglaUF") Is DBNull.Value Then
			   .DsSiglaUF	= 	dr.Item("Ds_SiglaUF")
Else
			   .DsSiglaUF	= 	String.Empty
End If
If Not dr.Item("Ds_SiglaUFCod") Is DBNull.Value Then
			   .DsSiglaUFCod	= 	dr.Item("Ds_SiglaUFCod")
Else
			   .DsSiglaUFCod	= 	String.Empty
End If
If Not dr.Item("Nm_Cidade") Is DBNull.Value Then
			   .NmCidade	= 	dr.Item("Nm_Cidade")
Else
			   .NmCidade	= 	String.Empty
End If
If Not dr.Item("Nm_CidadeCob") Is DBNull.Value Then
			   .NmCidadeCob	= 	dr.Item("Nm_CidadeCob")
Else
			   .NmCidadeCob	= 	String.Empty
End If
' Last column mapped before the object joins the list.
If Not dr.Item("No_CheckSum") Is DBNull.Value Then
			   .NoCheckSum		= 	dr.Item("No_CheckSum")
Else
			   .NoCheckSum		= 	0
End If
                End With
                HistoricoPessoas.Add(HistoricoPessoa)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            'ConexaoFinalizar
            If Not dr Is Nothing Then
                ' Only the reader is closed; the connection is left as the caller had it.
                dr.Close()
            End If
        End Try
        Return HistoricoPessoas
    End Function


''' <summary>
''' Single-row counterpart of _consultar, also without opening or closing the connection; it returns
''' Nothing when HistoricoPessoaDAL._obter yields no row.
''' </summary>
Friend Function _obter() As HistoricoPessoaBO
        Dim HistoricoPessoaDAL As IHistoricoPessoaDAL = FabricaDeDados.FabricarHistoricoPessoaDAL
        Dim dr As DbDataReader
        'Variavel de Retorno
        Dim HistoricoPessoa As HistoricoPessoaBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Reads only the first row of this reader.
            dr = HistoricoPessoaDAL._obter(BDados)
            If dr.Read Then
                HistoricoPessoa = New HistoricoPessoaBO(BDados)
                With HistoricoPessoa
' Same mapping as Obter, column for column.
If Not dr.Item("Cd_Bairro") Is DBNull.Value Then
			   .CdBairro	= 	dr.Item("Cd_Bairro")
Else
			   .CdBairro	= 	0
End If
If Not dr.Item("Cd_BairroCob") Is DBNull.Value Then
			   .CdBairroCob	= 	dr.Item("Cd_BairroCob")
Else
			   .CdBairroCob	= 	0
End If
If Not dr.Item("Cd_CgcCpf") Is DBNull.Value Then
			   .CdCgcCpf	= 	dr.Item("Cd_CgcCpf")
Else
			   .CdCgcCpf	= 	String.Empty
End If
If Not dr.Item("Cd_Cidade") Is DBNull.Value Then
			   .CdCidade	= 	dr.Item("Cd_Cidade")
Else
			   .CdCidade	= 	0
End If
If Not dr.Item("Cd_CidadeCob") Is DBNull.Value Then
			   .CdCidadeCob	= 	dr.Item("Cd_CidadeCob")
Else
			   .CdCidadeCob	= 	0
End If
If Not dr.Item("Cd_Ep") Is DBNull.Value Then
			   .CdEp	= 	dr.Item("Cd_Ep")
Else
			   .CdEp	= 	String.Empty
End If
If Not dr.Item("Cd_EpCob") Is DBNull.Value Then
			   .CdEpCob	= 	dr.Item("Cd_EpCob")
Else
			   .CdEpCob	= 	String.Empty
End If
If Not dr.Item("Cd_IEstRg") Is DBNull.Value Then
			   .CdIEstRg	= 	dr.Item("Cd_IEstRg")
Else
			   .CdIEstRg	= 	String.Empty
End If
If Not dr.Item("Cd_IMunicipal") Is DBNull.Value Then
			   .CdIMunicipal	= 	dr.Item("Cd_IMunicipal")
Else
			   .CdIMunicipal	= 	String.Empty
End If
If Not dr.Item("Cd_Pessoa") Is DBNull.Value Then
			   .CdPessoa	= 	dr.Item("Cd_Pessoa")
Else
			   .CdPessoa	= 	0
End If
If Not dr.Item("Cd_Telefone") Is DBNull.Value Then
			   .CdTelefone	= 	dr.Item("Cd_Telefone")
Else
			   .CdTelefone	= 	String.Empty
End If
If Not dr.Item("Cd_TipoLogradouro") Is DBNull.Value Then
			   .CdTipoLogradouro	= 	dr.Item("Cd_TipoLogradouro")
Else
			   .CdTipoLogradouro	= 	0
End If
If Not dr.Item("Cd_UF") Is DBNull.Value Then
			   .CdUF	= 	dr.Item("Cd_UF")
Else
			   .CdUF	= 	0
End If
If Not dr.Item("Cd_UfCob") Is DBNull.Value Then
			   .CdUfCob	= 	dr.Item("Cd_UfCob")
Else
			   .CdUfCob	= 	0
End If
If Not dr.Item("Ds_Complemento") Is DBNull.Value Then
			   .DsComplemento	= 	dr.Item("Ds_Complemento")
Else
			   .DsComplemento	= 	String.Empty
End If
If Not dr.Item("Ds_ComplementoCob") Is DBNull.Value Then
			   .DsComplementoCob	= 	dr.Item("Ds_ComplementoCob")
Else
			   .DsComplementoCob	= 	String.Empty
End If
If Not dr.Item("Dt_Alteracao") Is DBNull.Value Then
			   .DtAlteracao	= 	dr.Item("Dt_Alteracao")
Else
			   .DtAlteracao	= 	Date.MinValue
End If
If Not dr.Item("Dt_FundNasc") Is DBNull.Value Then
			   .DtFundNasc	= 	dr.Item("Dt_FundNasc")
Else
			   .DtFundNasc	= 	Date.MinValue
End If
If Not dr.Item("Dt_Inclusao") Is DBNull.Value Then
			   .DtInclusao	= 	dr.Item("Dt_Inclusao")
Else
			   .DtInclusao	= 	Date.MinValue
End If
If Not dr.Item("Fl_IssRetido") Is DBNull.Value Then
			   .FlIssRetido	= 	dr.Item("Fl_IssRetido")
Else
			   .FlIssRetido    = 	False
End If
If Not dr.Item("Ic_Sincronizado") Is DBNull.Value Then
			   .IcSincronizado	= 	dr.Item("Ic_Sincronizado")
Else
			   .IcSincronizado    = 	False
End If
If Not dr.Item("Nm_Fantasia") Is DBNull.Value Then
			   .NmFantasia	= 	dr.Item("Nm_Fantasia")
Else
			   .NmFantasia	= 	String.Empty
End If
If Not dr.Item("Nm_Filiacao") Is DBNull.Value Then
			   .NmFiliacao	= 	dr.Item("Nm_Filiacao")
Else
			   .NmFiliacao	= 	String.Empty
End If
If Not dr.Item("Nm_Logradouro") Is DBNull.Value Then
			   .NmLogradouro	= 	dr.Item("Nm_Logradouro")
Else
			   .NmLogradouro	= 	String.Empty
End If
If Not dr.Item("Nm_Pessoa") Is DBNull.Value Then
			   .NmPessoa	= 	dr.Item("Nm_Pessoa")
Else
			   .NmPessoa	= 	String.Empty
End If
If Not dr.Item("No_Imovel") Is DBNull.Value Then
			   .NoImovel	= 	dr.Item("No_Imovel")
Else
			   .NoImovel	= 	0
End If
If Not dr.Item("No_ImovelCob") Is DBNull.Value Then
			   .NoImovelCob	= 	dr.Item("No_ImovelCob")
Else
			   .NoImovelCob	= 	0
End If
If Not dr.Item("No_TipoPessoa") Is DBNull.Value Then
			   .NoTipoPessoa	= 	dr.Item("No_TipoPessoa")
Else
			   .NoTipoPessoa    = 	0
End If
If Not dr.Item("Nm_Pessoa") Is DBNull.Value Then
			   .NmPessoa	= 	dr.Item("Nm_Pessoa")
Else
			   .NmPessoa	= 	String.Empty
End If
If Not dr.Item("Nm_Bairro") Is DBNull.Value Then
			   .NmBairro	= 	dr.Item("Nm_Bairro")
Else
			   .NmBairro	= 	String.Empty
End If
If Not dr.Item("Nm_BairroCob") Is DBNull.Value Then
			   .NmBairroCob	= 	dr.Item("Nm_BairroCob")
Else
			   .NmBairroCob	= 	String.Empty
End If
If Not dr.Item("Ds_SiglaUF") Is DBNull.Value Then
			   .DsSiglaUF	= 	dr.Item("Ds_SiglaUF")
Else
			   .DsSiglaUF	= 	String.Empty
End If
If Not dr.Item("Ds_SiglaUFCod") Is DBNull.Value Then
			   .DsSiglaUFCod	= 	dr.Item("Ds_SiglaUFCod")
Else
			   .DsSiglaUFCod	= 	String.Empty
End If
If Not dr.Item("Nm_Cidade") Is DBNull.Value Then
			   .NmCidade	= 	dr.Item("Nm_Cidade")
Else
			   .NmCidade	= 	String.Empty
End If
If Not dr.Item("Nm_CidadeCob") Is DBNull.Value Then
			   .NmCidadeCob	= 	dr.Item("Nm_CidadeCob")
Else
			   .NmCidadeCob	= 	String.Empty
End If
If Not dr.Item("No_CheckSum") Is DBNull.Value Then
			   .NoCheckSum		= 	dr.Item("No_CheckSum")
Else
			   .NoCheckSum		= 	0
End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader only, leaving the connection to the caller.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        Return HistoricoPessoa
    End Function

    ''' <summary>
    ''' Saves only the objects whose FoiAtualizado is True, all inside one new transaction. If the
    ''' list holds three objects and only the second is flagged, exactly one _salvar call is made.
    ''' An empty list still opens the scope and completes it with no writes.
    ''' </summary>
    Public Sub Salvar(ByRef HistoricoPessoaBO As List(Of HistoricoPessoaBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection used for the permission check is closed before the TransactionScope
            ' exists and reopened inside it, so the saves run on a connection opened while the
            ' scope is active rather than one opened before it.
            BDados.FecharConexao()

            ' RequiresNew starts a fresh transaction even when the caller already has an ambient
            ' one, so these saves commit or roll back on their own, independent of the caller's
            ' transaction.
            Using tScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each HistoricoPessoa In HistoricoPessoaBO
                    If HistoricoPessoa.FoiAtualizado Then
                        ' Each object is given this class's BDados before _salvar runs.
                        HistoricoPessoa.DefinirBDados(BDados)
                        HistoricoPessoa._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar succeeded. An exception skips it, and
                ' disposing the scope at End Using then rolls back every save made in this call.
                tScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope has been disposed, so the connection is closed after the commit
            ' or rollback.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list version, saves the object whether or not FoiAtualizado is set, still inside
    ''' its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef HistoricoPessoaBO As HistoricoPessoaBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            ' Same close-then-reopen order as the list Salvar, so the single save also runs on a
            ' connection opened inside the scope.
            Using tScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                HistoricoPessoaBO.DefinirBDados(BDados)
                HistoricoPessoaBO._salvar()
                tScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checked against "Alterar" rather than "Incluir". The returned object is bound to BDados, and
    ''' the connection opened for the check is closed by Finally after the return value is built.
    ''' </summary>
    Public Function Novo() As HistoricoPessoaBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New HistoricoPessoaBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns the integer produced by HistoricoPessoa._incluir. No TransactionScope is created
    ''' here, so the insert runs in whatever ambient transaction the caller has, or in none.
    ''' </summary>
    Public Function Incluir(ByRef HistoricoPessoa As HistoricoPessoaBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            HistoricoPessoa.DefinirBDados(BDados)
            ' The connection is still open while _incluir runs; Finally closes it only after the
            ' value is returned.
            Return HistoricoPessoa._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Same shape as Incluir, with the "Alterar" check and no transaction of its own.
    ''' </summary>
    Public Sub Alterar(ByRef HistoricoPessoa As HistoricoPessoaBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            HistoricoPessoa.DefinirBDados(BDados)
            ' Runs with the connection open; Finally closes it afterwards whether _alterar
            ' succeeds or throws.
            HistoricoPessoa._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every object in the list, with no FoiAtualizado filter like the one Salvar applies.
    ''' All deletions share one new transaction, so a failure on any item rolls back the ones
    ''' already deleted in this call.
    ''' </summary>
    Public Sub Excluir(ByRef HistoricoPessoaBO As List(Of HistoricoPessoaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' Closed and reopened inside the scope, in the same order as Salvar.
            BDados.FecharConexao()

            Using tScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each HistoricoPessoa In HistoricoPessoaBO
                    HistoricoPessoa.DefinirBDados(BDados)
                    HistoricoPessoa._excluir()
                Next
                ' Reached only after every _excluir returned without throwing.
                tScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one object in its own new transaction, following the same open, check, close and
    ''' reopen order as the list version.
    ''' </summary>
    Public Sub Excluir(ByRef HistoricoPessoaBO As HistoricoPessoaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using tScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' The object is given this class's BDados before _excluir runs.
                HistoricoPessoaBO.DefinirBDados(BDados)
                HistoricoPessoaBO._excluir()
                tScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario first, so a failure there stops every public
    ''' method before any data work. The method name is then matched against five strings:
    ''' "Consultar", "Incluir", "Alterar", "Excluir" and "Impremir" each return True. Any other
    ''' string, such as "Salvar", throws ErroGenericoException instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        'Verificar se o método é Permitido
        Dim Permitido As Boolean = False
        'Obtem as permissões do usuário logado
        Dim usuarioLogado As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        ' Callers in this class pass only "Consultar", "Incluir", "Alterar" or "Excluir", so every
        ' shown call takes one of the True branches.
        Select Case dsMetodo
            Case "Consultar"
                Permitido = True
            Case "Incluir"
                Permitido = True
            Case "Alterar"
                Permitido = True
            Case "Excluir"
                Permitido = True
            Case "Impremir"
                Permitido = True
            Case Else
                ' The message embeds dsMetodo, so the name passed by the caller appears in the
                ' error text.
                Throw New ErroGenericoException($"O usuário não tem permissão para modulo  : {dsMetodo + " procure o suporte técnico"}")

        End Select
        ' Returns True for any name that reached a Case above.
        Return Permitido
    End Function

End Class
