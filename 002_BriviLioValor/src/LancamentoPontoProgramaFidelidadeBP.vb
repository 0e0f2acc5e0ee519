' Provides business-layer access to loyalty-point entries. It reads rows through a DAL obtained
' from FabricaDeDados and copies each row's columns into LancamentoPontoProgramaFidelidadeBO
' objects. For writes, it hands those objects back to their own _salvar, _incluir, _alterar and
' _excluir methods. Every operation goes through the single BancoDeDados held in _BDados: public
' methods open its connection, run a permission check through _acessoPermitido and close it in a
' Finally block, while the underscore-prefixed methods leave the connection as the caller left it.
' Batch saves and deletes close the connection after the permission check and reopen it inside a
' new TransactionScope, completing the scope only after every item has been processed.
Imports System.Transactions
Imports BriviLio.Valor.Comum

''' <summary>
''' An instance is built for one system module and one user. The user is consulted by every
''' permission check, and the BancoDeDados is passed into each BO created or saved here, so those
''' objects work through the same database object as this class.
''' </summary>
Public Class LancamentoPontoProgramaFidelidadeBP

    ''' <summary>
    ''' Shared by every method and handed to every BO this class builds, saves or deletes. A
    ''' constructor sets it once, and nothing in this class replaces it afterwards.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' The user on whose behalf the lookup in _acessoPermitido is made; it can only be set through
    ''' a constructor.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

#Region " Construtores "

    ''' <summary>
    ''' Always throws, so no instance can exist without a system module; callers must use one of the
    ''' other constructors.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LancamentoPontoProgramaFidelidadeBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a fresh BancoDeDados for the chosen module, passing an empty string as the second
    ''' argument in every branch. Both parameters are ByRef, but neither is reassigned here, so the
    ''' caller's variables are left as they were.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, _
                   ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' Each listed module maps to a BancoDeDados for that same module. A module value with no
        ' matching Case leaves _BDados as Nothing, and the first method that calls AbrirConexao
        ' through BDados then fails with a NullReferenceException.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Frotas
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Frotas, "")
            Case Enumerador.ModuloSistema.Clientes
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Clientes, "")
            Case Enumerador.ModuloSistema.Compras
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Compras, "")
            Case Enumerador.ModuloSistema.Estoque
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Estoque, "")
            Case Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.Pdv
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Pdv, "")
            Case Enumerador.ModuloSistema.PerfilAcesso
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.PerfilAcesso, "")
            Case Enumerador.ModuloSistema.Faturamento
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Faturamento, "")
            Case Enumerador.ModuloSistema.Hotel
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Hotel, "")
            Case Enumerador.ModuloSistema.NFSE
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFSE, "")
            Case Enumerador.ModuloSistema.ProgramaFidelidade
                Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ProgramaFidelidade, "")
        End Select
        ' The user is stored whichever branch ran, including when no branch matched.
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses an existing BancoDeDados instead of creating one. Code in the same assembly can
    ''' therefore run this class's connection-agnostic methods on a database object it has already
    ''' opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#End Region 'Construtores

