''' <summary>
''' Manages loan records: it reads rows through the IEmprestimoDAL made by FabricaDeDados into
''' EmprestimoBO objects, passes saves and deletes on to those objects, and for whole-loan
''' operations also creates, rebuilds or removes the linked receivable or payable and cash or bank
''' entry. One BancoDeDados, held in _BDados, is shared with every object it creates or binds
''' through DefinirBDados. Public methods open that connection, run _acessoPermitido, which needs it
''' open, then close it and reopen it inside a RequiresNew TransactionScope so the writes enlist.
''' The Friend _consultar and _obter instead expect a connection the caller has already opened, and
''' they leave it open.
''' </summary>
Public Class EmprestimoBP
    ''' <summary>
    ''' Every EmprestimoBO this class builds, and every object it binds with DefinirBDados, gets
    ''' this same BancoDeDados, so they all work on one connection. The public methods open and
    ''' close it around their own work; when it came in through the Friend constructor, it is the
    ''' caller's object that gets opened and closed.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed together with BDados to Contexto._obterUsuario on each permission check. It is set
    ''' once in a constructor and never replaced afterwards, and the usuarioVO property returns this
    ''' same reference.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

#Region " Construtores "

    ''' <summary>
    ''' Always throws, because every instance needs a system module to build its BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe EmprestimoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Only the listed modules get a BancoDeDados; for any other value _BDados stays Nothing.
    ''' UsuarioVO is stored as given and used in every permission check.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' Each Case builds a BancoDeDados for the same module value it matched, so supporting a
        ' new module means adding a Case here. Every public method below calls methods on BDados,
        ' so an instance made with a module that is not listed cannot be used for any of them.
        Select Case NoModuloSistema
            Case Is = BriviLio.Valor.Comum.Enumerador.ModuloSistema.BACKUP : Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.BACKUP, "")

            Case Is = BriviLio.Valor.Comum.Enumerador.ModuloSistema.CONTABILSEAD : Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CONTABILSEAD, "")

            Case Is = BriviLio.Valor.Comum.Enumerador.ModuloSistema.CONTROLE : Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CONTROLE, "")

            Case Is = BriviLio.Valor.Comum.Enumerador.ModuloSistema.EXPORT : Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.EXPORT, "")

            Case Is = BriviLio.Valor.Comum.Enumerador.ModuloSistema.IMPORT : Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.IMPORT, "")

            Case Is = BriviLio.Valor.Comum.Enumerador.ModuloSistema.CONTROLEADM : Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CONTROLEADM, "")

            Case Is = BriviLio.Valor.Comum.Enumerador.ModuloSistema.IMPORTOFX : Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.IMPORTOFX, "")

            Case Is = BriviLio.Valor.Comum.Enumerador.ModuloSistema.EXPOXML : Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.EXPOXML, "")

            Case Is = BriviLio.Valor.Comum.Enumerador.ModuloSistema.CADNFE : Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CADNFE, "")

            Case Is = BriviLio.Valor.Comum.Enumerador.ModuloSistema.CADNFSE : Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CADNFSE, "")

            Case Is = BriviLio.Valor.Comum.Enumerador.ModuloSistema.PONTOETE : Me._BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.PONTOETE, "")
        End Select

        ' The user is stored whichever module was chosen, including one that matched no Case.
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Shares the caller's BancoDeDados, so this instance works on the caller's connection and
    ''' inside any transaction that connection is enlisted in.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' The BancoDeDados the caller passed is kept as it is. The public methods of this class
        ' still call AbrirConexao and FecharConexao on it, so calling one of them on an instance
        ' made here opens and closes the caller's connection as well.
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Returns the stored object itself, which is what each new EmprestimoBO is built with and what
    ''' DefinirBDados binds. A caller can hand it to another business object so that both work on
    ''' the same connection.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' _acessoPermitido reads the user through this property, not through the field.
    ''' </summary>
    Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

#End Region

#Region "Declaração dos Eventos"

    Public Event AndamentoEmprestimo(ByVal DsAndamento As String)
#End Region

