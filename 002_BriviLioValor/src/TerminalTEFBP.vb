' Manages terminal records for a business layer by checking access, opening and closing the shared
' database handle, and delegating the SQL to a data-access object from FabricaDeDados. The read
' methods turn each reader row into a TerminalTEFBO, putting Nothing in place of database NULL for
' numeric columns and String.Empty for text columns. The write methods bind each business object
' to this class's BancoDeDados and then call its own persistence routine. Salvar and Excluir wrap
' that work in a new TransactionScope. The Friend variants assume the caller already holds an open
' connection, so they never open or close it themselves.
Imports BriviLio.Valor.Comum

''' <summary>
''' Each instance owns one BancoDeDados and one user. Each public method opens that connection and
''' closes it again in Finally, so calls on the same instance are independent of each other.
''' </summary>
Public Class TerminalTEFBP
    ''' <summary>
    ''' Set once by a constructor and shared with every TerminalTEFBO this class creates or
    ''' persists, through the BO constructor or DefinirBDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Kept for the access check, which resolves it to a UsuarioBO through Contexto.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

#Region " CONSTRUTOR(ES) "

    Public Event AndamentoTerminalTEF(ByVal DsAndamento As String)
    ''' <summary>
    ''' Always throws, which forces callers to choose a system module or to pass an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()

        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TerminalTEFBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the module given and keeps the user for later access checks.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        ' Each listed module maps to a BancoDeDados of that same module. For any value not listed,
        ' _BDados stays Nothing.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.ValorPosSitef
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorPosSitef)
            Case Enumerador.ModuloSistema.RateioDespesa
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.RateioDespesa)
            Case Enumerador.ModuloSistema.Plano
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Plano)
            Case Enumerador.ModuloSistema.AdministradoraCartao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.AdministradoraCartao)
            Case Enumerador.ModuloSistema.MovimentoCaixa
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MovimentoCaixa)
            Case Enumerador.ModuloSistema.Lancamento
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Lancamento)
            Case Enumerador.ModuloSistema.Favorecido
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Favorecido)
            Case Enumerador.ModuloSistema.DepositoTerceiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.DepositoTerceiro)
            Case Enumerador.ModuloSistema.ComissaoPagamento
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ComissaoPagamento)
            Case Enumerador.ModuloSistema.ComissaoRecebimento
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ComissaoRecebimento)
            Case Enumerador.ModuloSistema.TerminalTEF
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.TerminalTEF)

        End Select


        ' The user is stored whatever module was passed.
        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Lets another component in the assembly share its own BancoDeDados, so the Friend methods can
    ''' run on a connection that component has already opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)

        _BDados = BDados
        _usuarioVO = UsuarioVO

    End Sub

#End Region