#Region " Properties "

    ''' <summary>
    ''' Every method reaches the database object through this property rather than the field; both
    ''' return the same instance.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

#End Region 'Properties

#Region " Eventos "

    Public Event AndamentoLancamentoPontoProgramaFidelidade(ByVal DsAndamento As String)

#End Region 'Eventos

#Region " Metodos Públicos"

    ''' <summary>
    ''' Runs a filtered search and returns one BO per row, in the order the DAL's reader yields
    ''' them. When nothing matches, the result is an empty list, never Nothing. Omitted filters
    ''' reach the DAL as 0, an empty string or the Date type's default value, unchanged; how each
    ''' default is treated is decided inside DAL._consultar.
    ''' </summary>
    Public Function Consultar _
    (Optional ByVal CdAbastecimento As Integer = 0, _
     Optional ByVal CdFuncionario As Integer = 0, _
     Optional ByVal CdClienteFidelidade As Integer = 0, _
     Optional ByVal CdPessoaUsuaria As Integer = 0, _
     Optional ByVal CdTipoNF As Byte = 0, _
     Optional ByVal DsLancamentoPontoProgramaFidelidade As String = "", _
     Optional ByVal CdVeiculo As String = "", _
     Optional ByVal DtEmissaoInicial As Date = Nothing, _
     Optional ByVal DtEmissaoFinal As Date = Nothing, _
     Optional ByVal HrLancamentoInicial As Date = Nothing, _
     Optional ByVal HrLancamentoFinal As Date = Nothing, _
     Optional ByVal NoCupomFiscal As Integer = 0, _
     Optional ByVal NoImpressora As Byte = 0, _
     Optional ByVal NoLancamentoPontoProgramaFidelidade As Integer = 0, _
     Optional ByVal NoModoIdentificacao As Integer = 0, _
     Optional ByVal NoNota As Integer = 0, _
     Optional ByVal NoOperacao As Integer = 0, _
     Optional ByVal NoResgateProgramaFidelidade As Integer = 0) As List(Of LancamentoPontoProgramaFidelidadeBO)

        ' The DAL is fetched from the factory on each call; this class keeps no DAL field between
        ' calls.
        Dim DAL As ILancamentoPontoProgramaFidelidadeDAL = FabricaDeDados.FabricarLancamentoPontoProgramaFidelidadeDAL

        ' Starts as Nothing so the Finally block can tell whether a reader was ever created. For
        ' example, if the permission check throws, the reader never exists.
        Dim DR As Common.DbDataReader = Nothing
        Dim Lista As New List(Of LancamentoPontoProgramaFidelidadeBO)

        Try

            ' Opened before the permission check, which passes this same BDados to the user
            ' lookup, and kept open while the reader is consumed.
            Me.BDados.AbrirConexao()

            ' A False result stops the query before the DAL is ever called.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' All eighteen filters are passed by position, so their order here must match the
            ' DAL's parameter order exactly. Swapping two Integer filters would still compile but
            ' would filter on the wrong columns.
            DR = DAL._consultar(Me.BDados, CdAbastecimento, CdFuncionario, CdClienteFidelidade, CdPessoaUsuaria, _
                                CdTipoNF, DsLancamentoPontoProgramaFidelidade, CdVeiculo, DtEmissaoInicial, _
                                DtEmissaoFinal, HrLancamentoInicial, HrLancamentoFinal, NoCupomFiscal, _
                                NoImpressora, NoLancamentoPontoProgramaFidelidade, NoModoIdentificacao, _
                                NoNota, NoOperacao, NoResgateProgramaFidelidade)

            ' Each Read advances one row. The loop ends when the reader is exhausted, producing
            ' exactly one BO per row.
            Do While DR.Read
                ' Each BO receives this BDados, so a later save or delete on that object runs
                ' through the same database object.
                Dim BO As New LancamentoPontoProgramaFidelidadeBO(Me.BDados)

                With BO
                    ' Each column is tested against DBNull.Value before assignment. A NULL becomes
                    ' 0 for numeric codes and quantities, String.Empty for text, and Nothing for
                    ' dates and the synchronisation flag. The reader returns Object, and
                    ' assignment relies on implicit conversion, so a column whose value cannot
                    ' convert to the property's type throws InvalidCastException.
                    If Not DR("Cd_Abastecimento") Is System.DBNull.Value Then
                        .CdAbastecimento = DR("Cd_Abastecimento")
                    Else
                        .CdAbastecimento = 0
                    End If

                    If Not DR("Cd_Funcionario") Is System.DBNull.Value Then
                        .CdFuncionario = DR("Cd_Funcionario")
                    Else
                        .CdFuncionario = 0
                    End If

                    If Not DR("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = DR("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not DR("Cd_TipoNF") Is System.DBNull.Value Then
                        .CdTipoNF = DR("Cd_TipoNF")
                    Else
                        .CdTipoNF = 0
                    End If

                    ' Cd_ContaFidelidade has no matching filter parameter in this method, yet it
                    ' is read for every row.
                    If Not DR("Cd_ContaFidelidade") Is System.DBNull.Value Then
                        .CdContaFidelidade = DR("Cd_ContaFidelidade")
                    Else
                        .CdContaFidelidade = 0
                    End If

                    If Not DR("Ds_LancamentoPontoProgramaFidelidade") Is System.DBNull.Value Then
                        .DsLancamentoPontoProgramaFidelidade = DR("Ds_LancamentoPontoProgramaFidelidade")
                    Else
                        .DsLancamentoPontoProgramaFidelidade = String.Empty
                    End If

                    If Not DR("Cd_Veiculo") Is System.DBNull.Value Then
                        .CdVeiculo = DR("Cd_Veiculo")
                    Else
                        .CdVeiculo = String.Empty
                    End If

                    ' A NULL emission date leaves DtEmissao at the Date default. That is the same
                    ' value an omitted date filter carries, so a missing date and the default
                    ' cannot be told apart on the BO.
                    If Not DR("Dt_Emissao") Is System.DBNull.Value Then
                        .DtEmissao = DR("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If

                    If Not DR("Hr_Lancamento") Is System.DBNull.Value Then
                        .HrLancamento = DR("Hr_Lancamento")
                    Else
                        .HrLancamento = Nothing
                    End If

                    ' A NULL flag is mapped to Nothing, which becomes the default value of
                    ' whatever type IcSincronizado has.
                    If Not DR("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not DR("No_CupomFiscal") Is System.DBNull.Value Then
                        .NoCupomFiscal = DR("No_CupomFiscal")
                    Else
                        .NoCupomFiscal = 0
                    End If

                    If Not DR("No_Impressora") Is System.DBNull.Value Then
                        .NoImpressora = DR("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If

                    If Not DR("No_LancamentoPontoProgramaFidelidade") Is System.DBNull.Value Then
                        .NoLancamentoPontoProgramaFidelidade = DR("No_LancamentoPontoProgramaFidelidade")
                    Else
                        .NoLancamentoPontoProgramaFidelidade = 0
                    End If

                    If Not DR("No_ModoIdentificacao") Is System.DBNull.Value Then
                        .NoModoIdentificacao = DR("No_ModoIdentificacao")
                    Else
                        .NoModoIdentificacao = 0
                    End If

                    If Not DR("No_Nota") Is System.DBNull.Value Then
                        .NoNota = DR("No_Nota")
                    Else
                        .NoNota = 0
                    End If

                    If Not DR("No_Operacao") Is System.DBNull.Value Then
                        .NoOperacao = DR("No_Operacao")
                    Else
                        .NoOperacao = 0
                    End If

                    If Not DR("No_ResgateProgramaFidelidade") Is System.DBNull.Value Then
                        .NoResgateProgramaFidelidade = DR("No_ResgateProgramaFidelidade")
                    Else
                        .NoResgateProgramaFidelidade = 0
                    End If

                    ' Worked case: a row with Qt_Ponto 150 and Qt_Saldo NULL yields QtPonto 150
                    ' and QtSaldo 0. A stored zero balance and a missing one therefore look
                    ' identical on the BO.
                    If Not DR("Qt_Ponto") Is System.DBNull.Value Then
                        .QtPonto = DR("Qt_Ponto")
                    Else
                        .QtPonto = 0
                    End If

                    If Not DR("Qt_Saldo") Is System.DBNull.Value Then
                        .QtSaldo = DR("Qt_Saldo")
                    Else
                        .QtSaldo = 0
                    End If

                    If Not DR("Vl_Compra") Is System.DBNull.Value Then
                        .VlCompra = DR("Vl_Compra")
                    Else
                        .VlCompra = 0
                    End If

                    ' Descriptive text columns are read alongside their numeric codes. The reader
                    ' returned by the DAL must carry every column named in this block, because
                    ' asking a DbDataReader for a column name it lacks throws
                    ' IndexOutOfRangeException.
                    If Not DR("Ds_ModoIdentificacao") Is System.DBNull.Value Then
                        .DsModoIdentificacao = DR("Ds_ModoIdentificacao")
                    Else
                        .DsModoIdentificacao = String.Empty
                    End If

                    If Not DR("Ds_Operacao") Is System.DBNull.Value Then
                        .DsOperacao = DR("Ds_Operacao")
                    Else
                        .DsOperacao = String.Empty
                    End If

                    If Not DR("Cd_ClienteFidelidade") Is System.DBNull.Value Then
                        .CdClienteFidelidade = DR("Cd_ClienteFidelidade")
                    Else
                        .CdClienteFidelidade = 0
                    End If

                    If Not DR("Nm_ClienteFidelidade") Is System.DBNull.Value Then
                        .NmClienteFidelidade = DR("Nm_ClienteFidelidade")
                    Else
                        .NmClienteFidelidade = String.Empty
                    End If

                    If Not DR("Nm_Funcionario") Is System.DBNull.Value Then
                        .NmFuncionario = DR("Nm_Funcionario")
                    Else
                        .NmFuncionario = String.Empty
                    End If

                    If Not DR("Cd_Veiculo") Is System.DBNull.Value Then
                        .CdVeiculo = DR("Cd_Veiculo")
                    Else
                        .CdVeiculo = String.Empty
                    End If

                    ' No_CheckSum is copied like any other number; nothing in this class computes
                    ' or compares it.
                    If Not DR("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = DR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' The BO is added only after all of its columns are mapped. A conversion failure
                ' part-way through a row sends control to the Catch, and no list is returned.
                Lista.Add(BO)
            Loop

        Catch ex As Exception
            ' Any failure, including a refused permission or a bad column, propagates to the
            ' caller with no partial result.
            Throw ex
        Finally
            ' Runs on every path: the connection is closed, and the reader is closed only if it
            ' was created.
            Me.BDados.FecharConexao()
            If Not DR Is Nothing Then
                DR.Close()
            End If
        End Try
        Return Lista
    End Function

    ''' <summary>
    ''' Fetches one entry by its number and maps it with the same NULL rules as Consultar. Returns
    ''' Nothing when no row is found.
    ''' </summary>
    Public Function Obter(ByRef NoLancamentoPontoProgramaFidelidade As Integer) As LancamentoPontoProgramaFidelidadeBO

        ' For an Integer, comparing with Nothing means comparing with 0. Obter(0) therefore throws
        ' before any connection is opened, while negative numbers pass on to the DAL.
        If NoLancamentoPontoProgramaFidelidade = Nothing Then
            Throw New Exception("Erro na consulta da LancamentoPontoProgramaFidelidade, não foi informado o código para pesquisa")
        End If

        Dim DAL As ILancamentoPontoProgramaFidelidadeDAL = FabricaDeDados.FabricarLancamentoPontoProgramaFidelidadeDAL

        Dim DR As Common.DbDataReader
        Dim BO As LancamentoPontoProgramaFidelidadeBO = Nothing

        Try

            ' Opened before the permission check for the same reason as in Consultar.
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The key lookup itself is done inside DAL._obter; this method only maps the first row
            ' it yields.
            DR = DAL._obter(Me.BDados, NoLancamentoPontoProgramaFidelidade)

            ' An If rather than a loop: only the first row is read, and any further rows the
            ' reader holds are ignored.
            If DR.Read Then
                BO = New LancamentoPontoProgramaFidelidadeBO(Me.BDados)

                With BO
                    If Not DR("Cd_Abastecimento") Is System.DBNull.Value Then
                        .CdAbastecimento = DR("Cd_Abastecimento")
                    Else
                        .CdAbastecimento = 0
                    End If

                    If Not DR("Cd_Funcionario") Is System.DBNull.Value Then
                        .CdFuncionario = DR("Cd_Funcionario")
                    Else
                        .CdFuncionario = 0
                    End If

                    If Not DR("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = DR("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not DR("Cd_TipoNF") Is System.DBNull.Value Then
                        .CdTipoNF = DR("Cd_TipoNF")
                    Else
                        .CdTipoNF = 0
                    End If

                    If Not DR("Cd_ContaFidelidade") Is System.DBNull.Value Then
                        .CdContaFidelidade = DR("Cd_ContaFidelidade")
                    Else
                        .CdContaFidelidade = 0
                    End If

                    If Not DR("Ds_LancamentoPontoProgramaFidelidade") Is System.DBNull.Value Then
                        .DsLancamentoPontoProgramaFidelidade = DR("Ds_LancamentoPontoProgramaFidelidade")
                    Else
                        .DsLancamentoPontoProgramaFidelidade = String.Empty
                    End If

                    If Not DR("Dt_Emissao") Is System.DBNull.Value Then
                        .DtEmissao = DR("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If

                    If Not DR("Hr_Lancamento") Is System.DBNull.Value Then
                        .HrLancamento = DR("Hr_Lancamento")
                    Else
                        .HrLancamento = Nothing
                    End If

                    ' As in Consultar, a NULL flag becomes the default value of the property's
                    ' type.
                    If Not DR("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not DR("No_CupomFiscal") Is System.DBNull.Value Then
                        .NoCupomFiscal = DR("No_CupomFiscal")
                    Else
                        .NoCupomFiscal = 0
                    End If

                    If Not DR("No_Impressora") Is System.DBNull.Value Then
                        .NoImpressora = DR("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If

                    If Not DR("No_LancamentoPontoProgramaFidelidade") Is System.DBNull.Value Then
                        .NoLancamentoPontoProgramaFidelidade = DR("No_LancamentoPontoProgramaFidelidade")
                    Else
                        .NoLancamentoPontoProgramaFidelidade = 0
                    End If

                    If Not DR("No_ModoIdentificacao") Is System.DBNull.Value Then
                        .NoModoIdentificacao = DR("No_ModoIdentificacao")
                    Else
                        .NoModoIdentificacao = 0
                    End If

                    If Not DR("No_Nota") Is System.DBNull.Value Then
                        .NoNota = DR("No_Nota")
                    Else
                        .NoNota = 0
                    End If

                    If Not DR("No_Operacao") Is System.DBNull.Value Then
                        .NoOperacao = DR("No_Operacao")
                    Else
                        .NoOperacao = 0
                    End If

                    If Not DR("No_ResgateProgramaFidelidade") Is System.DBNull.Value Then
                        .NoResgateProgramaFidelidade = DR("No_ResgateProgramaFidelidade")
                    Else
                        .NoResgateProgramaFidelidade = 0
                    End If

                    If Not DR("Qt_Ponto") Is System.DBNull.Value Then
                        .QtPonto = DR("Qt_Ponto")
                    Else
                        .QtPonto = 0
                    End If

                    If Not DR("Qt_Saldo") Is System.DBNull.Value Then
                        .QtSaldo = DR("Qt_Saldo")
                    Else
                        .QtSaldo = 0
                    End If

                    If Not DR("Vl_Compra") Is System.DBNull.Value Then
                        .VlCompra = DR("Vl_Compra")
                    Else
                        .VlCompra = 0
                    End If

                    If Not DR("Ds_ModoIdentificacao") Is System.DBNull.Value Then
                        .DsModoIdentificacao = DR("Ds_ModoIdentificacao")
                    Else
                        .DsModoIdentificacao = String.Empty
                    End If

                    If Not DR("Ds_Operacao") Is System.DBNull.Value Then
                        .DsOperacao = DR("Ds_Operacao")
                    Else
                        .DsOperacao = String.Empty
                    End If

                    If Not DR("Cd_ClienteFidelidade") Is System.DBNull.Value Then
                        .CdClienteFidelidade = DR("Cd_ClienteFidelidade")
                    Else
                        .CdClienteFidelidade = 0
                    End If

                    If Not DR("Nm_ClienteFidelidade") Is System.DBNull.Value Then
                        .NmClienteFidelidade = DR("Nm_ClienteFidelidade")
                    Else
                        .NmClienteFidelidade = String.Empty
                    End If

                    If Not DR("Nm_Funcionario") Is System.DBNull.Value Then
                        .NmFuncionario = DR("Nm_Funcionario")
                    Else
                        .NmFuncionario = String.Empty
                    End If

                    If Not DR("Cd_Veiculo") Is System.DBNull.Value Then
                        .CdVeiculo = DR("Cd_Veiculo")
                    Else
                        .CdVeiculo = String.Empty
                    End If

                    If Not DR("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = DR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection and then the reader, whether or not a row was found.
            Me.BDados.FecharConexao()
            If Not DR Is Nothing Then
                DR.Close()
            End If
        End Try
        ' Nothing here means no row matched; callers must check before using the result.
        Return BO
    End Function

    ''' <summary>
    ''' Performs the same search, permission check and mapping as Consultar, but never opens or
    ''' closes the connection. It must therefore be called while BDados already has an open
    ''' connection, and the caller remains responsible for closing it.
    ''' </summary>
    Friend Function _consultar _
    (Optional ByVal CdAbastecimento As Integer = 0, _
     Optional ByVal CdFuncionario As Integer = 0, _
     Optional ByVal CdClienteFidelidade As Integer = 0, _
     Optional ByVal CdPessoaUsuaria As Integer = 0, _
     Optional ByVal CdTipoNF As Byte = 0, _
     Optional ByVal DsLancamentoPontoProgramaFidelidade As String = "", _
     Optional ByVal CdVeiculo As String = "", _
     Optional ByVal DtEmissaoInicial As Date = Nothing, _
     Optional ByVal DtEmissaoFinal As Date = Nothing, _
     Optional ByVal HrLancamentoInicial As Date = Nothing, _
     Optional ByVal HrLancamentoFinal As Date = Nothing, _
     Optional ByVal NoCupomFiscal As Integer = 0, _
     Optional ByVal NoImpressora As Byte = 0, _
     Optional ByVal NoLancamentoPontoProgramaFidelidade As Integer = 0, _
     Optional ByVal NoModoIdentificacao As Integer = 0, _
     Optional ByVal NoNota As Integer = 0, _
     Optional ByVal NoOperacao As Integer = 0, _
     Optional ByVal NoResgateProgramaFidelidade As Integer = 0) As List(Of LancamentoPontoProgramaFidelidadeBO)

        Dim DAL As ILancamentoPontoProgramaFidelidadeDAL = FabricaDeDados.FabricarLancamentoPontoProgramaFidelidadeDAL

        Dim DR As Common.DbDataReader = Nothing
        Dim Lista As New List(Of LancamentoPontoProgramaFidelidadeBO)

        Try

            ' There is no AbrirConexao before this check; the caller owns the connection state,
            ' including for the user lookup inside _acessoPermitido.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Same positional order of the eighteen filters as in Consultar; a change to either
            ' call must be mirrored in the other.
            DR = DAL._consultar(Me.BDados, CdAbastecimento, CdFuncionario, CdClienteFidelidade, CdPessoaUsuaria, _
                                CdTipoNF, DsLancamentoPontoProgramaFidelidade, CdVeiculo, DtEmissaoInicial, _
                                DtEmissaoFinal, HrLancamentoInicial, HrLancamentoFinal, NoCupomFiscal, _
                                NoImpressora, NoLancamentoPontoProgramaFidelidade, NoModoIdentificacao, _
                                NoNota, NoOperacao, NoResgateProgramaFidelidade)

            Do While DR.Read
                Dim BO As New LancamentoPontoProgramaFidelidadeBO(Me.BDados)

                With BO
                    If Not DR("Cd_Abastecimento") Is System.DBNull.Value Then
                        .CdAbastecimento = DR("Cd_Abastecimento")
                    Else
                        .CdAbastecimento = 0
                    End If

                    If Not DR("Cd_Funcionario") Is System.DBNull.Value Then
                        .CdFuncionario = DR("Cd_Funcionario")
                    Else
                        .CdFuncionario = 0
                    End If

                    If Not DR("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = DR("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not DR("Cd_TipoNF") Is System.DBNull.Value Then
                        .CdTipoNF = DR("Cd_TipoNF")
                    Else
                        .CdTipoNF = 0
                    End If

                    If Not DR("Cd_ContaFidelidade") Is System.DBNull.Value Then
                        .CdContaFidelidade = DR("Cd_ContaFidelidade")
                    Else
                        .CdContaFidelidade = 0
                    End If

                    If Not DR("Ds_LancamentoPontoProgramaFidelidade") Is System.DBNull.Value Then
                        .DsLancamentoPontoProgramaFidelidade = DR("Ds_LancamentoPontoProgramaFidelidade")
                    Else
                        .DsLancamentoPontoProgramaFidelidade = String.Empty
                    End If

                    If Not DR("Dt_Emissao") Is System.DBNull.Value Then
                        .DtEmissao = DR("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If

                    If Not DR("Hr_Lancamento") Is System.DBNull.Value Then
                        .HrLancamento = DR("Hr_Lancamento")
                    Else
                        .HrLancamento = Nothing
                    End If

                    If Not DR("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not DR("No_CupomFiscal") Is System.DBNull.Value Then
                        .NoCupomFiscal = DR("No_CupomFiscal")
                    Else
                        .NoCupomFiscal = 0
                    End If

                    If Not DR("No_Impressora") Is System.DBNull.Value Then
                        .NoImpressora = DR("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If

                    If Not DR("No_LancamentoPontoProgramaFidelidade") Is System.DBNull.Value Then
                        .NoLancamentoPontoProgramaFidelidade = DR("No_LancamentoPontoProgramaFidelidade")
                    Else
                        .NoLancamentoPontoProgramaFidelidade = 0
                    End If

                    If Not DR("No_ModoIdentificacao") Is System.DBNull.Value Then
                        .NoModoIdentificacao = DR("No_ModoIdentificacao")
                    Else
                        .NoModoIdentificacao = 0
                    End If

                    If Not DR("No_Nota") Is System.DBNull.Value Then
                        .NoNota = DR("No_Nota")
                    Else
                        .NoNota = 0
                    End If

                    If Not DR("No_Operacao") Is System.DBNull.Value Then
                        .NoOperacao = DR("No_Operacao")
                    Else
                        .NoOperacao = 0
                    End If

                    If Not DR("No_ResgateProgramaFidelidade") Is System.DBNull.Value Then
                        .NoResgateProgramaFidelidade = DR("No_ResgateProgramaFidelidade")
                    Else
                        .NoResgateProgramaFidelidade = 0
                    End If

                    If Not DR("Qt_Ponto") Is System.DBNull.Value Then
                        .QtPonto = DR("Qt_Ponto")
                    Else
                        .QtPonto = 0
                    End If

                    If Not DR("Qt_Saldo") Is System.DBNull.Value Then
                        .QtSaldo = DR("Qt_Saldo")
                    Else
                        .QtSaldo = 0
                    End If

                    If Not DR("Vl_Compra") Is System.DBNull.Value Then
                        .VlCompra = DR("Vl_Compra")
                    Else
                        .VlCompra = 0
                    End If

                    If Not DR("Ds_ModoIdentificacao") Is System.DBNull.Value Then
                        .DsModoIdentificacao = DR("Ds_ModoIdentificacao")
                    Else
                        .DsModoIdentificacao = String.Empty
                    End If

                    If Not DR("Ds_Operacao") Is System.DBNull.Value Then
                        .DsOperacao = DR("Ds_Operacao")
                    Else
                        .DsOperacao = String.Empty
                    End If

                    If Not DR("Cd_ClienteFidelidade") Is System.DBNull.Value Then
                        .CdClienteFidelidade = DR("Cd_ClienteFidelidade")
                    Else
                        .CdClienteFidelidade = 0
                    End If

                    If Not DR("Nm_ClienteFidelidade") Is System.DBNull.Value Then
                        .NmClienteFidelidade = DR("Nm_ClienteFidelidade")
                    Else
                        .NmClienteFidelidade = String.Empty
                    End If

                    If Not DR("Nm_Funcionario") Is System.DBNull.Value Then
                        .NmFuncionario = DR("Nm_Funcionario")
                    Else
                        .NmFuncionario = String.Empty
                    End If

                    If Not DR("Cd_Veiculo") Is System.DBNull.Value Then
                        .CdVeiculo = DR("Cd_Veiculo")
                    Else
                        .CdVeiculo = String.Empty
                    End If

                    If Not DR("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = DR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' As in Consultar, a row is added only after every column converted successfully.
                Lista.Add(BO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection is left open for the code that opened
            ' it.
            If Not DR Is Nothing Then
                DR.Close()
            End If
        End Try
        Return Lista
    End Function

    ''' <summary>
    ''' Connection-agnostic counterpart of Obter, with the same zero check, permission check and
    ''' first-row mapping. The connection is left as the caller left it.
    ''' </summary>
    Friend Function _obter(ByRef NoLancamentoPontoProgramaFidelidade As Integer) As LancamentoPontoProgramaFidelidadeBO

        ' As in Obter, a value of 0 counts as not informed and throws before the DAL is reached.
        If NoLancamentoPontoProgramaFidelidade = Nothing Then
            Throw New Exception("Erro na consulta da LancamentoPontoProgramaFidelidade, não foi informado o código para pesquisa")
        End If

        Dim DAL As ILancamentoPontoProgramaFidelidadeDAL = FabricaDeDados.FabricarLancamentoPontoProgramaFidelidadeDAL

        Dim DR As Common.DbDataReader
        Dim BO As LancamentoPontoProgramaFidelidadeBO = Nothing

        Try

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DR = DAL._obter(Me.BDados, NoLancamentoPontoProgramaFidelidade)

            ' Only the first row is mapped; if none exists, the method returns Nothing.
            If DR.Read Then
                BO = New LancamentoPontoProgramaFidelidadeBO(Me.BDados)

                With BO
                    If Not DR("Cd_Abastecimento") Is System.DBNull.Value Then
                        .CdAbastecimento = DR("Cd_Abastecimento")
                    Else
                        .CdAbastecimento = 0
                    End If

                    If Not DR("Cd_Funcionario") Is System.DBNull.Value Then
                        .CdFuncionario = DR("Cd_Funcionario")
                    Else
                        .CdFuncionario = 0
                    End If

                    If Not DR("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = DR("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not DR("Cd_TipoNF") Is System.DBNull.Value Then
                        .CdTipoNF = DR("Cd_TipoNF")
                    Else
                        .CdTipoNF = 0
                    End If

                    If Not DR("Cd_ContaFidelidade") Is System.DBNull.Value Then
                        .CdContaFidelidade = DR("Cd_ContaFidelidade")
                    Else
                        .CdContaFidelidade = 0
                    End If

                    If Not DR("Ds_LancamentoPontoProgramaFidelidade") Is System.DBNull.Value Then
                        .DsLancamentoPontoProgramaFidelidade = DR("Ds_LancamentoPontoProgramaFidelidade")
                    Else
                        .DsLancamentoPontoProgramaFidelidade = String.Empty
                    End If

                    If Not DR("Dt_Emissao") Is System.DBNull.Value Then
                        .DtEmissao = DR("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If

                    If Not DR("Hr_Lancamento") Is System.DBNull.Value Then
                        .HrLancamento = DR("Hr_Lancamento")
                    Else
                        .HrLancamento = Nothing
                    End If

                    If Not DR("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not DR("No_CupomFiscal") Is System.DBNull.Value Then
                        .NoCupomFiscal = DR("No_CupomFiscal")
                    Else
                        .NoCupomFiscal = 0
                    End If

                    If Not DR("No_Impressora") Is System.DBNull.Value Then
                        .NoImpressora = DR("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If

                    If Not DR("No_LancamentoPontoProgramaFidelidade") Is System.DBNull.Value Then
                        .NoLancamentoPontoProgramaFidelidade = DR("No_LancamentoPontoProgramaFidelidade")
                    Else
                        .NoLancamentoPontoProgramaFidelidade = 0
                    End If

                    If Not DR("No_ModoIdentificacao") Is System.DBNull.Value Then
                        .NoModoIdentificacao = DR("No_ModoIdentificacao")
                    Else
                        .NoModoIdentificacao = 0
                    End If

                    If Not DR("No_Nota") Is System.DBNull.Value Then
                        .NoNota = DR("No_Nota")
                    Else
                        .NoNota = 0
                    End If

                    If Not DR("No_Operacao") Is System.DBNull.Value Then
                        .NoOperacao = DR("No_Operacao")
                    Else
                        .NoOperacao = 0
                    End If

                    If Not DR("No_ResgateProgramaFidelidade") Is System.DBNull.Value Then
                        .NoResgateProgramaFidelidade = DR("No_ResgateProgramaFidelidade")
                    Else
                        .NoResgateProgramaFidelidade = 0
                    End If

                    If Not DR("Qt_Ponto") Is System.DBNull.Value Then
                        .QtPonto = DR("Qt_Ponto")
                    Else
                        .QtPonto = 0
                    End If

                    If Not DR("Qt_Saldo") Is System.DBNull.Value Then
                        .QtSaldo = DR("Qt_Saldo")
                    Else
                        .QtSaldo = 0
                    End If

                    If Not DR("Vl_Compra") Is System.DBNull.Value Then
                        .VlCompra = DR("Vl_Compra")
                    Else
                        .VlCompra = 0
                    End If

                    If Not DR("Ds_ModoIdentificacao") Is System.DBNull.Value Then
                        .DsModoIdentificacao = DR("Ds_ModoIdentificacao")
                    Else
                        .DsModoIdentificacao = String.Empty
                    End If

                    If Not DR("Ds_Operacao") Is System.DBNull.Value Then
                        .DsOperacao = DR("Ds_Operacao")
                    Else
                        .DsOperacao = String.Empty
                    End If

                    If Not DR("Cd_ClienteFidelidade") Is System.DBNull.Value Then
                        .CdClienteFidelidade = DR("Cd_ClienteFidelidade")
                    Else
                        .CdClienteFidelidade = 0
                    End If

                    If Not DR("Nm_ClienteFidelidade") Is System.DBNull.Value Then
                        .NmClienteFidelidade = DR("Nm_ClienteFidelidade")
                    Else
                        .NmClienteFidelidade = String.Empty
                    End If

                    If Not DR("Nm_Funcionario") Is System.DBNull.Value Then
                        .NmFuncionario = DR("Nm_Funcionario")
                    Else
                        .NmFuncionario = String.Empty
                    End If

                    If Not DR("Cd_Veiculo") Is System.DBNull.Value Then
                        .CdVeiculo = DR("Cd_Veiculo")
                    Else
                        .CdVeiculo = String.Empty
                    End If

                    If Not DR("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = DR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is released; the caller's open connection is untouched.
            If Not DR Is Nothing Then
                DR.Close()
            End If
        End Try
        Return BO
    End Function


    ''' <summary>
    ''' Saves every BO in the list whose FoiAtualizado is True, all within one new transaction.
    ''' Either all of them commit or, if any _salvar throws, none do. With three objects where only
    ''' the second is flagged, exactly one _salvar call runs; an empty list still opens and
    ''' completes an empty transaction.
    ''' </summary>
    Public Sub Salvar(ByRef LancamentoPontoProgramaFidelidadeBO As List(Of LancamentoPontoProgramaFidelidadeBO))

        Try

            ' Opened only long enough for the permission check.
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed before the TransactionScope is created, so the next open happens while the
            ' new ambient transaction is current.
            Me.BDados.FecharConexao()

            ' RequiresNew starts a fresh transaction even if the caller is already inside one.
            ' This batch therefore commits or rolls back independently of any outer scope.
            Using TransScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each LancamentoPontoProgramaFidelidade As LancamentoPontoProgramaFidelidadeBO In LancamentoPontoProgramaFidelidadeBO
                    ' Items not flagged as updated are skipped entirely and are not rebound to
                    ' this BDados.
                    If LancamentoPontoProgramaFidelidade.FoiAtualizado Then
                        ' The BO is rebound to this class's BDados before saving, replacing the
                        ' database object it was created with. It then writes through the
                        ' connection opened inside the scope.
                        LancamentoPontoProgramaFidelidade.DefinirBDados(Me.BDados)
                        LancamentoPontoProgramaFidelidade._salvar()
                    End If
                Next
                ' Reached only after every flagged item has saved. An exception skips this line,
                ' and disposing the scope at End Using then rolls back every save made in the
                ' batch.
                TransScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope is disposed and closes the connection reopened inside it; if
            ' the permission check threw, it closes the first connection instead.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object form of the batch save. The BO is saved unconditionally, without consulting
    ''' FoiAtualizado, inside its own RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef LancamentoPontoProgramaFidelidadeBO As LancamentoPontoProgramaFidelidadeBO)

        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Same close-then-reopen sequence as the batch form, so the write happens on a
            ' connection opened inside the new scope.
            Me.BDados.FecharConexao()

            Using TransScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Rebinding makes the BO write through this class's database object rather than
                ' the one it was created with.
                LancamentoPontoProgramaFidelidadeBO.DefinirBDados(Me.BDados)

                LancamentoPontoProgramaFidelidadeBO._salvar()

                ' Without this call, End Using would roll back the save even though _salvar
                ' returned normally.
                TransScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the "Alterar" permission, not "Incluir", and returns an unsaved BO bound to this
    ''' BDados. Nothing is written to the database.
    ''' </summary>
    Public Function Novo() As LancamentoPontoProgramaFidelidadeBO
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The Finally block still runs after this Return, so the BO is handed back with the
            ' connection already closed. Incluir and Salvar reopen it when the object is later
            ' written.
            Return New LancamentoPontoProgramaFidelidadeBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one BO without a TransactionScope and returns the Integer produced by its _incluir.
    ''' The connection opened for the permission check stays open through the insert.
    ''' </summary>
    Public Function Incluir(ByRef LancamentoPontoProgramaFidelidade As LancamentoPontoProgramaFidelidadeBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' The BO is rebound to this BDados so the insert runs on the connection just opened.
            LancamentoPontoProgramaFidelidade.DefinirBDados(Me.BDados)
            Return LancamentoPontoProgramaFidelidade._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after _incluir returns, whether it succeeded or threw.
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one BO directly, without a transaction and without checking FoiAtualizado, unlike
    ''' the batch Salvar.
    ''' </summary>
    Public Sub Alterar(ByRef LancamentoPontoProgramaFidelidade As LancamentoPontoProgramaFidelidadeBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Rebinding ties the update to the connection opened above, which Finally then closes.
            LancamentoPontoProgramaFidelidade.DefinirBDados(Me.BDados)
            LancamentoPontoProgramaFidelidade._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every BO in the list inside one new transaction. Unlike the batch Salvar, there is
    ''' no FoiAtualizado filter, so every item is deleted. If the third of five deletions throws,
    ''' Complete is never reached, and the first two are rolled back when the scope is disposed.
    ''' </summary>
    Public Sub Excluir(ByRef LancamentoPontoProgramaFidelidadeBO As List(Of LancamentoPontoProgramaFidelidadeBO), _
                       Optional ByVal IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed before the scope is created, matching the sequence in Salvar, so the reopen
            ' below happens inside the new transaction.
            Me.BDados.FecharConexao()

            Using TransScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each LancamentoPontoProgramaFidelidade As LancamentoPontoProgramaFidelidadeBO In LancamentoPontoProgramaFidelidadeBO
                    ' Each item is rebound to this BDados before its own _excluir runs.
                    LancamentoPontoProgramaFidelidade.DefinirBDados(Me.BDados)
                    LancamentoPontoProgramaFidelidade._excluir()
                Next
                ' Reached only when every deletion in the list succeeded; otherwise the whole
                ' batch is rolled back on dispose.
                TransScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one BO inside its own RequiresNew transaction, with the same close-then-reopen
    ''' sequence as the batch form.
    ''' </summary>
    Public Sub Excluir(ByRef LancamentoPontoProgramaFidelidadeBO As LancamentoPontoProgramaFidelidadeBO, _
                       Optional ByVal IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using TransScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                LancamentoPontoProgramaFidelidadeBO.DefinirBDados(Me.BDados)
                LancamentoPontoProgramaFidelidadeBO._excluir()

                ' Commits the single deletion; an exception from _excluir skips this line and
                ' rolls it back.
                TransScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region 'Metodos

#Region " Metodos Private "

    ''' <summary>
    ''' Maps an operation name to a permission result. The names "Consultar", "Incluir", "Alterar",
    ''' "Excluir" and "Imprimir" each yield True, and any other string throws ErroGenericoException.
    ''' Callers in this class pass only the first four.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim AcessoPermitido As Boolean = False

        ' The user is looked up with this instance's user and BDados before the name is examined.
        ' The lookup therefore runs, and can fail, even for a name that is then rejected, and it
        ' uses whatever connection state the caller set up.
        Dim BOUsuario As BriviLio.Valor.UsuarioBO = BriviLio.Valor.Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                AcessoPermitido = True
            Case "Incluir"
                AcessoPermitido = True
            Case "Alterar"
                AcessoPermitido = True
            Case "Excluir"
                AcessoPermitido = True
            Case "Imprimir"
                AcessoPermitido = True
            Case Else
                ' For "Exportar", the placeholder receives "Exportar procure o suporte técnico",
                ' so the operation name and the support hint appear together after the colon.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return AcessoPermitido
    End Function

#End Region 'Metodos Private

#Region " Metodos Friend"

    ''' <summary>
    ''' Opens the connection, asks the DAL to update the balance for one loyalty account and returns
    ''' the DAL's Integer result. Unlike the query and write methods above, no permission check is
    ''' made.
    ''' </summary>
    Public Function AtualizaSaldoLancamentoPontoProgramaFidelidade(ByVal CdContaFidelidade As Integer) As Integer


        Dim DAL As ILancamentoPontoProgramaFidelidadeDAL = FabricaDeDados.FabricarLancamentoPontoProgramaFidelidadeDAL

        Try

            Me.BDados.AbrirConexao()
            ' The return value is computed before Finally closes the connection, so the DAL call
            ' completes on an open connection.
            Return DAL._atualizaSaldoLancamentoPontoProgramaFidelidade(Me.BDados, CdContaFidelidade)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Returns the Decimal balance the DAL reports for a vehicle code. No permission check is made;
    ''' the connection is opened and closed around the single call.
    ''' </summary>
    Public Function ConsultarSaldoProgramaFidelidadePorPlaca(ByVal CdVeiculo As String) As Decimal
        Dim DAL As ILancamentoPontoProgramaFidelidadeDAL = FabricaDeDados.FabricarLancamentoPontoProgramaFidelidadeDAL

        Try
            Me.BDados.AbrirConexao()
            Return DAL._consultarSaldoProgramaFidelidadePorPlaca(Me.BDados, CdVeiculo)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Looks up an entry by person, note type, note number and emission date, and returns at most
    ''' one BO, or Nothing when no row matches. Only ten columns are copied; every other property
    ''' keeps whatever value the BO constructor gives it, so the result is not a full record like
    ''' Obter's.
    ''' </summary>
    Public Function LancamentoProgramaFidelidadePorVeiculo(ByVal CdPessoaUsuaria As Integer, _
                                                           ByVal CdTipoNF As Integer, _
                                                           ByVal NoNota As Integer, _
                                                           ByVal DtEmissao As Date) As LancamentoPontoProgramaFidelidadeBO

        Dim DAL As ILancamentoPontoProgramaFidelidadeDAL = FabricaDeDados.FabricarLancamentoPontoProgramaFidelidadeDAL

        Dim DR As Common.DbDataReader
        Dim BO As LancamentoPontoProgramaFidelidadeBO = Nothing

        Try

            ' Opened before the permission check, as in the other query methods, and closed in
            ' Finally.
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' CdTipoNF is an Integer here, while Consultar takes a Byte; the value is passed to
            ' the DAL as received.
            DR = DAL._lancamentoProgramaFidelidadePorVeiculo(Me.BDados, _
                                                             CdPessoaUsuaria, _
                                                             CdTipoNF, _
                                                             NoNota, _
                                                             DtEmissao)


            ' Only the first row is mapped; further rows are ignored.
            If DR.Read Then
                BO = New LancamentoPontoProgramaFidelidadeBO(Me.BDados)

                With BO
                    If Not DR("Cd_Veiculo") Is System.DBNull.Value Then
                        .CdVeiculo = DR("Cd_Veiculo")
                    Else
                        .CdVeiculo = String.Empty
                    End If

                    If Not DR("No_LancamentoPontoProgramaFidelidade") Is System.DBNull.Value Then
                        .NoLancamentoPontoProgramaFidelidade = DR("No_LancamentoPontoProgramaFidelidade")
                    Else
                        .NoLancamentoPontoProgramaFidelidade = 0
                    End If

                    If Not DR("Cd_TipoNF") Is System.DBNull.Value Then
                        .CdTipoNF = DR("Cd_TipoNF")
                    Else
                        .CdTipoNF = 0
                    End If

                    If Not DR("No_Nota") Is System.DBNull.Value Then
                        .NoNota = DR("No_Nota")
                    Else
                        .NoNota = 0
                    End If

                    If Not DR("Dt_Emissao") Is System.DBNull.Value Then
                        .DtEmissao = DR("Dt_Emissao")
                    Else
                        .DtEmissao = Nothing
                    End If

                    If Not DR("Qt_Ponto") Is System.DBNull.Value Then
                        .QtPonto = DR("Qt_Ponto")
                    Else
                        .QtPonto = 0
                    End If

                    If Not DR("Qt_Saldo") Is System.DBNull.Value Then
                        .QtSaldo = DR("Qt_Saldo")
                    Else
                        .QtSaldo = 0
                    End If

                    If Not DR("Vl_Compra") Is System.DBNull.Value Then
                        .VlCompra = DR("Vl_Compra")
                    Else
                        .VlCompra = 0
                    End If

                    If Not DR("Cd_ClienteFidelidade") Is System.DBNull.Value Then
                        .CdClienteFidelidade = DR("Cd_ClienteFidelidade")
                    Else
                        .CdClienteFidelidade = 0
                    End If

                    If Not DR("Nm_ClienteFidelidade") Is System.DBNull.Value Then
                        .NmClienteFidelidade = DR("Nm_ClienteFidelidade")
                    Else
                        .NmClienteFidelidade = String.Empty
                    End If
                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not DR Is Nothing Then
                DR.Close()
            End If
        End Try
        Return BO
    End Function

    ''' <summary>
    ''' Opens the connection, delegates to _verificaSeHouveRegistroDePontosParaEssaNota and closes
    ''' the connection again. No permission check is made on this path.
    ''' </summary>
    Public Function VerificaSeHouveRegistroDePontosParaEssaNota(ByVal CdPessoaUsuaria As Integer, _
                                                                ByVal CdTipoNF As Integer, _
                                                                ByVal NoNota As Integer) As LancamentoPontoProgramaFidelidadeBO
        Try
            Me.BDados.AbrirConexao()
            ' The Finally block closes the connection after the delegated call has finished
            ' reading, because that call closes its reader before returning.
            Return Me._verificaSeHouveRegistroDePontosParaEssaNota(CdPessoaUsuaria, CdTipoNF, NoNota)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Does the work without touching the connection, so it can be used by code that has already
    ''' opened BDados. Returns Nothing when the DAL yields no row. Otherwise only Cd_Veiculo,
    ''' No_LancamentoPontoProgramaFidelidade and Qt_Ponto are filled.
    ''' </summary>
    Public Function _verificaSeHouveRegistroDePontosParaEssaNota(ByVal CdPessoaUsuaria As Integer, _
                                                                 ByVal CdTipoNF As Integer, _
                                                                 ByVal NoNota As Integer) As LancamentoPontoProgramaFidelidadeBO

        Dim DAL As ILancamentoPontoProgramaFidelidadeDAL = FabricaDeDados.FabricarLancamentoPontoProgramaFidelidadeDAL

        Dim DR As Common.DbDataReader = Nothing
        Dim BO As LancamentoPontoProgramaFidelidadeBO = Nothing

        Try

            DR = DAL._verificaSeHouveRegistroDePontosParaEssaNota(Me.BDados, _
                                                             CdPessoaUsuaria, _
                                                             CdTipoNF, _
                                                             NoNota)

            ' Only the first row is considered; a NULL point quantity becomes 0, the same as a
            ' stored zero.
            If DR.Read Then
                BO = New LancamentoPontoProgramaFidelidadeBO(Me.BDados)

                With BO
                    If Not DR("Cd_Veiculo") Is System.DBNull.Value Then
                        .CdVeiculo = DR("Cd_Veiculo")
                    Else
                        .CdVeiculo = String.Empty
                    End If

                    If Not DR("No_LancamentoPontoProgramaFidelidade") Is System.DBNull.Value Then
                        .NoLancamentoPontoProgramaFidelidade = DR("No_LancamentoPontoProgramaFidelidade")
                    Else
                        .NoLancamentoPontoProgramaFidelidade = 0
                    End If

                    If Not DR("Qt_Ponto") Is System.DBNull.Value Then
                        .QtPonto = DR("Qt_Ponto")
                    Else
                        .QtPonto = 0
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection stays as the caller left it.
            If Not DR Is Nothing Then
                DR.Close()
            End If
        End Try
        Return BO
    End Function

    ''' <summary>
    ''' Makes the same DAL call as AtualizaSaldoLancamentoPontoProgramaFidelidade, but on the
    ''' caller's already open connection, and the DAL's result is not passed back.
    ''' </summary>
    Friend Sub _atualizaSaldoLancamentoPontoProgramaFidelidade(ByVal CdContaFidelidade As Integer)

        Dim DAL As ILancamentoPontoProgramaFidelidadeDAL = FabricaDeDados.FabricarLancamentoPontoProgramaFidelidadeDAL
        DAL._atualizaSaldoLancamentoPontoProgramaFidelidade(Me.BDados, CdContaFidelidade)

    End Sub

    ''' <summary>
    ''' Lists entries for one vehicle between two dates, with no permission check. Each BO carries
    ''' only seven fields: time, number, operation and entry descriptions, purchase value, points
    ''' and balance. The list is empty when nothing matches.
    ''' </summary>
    Public Function LancamentosPontoProgramaFidelidade(ByVal CdVeiculo As String, ByVal DtInicial As Date, ByVal DtFinal As Date) As List(Of LancamentoPontoProgramaFidelidadeBO)

        Dim DAL As ILancamentoPontoProgramaFidelidadeDAL = FabricaDeDados.FabricarLancamentoPontoProgramaFidelidadeDAL

        Dim DR As Common.DbDataReader = Nothing
        Dim Lista As New List(Of LancamentoPontoProgramaFidelidadeBO)

        Try

            Me.BDados.AbrirConexao()

            ' The vehicle code and date range are passed unchanged; whether the bounds are
            ' inclusive is decided by the DAL.
            DR = DAL._lancamentoPontoProgramaFidelidade(Me.BDados, CdVeiculo, DtInicial, DtFinal)
            Do While DR.Read
                Dim BO As New LancamentoPontoProgramaFidelidadeBO(Me.BDados)

                With BO
                    If Not DR("Hr_Lancamento") Is System.DBNull.Value Then
                        .HrLancamento = DR("Hr_Lancamento")
                    Else
                        .HrLancamento = Nothing
                    End If

                    If Not DR("No_LancamentoPontoProgramaFidelidade") Is System.DBNull.Value Then
                        .NoLancamentoPontoProgramaFidelidade = DR("No_LancamentoPontoProgramaFidelidade")
                    Else
                        .NoLancamentoPontoProgramaFidelidade = 0
                    End If

                    If Not DR("Ds_Operacao") Is System.DBNull.Value Then
                        .DsOperacao = DR("Ds_Operacao")
                    Else
                        .DsOperacao = String.Empty
                    End If

                    If Not DR("Ds_LancamentoPontoProgramaFidelidade") Is System.DBNull.Value Then
                        .DsLancamentoPontoProgramaFidelidade = DR("Ds_LancamentoPontoProgramaFidelidade")
                    Else
                        .DsLancamentoPontoProgramaFidelidade = String.Empty
                    End If

                    If Not DR("Vl_Compra") Is System.DBNull.Value Then
                        .VlCompra = DR("Vl_Compra")
                    Else
                        .VlCompra = 0
                    End If

                    If Not DR("Qt_Ponto") Is System.DBNull.Value Then
                        .QtPonto = DR("Qt_Ponto")
                    Else
                        .QtPonto = 0
                    End If

                    If Not DR("Qt_Saldo") Is System.DBNull.Value Then
                        .QtSaldo = DR("Qt_Saldo")
                    Else
                        .QtSaldo = 0
                    End If
                End With
                ' Added once its seven fields are mapped; a conversion failure aborts the whole
                ' list.
                Lista.Add(BO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection and then the reader, on success or failure.
            Me.BDados.FecharConexao()
            If Not DR Is Nothing Then
                DR.Close()
            End If
        End Try
        Return Lista
    End Function
  
#End Region ' Metodos Friend

End Class