#Region "Operações Públicas"

    ''' <summary>
    ''' Opens and closes its own connection. Every filter defaults to 0, Nothing or an empty string
    ''' and is passed to EmprestimoDAL._consultar as given. Returns an empty list when no row
    ''' matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdContaAReceber As Integer = 0, Optional ByVal CdEmprestimo As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtEmprestimoInicial As Date = Nothing, Optional ByVal DtEmprestimoFinal As Date = Nothing, Optional ByVal DtVencimentoInicial As Date = Nothing, Optional ByVal DtVencimentoFinal As Date = Nothing, Optional ByVal NoContasAPagar As Integer = 0, Optional ByVal NoDestinoRecurso As Integer = 0, Optional ByVal NoLancamentoCaixaGeral As Integer = 0, Optional ByVal NoLanCcBancaria As Integer = 0, Optional ByVal NoOperacao As Integer = 0, Optional ByVal NoOrigemRecurso As Integer = 0, Optional ByVal NmPessoa As String = "") _
                                             As System.Collections.Generic.List(Of EmprestimoBO)
        ' A DAL is fetched from the factory on each call, and nothing of it is kept between calls.
        Dim EmprestimoDAL As IEmprestimoDAL = FabricaDeDados.FabricarEmprestimoDAL
        ' Starts as Nothing so that the Finally block can tell whether a reader was ever returned.
        ' If AbrirConexao, the permission check or the DAL call throws, there is no reader to
        ' close.
        Dim drResult As System.Data.Common.DbDataReader = Nothing
        Dim EmprestimoBO As EmprestimoBO
        ' Created before the Try, so a query with no matching rows still returns an empty list and
        ' never Nothing.
        Dim colEmprestimoBO As System.Collections.Generic.List(Of EmprestimoBO) = New System.Collections.Generic.List(Of EmprestimoBO)()

        Try
            ' The connection is opened before the permission check because _acessoPermitido looks
            ' the user up through BDados.
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            ' All fourteen filters go to the DAL in this fixed positional order, which has to
            ' match the order its _consultar expects. The defaults 0, Nothing and an empty string
            ' are passed on unchanged, and whether they count as no filter is decided inside the
            ' DAL.
            drResult = EmprestimoDAL._consultar(Me.BDados, CdContaAReceber, CdEmprestimo, CdPessoaUsuaria,
                                                 DtEmprestimoInicial, DtEmprestimoFinal, DtVencimentoInicial,
                                                 DtVencimentoFinal, NoContasAPagar, NoDestinoRecurso,
                                                 NoLancamentoCaixaGeral, NoLanCcBancaria, NoOperacao,
                                                 NoOrigemRecurso, NmPessoa)

            ' Each Read moves to the next row, and the loop ends as soon as Read returns False.
            ' Zero rows therefore leave the list empty.
            While drResult.Read
                ' Every object gets this instance's BDados, so later _salvar, _alterar or _excluir
                ' calls on it use the same connection unless DefinirBDados rebinds it.
                EmprestimoBO = New EmprestimoBO(Me.BDados)

                ' Every DBNull becomes 0, Nothing, False or String.Empty. Code reading these
                ' objects therefore treats 0 as "no linked entry", as the > 0 checks in
                ' ExcluirEmprestimo do.
                With EmprestimoBO
                    ' Item returns an Object. The Is test compares it with the single DBNull
                    ' instance, which is how ADO.NET marks a SQL NULL in a reader.
                    If drResult.Item("Cd_Agencia") Is DBNull.Value Then
                        .CdAgencia = 0
                    Else
                        ' The Object value is converted to the property's type when it is
                        ' assigned. A column whose value cannot be converted throws
                        ' InvalidCastException, and the whole call fails through the Catch.
                        .CdAgencia = drResult.Item("Cd_Agencia")
                    End If
                    If drResult.Item("Cd_Banco") Is DBNull.Value Then
                        .CdBanco = 0
                    Else
                        .CdBanco = drResult.Item("Cd_Banco")
                    End If
                    If drResult.Item("Cd_Conta") Is DBNull.Value Then
                        .CdConta = 0
                    Else
                        .CdConta = drResult.Item("Cd_Conta")
                    End If
                    If drResult.Item("Cd_ContaAReceber") Is DBNull.Value Then
                        .CdContaAReceber = 0
                    Else
                        .CdContaAReceber = drResult.Item("Cd_ContaAReceber")
                    End If
                    If drResult.Item("Cd_Emprestimo") Is DBNull.Value Then
                        .CdEmprestimo = 0
                    Else
                        .CdEmprestimo = drResult.Item("Cd_Emprestimo")
                    End If
                    If drResult.Item("Cd_Pessoa") Is DBNull.Value Then
                        .CdPessoa = 0
                    Else
                        .CdPessoa = drResult.Item("Cd_Pessoa")
                    End If
                    If drResult.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = 0
                    Else
                        .CdPessoaUsuaria = drResult.Item("Cd_PessoaUsuaria")
                    End If
                    If drResult.Item("Dt_Emprestimo") Is DBNull.Value Then
                        ' Nothing for a Date is Date.MinValue, 01/01/0001 00:00:00. A NULL loan
                        ' date therefore cannot be told apart from that value, and callers
                        ' checking for a missing date compare it with Nothing or Date.MinValue.
                        .DtEmprestimo = Nothing
                    Else
                        .DtEmprestimo = drResult.Item("Dt_Emprestimo")
                    End If
                    If drResult.Item("Dt_Vencimento") Is DBNull.Value Then
                        .DtVencimento = Nothing
                    Else
                        .DtVencimento = drResult.Item("Dt_Vencimento")
                    End If
                    If drResult.Item("Ic_Sincronizado") Is DBNull.Value Then
                        ' A NULL flag reads as False, exactly like a stored False.
                        .IcSincronizado = False
                    Else
                        .IcSincronizado = drResult.Item("Ic_Sincronizado")
                    End If
                    If drResult.Item("No_ContasAPagar") Is DBNull.Value Then
                        .NoContasAPagar = 0
                    Else
                        .NoContasAPagar = drResult.Item("No_ContasAPagar")
                    End If
                    If drResult.Item("No_DestinoRecurso") Is DBNull.Value Then
                        .NoDestinoRecurso = 0
                    Else
                        .NoDestinoRecurso = drResult.Item("No_DestinoRecurso")
                    End If
                    If drResult.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                        .NoLancamentoCaixaGeral = 0
                    Else
                        .NoLancamentoCaixaGeral = drResult.Item("No_LancamentoCaixaGeral")
                    End If
                    If drResult.Item("No_LanCcBancaria") Is DBNull.Value Then
                        .NoLanCcBancaria = 0
                    Else
                        .NoLanCcBancaria = drResult.Item("No_LanCcBancaria")
                    End If
                    If drResult.Item("No_Operacao") Is DBNull.Value Then
                        .NoOperacao = 0
                    Else
                        .NoOperacao = drResult.Item("No_Operacao")
                    End If
                    If drResult.Item("No_OrigemRecurso") Is DBNull.Value Then
                        .NoOrigemRecurso = 0
                    Else
                        .NoOrigemRecurso = drResult.Item("No_OrigemRecurso")
                    End If
                    If drResult.Item("Vl_Emprestimo") Is DBNull.Value Then
                        ' A NULL amount becomes 0, so a row with no stored value looks like a loan
                        ' of 0.
                        .VlEmprestimo = 0
                    Else
                        .VlEmprestimo = drResult.Item("Vl_Emprestimo")
                    End If

                    ' The text columns fall back to String.Empty rather than Nothing, unlike the
                    ' dates, so callers can compare or concatenate them without a Nothing check.
                    If drResult.Item("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = String.Empty
                    Else
                        .NmPessoa = drResult.Item("Nm_Pessoa")
                    End If

                    If drResult.Item("Ds_Operacao") Is DBNull.Value Then
                        .DsOperacao = String.Empty
                    Else
                        .DsOperacao = drResult.Item("Ds_Operacao")
                    End If

                    If drResult.Item("Ds_OrigemRecurso") Is DBNull.Value Then
                        .DsOrigemRecurso = String.Empty
                    Else
                        .DsOrigemRecurso = drResult.Item("Ds_OrigemRecurso")
                    End If

                    If drResult.Item("Ds_DestinoRecurso") Is DBNull.Value Then
                        .DsDestinoRecurso = String.Empty
                    Else
                        .DsDestinoRecurso = drResult.Item("Ds_DestinoRecurso")
                    End If

                    ' NoCheckSum is carried on every loaded object. AlterarEmprestimo reloads the
                    ' row and copies this value onto the caller's object before its last _alterar.
                    If drResult.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = drResult.Item("No_CheckSum")
                    End If
                End With
                ' The object is added only after all its columns are mapped. If a conversion fails
                ' part way, that row never reaches the list, and the exception propagates instead
                ' of a partial list being returned.
                colEmprestimoBO.Add(EmprestimoBO)
            End While
        Catch ex As System.Exception
            ' Any failure is rethrown to the caller. The Finally block runs before the exception
            ' leaves, so the connection and the reader are closed on both paths.
            Throw ex
        Finally
            ' This pairs with the AbrirConexao at the top of the Try. The reader is closed only
            ' when the DAL actually returned one.
            Me.BDados.FecharConexao()
            If (drResult Is Nothing = False) Then
                drResult.Close()
            End If
        End Try

        ' Reached only when no exception escaped. The list holds one object per row read, in the
        ' order the reader returned them.
        Return colEmprestimoBO
    End Function

    ''' <summary>
    ''' At least one of the two codes must be nonzero, or this throws before touching the database.
    ''' Only the first row is read, and Nothing is returned when none matches.
    ''' </summary>
    Public Function Obter(ByRef CdEmprestimo As Integer, ByRef CdPessoaUsuaria As Integer) As EmprestimoBO
        ' And evaluates both sides, which does no harm for two Integer comparisons. For example
        ' (0, 7) or (12, 0) passes, while (0, 0) throws a plain System.Exception rather than
        ' ErroGenericoException, so a caller catching only the latter will not catch it.
        If ((CdEmprestimo = 0) And (CdPessoaUsuaria = 0)) Then
            Throw New System.Exception("Erro na consulta da Emprestimo, não foi informado o código para pesquisa")
        End If
        Dim EmprestimoDAL As IEmprestimoDAL = FabricaDeDados.FabricarEmprestimoDAL
        ' There is no initializer here, but a local reference in VB starts as Nothing, so the
        ' Finally test still works when an earlier step throws.
        Dim drResult As System.Data.Common.DbDataReader
        ' Stays Nothing when the reader has no row, and that Nothing is what the caller receives.
        Dim EmprestimoBO As EmprestimoBO = Nothing

        Try
            ' Opened for the permission lookup and the DAL read, and closed again in Finally. The
            ' returned object keeps this BDados, but the connection is already closed by the time
            ' the caller gets it.
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Both codes are passed as given. A 0 in either of them goes to the DAL unchanged, and
            ' which rows it then matches is decided there.
            drResult = EmprestimoDAL._obter(Me.BDados, CdEmprestimo, CdPessoaUsuaria)
            If (drResult.Read) Then
                EmprestimoBO = New EmprestimoBO(Me.BDados)

                ' The column mapping is the same as in Consultar.
                With EmprestimoBO
                    If drResult.Item("Cd_Agencia") Is DBNull.Value Then
                        .CdAgencia = 0
                    Else
                        .CdAgencia = drResult.Item("Cd_Agencia")
                    End If
                    If drResult.Item("Cd_Banco") Is DBNull.Value Then
                        .CdBanco = 0
                    Else
                        .CdBanco = drResult.Item("Cd_Banco")
                    End If
                    If drResult.Item("Cd_Conta") Is DBNull.Value Then
                        .CdConta = 0
                    Else
                        .CdConta = drResult.Item("Cd_Conta")
                    End If
                    If drResult.Item("Cd_ContaAReceber") Is DBNull.Value Then
                        .CdContaAReceber = 0
                    Else
                        .CdContaAReceber = drResult.Item("Cd_ContaAReceber")
                    End If
                    If drResult.Item("Cd_Emprestimo") Is DBNull.Value Then
                        .CdEmprestimo = 0
                    Else
                        .CdEmprestimo = drResult.Item("Cd_Emprestimo")
                    End If
                    If drResult.Item("Cd_Pessoa") Is DBNull.Value Then
                        .CdPessoa = 0
                    Else
                        .CdPessoa = drResult.Item("Cd_Pessoa")
                    End If
                    If drResult.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = 0
                    Else
                        .CdPessoaUsuaria = drResult.Item("Cd_PessoaUsuaria")
                    End If
                    If drResult.Item("Dt_Emprestimo") Is DBNull.Value Then
                        .DtEmprestimo = Nothing
                    Else
                        .DtEmprestimo = drResult.Item("Dt_Emprestimo")
                    End If
                    If drResult.Item("Dt_Vencimento") Is DBNull.Value Then
                        .DtVencimento = Nothing
                    Else
                        .DtVencimento = drResult.Item("Dt_Vencimento")
                    End If
                    If drResult.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = False
                    Else
                        .IcSincronizado = drResult.Item("Ic_Sincronizado")
                    End If
                    If drResult.Item("No_ContasAPagar") Is DBNull.Value Then
                        .NoContasAPagar = 0
                    Else
                        .NoContasAPagar = drResult.Item("No_ContasAPagar")
                    End If
                    If drResult.Item("No_DestinoRecurso") Is DBNull.Value Then
                        .NoDestinoRecurso = 0
                    Else
                        .NoDestinoRecurso = drResult.Item("No_DestinoRecurso")
                    End If
                    If drResult.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                        .NoLancamentoCaixaGeral = 0
                    Else
                        .NoLancamentoCaixaGeral = drResult.Item("No_LancamentoCaixaGeral")
                    End If
                    If drResult.Item("No_LanCcBancaria") Is DBNull.Value Then
                        .NoLanCcBancaria = 0
                    Else
                        .NoLanCcBancaria = drResult.Item("No_LanCcBancaria")
                    End If
                    If drResult.Item("No_Operacao") Is DBNull.Value Then
                        .NoOperacao = 0
                    Else
                        .NoOperacao = drResult.Item("No_Operacao")
                    End If
                    If drResult.Item("No_OrigemRecurso") Is DBNull.Value Then
                        .NoOrigemRecurso = 0
                    Else
                        .NoOrigemRecurso = drResult.Item("No_OrigemRecurso")
                    End If
                    If drResult.Item("Vl_Emprestimo") Is DBNull.Value Then
                        .VlEmprestimo = 0
                    Else
                        .VlEmprestimo = drResult.Item("Vl_Emprestimo")
                    End If

                    If drResult.Item("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = String.Empty
                    Else
                        .NmPessoa = drResult.Item("Nm_Pessoa")
                    End If

                    If drResult.Item("Ds_Operacao") Is DBNull.Value Then
                        .DsOperacao = String.Empty
                    Else
                        .DsOperacao = drResult.Item("Ds_Operacao")
                    End If

                    If drResult.Item("Ds_OrigemRecurso") Is DBNull.Value Then
                        .DsOrigemRecurso = String.Empty
                    Else
                        .DsOrigemRecurso = drResult.Item("Ds_OrigemRecurso")
                    End If

                    If drResult.Item("Ds_DestinoRecurso") Is DBNull.Value Then
                        .DsDestinoRecurso = String.Empty
                    Else
                        .DsDestinoRecurso = drResult.Item("Ds_DestinoRecurso")
                    End If

                    If drResult.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = drResult.Item("No_CheckSum")
                    End If


                End With
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Because the connection closes before the caller sees the object, any later database
            ' work on it needs an open connection, which the Salvar, Alterar and Excluir methods
            ' provide by opening BDados themselves.
            Me.BDados.FecharConexao()
            If (drResult Is Nothing = False) Then
                drResult.Close()
            End If
        End Try

        Return EmprestimoBO
    End Function

#End Region

#Region "Operações Internas"


    ''' <summary>
    ''' Same as Consultar, but it uses the connection the caller already opened and leaves it open,
    ''' so it can run inside the caller's transaction.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdContaAReceber As Integer = 0, Optional ByVal CdEmprestimo As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtEmprestimoInicial As Date = Nothing, Optional ByVal DtEmprestimoFinal As Date = Nothing, Optional ByVal DtVencimentoInicial As Date = Nothing, Optional ByVal DtVencimentoFinal As Date = Nothing, Optional ByVal NoContasAPagar As Integer = 0, Optional ByVal NoDestinoRecurso As Integer = 0, Optional ByVal NoLancamentoCaixaGeral As Integer = 0, Optional ByVal NoLanCcBancaria As Integer = 0, Optional ByVal NoOperacao As Integer = 0, Optional ByVal NoOrigemRecurso As Integer = 0, Optional ByVal NmPessoa As String = "") _
                                               As System.Collections.Generic.List(Of EmprestimoBO)
        ' Same DAL call as Consultar but with no AbrirConexao or FecharConexao, so the lifetime of
        ' the connection belongs entirely to the caller.
        Dim EmprestimoDAL As IEmprestimoDAL = FabricaDeDados.FabricarEmprestimoDAL
        Dim drResult As System.Data.Common.DbDataReader = Nothing
        Dim EmprestimoBO As EmprestimoBO
        Dim colEmprestimoBO As System.Collections.Generic.List(Of EmprestimoBO) = New System.Collections.Generic.List(Of EmprestimoBO)()

        Try
            ' The caller has to open BDados first. The permission lookup uses it, and nothing in
            ' this method opens it.
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drResult = EmprestimoDAL._consultar(Me.BDados, CdContaAReceber, CdEmprestimo, CdPessoaUsuaria,
                                                 DtEmprestimoInicial, DtEmprestimoFinal, DtVencimentoInicial,
                                                 DtVencimentoFinal, NoContasAPagar, NoDestinoRecurso,
                                                 NoLancamentoCaixaGeral, NoLanCcBancaria, NoOperacao,
                                                 NoOrigemRecurso, NmPessoa)

            While drResult.Read
                ' Each object shares the caller's BDados, so it can keep working on that
                ' still-open connection after this method returns.
                EmprestimoBO = New EmprestimoBO(Me.BDados)

                ' The column mapping is the same as in Consultar.
                With EmprestimoBO
                    If drResult.Item("Cd_Agencia") Is DBNull.Value Then
                        .CdAgencia = 0
                    Else
                        .CdAgencia = drResult.Item("Cd_Agencia")
                    End If
                    If drResult.Item("Cd_Banco") Is DBNull.Value Then
                        .CdBanco = 0
                    Else
                        .CdBanco = drResult.Item("Cd_Banco")
                    End If
                    If drResult.Item("Cd_Conta") Is DBNull.Value Then
                        .CdConta = 0
                    Else
                        .CdConta = drResult.Item("Cd_Conta")
                    End If
                    If drResult.Item("Cd_ContaAReceber") Is DBNull.Value Then
                        .CdContaAReceber = 0
                    Else
                        .CdContaAReceber = drResult.Item("Cd_ContaAReceber")
                    End If
                    If drResult.Item("Cd_Emprestimo") Is DBNull.Value Then
                        .CdEmprestimo = 0
                    Else
                        .CdEmprestimo = drResult.Item("Cd_Emprestimo")
                    End If
                    If drResult.Item("Cd_Pessoa") Is DBNull.Value Then
                        .CdPessoa = 0
                    Else
                        .CdPessoa = drResult.Item("Cd_Pessoa")
                    End If
                    If drResult.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = 0
                    Else
                        .CdPessoaUsuaria = drResult.Item("Cd_PessoaUsuaria")
                    End If
                    If drResult.Item("Dt_Emprestimo") Is DBNull.Value Then
                        .DtEmprestimo = Nothing
                    Else
                        .DtEmprestimo = drResult.Item("Dt_Emprestimo")
                    End If
                    If drResult.Item("Dt_Vencimento") Is DBNull.Value Then
                        .DtVencimento = Nothing
                    Else
                        .DtVencimento = drResult.Item("Dt_Vencimento")
                    End If
                    If drResult.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = False
                    Else
                        .IcSincronizado = drResult.Item("Ic_Sincronizado")
                    End If
                    If drResult.Item("No_ContasAPagar") Is DBNull.Value Then
                        .NoContasAPagar = 0
                    Else
                        .NoContasAPagar = drResult.Item("No_ContasAPagar")
                    End If
                    If drResult.Item("No_DestinoRecurso") Is DBNull.Value Then
                        .NoDestinoRecurso = 0
                    Else
                        .NoDestinoRecurso = drResult.Item("No_DestinoRecurso")
                    End If
                    If drResult.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                        .NoLancamentoCaixaGeral = 0
                    Else
                        .NoLancamentoCaixaGeral = drResult.Item("No_LancamentoCaixaGeral")
                    End If
                    If drResult.Item("No_LanCcBancaria") Is DBNull.Value Then
                        .NoLanCcBancaria = 0
                    Else
                        .NoLanCcBancaria = drResult.Item("No_LanCcBancaria")
                    End If
                    If drResult.Item("No_Operacao") Is DBNull.Value Then
                        .NoOperacao = 0
                    Else
                        .NoOperacao = drResult.Item("No_Operacao")
                    End If
                    If drResult.Item("No_OrigemRecurso") Is DBNull.Value Then
                        .NoOrigemRecurso = 0
                    Else
                        .NoOrigemRecurso = drResult.Item("No_OrigemRecurso")
                    End If
                    If drResult.Item("Vl_Emprestimo") Is DBNull.Value Then
                        .VlEmprestimo = 0
                    Else
                        .VlEmprestimo = drResult.Item("Vl_Emprestimo")
                    End If

                    If drResult.Item("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = String.Empty
                    Else
                        .NmPessoa = drResult.Item("Nm_Pessoa")
                    End If

                    If drResult.Item("Ds_Operacao") Is DBNull.Value Then
                        .DsOperacao = String.Empty
                    Else
                        .DsOperacao = drResult.Item("Ds_Operacao")
                    End If

                    If drResult.Item("Ds_OrigemRecurso") Is DBNull.Value Then
                        .DsOrigemRecurso = String.Empty
                    Else
                        .DsOrigemRecurso = drResult.Item("Ds_OrigemRecurso")
                    End If

                    If drResult.Item("Ds_DestinoRecurso") Is DBNull.Value Then
                        .DsDestinoRecurso = String.Empty
                    Else
                        .DsDestinoRecurso = drResult.Item("Ds_DestinoRecurso")
                    End If

                    If drResult.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = drResult.Item("No_CheckSum")
                    End If

                End With
                colEmprestimoBO.Add(EmprestimoBO)
            End While
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Only the reader is closed. That matters here because the connection stays open for
            ' whatever commands the caller runs next.
            If (drResult Is Nothing = False) Then
                drResult.Close()
            End If
        End Try

        ' An empty list when nothing matched. The connection is left exactly as the caller opened
        ' it.
        Return colEmprestimoBO
    End Function

    ''' <summary>
    ''' Same as Obter, but on the caller's open connection, which it leaves open. The same rule
    ''' applies: at least one code must be nonzero.
    ''' </summary>
    Friend Function _obter(ByRef CdEmprestimo As Integer, ByRef CdPessoaUsuaria As Integer) As EmprestimoBO
        ' Checked before any database work, so an invalid pair of codes throws even when no
        ' connection is open.
        If ((CdEmprestimo = 0) And (CdPessoaUsuaria = 0)) Then
            Throw New System.Exception("Erro na consulta da Emprestimo, não foi informado o código para pesquisa")
        End If
        Dim EmprestimoDAL As IEmprestimoDAL = FabricaDeDados.FabricarEmprestimoDAL
        Dim drResult As System.Data.Common.DbDataReader
        Dim EmprestimoBO As EmprestimoBO = Nothing

        Try
            ' As in _consultar, BDados must already be open, because the user lookup runs on it.
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drResult = EmprestimoDAL._obter(Me.BDados, CdEmprestimo, CdPessoaUsuaria)
            If (drResult.Read) Then
                ' Built on the caller's BDados, so the object can take part in the caller's
                ' further work on that connection.
                EmprestimoBO = New EmprestimoBO(Me.BDados)

                ' The column mapping is the same as in Consultar.
                With EmprestimoBO
                    If drResult.Item("Cd_Agencia") Is DBNull.Value Then
                        .CdAgencia = 0
                    Else
                        .CdAgencia = drResult.Item("Cd_Agencia")
                    End If
                    If drResult.Item("Cd_Banco") Is DBNull.Value Then
                        .CdBanco = 0
                    Else
                        .CdBanco = drResult.Item("Cd_Banco")
                    End If
                    If drResult.Item("Cd_Conta") Is DBNull.Value Then
                        .CdConta = 0
                    Else
                        .CdConta = drResult.Item("Cd_Conta")
                    End If
                    If drResult.Item("Cd_ContaAReceber") Is DBNull.Value Then
                        .CdContaAReceber = 0
                    Else
                        .CdContaAReceber = drResult.Item("Cd_ContaAReceber")
                    End If
                    If drResult.Item("Cd_Emprestimo") Is DBNull.Value Then
                        .CdEmprestimo = 0
                    Else
                        .CdEmprestimo = drResult.Item("Cd_Emprestimo")
                    End If
                    If drResult.Item("Cd_Pessoa") Is DBNull.Value Then
                        .CdPessoa = 0
                    Else
                        .CdPessoa = drResult.Item("Cd_Pessoa")
                    End If
                    If drResult.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = 0
                    Else
                        .CdPessoaUsuaria = drResult.Item("Cd_PessoaUsuaria")
                    End If
                    If drResult.Item("Dt_Emprestimo") Is DBNull.Value Then
                        .DtEmprestimo = Nothing
                    Else
                        .DtEmprestimo = drResult.Item("Dt_Emprestimo")
                    End If
                    If drResult.Item("Dt_Vencimento") Is DBNull.Value Then
                        .DtVencimento = Nothing
                    Else
                        .DtVencimento = drResult.Item("Dt_Vencimento")
                    End If
                    If drResult.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = False
                    Else
                        .IcSincronizado = drResult.Item("Ic_Sincronizado")
                    End If
                    If drResult.Item("No_ContasAPagar") Is DBNull.Value Then
                        .NoContasAPagar = 0
                    Else
                        .NoContasAPagar = drResult.Item("No_ContasAPagar")
                    End If
                    If drResult.Item("No_DestinoRecurso") Is DBNull.Value Then
                        .NoDestinoRecurso = 0
                    Else
                        .NoDestinoRecurso = drResult.Item("No_DestinoRecurso")
                    End If
                    If drResult.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                        .NoLancamentoCaixaGeral = 0
                    Else
                        .NoLancamentoCaixaGeral = drResult.Item("No_LancamentoCaixaGeral")
                    End If
                    If drResult.Item("No_LanCcBancaria") Is DBNull.Value Then
                        .NoLanCcBancaria = 0
                    Else
                        .NoLanCcBancaria = drResult.Item("No_LanCcBancaria")
                    End If
                    If drResult.Item("No_Operacao") Is DBNull.Value Then
                        .NoOperacao = 0
                    Else
                        .NoOperacao = drResult.Item("No_Operacao")
                    End If
                    If drResult.Item("No_OrigemRecurso") Is DBNull.Value Then
                        .NoOrigemRecurso = 0
                    Else
                        .NoOrigemRecurso = drResult.Item("No_OrigemRecurso")
                    End If
                    If drResult.Item("Vl_Emprestimo") Is DBNull.Value Then
                        .VlEmprestimo = 0
                    Else
                        .VlEmprestimo = drResult.Item("Vl_Emprestimo")
                    End If

                    If drResult.Item("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = String.Empty
                    Else
                        .NmPessoa = drResult.Item("Nm_Pessoa")
                    End If

                    If drResult.Item("Ds_Operacao") Is DBNull.Value Then
                        .DsOperacao = String.Empty
                    Else
                        .DsOperacao = drResult.Item("Ds_Operacao")
                    End If

                    If drResult.Item("Ds_OrigemRecurso") Is DBNull.Value Then
                        .DsOrigemRecurso = String.Empty
                    Else
                        .DsOrigemRecurso = drResult.Item("Ds_OrigemRecurso")
                    End If

                    If drResult.Item("Ds_DestinoRecurso") Is DBNull.Value Then
                        .DsDestinoRecurso = String.Empty
                    Else
                        .DsDestinoRecurso = drResult.Item("Ds_DestinoRecurso")
                    End If

                    If drResult.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = drResult.Item("No_CheckSum")
                    End If

                End With
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the caller's connection stays open.
            If (drResult Is Nothing = False) Then
                drResult.Close()
            End If
        End Try

        ' Nothing when the reader had no row. In either case the connection is still open for the
        ' caller.
        Return EmprestimoBO
    End Function

#End Region

#Region "Persistencia"

    Public Sub Salvar(ByRef EmprestimoBO As System.Collections.Generic.List(Of EmprestimoBO))
        Try
            ' Opened only so that _acessoPermitido can look the user up. It is closed again before
            ' the transaction starts.
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'FechaConexao pois e TransationScope
            Me.BDados.FecharConexao()
            ' All changed items are saved in one new transaction: if any _salvar throws, none is
            ' kept. Items whose FoiAtualizado is False are skipped.
            Using scope As System.Transactions.TransactionScope = New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)

                ' The connection is opened inside the scope so that it enlists in the ambient
                ' transaction. A connection opened before the scope would not take part in it.
                Me.BDados.AbrirConexao()
                ' An empty list opens the scope, saves nothing and completes. The items are saved
                ' in list order.
                For Each jEmprestimo As EmprestimoBO In EmprestimoBO
                    ' FoiAtualizado is asked of each item. Only items that answer True are bound
                    ' and saved, so unchanged items send nothing to the database.
                    If (jEmprestimo.FoiAtualizado()) Then
                        ' An item may have been built with another BancoDeDados, so it is rebound
                        ' here. Its _salvar then runs on this connection, which was opened inside
                        ' the scope and is enlisted in it.
                        jEmprestimo.DefinirBDados(Me.BDados)
                        jEmprestimo._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar returned normally. If one throws, the
                ' Using block disposes the scope without Complete and the transaction rolls back,
                ' including the items saved before the failing one.
                scope.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Closes the connection opened inside the scope, on success and on failure alike.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Saves the object whether or not FoiAtualizado is set.
    ''' </summary>
    Public Sub Salvar(ByRef EmprestimoBO As EmprestimoBO)
        Try
            ' As in the list overload, the connection is opened here only for the permission
            ' lookup.
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'FechaConexao pois e TransationScope
            Me.BDados.FecharConexao()
            ' RequiresNew always starts its own transaction, even inside a caller's scope, so this
            ' save commits or rolls back independently of any outer transaction.
            Using scope As System.Transactions.TransactionScope = New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                ' The object is bound to this connection even if it came from another instance or
                ' was built with another BancoDeDados.
                EmprestimoBO.DefinirBDados(Me.BDados)
                EmprestimoBO._salvar()
                ' If _salvar throws, this line is skipped and disposing the scope rolls the save
                ' back.
                scope.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Only checks permission and returns an unsaved object bound to this BDados.
    ''' </summary>
    Public Function Novo() As EmprestimoBO
        Try
            ' The connection is needed only for the permission lookup; no row is written here.
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Returning from inside the Try still runs Finally, so the connection is closed by the
            ' time the caller holds the object. The object keeps this BDados for its own later
            ' calls.
            Return New EmprestimoBO(Me.BDados)
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' There is no transaction scope here. The result is whatever _incluir returns.
    ''' </summary>
    Public Function Incluir(ByRef Emprestimo As EmprestimoBO) As Integer
        Try
            ' The insert runs on a connection opened here, outside any TransactionScope created by
            ' this method.
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' Binding makes _incluir use the connection that was just opened and checked.
            Emprestimo.DefinirBDados(Me.BDados)
            ' Returned from inside the Try, so Finally closes the connection after _incluir has
            ' produced its value and before the caller receives it.
            Return Emprestimo._incluir()
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' There is no transaction scope here either; _alterar runs on a plain open connection.
    ''' </summary>
    Public Sub Alterar(ByRef Emprestimo As EmprestimoBO)
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The caller's object is rebound so that its update runs on this instance's open
            ' connection.
            Emprestimo.DefinirBDados(Me.BDados)
            ' A failure in _alterar is rethrown, and the connection is still closed in Finally.
            Emprestimo._alterar()
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list after an Excluir permission check. Unlike the list overload
    ''' of Salvar, there is no FoiAtualizado filter, so each item is passed to _excluir.
    ''' </summary>
    Public Sub Excluir(ByRef EmprestimoBO As System.Collections.Generic.List(Of EmprestimoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            'FechaConexao pois e TransationScope
            Me.BDados.FecharConexao()
            ' Every item in the list is deleted in one transaction, or none is.
            Using scope As System.Transactions.TransactionScope = New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                For Each jEmprestimo As EmprestimoBO In EmprestimoBO
                    ' Each item is rebound before its _excluir, so every delete uses the
                    ' connection enlisted in the scope. An empty list completes with nothing
                    ' deleted.
                    jEmprestimo.DefinirBDados(Me.BDados)
                    jEmprestimo._excluir()
                Next
                scope.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same permission check and RequiresNew pattern as the list overload, for a single
    ''' object. The object is rebound to this BDados first, so it may have been loaded through
    ''' another instance.
    ''' </summary>
    Public Sub Excluir(ByRef EmprestimoBO As EmprestimoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            'FechaConexao pois e TransationScope
            Me.BDados.FecharConexao()
            ' The single delete also runs in its own RequiresNew transaction.
            Using scope As System.Transactions.TransactionScope = New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                EmprestimoBO.DefinirBDados(Me.BDados)
                EmprestimoBO._excluir()
                scope.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Operações Privadas"

    ''' <summary>
    ''' Never returns False. Every known name gives True, and any other name, including a misspelt
    ''' one, throws. "Impremir" is matched exactly as written.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim result As Boolean = False
        ' The user lookup receives BDados, and every public caller opens the connection before
        ' calling this.
        Dim VuUsuario As UsuarioBO = BriviLio.Valor.Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' Callers in this class pass the literal names "Consultar", "Incluir", "Alterar" and
        ' "Excluir". A new operation name must be added here as a Case, or every call that uses it
        ' throws.
        Select Case dsMetodo
            Case "Consultar"
                result = True

            Case "Incluir"
                result = True

            Case "Alterar"
                result = True

            Case "Excluir"
                result = True

            Case "Impremir"
                result = True

            Case Else
                ' The method name is placed into the message together with the support hint. The
                ' exception type is ErroGenericoException, the same type the callers throw for a
                ' refusal.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select
        ' Reached only through one of the named Cases, each of which has set the result to True.
        Return result
    End Function

#End Region

#Region "Incluir Emprestimo"

    ''' <summary>
    ''' Records a new loan and its linked entries in one transaction and returns the key from the
    ''' loan insert. Linked entries are inserted first because their keys are stored on the loan
    ''' row. If any insert throws, the scope is not completed and none of the rows remain.
    ''' </summary>
    Public Function IncluirEmprestimo(ByVal EmprestimoBO As EmprestimoBO) As Integer
        ' Stays 0 unless the loan insert runs. On any exception the method rethrows, so 0 is never
        ' returned for a failure.
        Dim CdEmprestimo As Integer
        Try
            ' Opened for the permission lookup and closed again before the scope, so the
            ' transactional work can reopen it inside.
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            'FechaConexao pois e TransationScope
            Me.BDados.FecharConexao()
            ' Every insert below shares this one scope, and nothing is committed before
            ' scope.Complete at the end.
            Using scope As System.Transactions.TransactionScope = New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' All four keys start at 0. The branches below assign exactly one of
                ' CdContaAReceber and NoContasAPagar, and exactly one of NoLancamentoCaixaGeral
                ' and NoLanCcBancaria; the other two stay 0.
                Dim CdContaAReceber As Integer
                Dim NoContasAPagar As Integer
                Dim NoLancamentoCaixaGeral As Integer
                Dim NoLanCcBancaria As Integer
                ' NoOperacao 1 is a loan granted: a receivable from CdPessoa, with money leaving
                ' cash or bank. Any other value is a loan taken: a payable to CdPessoa, with money
                ' coming in. For example, granting 1000 from the bank creates a receivable with
                ' VlDebito and VlSaldo of 1000 and a bank entry of -1000.
                If EmprestimoBO.NoOperacao = 1 Then
                    ' Built on BDados, which was opened inside the scope, so this insert joins the
                    ' loan's transaction.
                    Dim ContaAReceberBO As ContaAReceberBO = New ContaAReceberBO(Me.BDados)
                    With ContaAReceberBO
                        .CdPessoaUsuaria = EmprestimoBO.CdPessoaUsuaria
                        .CdContaAReceber = 0
                        'conta A Receber 5 Empréstimos
                        .CdTipoContaAReceber = 5
                        ' The receivable's emission date is the loan date, not today; today's date
                        ' is used only for DtLanc.
                        .DtEmissao = EmprestimoBO.DtEmprestimo
                        'Situação Pagamento 1 - Pendente/Vencer
                        .NoSituacaoPagamento = 1
                        .DtVencimento = EmprestimoBO.DtVencimento
                        ' Both due-date fields start equal to the loan's due date.
                        .DtVencPro = EmprestimoBO.DtVencimento
                        .VlDebito = EmprestimoBO.VlEmprestimo
                        .VlDesPag = 0
                        .VlAcrPag = 0
                        .VlPagamentos = 0
                        ' VlDebito and VlSaldo start equal and VlPagamentos is 0.
                        ' ExcluirEmprestimo later refuses to delete this receivable once
                        ' VlPagamentos is above 0.
                        .VlSaldo = EmprestimoBO.VlEmprestimo
                        ' This records today's date with no time part. The dates tied to the loan
                        ' itself come from DtEmprestimo and DtVencimento.
                        .DtLanc = Date.Parse(Now.Date)
                        .IcEFechamento = 0
                        ' With QtDiasConCobIns = 30, for example, DtIncInsoluvel falls 30 days
                        ' after DtVencimento.
                        .DtIncInsoluvel = EmprestimoBO.DtVencimento.AddDays(BriviLio.Valor.Contexto.EmpresaUsuariaBO.QtDiasConCobIns)
                        .CdOrigem = 10
                        .CdRecebimentoOrigem = 0
                        .CdPessoa = EmprestimoBO.CdPessoa
                        .CdCarCob = 1
                        ' CdFuncionario comes from Contexto, not from the loan object, so it
                        ' records the session's employee.
                        .CdFuncionario = BriviLio.Valor.Contexto.CdFuncionario
                        ' VlComJuros equals the principal at creation. For example, a loan of 1000
                        ' gives VlDebito, VlSaldo and VlComJuros of 1000 each.
                        .VlComJuros = EmprestimoBO.VlEmprestimo
                        .QtDiasAtraso = 0
                        .DsObservacao = "GERADO A PARTIR DE EMPRESTIMO"
                        .IcAvalista = 0
                        .NoTipoFaturamento = 0
                        ' This receivable is marked False for IcLancamentoFeitoPeloSistema, while
                        ' the cash, bank and payable entries created in this method are marked
                        ' True.
                        .IcLancamentoFeitoPeloSistema = False

                        ' The receivable's key is kept so that it can be written onto the loan row
                        ' at the end of the scope.
                        CdContaAReceber = ._incluir()
                    End With
                    ' NoOrigemRecurso 1 takes the money from the general cash. Any other value
                    ' takes it from the bank account given by CdBanco, CdAgencia and CdConta, so
                    ' those must be filled in.
                    If EmprestimoBO.NoOrigemRecurso = 1 Then
                        ' The cash entry is dated with the loan date. None of the fields set on it
                        ' refers to the receivable; the two are linked only through the keys
                        ' stored on the loan.
                        Dim LanCaixaGeralBO As LanCaixaGeralBO = New LanCaixaGeralBO(Me.BDados)
                        With LanCaixaGeralBO
                            .CdPessoaUsuaria = EmprestimoBO.CdPessoaUsuaria
                            .NoLancamentoCaixaGeral = Nothing
                            .DtLancamento = EmprestimoBO.DtEmprestimo
                            ' The amount is negative because the money leaves.
                            .VlLancamento = EmprestimoBO.VlEmprestimo * -1
                            .DsHistorico = "EMPRESTIMO CEDIDO"
                            .IcLancamentoFeitoPeloSistema = True
                            .NoSequenciaLancamentoCaixa = Nothing
                            ' The key of the new cash entry is kept for the loan row.
                            NoLancamentoCaixaGeral = ._incluir()
                        End With
                    Else
                        Dim LanCcBancariaBO As LanCcBancariaBO = New LanCcBancariaBO(Me.BDados)
                        With LanCcBancariaBO
                            .CdPessoaUsuaria = EmprestimoBO.CdPessoaUsuaria
                            .NoLanCcBancaria = Nothing
                            .CdBanco = EmprestimoBO.CdBanco
                            .CdAgencia = EmprestimoBO.CdAgencia
                            .CdConta = EmprestimoBO.CdConta
                            'NO_TIPO_LAN_CCB 49 - Empréstimos Cedidos	2 - Débito	
                            .CdTipoLanCCBancaria = 49
                            ' New bank entries start unreconciled. AlterarEmprestimo and
                            ' ExcluirEmprestimo refuse to delete one once IcConciliado is set.
                            .IcConciliado = 0
                            ' DtLanRealizado is today while DtLanPrevisto is the loan date. For
                            ' example, a loan dated the 3rd and entered on the 10th gives previsto
                            ' the 3rd and realizado the 10th.
                            .DtLanRealizado = Date.Parse(Now.Date)
                            .DtLanPrevisto = EmprestimoBO.DtEmprestimo
                            .VlLancamento = EmprestimoBO.VlEmprestimo * -1
                            .DsHistorico = "EMPRESTIMO CEDIDO"
                            .IcLancamentoFeitoPeloSistema = True
                            ' The key of the new bank entry is kept for the loan row.
                            NoLanCcBancaria = ._incluir()
                        End With
                    End If
                Else
                    ' A loan taken creates a payable instead of a receivable, with the same
                    ' principal in VlDebito and VlSaldoDebito.
                    Dim ContaAPagarBO As ContaAPagarBO = New ContaAPagarBO(Me.BDados)
                    With ContaAPagarBO
                        .CdPessoaUsuaria = EmprestimoBO.CdPessoaUsuaria
                        ' NoContasAPagar is still 0 at this point. The key returned by _incluir is
                        ' stored in it below.
                        .NoContasAPagar = NoContasAPagar
                        ' NoSituacao 1 is the only situation in which AlterarEmprestimo and
                        ' ExcluirEmprestimo will delete this payable.
                        .NoSituacao = 1
                        .QtDiasProtesto = 0
                        .DtVencimento = EmprestimoBO.DtVencimento
                        .VlMoraDiaria = 0
                        .VlDebito = EmprestimoBO.VlEmprestimo
                        .VlAcrescimo = 0
                        .VlMoraMulta = 0
                        .VlDescontos = 0
                        .VlPagamentos = 0
                        .VlSaldoDebito = EmprestimoBO.VlEmprestimo
                        'NO_TIPO_CONTA 4 - EMPRESTIMOS OBTIDOS	GERADO A PARTIR DE EMPRESTIMO					
                        .CdTipoContaAPagar = 4
                        ' The payable's entry date is today, while its due date comes from the
                        ' loan.
                        .DtLancamento = Date.Parse(Now.Date)
                        .IcLancamentoFeitoPeloSistema = True
                        .CdPessoa = EmprestimoBO.CdPessoa
                        ' The payable's key replaces the 0 held in the local.
                        NoContasAPagar = ._incluir()
                    End With
                    ' NoDestinoRecurso 1 puts the money into the general cash. Any other value
                    ' puts it into the bank account given by CdBanco, CdAgencia and CdConta.
                    If EmprestimoBO.NoDestinoRecurso = 1 Then
                        ' The cash entry for money coming in uses the loan date, like the one for
                        ' money going out.
                        Dim LanCaixaGeralBO As LanCaixaGeralBO = New LanCaixaGeralBO(Me.BDados)
                        With LanCaixaGeralBO
                            .CdPessoaUsuaria = EmprestimoBO.CdPessoaUsuaria
                            .NoLancamentoCaixaGeral = Nothing
                            .DtLancamento = EmprestimoBO.DtEmprestimo
                            ' The amount is positive because the money comes in.
                            .VlLancamento = EmprestimoBO.VlEmprestimo
                            .DsHistorico = "AQUISIÇÃO DE EMPRESTIMO"
                            .IcLancamentoFeitoPeloSistema = True
                            .NoSequenciaLancamentoCaixa = Nothing
                            NoLancamentoCaixaGeral = ._incluir()
                        End With
                    Else
                        Dim LanCcBancariaBO As LanCcBancariaBO = New LanCcBancariaBO(Me.BDados)
                        With LanCcBancariaBO
                            .CdPessoaUsuaria = EmprestimoBO.CdPessoaUsuaria
                            .NoLanCcBancaria = Nothing
                            .CdBanco = EmprestimoBO.CdBanco
                            .CdAgencia = EmprestimoBO.CdAgencia
                            .CdConta = EmprestimoBO.CdConta
                            'NO_TIPO_LAN_CCB 49 - Empréstimos Cedidos	2 - Débito	
                            .CdTipoLanCCBancaria = 49
                            .IcConciliado = 0
                            .DtLanRealizado = Date.Parse(Now.Date)
                            .DtLanPrevisto = EmprestimoBO.DtEmprestimo
                            ' A positive amount here mirrors the negative one used for a loan
                            ' granted. For example, 1000 taken into the bank gives a bank entry of
                            ' +1000 and a payable of 1000.
                            .VlLancamento = EmprestimoBO.VlEmprestimo
                            .DsHistorico = "AQUISIÇÃO DE EMPRESTIMO"
                            .IcLancamentoFeitoPeloSistema = True
                            ' The key of the new bank entry is kept for the loan row.
                            NoLanCcBancaria = ._incluir()
                        End With
                    End If
                End If
                ' The loan row is inserted last, inside the same scope as its linked entries.
                With EmprestimoBO
                    ' The key is set to 0 before the insert.
                    .CdEmprestimo = Nothing
                    ' Only keys created in this run are copied. For a kind not created, the field
                    ' keeps whatever the caller's object held.
                    If CdContaAReceber > 0 Then
                        .CdContaAReceber = CdContaAReceber
                    End If
                    If NoContasAPagar > 0 Then
                        .NoContasAPagar = NoContasAPagar
                    End If
                    If NoLanCcBancaria > 0 Then
                        .NoLanCcBancaria = NoLanCcBancaria
                    End If
                    If NoLancamentoCaixaGeral > 0 Then
                        .NoLancamentoCaixaGeral = NoLancamentoCaixaGeral
                    End If
                    ' The loan row is written together with the linked keys, and the key returned
                    ' by this insert is what the method returns.
                    CdEmprestimo = ._incluir()
                End With
                ' Completing only after the loan insert means that a failure in that insert also
                ' discards the linked entries already inserted.
                scope.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
        ' Read after Finally has closed the connection; the value came from the committed insert.
        Return CdEmprestimo
    End Function

    ''' <summary>
    ''' Rebuilds the entries linked to a loan. It deletes the stored cash or bank entry and the
    ''' receivable or payable, creates new ones from EmprestimoBO, and then writes the new keys onto
    ''' the loan. It returns True only if every step completes; any failure is rethrown.
    ''' </summary>
    Public Function AlterarEmprestimo(ByVal EmprestimoBO As EmprestimoBO) As Boolean
        ' Starts False and is set True only after the final _alterar returns. On any exception the
        ' method rethrows instead of returning False.
        Dim result As Boolean
        ' A separate object holds the stored row, so the keys of the old linked entries come from
        ' the database and not from the caller's copy.
        Dim EmprestimoBOConsulta As New EmprestimoBO(Me.BDados)
        ' These first hold the old linked keys read from the stored row. After the first scope
        ' they are reset and reused for the new keys.
        Dim CdContaAReceber As Integer
        Dim NoContasAPagar As Integer
        Dim NoLancamentoCaixaGeral As Integer
        Dim NoLanCcBancaria As Integer

        Try
            ' Opened for the permission lookup and closed again before the first scope begins.
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            'FechaConexao pois e TransationScope
            Me.BDados.FecharConexao()
            ' The first scope updates the loan's core fields and deletes the old linked entries.
            ' It completes only if every guard below passes, so one reconciled or paid entry rolls
            ' back both the deletions and the loan update.
            Using scope As System.Transactions.TransactionScope = New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope so that the reload, the loan update and the deletions
                ' all enlist in it.
                Me.BDados.AbrirConexao()
                With EmprestimoBOConsulta
                    ' The stored row is found by the caller's CdEmprestimo and CdPessoaUsuaria; no
                    ' other field of the caller's object is used to find it.
                    .CdEmprestimo = EmprestimoBO.CdEmprestimo
                    .CdPessoaUsuaria = EmprestimoBO.CdPessoaUsuaria
                    ._consultar()
                End With
                ' A CdPessoa of 0 is taken to mean that no stored loan was found.
                If EmprestimoBOConsulta.CdPessoa = 0 Then
                    ' Thrown inside the scope, so the scope is disposed without Complete and no
                    ' change is kept.
                    Throw New Exception("Erro de validação na consulta." & vbCrLf & "Pesquise novamente.")
                End If
                ' The four keys are copied into locals before Limpar is called on the same object
                ' in the next block.
                If IsNumeric(EmprestimoBOConsulta.CdContaAReceber) Then
                    CdContaAReceber = EmprestimoBOConsulta.CdContaAReceber
                Else
                    CdContaAReceber = 0
                End If
                If IsNumeric(EmprestimoBOConsulta.NoContasAPagar) Then
                    NoContasAPagar = EmprestimoBOConsulta.NoContasAPagar
                Else
                    NoContasAPagar = 0
                End If
                If IsNumeric(EmprestimoBOConsulta.NoLancamentoCaixaGeral) Then
                    NoLancamentoCaixaGeral = EmprestimoBOConsulta.NoLancamentoCaixaGeral
                Else
                    NoLancamentoCaixaGeral = 0
                End If
                If IsNumeric(EmprestimoBOConsulta.NoLanCcBancaria) Then
                    NoLanCcBancaria = EmprestimoBOConsulta.NoLanCcBancaria
                Else
                    NoLanCcBancaria = 0
                End If
                ' After Limpar, only CdPessoaUsuaria, CdEmprestimo, CdPessoa and the two dates are
                ' set before this _alterar. Value, operation and resource fields reach the new
                ' entries from EmprestimoBO in the second scope.
                With EmprestimoBOConsulta
                    .Limpar()
                    .CdPessoaUsuaria = EmprestimoBO.CdPessoaUsuaria
                    .CdEmprestimo = EmprestimoBO.CdEmprestimo
                    .CdPessoa = EmprestimoBO.CdPessoa
                    .DtEmprestimo = EmprestimoBO.DtEmprestimo
                    .DtVencimento = EmprestimoBO.DtVencimento
                    ' The update writes the cleared object, so the stored row receives the
                    ' caller's person and dates before the linked entries are removed.
                    ._alterar()
                    ' The row is reloaded after the update, and its NoCheckSum is the one copied
                    ' onto EmprestimoBO before the final _alterar.
                    ._consultar()
                End With
                ' Cash and bank entries are checked and deleted before the receivable or payable.
                ' An entry with IcConciliado set stops the whole change.
                If NoLancamentoCaixaGeral > 0 Then
                    ' A fresh object is used for each entry and loaded by its key for the same
                    ' CdPessoaUsuaria, so the reconciliation flag comes from the database.
                    Dim LanCaixaGeralBO As LanCaixaGeralBO = New LanCaixaGeralBO(Me.BDados)
                    With LanCaixaGeralBO
                        .CdPessoaUsuaria = EmprestimoBO.CdPessoaUsuaria
                        .NoLancamentoCaixaGeral = NoLancamentoCaixaGeral
                        ._consultar()
                        ' IcConciliado is tested for truth, so a set flag throws here and rolls
                        ' back the loan update in this scope as well.
                        If .IcConciliado Then
                            Throw New Exception("Não é permitido alterar o lançamento no caixa geral quando o mesmo já foi conciliado. ")
                        End If
                        ' Deleted only after its flag has been checked.
                        ._excluir()
                    End With
                End If

                If NoLanCcBancaria > 0 Then
                    Dim LanCcBancariaBO As LanCcBancariaBO = New LanCcBancariaBO(Me.BDados)
                    With LanCcBancariaBO
                        .CdPessoaUsuaria = EmprestimoBO.CdPessoaUsuaria
                        .NoLanCcBancaria = NoLanCcBancaria
                        ._consultar()
                        If .IcConciliado Then
                            Throw New Exception("Não é permitido alterar o lançamento no banco quando o mesmo já foi conciliado. ")
                        End If
                        ._excluir()
                    End With
                End If

                ' Only a receivable still in NoSituacaoPagamento 1 may be deleted. Any other
                ' situation means money was already received, and the change is refused.
                If CdContaAReceber > 0 Then
                    Dim ContaAReceberBO As ContaAReceberBO = New ContaAReceberBO(Me.BDados)
                    With ContaAReceberBO
                        .CdPessoaUsuaria = EmprestimoBO.CdPessoaUsuaria
                        .CdContaAReceber = CdContaAReceber
                        ' Loaded before the check so that NoSituacaoPagamento is the stored value
                        ' and not a default.
                        ._consultar()
                        ' Not .NoSituacaoPagamento = 1 parses as Not (x = 1), so any code other
                        ' than 1 throws. For example, 2 throws while 1 goes on to the delete.
                        If Not .NoSituacaoPagamento = 1 Then
                            Throw New Exception("Já houve recebimento para o conta a receber vinculado. ")
                        End If
                        ._excluir()
                    End With
                End If

                ' A payable must likewise still be in NoSituacao 1 to be deleted.
                If NoContasAPagar > 0 Then
                    Dim ContaAPagarBO As ContaAPagarBO = New ContaAPagarBO(Me.BDados)
                    With ContaAPagarBO
                        .CdPessoaUsuaria = EmprestimoBO.CdPessoaUsuaria
                        .NoContasAPagar = NoContasAPagar
                        ._consultar()
                        ' The same precedence applies here: NoSituacao 3 throws, and 1 goes on to
                        ' the delete.
                        If Not .NoSituacao = 1 Then
                            Throw New Exception("Já houve pagamento para o conta a pagar vinculado. ")
                        End If
                        ._excluir()
                    End With
                End If
                ' Reached only when every existing linked entry passed its check and was deleted.
                scope.Complete()
            End Using
            ' The first scope has committed by this point. The second scope is independent, so a
            ' failure below does not bring back the entries deleted above.
            Me.BDados.FecharConexao()
            ' These are reset so that a kind of entry the new operation does not create is written
            ' back as 0, not as the key of an entry just deleted.
            CdContaAReceber = 0
            NoContasAPagar = 0
            NoLancamentoCaixaGeral = 0
            NoLanCcBancaria = 0
            ' The second scope recreates the entries with the same rules as IncluirEmprestimo.
            ' Operation 1 gives a receivable plus a negative cash or bank entry; any other value
            ' gives a payable plus a positive one.
            Using scope As System.Transactions.TransactionScope = New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                ' Opened again inside the new scope, because the connection from the first scope
                ' was closed just above.
                Me.BDados.AbrirConexao()
                ' The new entries follow the operation on the caller's object, so switching a loan
                ' from granted to taken replaces a receivable with a payable.
                If EmprestimoBO.NoOperacao = 1 Then
                    Dim ContaAReceberBO As ContaAReceberBO = New ContaAReceberBO(Me.BDados)
                    With ContaAReceberBO
                        .CdPessoaUsuaria = EmprestimoBO.CdPessoaUsuaria
                        .CdContaAReceber = 0
                        'conta A Receber 5 Empréstimos
                        .CdTipoContaAReceber = 5
                        .DtEmissao = EmprestimoBO.DtEmprestimo
                        'Situação Pagamento 1 - Pendente/Vencer
                        .NoSituacaoPagamento = 1
                        .DtVencimento = EmprestimoBO.DtVencimento
                        .DtVencPro = EmprestimoBO.DtVencimento
                        .VlDebito = EmprestimoBO.VlEmprestimo
                        .VlDesPag = 0
                        .VlAcrPag = 0
                        .VlPagamentos = 0
                        .VlSaldo = EmprestimoBO.VlEmprestimo
                        ' Each rebuilt entry records today as its entry date, not the date of the
                        ' original entry.
                        .DtLanc = Date.Parse(Now.Date)
                        .IcEFechamento = 0
                        .DtIncInsoluvel = EmprestimoBO.DtVencimento.AddDays(BriviLio.Valor.Contexto.EmpresaUsuariaBO.QtDiasConCobIns)
                        .CdOrigem = 10
                        .CdRecebimentoOrigem = 0
                        .CdPessoa = EmprestimoBO.CdPessoa
                        .CdCarCob = 1
                        .CdFuncionario = BriviLio.Valor.Contexto.CdFuncionario
                        .VlComJuros = EmprestimoBO.VlEmprestimo
                        .QtDiasAtraso = 0
                        .DsObservacao = "GERADO A PARTIR DE EMPRESTIMO "
                        .IcAvalista = 0
                        .NoTipoFaturamento = 0
                        .IcLancamentoFeitoPeloSistema = False

                        ' The new receivable's key is kept for the loan row.
                        CdContaAReceber = ._incluir()
                    End With
                    If EmprestimoBO.NoOrigemRecurso = 1 Then
                        Dim LanCaixaGeralBO As LanCaixaGeralBO = New LanCaixaGeralBO(Me.BDados)
                        With LanCaixaGeralBO
                            .CdPessoaUsuaria = EmprestimoBO.CdPessoaUsuaria
                            .NoLancamentoCaixaGeral = Nothing
                            .DtLancamento = EmprestimoBO.DtEmprestimo
                            .VlLancamento = EmprestimoBO.VlEmprestimo * -1
                            .DsHistorico = " CEDIDO EMPRESTIMO"
                            .IcLancamentoFeitoPeloSistema = True
                            .NoSequenciaLancamentoCaixa = Nothing
                            NoLancamentoCaixaGeral = ._incluir()
                        End With
                    Else
                        Dim LanCcBancariaBO As LanCcBancariaBO = New LanCcBancariaBO(Me.BDados)
                        With LanCcBancariaBO
                            .CdPessoaUsuaria = EmprestimoBO.CdPessoaUsuaria
                            .NoLanCcBancaria = Nothing
                            .CdBanco = EmprestimoBO.CdBanco
                            .CdAgencia = EmprestimoBO.CdAgencia
                            .CdConta = EmprestimoBO.CdConta
                            'NO_TIPO_LAN_CCB 49 - Empréstimos Cedidos	2 - Débito	
                            .CdTipoLanCCBancaria = 49
                            .IcConciliado = 0
                            .DtLanRealizado = Date.Parse(Now.Date)
                            .DtLanPrevisto = EmprestimoBO.DtEmprestimo
                            .VlLancamento = EmprestimoBO.VlEmprestimo * -1
                            .DsHistorico = "CEDIDO EMPRESTIMO"
                            .IcLancamentoFeitoPeloSistema = True
                            NoLanCcBancaria = ._incluir()
                        End With
                    End If
                Else
                    Dim ContaAPagarBO As ContaAPagarBO = New ContaAPagarBO(Me.BDados)
                    With ContaAPagarBO
                        .CdPessoaUsuaria = EmprestimoBO.CdPessoaUsuaria
                        ' Nothing is 0 for an Integer key.
                        .NoContasAPagar = Nothing
                        .NoSituacao = 1
                        .QtDiasProtesto = 0
                        .DtVencimento = EmprestimoBO.DtVencimento
                        .VlMoraDiaria = 0
                        .VlDebito = EmprestimoBO.VlEmprestimo
                        .VlAcrescimo = 0
                        .VlMoraMulta = 0
                        .VlDescontos = 0
                        .VlPagamentos = 0
                        .VlSaldoDebito = EmprestimoBO.VlEmprestimo
                        'NO_TIPO_CONTA 4 - EMPRESTIMOS OBTIDOS	GERADO A PARTIR DE EMPRESTIMO					
                        .CdTipoContaAPagar = 4
                        .DtLancamento = Date.Parse(Now.Date)
                        .IcLancamentoFeitoPeloSistema = True
                        .CdPessoa = EmprestimoBO.CdPessoa
                        ' The new payable's key is kept for the loan row.
                        NoContasAPagar = ._incluir()
                    End With
                    If EmprestimoBO.NoDestinoRecurso = 1 Then
                        Dim LanCaixaGeralBO As LanCaixaGeralBO = New LanCaixaGeralBO(Me.BDados)
                        With LanCaixaGeralBO
                            .CdPessoaUsuaria = EmprestimoBO.CdPessoaUsuaria
                            .NoLancamentoCaixaGeral = Nothing
                            .DtLancamento = EmprestimoBO.DtEmprestimo
                            .VlLancamento = EmprestimoBO.VlEmprestimo
                            .DsHistorico = "AQUISIÇÃO DE EMPRESTIMO"
                            .IcLancamentoFeitoPeloSistema = True
                            .NoSequenciaLancamentoCaixa = Nothing
                            NoLancamentoCaixaGeral = ._incluir()
                        End With
                    Else
                        Dim LanCcBancariaBO As LanCcBancariaBO = New LanCcBancariaBO(Me.BDados)
                        With LanCcBancariaBO
                            .CdPessoaUsuaria = EmprestimoBO.CdPessoaUsuaria
                            .NoLanCcBancaria = Nothing
                            .CdBanco = EmprestimoBO.CdBanco
                            .CdAgencia = EmprestimoBO.CdAgencia
                            .CdConta = EmprestimoBO.CdConta
                            'NO_TIPO_LAN_CCB 49 - Empréstimos Cedidos	2 - Débito	
                            .CdTipoLanCCBancaria = 49
                            .IcConciliado = 0
                            .DtLanRealizado = Date.Parse(Now.Date)
                            .DtLanPrevisto = EmprestimoBO.DtEmprestimo
                            .VlLancamento = EmprestimoBO.VlEmprestimo
                            .DsHistorico = "AQUISIÇÃO DE EMPRESTIMO"
                            .IcLancamentoFeitoPeloSistema = True
                            NoLanCcBancaria = ._incluir()
                        End With
                    End If
                End If
                ' Completing here commits only the new entries; the loan row itself is updated
                ' after this scope.
                scope.Complete()
            End Using
            ' This runs outside both scopes. Every key is written, with 0 for kinds not created in
            ' this run, so the loan refers only to the new entries.
            With EmprestimoBO
                If CdContaAReceber > 0 Then
                    .CdContaAReceber = CdContaAReceber
                Else
                    .CdContaAReceber = 0
                End If
                If NoContasAPagar > 0 Then
                    .NoContasAPagar = NoContasAPagar
                Else
                    .NoContasAPagar = 0
                End If
                If NoLanCcBancaria > 0 Then
                    .NoLanCcBancaria = NoLanCcBancaria
                Else
                    .NoLanCcBancaria = 0
                End If
                If NoLancamentoCaixaGeral > 0 Then
                    .NoLancamentoCaixaGeral = NoLancamentoCaixaGeral
                Else
                    .NoLancamentoCaixaGeral = 0
                End If
                .NoCheckSum = EmprestimoBOConsulta.NoCheckSum
                ' The connection opened for the second scope is still open at this point, so this
                ' update runs on it, and Finally closes it afterwards.
                ._alterar()
            End With
            ' Set only after the final update has returned normally.
            result = True
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Deletes a loan and its linked entries in one transaction. The loan row goes first. If any
    ''' linked entry is reconciled or already paid, the exception leaves the scope uncompleted, and
    ''' the loan deletion is rolled back with the rest.
    ''' </summary>
    Public Function ExcluirEmprestimo(ByVal CdEmprestimo As Integer) As Boolean
        ' Stays False until the deletions finish; a failure rethrows rather than returning False.
        Dim result As Boolean
        Dim EmprestimoBO As EmprestimoBO
        ' The loan is looked up for Contexto.CdPessoaUsuaria, on Obter's own connection, before
        ' the permission check. Obter returns Nothing when no loan matches.
        EmprestimoBO = Me.Obter(CdEmprestimo, Contexto.CdPessoaUsuaria)
        ' Checked before the permission test, so a missing loan fails before any scope is opened.
        If EmprestimoBO Is Nothing Then
            Throw New ErroGenericoException("Empréstimo não encontrado para exclusão")
        End If
        Try
            ' Opened for the permission lookup only, then closed before the scope.
            Me.BDados.AbrirConexao()
            If Me._acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Excluir")
            End If

            'FechaConexao pois e TransationScope
            Me.BDados.FecharConexao()
            Using scope As System.Transactions.TransactionScope = New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope so that every delete below enlists in it.
                Me.BDados.AbrirConexao()
                With EmprestimoBO
                    ' The loan is reloaded inside the scope. The linked keys used below are the
                    ' ones held on this object after _consultar and _excluir.
                    ._consultar()
                    ._excluir()
                End With
                ' Linked entries are only touched when their key is above 0; a DBNull key was
                ' mapped to 0 on load.
                If EmprestimoBO.NoLancamentoCaixaGeral > 0 Then
                    Dim LanCaixaGeralBO As LanCaixaGeralBO = New LanCaixaGeralBO(Me.BDados)
                    With LanCaixaGeralBO
                        ' Uses Contexto.CdPessoaUsuaria, the same value the loan was looked up
                        ' with, rather than the loan object's own field.
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .NoLancamentoCaixaGeral = EmprestimoBO.NoLancamentoCaixaGeral
                        ._consultar()
                        ' A reconciled cash entry throws here, and the whole scope, including the
                        ' loan delete, is rolled back.
                        If .IcConciliado Then
                            Throw New Exception("Não é permitido excluir o lançamento no caixa geral quando o mesmo já foi conciliado. ")
                        End If
                        ._excluir()
                    End With
                End If

                If EmprestimoBO.NoLanCcBancaria > 0 Then
                    Dim LanCcBancariaBO As LanCcBancariaBO = New LanCcBancariaBO(Me.BDados)
                    With LanCcBancariaBO
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .NoLanCcBancaria = EmprestimoBO.NoLanCcBancaria
                        ._consultar()
                        ' A reconciled bank entry stops the deletion in the same way.
                        If .IcConciliado Then
                            Throw New Exception("Não é permitido excluir o lançamento no banco quando o mesmo já foi conciliado. ")
                        End If
                        ._excluir()
                    End With
                End If

                ' Here the receivable is refused when VlPagamentos > 0, not by the situation code
                ' that AlterarEmprestimo checks. Any payment recorded blocks the deletion.
                If EmprestimoBO.CdContaAReceber > 0 Then
                    Dim ContaAReceberBO As ContaAReceberBO = New ContaAReceberBO(Me.BDados)
                    With ContaAReceberBO
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .CdContaAReceber = EmprestimoBO.CdContaAReceber
                        ._consultar()
                        If (.VlPagamentos > 0) Then
                            Throw New Exception("Não é permitido excluir o conta a receber vinculado quando já houve pagamento. ")
                        End If
                        ' Deleted only when no payment amount has been recorded on the receivable.
                        ._excluir()
                    End With
                End If

                If EmprestimoBO.NoContasAPagar > 0 Then
                    Dim ContaAPagarBO As ContaAPagarBO = New ContaAPagarBO(Me.BDados)
                    With ContaAPagarBO
                        .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                        .NoContasAPagar = EmprestimoBO.NoContasAPagar
                        ._consultar()
                        ' The payable uses the same NoSituacao 1 rule as AlterarEmprestimo.
                        If Not .NoSituacao = 1 Then
                            Throw New Exception("Não é permitido excluir o conta a pagar vinculado quando já houve pagamento. ")
                        End If
                        ._excluir()
                    End With
                End If
                ' Set just before Complete. If Complete itself throws, the Catch rethrows and this
                ' True is never returned.
                result = True
                scope.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
        ' True once every linked entry and the loan row have been deleted and the scope has
        ' completed.
        Return result
    End Function

#End Region

End Class