#Region " PROPRIEDADES "

    ''' <summary>
    ''' The methods below go through this property rather than the field, so both always refer to
    ''' the same handle.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get

    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region " METODO(S) PUBLICO(S) "


    ''' <summary>
    ''' Public search: opens the connection itself, returns every matching row as a TerminalTEFBO,
    ''' and returns an empty list when nothing matches. How the defaults (0 or "") narrow the search
    ''' is up to the data-access _consultar.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, _
                              Optional ByVal CdTerminalTEF As Integer = 0, _
                              Optional ByVal DsIdentificadorTerminalTEF As String = "", _
                              Optional ByVal DsMACTerminalTEF As String = "", _
                              Optional ByVal DsModeloTerminal As String = "", _
                              Optional ByVal DsSerialTerminalTEF As String = "") As List(Of TerminalTEFBO)

        ' A new data-access object is taken from the factory on each call; this method keeps no
        ' state between calls.
        Dim trmt_dal As ITerminalTEFDAL = FabricaDeDados.FabricarTerminalTEFDAL
        Dim reader As Common.DbDataReader = Nothing
        Dim TerminalTEFIBO As List(Of TerminalTEFBO) = New List(Of TerminalTEFBO)
        Dim c As TerminalTEFBO

        Try

            ' Opened before the access check, because _acessoPermitido reads the user through
            ' BDados.
            BDados.AbrirConexao()

            'teste permissão 
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader stays tied to the open connection, so rows must be read before Finally
            ' closes it.
            reader = trmt_dal._consultar(BDados, CdPessoaUsuaria, _
                                         CdTerminalTEF, _
                                         DsIdentificadorTerminalTEF, _
                                           DsMACTerminalTEF, _
                                           DsModeloTerminal, _
                                           DsSerialTerminalTEF)

            ' Each row becomes a new TerminalTEFBO built on this BDados, so later saves of that
            ' object reuse the same handle.
            While reader.Read()
                c = New TerminalTEFBO(BDados)
                With c
                    ' Numeric columns map DBNull to Nothing, which is the default of the property
                    ' type, for example 0 for an Integer.
                    If reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = reader.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If reader.Item("Cd_TerminalTEF") IsNot DBNull.Value Then
                        .CdTerminalTEF = reader.Item("Cd_TerminalTEF")
                    Else
                        .CdTerminalTEF = Nothing
                    End If

                    ' Text columns map DBNull to String.Empty, so a row with a NULL
                    ' Ds_MACTerminalTEF yields "" and callers can compare it without a null check.
                    If reader.Item("Ds_IdentificadorTerminalTEF") IsNot DBNull.Value Then
                        .DsIdentificadorTerminalTEF = reader.Item("Ds_IdentificadorTerminalTEF")
                    Else
                        .DsIdentificadorTerminalTEF = String.Empty
                    End If

                    If reader.Item("Ds_MACTerminalTEF") IsNot DBNull.Value Then
                        .DsMACTerminalTEF = reader.Item("Ds_MACTerminalTEF")
                    Else
                        .DsMACTerminalTEF = String.Empty
                    End If

                    If reader.Item("Ds_ModeloTerminal") IsNot DBNull.Value Then
                        .DsModeloTerminal = reader.Item("Ds_ModeloTerminal")
                    Else
                        .DsModeloTerminal = String.Empty
                    End If

                    If reader.Item("Ds_SerialTerminalTEF") IsNot DBNull.Value Then
                        .DsSerialTerminalTEF = reader.Item("Ds_SerialTerminalTEF")
                    Else
                        .DsSerialTerminalTEF = String.Empty
                    End If

                    If reader.Item("Ds_OTP") IsNot DBNull.Value Then
                        .DsOTP = reader.Item("Ds_OTP")
                    Else
                        .DsOTP = String.Empty
                    End If

                    If reader.Item("No_TipoApiTEF") IsNot DBNull.Value Then
                        .NoTipoApiTEF = reader.Item("No_TipoApiTEF")
                    Else
                        .NoTipoApiTEF = Nothing
                    End If


                    If reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = reader.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                ' The list keeps the order in which the data-access query returns the rows.
                TerminalTEFIBO.Add(c)

            End While


        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on both success and failure, so the connection never stays open after the call.
            BDados.FecharConexao()
            If reader IsNot Nothing Then
                reader.Close()
            End If

        End Try


        ' The list is fully built by now and no longer depends on the reader or the connection.
        Return TerminalTEFIBO


    End Function


    ''' <summary>
    ''' Fetches one terminal by the pair of codes. It returns Nothing when the reader has no row,
    ''' and it maps only the first row if there are several.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTerminalTEF As Integer) As TerminalTEFBO

        ' Nothing compared to an Integer means 0, so the call is rejected only when both codes are
        ' 0. Obter(0, 5) passes this check, while Obter(0, 0) throws.
        If CdPessoaUsuaria = Nothing And _
            CdTerminalTEF = Nothing Then
            Throw New Exception("Erro na consulta da TerminalTEF, não foi informado o código para pesquisa")
        End If

        Dim trmt_dal As ITerminalTEFDAL = FabricaDeDados.FabricarTerminalTEFDAL
        Dim reader As Common.DbDataReader = Nothing
        Dim TerminalTEFIBO As TerminalTEFBO = Nothing

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            ' Which codes the query actually uses when one of them is 0 is decided by the
            ' data-access _obter.
            reader = trmt_dal._obter(BDados, CdPessoaUsuaria, CdTerminalTEF)

            ' If rather than While, so any further rows are ignored.
            If reader.Read() Then

                TerminalTEFIBO = New TerminalTEFBO(BDados)

                With TerminalTEFIBO
                    If reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = reader.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If reader.Item("Cd_TerminalTEF") IsNot DBNull.Value Then
                        .CdTerminalTEF = reader.Item("Cd_TerminalTEF")
                    Else
                        .CdTerminalTEF = Nothing
                    End If

                    If reader.Item("Ds_IdentificadorTerminalTEF") IsNot DBNull.Value Then
                        .DsIdentificadorTerminalTEF = reader.Item("Ds_IdentificadorTerminalTEF")
                    Else
                        .DsIdentificadorTerminalTEF = String.Empty
                    End If

                    If reader.Item("Ds_MACTerminalTEF") IsNot DBNull.Value Then
                        .DsMACTerminalTEF = reader.Item("Ds_MACTerminalTEF")
                    Else
                        .DsMACTerminalTEF = String.Empty
                    End If

                    If reader.Item("Ds_ModeloTerminal") IsNot DBNull.Value Then
                        .DsModeloTerminal = reader.Item("Ds_ModeloTerminal")
                    Else
                        .DsModeloTerminal = String.Empty
                    End If

                    If reader.Item("Ds_SerialTerminalTEF") IsNot DBNull.Value Then
                        .DsSerialTerminalTEF = reader.Item("Ds_SerialTerminalTEF")
                    Else
                        .DsSerialTerminalTEF = String.Empty
                    End If

                    If reader.Item("Ds_OTP") IsNot DBNull.Value Then
                        .DsOTP = reader.Item("Ds_OTP")
                    Else
                        .DsOTP = String.Empty
                    End If

                    If reader.Item("No_TipoApiTEF") IsNot DBNull.Value Then
                        .NoTipoApiTEF = reader.Item("No_TipoApiTEF")
                    Else
                        .NoTipoApiTEF = Nothing
                    End If


                    If reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = reader.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try

        ' Nothing here means no row matched; it is not an error.
        Return TerminalTEFIBO

    End Function


    ''' <summary>
    ''' Same search and mapping as Consultar, but it neither opens nor closes BDados. The caller
    ''' must already hold an open connection, for example through the Friend constructor.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, _
                             Optional ByVal CdTerminalTEF As Integer = 0, _
                             Optional ByVal DsIdentificadorTerminalTEF As String = "", _
                             Optional ByVal DsMACTerminalTEF As String = "", _
                             Optional ByVal DsModeloTerminal As String = "", _
                             Optional ByVal DsSerialTerminalTEF As String = "") As List(Of TerminalTEFBO)

        Dim trmt_dal As ITerminalTEFDAL = FabricaDeDados.FabricarTerminalTEFDAL
        Dim reader As Common.DbDataReader = Nothing
        Dim TerminalTEFIBO As List(Of TerminalTEFBO) = New List(Of TerminalTEFBO)
        Dim c As TerminalTEFBO

        ' No AbrirConexao here, because the access check and the query both rely on the connection
        ' the caller opened.
        Try

            'teste permissão
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            reader = trmt_dal._consultar(BDados, CdPessoaUsuaria, _
                                         CdTerminalTEF, _
                                         DsIdentificadorTerminalTEF, _
                                           DsMACTerminalTEF, _
                                           DsModeloTerminal, _
                                           DsSerialTerminalTEF)

            While reader.Read()
                c = New TerminalTEFBO(BDados)
                With c
                    If reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = reader.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If reader.Item("Cd_TerminalTEF") IsNot DBNull.Value Then
                        .CdTerminalTEF = reader.Item("Cd_TerminalTEF")
                    Else
                        .CdTerminalTEF = Nothing
                    End If

                    If reader.Item("Ds_IdentificadorTerminalTEF") IsNot DBNull.Value Then
                        .DsIdentificadorTerminalTEF = reader.Item("Ds_IdentificadorTerminalTEF")
                    Else
                        .DsIdentificadorTerminalTEF = String.Empty
                    End If

                    If reader.Item("Ds_MACTerminalTEF") IsNot DBNull.Value Then
                        .DsMACTerminalTEF = reader.Item("Ds_MACTerminalTEF")
                    Else
                        .DsMACTerminalTEF = String.Empty
                    End If

                    If reader.Item("Ds_ModeloTerminal") IsNot DBNull.Value Then
                        .DsModeloTerminal = reader.Item("Ds_ModeloTerminal")
                    Else
                        .DsModeloTerminal = String.Empty
                    End If

                    If reader.Item("Ds_SerialTerminalTEF") IsNot DBNull.Value Then
                        .DsSerialTerminalTEF = reader.Item("Ds_SerialTerminalTEF")
                    Else
                        .DsSerialTerminalTEF = String.Empty
                    End If

                    If reader.Item("Ds_OTP") IsNot DBNull.Value Then
                        .DsOTP = reader.Item("Ds_OTP")
                    Else
                        .DsOTP = String.Empty
                    End If

                    If reader.Item("No_TipoApiTEF") IsNot DBNull.Value Then
                        .NoTipoApiTEF = reader.Item("No_TipoApiTEF")
                    Else
                        .NoTipoApiTEF = Nothing
                    End If


                    If reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = reader.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With

                TerminalTEFIBO.Add(c)

            End While


        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection stays open for the caller to keep using or
            ' to close.
            If reader IsNot Nothing Then
                reader.Close()
            End If

        End Try


        Return TerminalTEFIBO


    End Function

    ''' <summary>
    ''' Connection-neutral version of Obter, with the same rule that at least one code must be
    ''' non-zero. It returns Nothing when there is no row.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTerminalTEF As Integer) As TerminalTEFBO

        ' Same test as in Obter: both codes equal to 0 means there is nothing to look up.
        If CdPessoaUsuaria = Nothing And _
            CdTerminalTEF = Nothing Then
            Throw New Exception("Erro na consulta da TerminalTEF, não foi informado o código para pesquisa")
        End If

        Dim trmt_dal As ITerminalTEFDAL = FabricaDeDados.FabricarTerminalTEFDAL
        Dim reader As Common.DbDataReader = Nothing
        Dim TerminalTEFIBO As TerminalTEFBO = Nothing

        ' The caller is responsible for the open connection; this block only guarantees the reader
        ' is released.
        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            reader = trmt_dal._obter(BDados, CdPessoaUsuaria, CdTerminalTEF)

            If reader.Read() Then

                TerminalTEFIBO = New TerminalTEFBO(BDados)

                With TerminalTEFIBO
                    If reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = reader.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If reader.Item("Cd_TerminalTEF") IsNot DBNull.Value Then
                        .CdTerminalTEF = reader.Item("Cd_TerminalTEF")
                    Else
                        .CdTerminalTEF = Nothing
                    End If

                    If reader.Item("Ds_IdentificadorTerminalTEF") IsNot DBNull.Value Then
                        .DsIdentificadorTerminalTEF = reader.Item("Ds_IdentificadorTerminalTEF")
                    Else
                        .DsIdentificadorTerminalTEF = String.Empty
                    End If

                    If reader.Item("Ds_MACTerminalTEF") IsNot DBNull.Value Then
                        .DsMACTerminalTEF = reader.Item("Ds_MACTerminalTEF")
                    Else
                        .DsMACTerminalTEF = String.Empty
                    End If

                    If reader.Item("Ds_ModeloTerminal") IsNot DBNull.Value Then
                        .DsModeloTerminal = reader.Item("Ds_ModeloTerminal")
                    Else
                        .DsModeloTerminal = String.Empty
                    End If

                    If reader.Item("Ds_SerialTerminalTEF") IsNot DBNull.Value Then
                        .DsSerialTerminalTEF = reader.Item("Ds_SerialTerminalTEF")
                    Else
                        .DsSerialTerminalTEF = String.Empty
                    End If

                    If reader.Item("Ds_OTP") IsNot DBNull.Value Then
                        .DsOTP = reader.Item("Ds_OTP")
                    Else
                        .DsOTP = String.Empty
                    End If

                    If reader.Item("No_TipoApiTEF") IsNot DBNull.Value Then
                        .NoTipoApiTEF = reader.Item("No_TipoApiTEF")
                    Else
                        .NoTipoApiTEF = Nothing
                    End If


                    If reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = reader.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try

        Return TerminalTEFIBO

    End Function

    ''' <summary>
    ''' Persists a batch inside one new transaction, so either every changed item is saved or none
    ''' is.
    ''' </summary>
    Public Sub Salvar(ByRef TerminalTEFBO As List(Of TerminalTEFBO))

        Try

            ' The connection is opened only for the access check and then closed, so it is not
            ' carried into the transaction scope below.
            BDados.AbrirConexao()
            'teste permissão 
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            ' RequiresNew starts a separate transaction even if the caller already has one, so
            ' this batch commits or rolls back on its own.
            Using txn As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                ' The connection is opened again while the scope is active, so the saves below run
                ' under it.
                BDados.AbrirConexao()

                For Each trtt As TerminalTEFBO In TerminalTEFBO
                    ' Items whose FoiAtualizado is False are skipped, so an unchanged list
                    ' produces no writes and still completes the scope.
                    If trtt.FoiAtualizado Then
                        ' Rebinding is needed because the item may have been built on another
                        ' BancoDeDados, such as one from a different BP instance.
                        trtt.DefinirBDados(BDados)
                        trtt._salvar()
                    End If
                Next

                ' Only reached when every save succeeded. If any _salvar throws, Complete is
                ' skipped and disposing the scope rolls the batch back.
                txn.Complete()

            End Using


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try


    End Sub

    ''' <summary>
    ''' Single-item version of the batch Salvar. It saves the object whether or not it is marked as
    ''' changed, inside its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef TerminalTEFBO As TerminalTEFBO)
        Try

            BDados.AbrirConexao()
            'teste permissão 
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            ' The same close-then-reopen order as the batch version is used, so the save runs
            ' under the new scope.
            Using txn As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TerminalTEFBO.DefinirBDados(BDados)
                TerminalTEFBO._salvar()

                txn.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Returns an empty TerminalTEFBO bound to this BDados, so a later Incluir or Salvar uses the
    ''' same handle. It requires the "Alterar" right, not "Incluir".
    ''' </summary>
    Public Function Novo() As TerminalTEFBO

        Try

            BDados.AbrirConexao()

            'teste permissão
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If


            ' Finally still runs after this Return, so the connection is closed even though the
            ' object was already created.
            Return New TerminalTEFBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Inserts one terminal and returns the Integer produced by the BO's _incluir. It runs without
    ''' a TransactionScope, unlike Salvar and Excluir.
    ''' </summary>
    Public Function Incluir(ByRef TerminalTEF As TerminalTEFBO) As Integer
        Try
            BDados.AbrirConexao()
            'teste permissão
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            TerminalTEF.DefinirBDados(BDados)
            ' The value is computed before Finally closes the connection.
            Return TerminalTEF._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Updates one terminal through the BO's _alterar, on the same connection that was used for the
    ''' access check and without a transaction scope.
    ''' </summary>
    Public Sub Alterar(ByRef TerminalTEF As TerminalTEFBO)

        Try

            BDados.AbrirConexao()
            'teste permissão
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            TerminalTEF.DefinirBDados(BDados)
            TerminalTEF._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no filter on FoiAtualizado, inside one new transaction.
    ''' If one delete fails, the whole batch is rolled back.
    ''' </summary>
    Public Sub Excluir(ByRef TerminalTEFBO As List(Of TerminalTEFBO), _
                       Optional IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()
            'teste permissão 
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using txn As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                ' Each item is rebound to this BDados before _excluir, so all deletes share the
                ' connection opened inside the scope.
                For Each CidadeBO As TerminalTEFBO In TerminalTEFBO

                    CidadeBO.DefinirBDados(BDados)
                    CidadeBO._excluir()
                Next

                txn.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub


    ''' <summary>
    ''' Single-item delete that follows the same steps as the list version: check, close, open a new
    ''' scope, reopen, delete, complete.
    ''' </summary>
    Public Sub Excluir(ByRef TerminalTEFBO As TerminalTEFBO, _
                        Optional IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()
            'teste permissão 
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            ' If _excluir throws, Complete is not called and the delete is rolled back when the
            ' scope is disposed.
            Using txn As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                TerminalTEFBO.DefinirBDados(BDados)
                TerminalTEFBO._excluir()

                txn.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
#End Region

#Region " METODO(S) PRIVADO(S) "

    ''' <summary>
    ''' Maps a method name to a permission. It needs BDados to be usable, because it loads the user
    ''' through Contexto before deciding.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim liAcessoPermitido As Boolean = False
        ' Runs for every check, so each access test also resolves the stored user through the
        ' current BDados.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)


        ' Each of the five names listed below ("Consultar", "Incluir", "Alterar", "Excluir",
        ' "Imprimir") returns True whatever the user.
        Select Case dsMetodo
            Case "Consultar"
                liAcessoPermitido = True

            Case "Incluir"
                liAcessoPermitido = True

            Case "Alterar"
                liAcessoPermitido = True

            Case "Excluir"
                liAcessoPermitido = True

            Case "Imprimir"
                liAcessoPermitido = True

            ' An unknown name throws instead of returning False. A misspelled name in a caller
            ' therefore shows up as an error, not as a denial.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        ' Only reached for one of the five listed names, so the value here is True.
        Return liAcessoPermitido

    End Function

#End Region

End Class
