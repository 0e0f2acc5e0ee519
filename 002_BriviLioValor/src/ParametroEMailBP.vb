' Provides query, save, insert, update and delete operations over ParametroEMailBO records, keyed
' by CdPessoaUsuaria, for the database chosen by system module. Each public method opens the
' shared BancoDeDados connection, runs the _acessoPermitido check, does its work and closes the
' connection in Finally. Reads use an IParametroEMailDAL built by FabricaDeDados, and its reader
' rows are mapped field by field into business objects. Writes hand the connection to each object
' through DefinirBDados and then call that object's _salvar, _incluir, _alterar or _excluir. The
' Friend _consultar and _obter neither open nor close the connection, so they need a caller that
' already holds it open.
Option Strict On
Option Explicit On

Imports System.Transactions
Imports BriviLio.Valor.ControleDeVersao


Public Class ParametroEMailBP


#Region "Propriedades, atributos"
  ''' <summary>
  ''' Connection wrapper used by every method and handed to each ParametroEMailBO created or saved
  ''' here; it is set once, by a constructor.
  ''' </summary>
  Private _BDados As BancoDeDados
  ''' <summary>
  ''' User passed in at construction; _acessoPermitido reads it back through the usuarioVO property
  ''' when it looks the user up through Contexto.
  ''' </summary>
  Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
  Public Event AndamentoParametroEMail(ByVal DsAndamento As String)
  'Indica o objeto para conexão com o banco


#End Region

#Region "Construtores"
  ''' <summary>
  ''' Always throws, so an instance can only be built with a module and user, or with an existing
  ''' BancoDeDados.
  ''' </summary>
  Sub New()
    Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ParametroEMailBP sem informar o módulo do Sistema")
  End Sub

  ''' <summary>
  ''' Creates a BancoDeDados for the given module. A module value not listed in the Select leaves
  ''' _BDados as Nothing. The ByRef arguments are only read, never reassigned.
  ''' </summary>
  Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
    Select Case NoModuloSistema
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Tms
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Tms)
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.SAC
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SAC)
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Transporte
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Transporte)
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Fiscal
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal)
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro)
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Relatórios
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Relatórios)
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Pet
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Pet)
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ETL
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ETL)
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.RAP
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.RAP)
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.BIG
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BIG)
    End Select
    _usuarioVO = UsuarioVO
  End Sub

  ''' <summary>
  ''' Reuses a BancoDeDados owned by the caller, so this object works on the same connection; this
  ''' pairs with _consultar and _obter, which neither open nor close it.
  ''' </summary>
  Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
    _BDados = BDados
    _usuarioVO = UsuarioVO
  End Sub


#End Region

