' Loads and saves stock quantity records, each keyed by a user code, a reference date and a tank
' number, through a data-access object obtained from FabricaDeDados. Each reader row is mapped
' into an EstoqueFisicoCombustivelPAFBO. Public methods open the shared BancoDeDados connection,
' run _acessoPermitido, do their work and close the connection in Finally. The Friend _consultar
' and _obter skip opening and closing, so they can run on a connection a caller already holds.
' Writes are delegated to the business object's own _salvar, _incluir, _alterar and _excluir after
' DefinirBDados hands it this class's BancoDeDados. Both Salvar and both Excluir overloads run
' inside a new TransactionScope, so their rows commit or roll back together.
Imports BriviLio.Valor.Comum
Imports System.Transactions

Public Class EstoqueFisicoCombustivelPAFBP

#Region " Atributos "

    ''' <summary>
    ''' Connection wrapper used by every method here and handed to each business object this class
    ''' creates, saves or deletes; it is set once by a constructor.
    ''' </summary>
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario during every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    Public Event AndamentoEstoqueFisicoCombustivelPAF(ByVal DsAndamento As String)

#End Region

#Region " Construtores "

    Public Sub New()

        ' Throwing here forces callers to use an overload that supplies a module or an existing
        ' BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe EstoqueFisicoCombustivelPAFBP sem informar o módulo do Sistema")

    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module with an empty second argument, and each listed
    ''' module maps to the module of the same name. A value not listed in the Select leaves _BDados
    ''' as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        Select Case NoModuloSistema

            Case Enumerador.ModuloSistema.Cobranca

                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Cobranca, "")

            Case Enumerador.ModuloSistema.Financeiro

                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")

            Case Enumerador.ModuloSistema.NotasFiscaisEletronicas

                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.NotasFiscaisEletronicas, "")

            Case Enumerador.ModuloSistema.Importador

                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Importador, "")

            Case Enumerador.ModuloSistema.NotasFiscais

                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.NotasFiscais, "")

            Case Enumerador.ModuloSistema.DESTDA

                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.DESTDA, "")

            Case Enumerador.ModuloSistema.Estoques

                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Estoques, "")

            Case Enumerador.ModuloSistema.Caixas

                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Caixas, "")

            Case Enumerador.ModuloSistema.ContratosDigitais

                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ContratosDigitais, "")

            Case Enumerador.ModuloSistema.DCTFConectividadeSocial

                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.DCTFConectividadeSocial, "")

            Case Enumerador.ModuloSistema.NotasFiscaisServico

                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.NotasFiscaisServico, "")

        End Select

        Me._usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados owned by other code, so this class works on that connection, and on
    ''' any transaction it belongs to, instead of creating its own.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)

        Me._BDados = BDados

        Me._usuarioVO = UsuarioVO

    End Sub

#End Region

#Region " Propriedades "

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region " Métodos Públicos "

    ''' <summary>
    ''' All three filters default to Nothing, which for these value types reaches the DAL as 0, the
    ''' default Date (#1/1/0001#) and 0. The DAL decides how those values act as filters. Returns
    ''' one BO per row, or an empty list when no row matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal DtReferencia As Date = Nothing, Optional ByVal NoTanque As Byte = Nothing) As List(Of EstoqueFisicoCombustivelPAFBO)

        Dim objDAL As IEstoqueFisicoCombustivelPAFDAL = FabricaDeDados.FabricarEstoqueFisicoCombustivelPAFDAL
        Dim dr As Common.DbDataReader = Nothing

        Dim ListaTmp As New List(Of EstoqueFisicoCombustivelPAFBO)

        Try

            ' Opened before the permission check because _acessoPermitido passes BDados to
            ' Contexto._obterUsuario.
            Me.BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL receives BDados, so the query runs on the connection just opened.
            dr = objDAL._consultar(Me.BDados, CdPessoaUsuaria, DtReferencia, NoTanque)

            While dr.Read()

                ' Each BO is built with this class's BancoDeDados so that it can later save itself
                ' through the same wrapper.
                Dim objRegistro As New EstoqueFisicoCombustivelPAFBO(Me.BDados)

                With objRegistro

                    ' Null columns become the type default: 0 for integers and decimals,
                    ' #1/1/0001# for dates and False for flags. For example, a NULL Qt_Estoque
                    ' reads back as 0D and cannot be told apart from a stored zero.
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If dr("Dt_Referencia") IsNot DBNull.Value Then
                        .DtReferencia = CDate(dr("Dt_Referencia"))
                    Else
                        .DtReferencia = Nothing
                    End If

                    If dr("Ic_ImpressaoConcluida") IsNot DBNull.Value Then
                        .IcImpressaoConcluida = CBool(dr("Ic_ImpressaoConcluida"))
                    Else
                        .IcImpressaoConcluida = False
                    End If

                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    ' CByte throws OverflowException for a stored value outside 0 to 255, such as
                    ' 300, and that aborts the whole read.
                    If dr("No_Tanque") IsNot DBNull.Value Then
                        .NoTanque = CByte(dr("No_Tanque"))
                    Else
                        .NoTanque = Nothing
                    End If

                    If dr("Qt_Estoque") IsNot DBNull.Value Then
                        .QtEstoque = CDec(dr("Qt_Estoque"))
                    Else
                        .QtEstoque = Nothing
                    End If

                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                ListaTmp.Add(objRegistro)

            End While

            ' Returning inside Try still runs Finally before the list reaches the caller.
            Return ListaTmp

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on exception, so the connection opened above is released even
            ' when the permission check throws.
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

    End Function

    ''' <summary>
    ''' VB's And evaluates all three tests, and the guard throws only when every key is at its
    ''' default. Obter(0, #1/1/0001#, 3) proceeds, while Obter(0, #1/1/0001#, 0) throws. Returns
    ''' Nothing when no row is found; if several rows match, only the first is read.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef DtReferencia As Date, ByRef NoTanque As Byte) As EstoqueFisicoCombustivelPAFBO

        If CdPessoaUsuaria = Nothing And DtReferencia = Nothing And NoTanque = Nothing Then Throw New Exception("Erro na consulta da EstoqueFisicoCombustivelPAF, não foi informado o código para pesquisa")

        Dim objDAL As IEstoqueFisicoCombustivelPAFDAL = FabricaDeDados.FabricarEstoqueFisicoCombustivelPAFDAL
        Dim dr As Common.DbDataReader = Nothing

        Dim ObjBO As EstoqueFisicoCombustivelPAFBO = Nothing

        Try

            Me.BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = objDAL._obter(Me.BDados, CdPessoaUsuaria, DtReferencia, NoTanque)

            ' Only one Read is made, so any further matching rows are ignored.
            If dr.Read() Then

                Dim objRegistro As New EstoqueFisicoCombustivelPAFBO(Me.BDados)

                With objRegistro
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If dr("Dt_Referencia") IsNot DBNull.Value Then
                        .DtReferencia = CDate(dr("Dt_Referencia"))
                    Else
                        .DtReferencia = Nothing
                    End If

                    If dr("Ic_ImpressaoConcluida") IsNot DBNull.Value Then
                        .IcImpressaoConcluida = CBool(dr("Ic_ImpressaoConcluida"))
                    Else
                        .IcImpressaoConcluida = False
                    End If

                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If dr("No_Tanque") IsNot DBNull.Value Then
                        .NoTanque = CByte(dr("No_Tanque"))
                    Else
                        .NoTanque = Nothing
                    End If

                    If dr("Qt_Estoque") IsNot DBNull.Value Then
                        .QtEstoque = CDec(dr("Qt_Estoque"))
                    Else
                        .QtEstoque = Nothing
                    End If

                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                ObjBO = objRegistro

            End If

            Return ObjBO

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Uses the same row mapping as Consultar but never opens or closes BDados. The caller must
    ''' already hold an open connection, for example inside its own TransactionScope, and keeps
    ''' ownership of it afterwards.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal DtReferencia As Date = Nothing, Optional ByVal NoTanque As Byte = Nothing) As List(Of EstoqueFisicoCombustivelPAFBO)

        Dim objDAL As IEstoqueFisicoCombustivelPAFDAL = FabricaDeDados.FabricarEstoqueFisicoCombustivelPAFDAL
        Dim dr As Common.DbDataReader = Nothing

        Dim ListaTmp As New List(Of EstoqueFisicoCombustivelPAFBO)

        Try

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = objDAL._consultar(Me.BDados, CdPessoaUsuaria, DtReferencia, NoTanque)

            While dr.Read()

                Dim objRegistro As New EstoqueFisicoCombustivelPAFBO(Me.BDados)

                With objRegistro

                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If dr("Dt_Referencia") IsNot DBNull.Value Then
                        .DtReferencia = CDate(dr("Dt_Referencia"))
                    Else
                        .DtReferencia = Nothing
                    End If

                    If dr("Ic_ImpressaoConcluida") IsNot DBNull.Value Then
                        .IcImpressaoConcluida = CBool(dr("Ic_ImpressaoConcluida"))
                    Else
                        .IcImpressaoConcluida = False
                    End If

                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If dr("No_Tanque") IsNot DBNull.Value Then
                        .NoTanque = CByte(dr("No_Tanque"))
                    Else
                        .NoTanque = Nothing
                    End If

                    If dr("Qt_Estoque") IsNot DBNull.Value Then
                        .QtEstoque = CDec(dr("Qt_Estoque"))
                    Else
                        .QtEstoque = Nothing
                    End If

                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                ListaTmp.Add(objRegistro)

            End While

            Return ListaTmp

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection stays as the caller left it.
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Connection-neutral counterpart of Obter. It has the same all-defaults guard and returns
    ''' Nothing in the same way when no row matches.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef DtReferencia As Date, ByRef NoTanque As Byte) As EstoqueFisicoCombustivelPAFBO

        If CdPessoaUsuaria = Nothing And DtReferencia = Nothing And NoTanque = Nothing Then Throw New Exception("Erro na consulta da EstoqueFisicoCombustivelPAF, não foi informado o código para pesquisa")

        Dim objDAL As IEstoqueFisicoCombustivelPAFDAL = FabricaDeDados.FabricarEstoqueFisicoCombustivelPAFDAL
        Dim dr As Common.DbDataReader = Nothing

        Dim ObjBO As EstoqueFisicoCombustivelPAFBO = Nothing

        Try

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = objDAL._obter(Me.BDados, CdPessoaUsuaria, DtReferencia, NoTanque)

            If dr.Read() Then

                Dim objRegistro As New EstoqueFisicoCombustivelPAFBO(Me.BDados)

                With objRegistro
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If dr("Dt_Referencia") IsNot DBNull.Value Then
                        .DtReferencia = CDate(dr("Dt_Referencia"))
                    Else
                        .DtReferencia = Nothing
                    End If

                    If dr("Ic_ImpressaoConcluida") IsNot DBNull.Value Then
                        .IcImpressaoConcluida = CBool(dr("Ic_ImpressaoConcluida"))
                    Else
                        .IcImpressaoConcluida = False
                    End If

                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If dr("No_Tanque") IsNot DBNull.Value Then
                        .NoTanque = CByte(dr("No_Tanque"))
                    Else
                        .NoTanque = Nothing
                    End If

                    If dr("Qt_Estoque") IsNot DBNull.Value Then
                        .QtEstoque = CDec(dr("Qt_Estoque"))
                    Else
                        .QtEstoque = Nothing
                    End If

                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                ObjBO = objRegistro

            End If

            Return ObjBO

        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Saves, in one transaction, only the list items whose FoiAtualizado is True. Unchanged items
    ''' are skipped, and an empty list completes an empty transaction.
    ''' </summary>
    Public Sub Salvar(ByRef EstoqueFisicoCombustivelPAFBO As List(Of EstoqueFisicoCombustivelPAFBO))

        Try

            Me.BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed after the check so the connection can be reopened inside the scope below. A
            ' connection opened inside a TransactionScope enlists in that transaction, while one
            ' opened before the scope would not.
            Me.BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any ambient one, so this batch
            ' commits or rolls back on its own.
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each regEstoqueFisicoCombustivelPAFBO As EstoqueFisicoCombustivelPAFBO In EstoqueFisicoCombustivelPAFBO

                    If regEstoqueFisicoCombustivelPAFBO.FoiAtualizado = True Then

                        ' Rebinds each item to the connection now enlisted in the transaction,
                        ' whatever BancoDeDados the item was created with.
                        regEstoqueFisicoCombustivelPAFBO.DefinirBDados(Me.BDados)
                        regEstoqueFisicoCombustivelPAFBO._salvar()

                    End If

                Next

                ' Without Complete, disposing the scope at End Using rolls back. An exception from
                ' any item's _salvar therefore undoes the earlier items as well.
                Transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex

        Finally
            Me.BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Single-record version of the batch Salvar. It saves regardless of FoiAtualizado, using the
    ''' same close, reopen-inside-scope sequence.
    ''' </summary>
    Public Sub Salvar(ByRef EstoqueFisicoCombustivelPAFBO As EstoqueFisicoCombustivelPAFBO)

        Try

            Me.BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                EstoqueFisicoCombustivelPAFBO.DefinirBDados(Me.BDados)

                EstoqueFisicoCombustivelPAFBO._salvar()

                Transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex

        Finally
            Me.BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Returns a new BO bound to BDados. The connection has already been closed again by Finally
    ''' when the caller receives the object.
    ''' </summary>
    Public Function Novo() As EstoqueFisicoCombustivelPAFBO

        Try

            Me.BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New EstoqueFisicoCombustivelPAFBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Returns whatever Integer _incluir produces. Unlike Salvar and Excluir it opens no
    ''' TransactionScope of its own, so its connection joins any ambient transaction the caller has
    ''' open.
    ''' </summary>
    Public Function Incluir(ByRef EstoqueFisicoCombustivelPAF As EstoqueFisicoCombustivelPAFBO) As Integer

        Try

            Me.BDados.AbrirConexao()

            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            EstoqueFisicoCombustivelPAF.DefinirBDados(Me.BDados)
            Return EstoqueFisicoCombustivelPAF._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Checked under the Alterar permission, as Salvar and Novo are. Like Incluir, it runs without
    ''' a transaction of its own.
    ''' </summary>
    Public Sub Alterar(ByRef EstoqueFisicoCombustivelPAF As EstoqueFisicoCombustivelPAFBO)

        Try

            Me.BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            EstoqueFisicoCombustivelPAF.DefinirBDados(Me.BDados)
            EstoqueFisicoCombustivelPAF._alterar()

        Catch ex As Exception
            Throw ex

        Finally
            Me.BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Deletes every item in one transaction, with no FoiAtualizado filter. Any failure rolls back
    ''' all the deletions made earlier in the loop.
    ''' </summary>
    Public Sub Excluir(ByRef EstoqueFisicoCombustivelPAFBO As List(Of EstoqueFisicoCombustivelPAFBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each regEstoqueFisicoCombustivelPAFBO As EstoqueFisicoCombustivelPAFBO In EstoqueFisicoCombustivelPAFBO

                    ' As in Salvar, each item is rebound to the enlisted connection before it
                    ' deletes itself.
                    regEstoqueFisicoCombustivelPAFBO.DefinirBDados(Me.BDados)
                    regEstoqueFisicoCombustivelPAFBO._excluir()

                Next

                Transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex

        Finally
            Me.BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Single-record delete, wrapped in its own RequiresNew transaction like the batch version.
    ''' </summary>
    Public Sub Excluir(ByRef EstoqueFisicoCombustivelPAFBO As EstoqueFisicoCombustivelPAFBO, Optional ByVal IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                EstoqueFisicoCombustivelPAFBO.DefinirBDados(Me.BDados)
                EstoqueFisicoCombustivelPAFBO._excluir()

                Transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex

        Finally
            Me.BDados.FecharConexao()

        End Try

    End Sub

#End Region

#Region " Métodos Privados "

    ''' <summary>
    ''' Fetches the user through Contexto._obterUsuario before deciding, so BDados must be usable at
    ''' call time. Each recognised method name returns True. Any other name, including a misspelled
    ''' one, throws ErroGenericoException rather than returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim RetBln As Boolean = False
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo

            Case "Consultar"
                RetBln = True

            Case "Incluir"
                RetBln = True

            Case "Alterar"
                RetBln = True

            Case "Excluir"
                RetBln = True

            Case "Impremir"
                RetBln = True

            Case Else
                ' The message embeds the requested name. For example, passing "Excluiir" yields
                ' text containing "Excluiir procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return RetBln

    End Function

#End Region

End Class
