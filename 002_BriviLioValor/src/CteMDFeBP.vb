' Business-layer access to CteMDFe records. Each public method first opens the connection held in
' _BDados and checks the operation name with _acessoPermitido. Reads go through the ICteMDFeDAL
' built by FabricaDeDados, and each reader row is mapped into a CteMDFeBO bound to the same
' BancoDeDados. Writes are handled by the BO itself (_salvar, _incluir, _alterar, _excluir) after
' DefinirBDados gives it this class's BancoDeDados. The Friend _consultar and _obter leave the
' connection to the caller, while batch save and delete run inside a new TransactionScope so the
' listed items commit or roll back together.
Imports System.Transactions
Imports BriviLio.Valor.Comum


Public Class CteMDFeBP

    ''' <summary>
    ''' Single BancoDeDados used by every method here and handed to each BO created, saved or
    ''' deleted; public methods open it at entry and close it in Finally, so it is not kept open
    ''' between calls.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Identity passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO as UsuarioVO


    ''' <summary>
    ''' Parameterless construction always throws, so every instance must be created with a module
    ''' that selects its database.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CteMDFeBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module builds a BancoDeDados for that same module with an empty second argument;
    ''' for example ModuloSistema.Fin yields New BancoDeDados(Fin, ""). The ByRef arguments are only
    ''' read, never reassigned.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Admin
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Admin, "")
            Case Enumerador.ModuloSistema.Com
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Com, "")
            Case Enumerador.ModuloSistema.Fin
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fin, "")
            Case Enumerador.ModuloSistema.Est
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Est, "")
            Case Enumerador.ModuloSistema.NFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFe, "")
            Case Enumerador.ModuloSistema.Pat
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Pat, "")
            Case Enumerador.ModuloSistema.Cot
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Cot, "")
            Case Enumerador.ModuloSistema.ECommerce
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ECommerce, "")
            Case Enumerador.ModuloSistema.Uberizza
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Uberizza, "")
            Case Enumerador.ModuloSistema.Contrato
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Contrato, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados supplied by other code in the assembly instead of creating one, so
    ''' this class and the caller work on the same connection object; this pairs with _consultar and
    ''' _obter, which neither open nor close it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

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

    Public Event AndamentoCteMDFe(DsAndamento As String)


    ''' <summary>
    ''' Returns every row the DAL's _consultar yields for the five filters, each as a CteMDFeBO; all
    ''' filters default to 0 and are passed through unchanged. The list is empty, not Nothing, when
    ''' no row comes back.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaEmitente As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdTipoCTe As Int32 = 0, Optional ByVal NoCTe As Int32 = 0, Optional ByVal NoMDFe As Int32 = 0) As List(Of CteMDFeBO)

        ' A new DAL instance is obtained from the factory on each call; nothing is cached between
        ' calls.
        Dim _IDAO As ICteMDFeDAL = FabricaDeDados.FabricarCteMDFeDAL()
        Dim _dr As Common.DbDataReader = Nothing
        Dim _ListBO As New List(Of CteMDFeBO)

        Try

            ' Connection is opened before the permission check, which loads the user through
            ' BDados.
            _BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            ' Reader comes from the DAL on the open connection, so it has to be consumed before
            ' the Finally closes that connection.
            _dr = _IDAO._consultar(BDados, CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe, NoMDFe)


            While _dr.Read()

                ' Each BO is bound to this class's BancoDeDados so later writes on it go to the
                ' same database.
                Dim _bo As New CteMDFeBO(BDados)

                With _bo


                    ' Each column is tested with IsDBNull before being assigned through implicit
                    ' conversion of the reader's Object value; a DB null on an Int32 column
                    ' becomes Nothing, which for Int32 is 0.
                    If Not IsDBNull(_dr("Cd_PessoaEmitente")) Then

                        .CdPessoaEmitente = _dr("Cd_PessoaEmitente")

                    Else

                        .CdPessoaEmitente = Nothing

                    End If

                    If Not IsDBNull(_dr("Cd_PessoaUsuaria")) Then

                        .CdPessoaUsuaria = _dr("Cd_PessoaUsuaria")

                    Else

                        .CdPessoaUsuaria = Nothing

                    End If

                    If Not IsDBNull(_dr("Cd_TipoCTe")) Then

                        .CdTipoCTe = _dr("Cd_TipoCTe")

                    Else

                        .CdTipoCTe = Nothing

                    End If

                    ' A null Ic_Sincronizado is stored as False rather than Nothing.
                    If Not IsDBNull(_dr("Ic_Sincronizado")) Then

                        .IcSincronizado = _dr("Ic_Sincronizado")

                    Else

                        .IcSincronizado = False

                    End If

                    If Not IsDBNull(_dr("No_CTe")) Then

                        .NoCTe = _dr("No_CTe")

                    Else

                        .NoCTe = Nothing

                    End If

                    If Not IsDBNull(_dr("No_MDFe")) Then

                        .NoMDFe = _dr("No_MDFe")

                    Else

                        .NoMDFe = Nothing

                    End If

                    If Not IsDBNull(_dr("Hr_Emissao")) Then

                        .HrEmissao = _dr("Hr_Emissao")

                    Else

                        .HrEmissao = Nothing

                    End If

                    If Not IsDBNull(_dr("Vl_Frete")) Then

                        .VlFrete = _dr("Vl_Frete")

                    Else

                        .VlFrete = Nothing

                    End If

                    If Not IsDBNull(_dr("Vl_TotalCarga")) Then

                        .VlTotalCarga = _dr("Vl_TotalCarga")

                    Else

                        .VlTotalCarga = Nothing

                    End If

                    If Not IsDBNull(_dr("Ds_ChaveCTe")) Then

                        .DsChaveCTe = _dr("Ds_ChaveCTe")

                    Else

                        ' A null key becomes String.Empty, so callers can test its length without
                        ' a null check.
                        .DsChaveCTe = String.Empty

                    End If

                    If Not IsDBNull(_dr("No_CheckSum")) Then

                        .NoCheckSum = _dr("No_CheckSum")

                    Else

                        ' A null checksum is stored as 0.
                        .NoCheckSum = 0

                    End If

                End With

                _ListBO.Add(_bo)

            End While


        Catch ex As Exception

            Throw ex

        Finally
            ' Runs on success and failure alike; it closes the connection first and then the
            ' reader if one was obtained. When the permission check throws, _dr is still Nothing
            ' and only the connection is closed.
            _BDados.FecharConexao()


            If Not _dr Is Nothing Then

                _dr.Close()

            End If


        End Try

        Return _ListBO

    End Function

    ''' <summary>
    ''' Looks up a single record by the five keys and returns the first row the DAL's _obter yields,
    ''' or Nothing when the reader has no row.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaEmitente As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCTe As Int32, ByRef NoCTe As Int32, ByRef NoMDFe As Int32) As CteMDFeBO

        ' An Int32 compared with Nothing is compared with 0, so the call is rejected only when
        ' every key is 0. Obter(0, 0, 0, 0, 0) throws, while Obter(15, 0, 0, 0, 0) proceeds with
        ' the emitter key alone. The check runs before any connection is opened.
        If CdPessoaEmitente = Nothing And CdPessoaUsuaria = Nothing And CdTipoCTe = Nothing And NoCTe = Nothing And NoMDFe = Nothing Then

          Throw New Exception("Erro na consulta da CteMDFe, não foi informado o código para pesquisa")

        End If

        Dim _IDAO As ICteMDFeDAL = FabricaDeDados.FabricarCteMDFeDAL()
        Dim _dr As Common.DbDataReader
        Dim _bo As CteMDFeBO = Nothing

        Try


            _BDados.AbrirConexao()


            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            _dr = _IDAO._obter(BDados, CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe, NoMDFe)

            ' Only the first row is read; any further rows the DAL returns are ignored.
            If _dr.Read() Then

                _bo = New CteMDFeBO(BDados)


                With _bo

                    If Not IsDBNull(_dr("Cd_PessoaEmitente")) Then

                        .CdPessoaEmitente = _dr("Cd_PessoaEmitente")

                    Else

                        .CdPessoaEmitente = Nothing

                    End If

                    If Not IsDBNull(_dr("Cd_PessoaUsuaria")) Then

                        .CdPessoaUsuaria = _dr("Cd_PessoaUsuaria")

                    Else

                        .CdPessoaUsuaria = Nothing

                    End If

                    If Not IsDBNull(_dr("Cd_TipoCTe")) Then

                        .CdTipoCTe = _dr("Cd_TipoCTe")

                    Else

                        .CdTipoCTe = Nothing

                    End If

                    If Not IsDBNull(_dr("Ic_Sincronizado")) Then

                        .IcSincronizado = _dr("Ic_Sincronizado")

                    Else

                        .IcSincronizado = False

                    End If

                    If Not IsDBNull(_dr("No_CTe")) Then

                        .NoCTe = _dr("No_CTe")

                    Else

                        .NoCTe = Nothing

                    End If

                    If Not IsDBNull(_dr("No_MDFe")) Then

                        .NoMDFe = _dr("No_MDFe")

                    Else

                        .NoMDFe = Nothing

                    End If

                    If Not IsDBNull(_dr("Hr_Emissao")) Then

                        .HrEmissao = _dr("Hr_Emissao")

                    Else

                        .HrEmissao = Nothing

                    End If

                    If Not IsDBNull(_dr("Vl_Frete")) Then

                        .VlFrete = _dr("Vl_Frete")

                    Else

                        .VlFrete = Nothing

                    End If

                    If Not IsDBNull(_dr("Vl_TotalCarga")) Then

                        .VlTotalCarga = _dr("Vl_TotalCarga")

                    Else

                        .VlTotalCarga = Nothing

                    End If

                    If Not IsDBNull(_dr("Ds_ChaveCTe")) Then

                        .DsChaveCTe = _dr("Ds_ChaveCTe")

                    Else

                        .DsChaveCTe = String.Empty

                    End If

                    If Not IsDBNull(_dr("No_CheckSum")) Then

                        .NoCheckSum = _dr("No_CheckSum")

                    Else

                        .NoCheckSum = 0

                    End If

                End With


            End If

        Catch ex As Exception

            Throw ex

        Finally
            _BDados.FecharConexao()

            If Not _dr Is Nothing Then

                _dr.Close()

            End If

        End Try

        Return _bo

    End Function


    ''' <summary>
    ''' Same query and mapping as Consultar, but without opening or closing the connection, so the
    ''' caller must already have BDados open, as with the Friend constructor that shares another
    ''' component's BancoDeDados; the reader is still closed in Finally.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaEmitente As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdTipoCTe As Int32 = 0, Optional ByVal NoCTe As Int32 = 0, Optional ByVal NoMDFe As Int32 = 0) As List(Of CteMDFeBO)

        Dim _IDAO As ICteMDFeDAL = FabricaDeDados.FabricarCteMDFeDAL()
        Dim _dr As Common.DbDataReader = Nothing
        Dim _ListBO As New List(Of CteMDFeBO)

        Try

            ' The permission check loads the user through BDados, which this method does not open
            ' itself.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            _dr = _IDAO._consultar(BDados, CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe, NoMDFe)


            While _dr.Read()

                Dim _bo As New CteMDFeBO(BDados)

                With _bo


                    If Not IsDBNull(_dr("Cd_PessoaEmitente")) Then

                        .CdPessoaEmitente = _dr("Cd_PessoaEmitente")

                    Else

                        .CdPessoaEmitente = Nothing

                    End If

                    If Not IsDBNull(_dr("Cd_PessoaUsuaria")) Then

                        .CdPessoaUsuaria = _dr("Cd_PessoaUsuaria")

                    Else

                        .CdPessoaUsuaria = Nothing

                    End If

                    If Not IsDBNull(_dr("Cd_TipoCTe")) Then

                        .CdTipoCTe = _dr("Cd_TipoCTe")

                    Else

                        .CdTipoCTe = Nothing

                    End If

                    If Not IsDBNull(_dr("Ic_Sincronizado")) Then

                        .IcSincronizado = _dr("Ic_Sincronizado")

                    Else

                        .IcSincronizado = False

                    End If

                    If Not IsDBNull(_dr("No_CTe")) Then

                        .NoCTe = _dr("No_CTe")

                    Else

                        .NoCTe = Nothing

                    End If

                    If Not IsDBNull(_dr("No_MDFe")) Then

                        .NoMDFe = _dr("No_MDFe")

                    Else

                        .NoMDFe = Nothing

                    End If

                    If Not IsDBNull(_dr("Hr_Emissao")) Then

                        .HrEmissao = _dr("Hr_Emissao")

                    Else

                        .HrEmissao = Nothing

                    End If

                    If Not IsDBNull(_dr("Vl_Frete")) Then

                        .VlFrete = _dr("Vl_Frete")

                    Else

                        .VlFrete = Nothing

                    End If

                    If Not IsDBNull(_dr("Vl_TotalCarga")) Then

                        .VlTotalCarga = _dr("Vl_TotalCarga")

                    Else

                        .VlTotalCarga = Nothing

                    End If

                    If Not IsDBNull(_dr("Ds_ChaveCTe")) Then

                        .DsChaveCTe = _dr("Ds_ChaveCTe")

                    Else

                        .DsChaveCTe = String.Empty

                    End If

                    If Not IsDBNull(_dr("No_CheckSum")) Then

                        .NoCheckSum = _dr("No_CheckSum")

                    Else

                        .NoCheckSum = 0

                    End If

                End With

                _ListBO.Add(_bo)

            End While


        Catch ex As Exception

            Throw ex

        Finally

            If Not _dr Is Nothing Then

                _dr.Close()

            End If


        End Try

        Return _ListBO

    End Function

    ''' <summary>
    ''' Same lookup as Obter, including the rejection when all five keys are 0, but the connection
    ''' state is left to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaEmitente As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCTe As Int32, ByRef NoCTe As Int32, ByRef NoMDFe As Int32) As CteMDFeBO

        If CdPessoaEmitente = Nothing And CdPessoaUsuaria = Nothing And CdTipoCTe = Nothing And NoCTe = Nothing And NoMDFe = Nothing Then

          Throw New Exception("Erro na consulta da CteMDFe, não foi informado o código para pesquisa")

        End If

        Dim _IDAO As ICteMDFeDAL = FabricaDeDados.FabricarCteMDFeDAL()
        Dim _dr As Common.DbDataReader
        Dim _bo As CteMDFeBO = Nothing

        Try


            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            _dr = _IDAO._obter(BDados, CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe, NoMDFe)

            If _dr.Read() Then

                _bo = New CteMDFeBO(BDados)


                With _bo

                    If Not IsDBNull(_dr("Cd_PessoaEmitente")) Then

                        .CdPessoaEmitente = _dr("Cd_PessoaEmitente")

                    Else

                        .CdPessoaEmitente = Nothing

                    End If

                    If Not IsDBNull(_dr("Cd_PessoaUsuaria")) Then

                        .CdPessoaUsuaria = _dr("Cd_PessoaUsuaria")

                    Else

                        .CdPessoaUsuaria = Nothing

                    End If

                    If Not IsDBNull(_dr("Cd_TipoCTe")) Then

                        .CdTipoCTe = _dr("Cd_TipoCTe")

                    Else

                        .CdTipoCTe = Nothing

                    End If

                    If Not IsDBNull(_dr("Ic_Sincronizado")) Then

                        .IcSincronizado = _dr("Ic_Sincronizado")

                    Else

                        .IcSincronizado = False

                    End If

                    If Not IsDBNull(_dr("No_CTe")) Then

                        .NoCTe = _dr("No_CTe")

                    Else

                        .NoCTe = Nothing

                    End If

                    If Not IsDBNull(_dr("No_MDFe")) Then

                        .NoMDFe = _dr("No_MDFe")

                    Else

                        .NoMDFe = Nothing

                    End If

                    If Not IsDBNull(_dr("Hr_Emissao")) Then

                        .HrEmissao = _dr("Hr_Emissao")

                    Else

                        .HrEmissao = Nothing

                    End If

                    If Not IsDBNull(_dr("Vl_Frete")) Then

                        .VlFrete = _dr("Vl_Frete")

                    Else

                        .VlFrete = Nothing

                    End If

                    If Not IsDBNull(_dr("Vl_TotalCarga")) Then

                        .VlTotalCarga = _dr("Vl_TotalCarga")

                    Else

                        .VlTotalCarga = Nothing

                    End If

                    If Not IsDBNull(_dr("Ds_ChaveCTe")) Then

                        .DsChaveCTe = _dr("Ds_ChaveCTe")

                    Else

                        .DsChaveCTe = String.Empty

                    End If

                    If Not IsDBNull(_dr("No_CheckSum")) Then

                        .NoCheckSum = _dr("No_CheckSum")

                    Else

                        .NoCheckSum = 0

                    End If

                End With


            End If

        Catch ex As Exception

            Throw ex

        Finally

            If Not _dr Is Nothing Then

                _dr.Close()

            End If

        End Try

        Return _bo

    End Function

    ''' <summary>
    ''' Saves a batch: only items whose FoiAtualizado is True are written, each through its own
    ''' _salvar, and all of them commit together or not at all.
    ''' </summary>
    Public Sub Salvar(ByRef CteMDFeBO As List(Of CteMDFeBO))

        Try
            ' Connection is opened just for the permission check and closed again before the
            ' transaction starts.
            _BDados.AbrirConexao()


            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            _BDados.FecharConexao()

            ' RequiresNew always starts a fresh transaction even if the caller is already inside
            ' one, so this batch commits independently of any outer scope.
            Using _Scope As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)

                ' Reopened after the scope exists, so the connection is opened while the ambient
                ' transaction is current.
                _BDados.AbrirConexao()

                For Each item In CteMDFeBO

                    ' Items not marked as changed are skipped, so an unchanged list does no
                    ' writes; each written item is first pointed at this class's BancoDeDados.
                    If item.FoiAtualizado Then

                        item.DefinirBDados(_BDados)
                        item._salvar()

                    End If

                Next

                ' Complete is reached only if every _salvar returned. If one throws, leaving the
                ' Using without Complete rolls back the items already saved in this scope.
                _Scope.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            ' Closes the connection reopened inside the scope, after the scope has been disposed.
            _BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Single-item save that always calls _salvar without checking FoiAtualizado, in its own new
    ''' transaction.
    ''' </summary>
    Public Sub Salvar(ByRef CteMDFeBO As CteMDFeBO)

        Try

            _BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If


            _BDados.FecharConexao()

            Using _Scope As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)

                _BDados.AbrirConexao()

                CteMDFeBO.DefinirBDados(_BDados)

                CteMDFeBO._salvar()

                _Scope.Complete()

            End Using


        Catch ex As Exception

            Throw ex

        Finally

            _BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Checks the Alterar permission, not Incluir, and returns an empty BO bound to BDados. The
    ''' connection is opened only for that check and is closed by Finally even though Return happens
    ''' inside Try.
    ''' </summary>
    Public Function Novo() As CteMDFeBO

        Try

            _BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If


            Return New CteMDFeBO(BDados)

        Catch ex As Exception

            Throw ex

        Finally

            _BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Inserts through the BO's own _incluir and returns its Integer result unchanged. Unlike the
    ''' save and delete methods it opens no TransactionScope, so the insert runs on the plain
    ''' connection.
    ''' </summary>
    Public Function Incluir(ByRef CteMDFe As CteMDFeBO) As Integer

        Try

            _BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' The BO is pointed at this class's BancoDeDados before inserting, so the insert uses
            ' the connection just opened.
            CteMDFe.DefinirBDados(_BDados)

            Return CteMDFe._incluir()

        Catch ex As Exception

            Throw ex

        Finally

            _BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Updates through _alterar, with the same connection handling as Incluir and no transaction
    ''' scope.
    ''' </summary>
    Public Sub Alterar(ByRef CteMDFe As CteMDFeBO)

        Try

            _BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            CteMDFe.DefinirBDados(_BDados)

            CteMDFe._alterar()

        Catch ex As Exception

            Throw ex

        Finally

            _BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one new transaction, so
    ''' a failure on any item rolls back the earlier deletes of this call.
    ''' </summary>
    Public Sub Excluir(ByRef CteMDFeBO As List(Of CteMDFeBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            _BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            _BDados.FecharConexao()

            Using _Scope As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)

                _BDados.AbrirConexao()

                For Each item In CteMDFeBO

                    item.DefinirBDados(_BDados)
                    item._excluir()

                Next

                _Scope.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            _BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Single-item delete with the same permission check and RequiresNew scope as the list version.
    ''' </summary>
    Public Sub Excluir(ByRef CteMDFeBO As CteMDFeBO, Optional ByVal IcSincronizando As Boolean = False)

        Try

            _BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            _BDados.FecharConexao()

            Using _Scope As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)

                _BDados.AbrirConexao()

                CteMDFeBO.DefinirBDados(_BDados)

                CteMDFeBO._excluir()

                _Scope.Complete()

            End Using


        Catch ex As Exception

            Throw ex

        Finally

            _BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Maps an operation name to a permission: each of the five listed names grants access, and any
    ''' other name, for example "Imprime", throws ErroGenericoException instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acesso = False
        ' The user is loaded through Contexto with this instance's UsuarioVO and BDados before the
        ' name is examined, for every name including unknown ones.
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)



        Select Case dsMetodo
            Case "Consultar"

                acesso = True

            Case "Incluir"

                acesso = True

            Case "Alterar"

                acesso = True

            Case "Excluir"

                acesso = True

            Case "Imprimir"

                acesso = True

            Case Else

                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        ' Because Case Else throws, the value returned is always True when this line is reached.
        Return acesso

    End Function

End Class