#Region "Metodos e Funções"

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


  ''' <summary>
  ''' Opens the connection, checks permission, then turns every reader row into a ParametroEMailBO
  ''' bound to BDados. The default code 0 is passed straight to DAL._consultar. Database NULLs
  ''' become defaults: a row with Cd_PessoaUsuaria NULL, Ds_EmailEnvioNfe "x" and No_CheckSum 7
  ''' yields CdPessoaUsuaria 0, DsEmailEnvioNfe "x" and NoCheckSum 7. No rows gives an empty list,
  ''' not Nothing.
  ''' </summary>
  Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of ParametroEMailBO)
    Dim DAL As IParametroEMailDAL = FabricaDeDados.FabricarParametroEMailDAL
    Dim Reader As Common.DbDataReader = Nothing
    Dim List_Retorno As New List(Of ParametroEMailBO)

    Try
      BDados.AbrirConexao()
      If Not Me._acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If


      Reader = DAL._consultar(BDados, CdPessoaUsuaria)
      While Reader.Read
        Dim item As New ParametroEMailBO(BDados)
        With item

          If Not (Reader("Cd_PessoaUsuaria") Is DBNull.Value) Then
            .CdPessoaUsuaria = CInt(Reader("Cd_PessoaUsuaria"))
          Else
            .CdPessoaUsuaria = 0
          End If

          If Not (Reader("Ds_EmailEnvioNfe") Is DBNull.Value) Then
            .DsEmailEnvioNfe = CStr(Reader("Ds_EmailEnvioNfe"))
          Else
            .DsEmailEnvioNfe = String.Empty
          End If

          If Not (Reader("No_CheckSum") Is DBNull.Value) Then
            .NoCheckSum = CInt(Reader("No_CheckSum"))
          Else
            .NoCheckSum = 0
          End If

        End With
        List_Retorno.Add(item)
      End While
    Catch excecao As Exception
      Throw excecao
    Finally
      ' Runs on both success and failure; the connection is closed here, before the reader is
      ' closed on the next line.
      BDados.FecharConexao()
      If Reader IsNot Nothing Then Reader.Close()
    End Try

    Return List_Retorno
  End Function

  ''' <summary>
  ''' Single-record read. A code of 0 throws before any connection is opened. Only the first row
  ''' from DAL._obter is read, and if there is none, Nothing is returned. The ByRef code is not
  ''' modified.
  ''' </summary>
  Public Function Obter(ByRef CdPessoaUsuaria As Integer) As ParametroEMailBO
    If CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da ParametroEMail, não foi informado o código para pesquisa")
    Dim DAL As IParametroEMailDAL = FabricaDeDados.FabricarParametroEMailDAL
    Dim Reader As Common.DbDataReader
    Dim Retorno As ParametroEMailBO = Nothing
    Try
      BDados.AbrirConexao()
      If Not Me._acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If


      Reader = DAL._obter(BDados, CdPessoaUsuaria)
      ' Any further rows are ignored.
      If Reader.Read Then
        Dim item As New ParametroEMailBO(BDados)
        With item

          If Not (Reader("Cd_PessoaUsuaria") Is DBNull.Value) Then
            .CdPessoaUsuaria = CInt(Reader("Cd_PessoaUsuaria"))
          Else
            .CdPessoaUsuaria = 0
          End If

          If Not (Reader("Ds_EmailEnvioNfe") Is DBNull.Value) Then
            .DsEmailEnvioNfe = CStr(Reader("Ds_EmailEnvioNfe"))
          Else
            .DsEmailEnvioNfe = String.Empty
          End If

          If Not (Reader("No_CheckSum") Is DBNull.Value) Then
            .NoCheckSum = CInt(Reader("No_CheckSum"))
          Else
            .NoCheckSum = 0
          End If

        End With
        Retorno = item
      End If
    Catch excecao As Exception
      Throw excecao
    Finally
      BDados.FecharConexao()
      If Reader IsNot Nothing Then Reader.Close()
    End Try

    Return Retorno
  End Function

  ''' <summary>
  ''' Same mapping as Consultar but without AbrirConexao or FecharConexao. The caller must already
  ''' have BDados open, for example through the Friend constructor, and keeps ownership of the
  ''' connection; only the reader is closed here.
  ''' </summary>
  Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of ParametroEMailBO)
    Dim DAL As IParametroEMailDAL = FabricaDeDados.FabricarParametroEMailDAL
    Dim Reader As Common.DbDataReader = Nothing
    Dim List_Retorno As New List(Of ParametroEMailBO)

    Try
      If Not Me._acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If


      Reader = DAL._consultar(BDados, CdPessoaUsuaria)
      While Reader.Read
        Dim item As New ParametroEMailBO(BDados)
        With item

          If Not (Reader("Cd_PessoaUsuaria") Is DBNull.Value) Then
            .CdPessoaUsuaria = CInt(Reader("Cd_PessoaUsuaria"))
          Else
            .CdPessoaUsuaria = 0
          End If

          If Not (Reader("Ds_EmailEnvioNfe") Is DBNull.Value) Then
            .DsEmailEnvioNfe = CStr(Reader("Ds_EmailEnvioNfe"))
          Else
            .DsEmailEnvioNfe = String.Empty
          End If

          If Not (Reader("No_CheckSum") Is DBNull.Value) Then
            .NoCheckSum = CInt(Reader("No_CheckSum"))
          Else
            .NoCheckSum = 0
          End If

        End With
        List_Retorno.Add(item)
      End While
    Catch excecao As Exception
      Throw excecao
    Finally
      If Reader IsNot Nothing Then Reader.Close()
    End Try

    Return List_Retorno
  End Function

  ''' <summary>
  ''' Counterpart of Obter for callers that already hold BDados open; a code of 0 still throws and a
  ''' missing row still gives Nothing.
  ''' </summary>
  Friend Function _obter(ByRef CdPessoaUsuaria As Integer) As ParametroEMailBO
    If CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da ParametroEMail, não foi informado o código para pesquisa")
    Dim DAL As IParametroEMailDAL = FabricaDeDados.FabricarParametroEMailDAL
    Dim Reader As Common.DbDataReader
    Dim Retorno As ParametroEMailBO = Nothing
    Try
      If Not Me._acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If


      Reader = DAL._obter(BDados, CdPessoaUsuaria)
      If Reader.Read Then
        Dim item As New ParametroEMailBO(BDados)
        With item

          If Not (Reader("Cd_PessoaUsuaria") Is DBNull.Value) Then
            .CdPessoaUsuaria = CInt(Reader("Cd_PessoaUsuaria"))
          Else
            .CdPessoaUsuaria = 0
          End If

          If Not (Reader("Ds_EmailEnvioNfe") Is DBNull.Value) Then
            .DsEmailEnvioNfe = CStr(Reader("Ds_EmailEnvioNfe"))
          Else
            .DsEmailEnvioNfe = String.Empty
          End If

          If Not (Reader("No_CheckSum") Is DBNull.Value) Then
            .NoCheckSum = CInt(Reader("No_CheckSum"))
          Else
            .NoCheckSum = 0
          End If

        End With
        Retorno = item
      End If
    Catch excecao As Exception
      Throw excecao
    Finally
      If Reader IsNot Nothing Then Reader.Close()
    End Try

    Return Retorno
  End Function

  ''' <summary>
  ''' Saves a batch as one unit. Only entities whose FoiAtualizado is True are written, and each
  ''' receives BDados before its _salvar. An empty list, or one with no updated entities, completes
  ''' an empty transaction.
  ''' </summary>
  Public Sub Salvar(ByRef ParametroEMailBO As List(Of ParametroEMailBO))
    Try
      BDados.AbrirConexao()
      If Not Me._acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      'Forçar o fechamento da conexão aberta acima( problemas com controle do MSDTC)
      BDados.FecharConexao()
      ' RequiresNew starts a transaction independent of any ambient one; the connection opened
      ' inside the scope is the one that enlists in it.
      Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        For Each entidade In ParametroEMailBO
          If entidade.FoiAtualizado Then
            'Definir as conexões
            entidade.DefinirBDados(BDados)
            entidade._salvar()
          End If
        Next
        ' Reached only if every _salvar returned. An exception skips it, so disposing the scope at
        ' End Using rolls back all writes made in the loop.
        Transacao.Complete()
      End Using
    Catch excecao As Exception
      Throw excecao
    Finally
      ' Fechar a conexão com o banco de dados
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Saves one entity in its own new transaction; unlike the list overload, it calls _salvar
  ''' without checking FoiAtualizado.
  ''' </summary>
  Public Sub Salvar(ByRef ParametroEMailBO As ParametroEMailBO)
    Try
      BDados.AbrirConexao()
      If Not Me._acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      'Forçar o fechamento da conexão aberta acima( problemas com controle do MSDTC)
      BDados.FecharConexao()
      Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        ParametroEMailBO.DefinirBDados(BDados)
        ParametroEMailBO._salvar()
        Transacao.Complete()
      End Using
    Catch excecao As Exception
      Throw excecao
    Finally
      ' Fechar a conexão com o banco de dados
      BDados.FecharConexao()
    End Try

  End Sub

  ''' <summary>
  ''' Returns a new ParametroEMailBO bound to BDados after the permission check. The Finally still
  ''' closes the connection, so the object is handed back with BDados closed.
  ''' </summary>
  Public Function Novo() As ParametroEMailBO
    Try
      BDados.AbrirConexao()
      If Not Me._acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If


      Return New ParametroEMailBO(BDados)
    Catch excecao As Exception
      Throw excecao
    Finally
      ' Fechar a conexão com o banco de dados
      BDados.FecharConexao()
    End Try
  End Function

  ''' <summary>
  ''' Inserts without a TransactionScope, on the connection opened here, and passes through
  ''' unchanged the Integer returned by _incluir.
  ''' </summary>
  Public Function Incluir(ByRef ParametroEMail As ParametroEMailBO) As Integer
    Try
      BDados.AbrirConexao()
      If Not Me._acessoPermitido("Incluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
      End If

      'Definir as conexões do objeto
      ParametroEMail.DefinirBDados(BDados)
      Return ParametroEMail._incluir()

    Catch excecao As Exception
      Throw excecao
    Finally
      ' Fechar a conexão com o banco de dados
      BDados.FecharConexao()
    End Try
  End Function

  ''' <summary>
  ''' Updates without a TransactionScope, on the connection opened here; the permission name checked
  ''' is Alterar.
  ''' </summary>
  Public Sub Alterar(ByRef ParametroEMail As ParametroEMailBO)
    Try
      BDados.AbrirConexao()
      If Not Me._acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If

      'Definir as conexões do objeto
      ParametroEMail.DefinirBDados(BDados)
      ParametroEMail._alterar()
    Catch excecao As Exception
      Throw excecao
    Finally
      ' Fechar a conexão com o banco de dados
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Deletes every entity in the list, with no FoiAtualizado filter, inside one new transaction. If
  ''' any _excluir throws, Complete is skipped and all the deletes roll back.
  ''' </summary>
  Public Sub Excluir(ByRef ParametroEMailBO As List(Of ParametroEMailBO), Optional ByVal IcSincronizando As Boolean = False)
    Try
      BDados.AbrirConexao()
      If Not Me._acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      'Forçar o fechamento da conexão aberta acima( problemas com controle do MSDTC)
      BDados.FecharConexao()
      Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        For Each entidade In ParametroEMailBO
          entidade.DefinirBDados(BDados)
          entidade._excluir()
        Next
        Transacao.Complete()
      End Using
    Catch excecao As Exception
      Throw excecao
    Finally
      ' Fechar a conexão com o banco de dados
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Deletes one entity in its own new transaction, following the same close-then-reopen order as
  ''' the other transactional methods.
  ''' </summary>
  Public Sub Excluir(ByRef ParametroEMailBO As ParametroEMailBO, Optional ByVal IcSincronizando As Boolean = False)
    Try
      BDados.AbrirConexao()
      If Not Me._acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      'Forçar o fechamento da conexão aberta acima( problemas com controle do MSDTC)
      BDados.FecharConexao()
      Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
        BDados.AbrirConexao()
        ParametroEMailBO.DefinirBDados(BDados)
        ParametroEMailBO._excluir()
        Transacao.Complete()
      End Using
    Catch excecao As Exception
      Throw excecao
    Finally
      ' Fechar a conexão com o banco de dados
      BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Looks up the user through Contexto with usuarioVO and BDados; every public caller runs this
  ''' after AbrirConexao. It returns True for Consultar, Incluir, Alterar, Excluir and Imprimir. Any
  ''' other name throws ErroGenericoException with that name in the message, so a misspelled name at
  ''' a call site fails at run time.
  ''' </summary>
  Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

    Dim permitido As Boolean = False

    Dim usr = Contexto._obterUsuario(usuarioVO, BDados)


    Select Case dsMetodo

      Case "Consultar"
        permitido = True
      Case "Incluir"
        permitido = True
      Case "Alterar"
        permitido = True
      Case "Excluir"
        permitido = True
      Case "Imprimir"
        permitido = True
      Case Else
        Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", (dsMetodo & " procure o suporte técnico")))

    End Select

    Return permitido
  End Function
#End Region

End Class
