' Wraps the route records tied to an MDFe in a business layer over a shared BancoDeDados. Reads
' fetch a DbDataReader from a data-access object made by FabricaDeDados and copy each row into a
' PercursoMDFeBO bound to the same BancoDeDados. Public methods open the connection, check the
' permission and close the connection again in Finally. The Friend _consultar and _obter do no
' opening or closing, so they run on a connection the caller already holds. Writes hand BDados to
' each object through DefinirBDados before calling its own _salvar, _incluir, _alterar or
' _excluir, and the batch writes do this inside a new TransactionScope.
Imports System.Transactions

Public Class PercursoMDFeBP

    ''' <summary>
    ''' Shared by every method and handed to every PercursoMDFeBO built or saved here, so all of
    ''' them use one connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed with BDados to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    Public Sub New()
        ' Blocks the parameterless constructor so that no instance exists without a BancoDeDados
        ' chosen by module.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe PercursoMDFeBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module with an empty second argument. A module value not
    ''' listed in the Select Case leaves _BDados as Nothing, and every later method dereferences
    ''' BDados.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.ACBr
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ACBr, "")
            Case Comum.Enumerador.ModuloSistema.Contabilidade
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contabilidade, "")
            Case Comum.Enumerador.ModuloSistema.Banco
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Banco, "")
            Case Comum.Enumerador.ModuloSistema.NotaFiscalEletronica
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NotaFiscalEletronica, "")
            Case Comum.Enumerador.ModuloSistema.COM
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.COM, "")
            Case Comum.Enumerador.ModuloSistema.Boleto
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Boleto, "")
            Case Comum.Enumerador.ModuloSistema.OFX
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.OFX, "")
            Case Comum.Enumerador.ModuloSistema.CTeNFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTeNFe, "")
            Case Comum.Enumerador.ModuloSistema.EstoqueFornecedor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EstoqueFornecedor, "")
            Case Comum.Enumerador.ModuloSistema.ValorAgil
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorAgil, "")
        End Select

        _usuarioVO = UsuarioVO


    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds, so this instance shares its connection. This
    ''' is the case that _consultar and _obter are written for.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Read by every method here instead of _BDados, and given to each PercursoMDFeBO the methods
    ''' create.
    ''' </summary>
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

    ''' <summary>
    ''' Consulta o     BriviLio.Valor.PercursoMDFeBO
    ''' </summary>
    ''' <returns>Lista de    BriviLio.Valor.PercursoMDFeBO</returns>
    Public Function Consultar(Optional ByVal CdCidade As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NoMDFe As Int32 = 0, Optional ByVal NoSequenciaPercursoEntrega As Int32 = 0) As List(Of PercursoMDFeBO)

        'Instancia o Objeto de acesso a Dados
        Dim objDAL As IPercursoMDFeDAL = FabricaDeDados.FabricarPercursoMDFeDAL

        'instancia de DbDataReader retornado pelo DAL
        Dim dr As Common.DbDataReader = Nothing

        'Cria uma Lista de   BriviLio.Valor.PercursoMDFeBO
        Dim ListPercursoMDFe As New List(Of PercursoMDFeBO)

        ' On any failure the exception is rethrown, and Finally still closes both the connection
        ' and the reader.
        Try

            ' The connection has to be open before _acessoPermitido, because the permission check
            ' looks up the user through BDados.
            BDados.AbrirConexao()

            ' Throws before any query runs for an operation name _acessoPermitido does not grant.
            ' The listed names never return False, so an unknown name throws inside the check
            ' itself.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Varre o DbDataReader, adicionando objetos a Lista
            dr = objDAL._consultar(
            BDados, CdCidade, CdPessoaUsuaria, NoMDFe, NoSequenciaPercursoEntrega)
            ' Each row yields one new PercursoMDFeBO. A reader with no rows gives an empty list,
            ' never Nothing.
            While dr.Read()

                Dim objVO As PercursoMDFeBO

                ' Each object gets BDados at creation, so it can later be saved or deleted on the
                ' same connection.
                objVO = New PercursoMDFeBO(BDados)
                With objVO
                    ' Every column is tested against DBNull before conversion, because CInt or
                    ' CStr on DBNull.Value would throw.
                    If Not dr("Cd_Cidade") Is DBNull.Value Then
                        .CdCidade = CInt(dr("Cd_Cidade"))
                    Else
                        ' A null integer column becomes Nothing, the default of the property's
                        ' type, so a null Cd_Cidade and a stored 0 cannot be told apart
                        ' afterwards.
                        .CdCidade = Nothing
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not dr("No_MDFe") Is DBNull.Value Then
                        .NoMDFe = CInt(dr("No_MDFe"))
                    Else
                        .NoMDFe = Nothing
                    End If
                    If Not dr("No_SequenciaPercursoEntrega") Is DBNull.Value Then
                        .NoSequenciaPercursoEntrega = CInt(dr("No_SequenciaPercursoEntrega"))
                    Else
                        .NoSequenciaPercursoEntrega = Nothing
                    End If
                    ' A null text column becomes String.Empty instead of Nothing, so callers can
                    ' use NmCidade, NmUF and DsSiglaUF without a null check.
                    If Not dr("Nm_Cidade") Is DBNull.Value Then
                        .NmCidade = CStr(dr("Nm_Cidade"))
                    Else
                        .NmCidade = String.Empty
                    End If
                    If Not dr("Cd_CidadeIBGE") Is DBNull.Value Then
                        .CdCidadeIBGE = CInt(dr("Cd_CidadeIBGE"))
                    Else
                        .CdCidadeIBGE = Nothing
                    End If
                    If Not dr("Nm_UF") Is DBNull.Value Then
                        .NmUF = CStr(dr("Nm_UF"))
                    Else
                        .NmUF = String.Empty
                    End If
                    If Not dr("Ds_SiglaUF") Is DBNull.Value Then
                        .DsSiglaUF = CStr(dr("Ds_SiglaUF"))
                    Else
                        .DsSiglaUF = String.Empty
                    End If
                    If Not dr("Cd_UfIBGE") Is DBNull.Value Then
                        .CdUfIBGE = CInt(dr("Cd_UfIBGE"))
                    Else
                        .CdUfIBGE = Nothing
                    End If
                    ' No_CheckSum is copied as read and is not checked against the other columns
                    ' here.
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With

                ' Rows are added in the order the reader returns them.
                ListPercursoMDFe.Add(objVO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure alike, so the connection opened in Try is released
            ' even when the permission check or the mapping throws.
            BDados.FecharConexao()

            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

        'Retorna a lista populada
        Return ListPercursoMDFe

    End Function

    ''' <summary>
    ''' Obtém um objeto     BriviLio.Valor.PercursoMDFeBO
    ''' </summary>
    ''' <param name="CdCidade">PK</param>
    ''' <param name="CdPessoaUsuaria">PK</param>
    ''' <param name="NoMDFe">PK</param>
    ''' <returns>Objeto     BriviLio.Valor.PercursoMDFeBO</returns>
    Public Function Obter(ByRef CdCidade As Int32, ByRef CdPessoaUsuaria As Int32, ByRef NoMDFe As Int32) As PercursoMDFeBO

        ' For Int32, Nothing compares as 0. The call is rejected only when all three keys are 0.
        ' For example, (0, 0, 5) goes on to the query, and (0, 0, 0) throws.
        If CdCidade = Nothing And CdPessoaUsuaria = Nothing And NoMDFe = Nothing Then
            Throw New Exception("Erro na consulta da PercursoMDFe, não foi informado o código para pesquisa")
        End If

        'Instancia o Objeto de acesso a Dados
        Dim objDAL As IPercursoMDFeDAL = FabricaDeDados.FabricarPercursoMDFeDAL

        'instancia de DbDataReader retornado pelo DAL
        Dim dr As Common.DbDataReader

        'Declaração de objeto de retorno
        Dim objPercursoMDFeBO As PercursoMDFeBO = Nothing

        Try

            ' Opened before the permission check for the same reason as in Consultar.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'obtém DbDataReader
            dr = objDAL._obter(BDados, CdCidade, CdPessoaUsuaria, NoMDFe)

            ' Reads only the first row. With no row, the method returns Nothing, so callers must
            ' test the result.
            If dr.Read() Then

                'Instancia o objeto de negócios
                objPercursoMDFeBO = New PercursoMDFeBO(BDados)
                ' The mapping is the same as in Consultar, with the same rules for nulls.
                With objPercursoMDFeBO
                    If Not dr("Cd_Cidade") Is DBNull.Value Then
                        .CdCidade = CInt(dr("Cd_Cidade"))
                    Else
                        .CdCidade = Nothing
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not dr("No_MDFe") Is DBNull.Value Then
                        .NoMDFe = CInt(dr("No_MDFe"))
                    Else
                        .NoMDFe = Nothing
                    End If
                    If Not dr("No_SequenciaPercursoEntrega") Is DBNull.Value Then
                        .NoSequenciaPercursoEntrega = CInt(dr("No_SequenciaPercursoEntrega"))
                    Else
                        .NoSequenciaPercursoEntrega = Nothing
                    End If
                    If Not dr("Nm_Cidade") Is DBNull.Value Then
                        .NmCidade = CStr(dr("Nm_Cidade"))
                    Else
                        .NmCidade = String.Empty
                    End If
                    If Not dr("Cd_CidadeIBGE") Is DBNull.Value Then
                        .CdCidadeIBGE = CInt(dr("Cd_CidadeIBGE"))
                    Else
                        .CdCidadeIBGE = Nothing
                    End If
                    If Not dr("Nm_UF") Is DBNull.Value Then
                        .NmUF = CStr(dr("Nm_UF"))
                    Else
                        .NmUF = String.Empty
                    End If
                    If Not dr("Ds_SiglaUF") Is DBNull.Value Then
                        .DsSiglaUF = CStr(dr("Ds_SiglaUF"))
                    Else
                        .DsSiglaUF = String.Empty
                    End If
                    If Not dr("Cd_UfIBGE") Is DBNull.Value Then
                        .CdUfIBGE = CInt(dr("Cd_UfIBGE"))
                    Else
                        .CdUfIBGE = Nothing
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With


            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed even when the key check passed but the query or the mapping
            ' failed.
            BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

        'Retorna o objeto populado
        Return objPercursoMDFeBO

    End Function

    ''' <summary>
    ''' Consulta o     BriviLio.Valor.PercursoMDFeBO
    ''' </summary>
    ''' <returns>Lista de    BriviLio.Valor.PercursoMDFeBO</returns>
    Friend Function _consultar(Optional ByVal CdCidade As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NoMDFe As Int32 = 0, Optional ByVal NoSequenciaPercursoEntrega As Int32 = 0) As List(Of PercursoMDFeBO)

        'Instancia o Objeto de acesso a Dados
        Dim objDAL As IPercursoMDFeDAL = FabricaDeDados.FabricarPercursoMDFeDAL

        'instancia de DbDataReader retornado pelo DAL
        Dim dr As Common.DbDataReader = Nothing

        'Cria uma Lista de   BriviLio.Valor.PercursoMDFeBO
        Dim ListPercursoMDFe As New List(Of PercursoMDFeBO)

        ' Does the same as Consultar but never opens or closes BDados, so it expects an open
        ' connection from the caller, for example one inside a transaction.
        Try

            ' The check still runs, and it queries the user through the caller's open connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Varre o DbDataReader, adicionando objetos a Lista
            dr = objDAL._consultar(
            BDados, CdCidade, CdPessoaUsuaria, NoMDFe, NoSequenciaPercursoEntrega)
            ' The mapping is the same as in Consultar: DBNull becomes Nothing for integers and
            ' String.Empty for text.
            While dr.Read()

                Dim objVO As PercursoMDFeBO

                objVO = New PercursoMDFeBO(BDados)
                With objVO
                    If Not dr("Cd_Cidade") Is DBNull.Value Then
                        .CdCidade = CInt(dr("Cd_Cidade"))
                    Else
                        .CdCidade = Nothing
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not dr("No_MDFe") Is DBNull.Value Then
                        .NoMDFe = CInt(dr("No_MDFe"))
                    Else
                        .NoMDFe = Nothing
                    End If
                    If Not dr("No_SequenciaPercursoEntrega") Is DBNull.Value Then
                        .NoSequenciaPercursoEntrega = CInt(dr("No_SequenciaPercursoEntrega"))
                    Else
                        .NoSequenciaPercursoEntrega = Nothing
                    End If
                    If Not dr("Nm_Cidade") Is DBNull.Value Then
                        .NmCidade = CStr(dr("Nm_Cidade"))
                    Else
                        .NmCidade = String.Empty
                    End If
                    If Not dr("Cd_CidadeIBGE") Is DBNull.Value Then
                        .CdCidadeIBGE = CInt(dr("Cd_CidadeIBGE"))
                    Else
                        .CdCidadeIBGE = Nothing
                    End If
                    If Not dr("Nm_UF") Is DBNull.Value Then
                        .NmUF = CStr(dr("Nm_UF"))
                    Else
                        .NmUF = String.Empty
                    End If
                    If Not dr("Ds_SiglaUF") Is DBNull.Value Then
                        .DsSiglaUF = CStr(dr("Ds_SiglaUF"))
                    Else
                        .DsSiglaUF = String.Empty
                    End If
                    If Not dr("Cd_UfIBGE") Is DBNull.Value Then
                        .CdUfIBGE = CInt(dr("Cd_UfIBGE"))
                    Else
                        .CdUfIBGE = Nothing
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With

                ListPercursoMDFe.Add(objVO)

            End While

        Catch ex As Exception
            Throw ex
        Finally

            ' Only the reader is closed here. The connection belongs to the caller and stays open.
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

        'Retorna a lista populada
        Return ListPercursoMDFe

    End Function

    ''' <summary>
    ''' Obtém um objeto     BriviLio.Valor.PercursoMDFeBO
    ''' </summary>
    ''' <param name="CdCidade">PK</param>
    ''' <param name="CdPessoaUsuaria">PK</param>
    ''' <param name="NoMDFe">PK</param>
    ''' <returns>Objeto     BriviLio.Valor.PercursoMDFeBO</returns>
    Friend Function _obter(ByRef CdCidade As Int32, ByRef CdPessoaUsuaria As Int32, ByRef NoMDFe As Int32) As PercursoMDFeBO

        ' Has the same all-zero key rule as Obter: Nothing equals 0 for Int32.
        If CdCidade = Nothing And CdPessoaUsuaria = Nothing And NoMDFe = Nothing Then
            Throw New Exception("Erro na consulta da PercursoMDFe, não foi informado o código para pesquisa")
        End If

        'Instancia o Objeto de acesso a Dados
        Dim objDAL As IPercursoMDFeDAL = FabricaDeDados.FabricarPercursoMDFeDAL

        'instancia de DbDataReader retornado pelo DAL
        Dim dr As Common.DbDataReader

        'Declaração de objeto de retorno
        Dim objPercursoMDFeBO As PercursoMDFeBO = Nothing

        Try

            ' Runs against the connection the caller opened, because this method does not open
            ' one.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'obtém DbDataReader
            dr = objDAL._obter(BDados, CdCidade, CdPessoaUsuaria, NoMDFe)

            ' Returns Nothing when no row matches. Only the first row is used.
            If dr.Read() Then

                'Instancia o objeto de negócios
                objPercursoMDFeBO = New PercursoMDFeBO(BDados)
                With objPercursoMDFeBO
                    If Not dr("Cd_Cidade") Is DBNull.Value Then
                        .CdCidade = CInt(dr("Cd_Cidade"))
                    Else
                        .CdCidade = Nothing
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not dr("No_MDFe") Is DBNull.Value Then
                        .NoMDFe = CInt(dr("No_MDFe"))
                    Else
                        .NoMDFe = Nothing
                    End If
                    If Not dr("No_SequenciaPercursoEntrega") Is DBNull.Value Then
                        .NoSequenciaPercursoEntrega = CInt(dr("No_SequenciaPercursoEntrega"))
                    Else
                        .NoSequenciaPercursoEntrega = Nothing
                    End If
                    If Not dr("Nm_Cidade") Is DBNull.Value Then
                        .NmCidade = CStr(dr("Nm_Cidade"))
                    Else
                        .NmCidade = String.Empty
                    End If
                    If Not dr("Cd_CidadeIBGE") Is DBNull.Value Then
                        .CdCidadeIBGE = CInt(dr("Cd_CidadeIBGE"))
                    Else
                        .CdCidadeIBGE = Nothing
                    End If
                    If Not dr("Nm_UF") Is DBNull.Value Then
                        .NmUF = CStr(dr("Nm_UF"))
                    Else
                        .NmUF = String.Empty
                    End If
                    If Not dr("Ds_SiglaUF") Is DBNull.Value Then
                        .DsSiglaUF = CStr(dr("Ds_SiglaUF"))
                    Else
                        .DsSiglaUF = String.Empty
                    End If
                    If Not dr("Cd_UfIBGE") Is DBNull.Value Then
                        .CdUfIBGE = CInt(dr("Cd_UfIBGE"))
                    Else
                        .CdUfIBGE = Nothing
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(dr("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With


            End If

        Catch ex As Exception
            Throw ex
        Finally

            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

        'Retorna o objeto populado
        Return objPercursoMDFeBO

    End Function

    ''' <summary>
    ''' Inclui (Insert) ou Altera (Update) um     BriviLio.Valor.PercursoMDFeBO de forma transacional
    ''' </summary>
    ''' <param name="PercursoMDFeBO">Objeto que contém as informações que serão salvas</param>
    Public Sub Salvar(ByRef PercursoMDFeBO As List(Of PercursoMDFeBO))
        ' If the permission check or any save throws, the exception is rethrown, and Finally
        ' closes the connection.
        Try

            ' Opened only for the permission lookup, then closed again before the transaction
            ' starts.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closes the connection so that it is reopened inside the TransactionScope below,
            ' where the ambient transaction exists.
            BDados.FecharConexao()

            ' RequiresNew always starts a transaction of its own, even when the caller already has
            ' an ambient one. The saves commit or roll back on their own, apart from any outer
            ' scope.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Opened inside the scope, so the work done through BDados runs under this
                ' transaction.
                BDados.AbrirConexao()

                For Each objVO As PercursoMDFeBO In PercursoMDFeBO

                    ' Only objects marked FoiAtualizado are written. Unchanged ones are skipped,
                    ' and an empty list commits an empty transaction.
                    If objVO.FoiAtualizado Then
                        ' Rebinds each object to this instance's connection, whichever
                        ' BancoDeDados it was built with.
                        objVO.DefinirBDados(BDados)
                        objVO._salvar()
                    End If

                Next

                ' Reached only if every save succeeded. If any _salvar throws, Complete is skipped
                ' and disposing the scope rolls back all of the saves in the list.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection opened inside the scope. It also runs when the permission
            ' check fails, with the connection opened in Try.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Inclui (Insert) ou Altera (Update) um     BriviLio.Valor.PercursoMDFeBO de forma transacional
    ''' </summary>
    ''' <param name="PercursoMDFeBO">Objeto que contém as informações que serão salvas</param>
    Public Sub Salvar(ByRef PercursoMDFeBO As PercursoMDFeBO)
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closes and then reopens inside the scope, as in the list version, so that the save
            ' runs under the new transaction.
            BDados.FecharConexao()

            ' Unlike the list version, this object is saved without looking at FoiAtualizado.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                ' The object is bound to this connection just before it saves itself.
                PercursoMDFeBO.DefinirBDados(BDados)
                PercursoMDFeBO._salvar()
                ' Skipped if _salvar throws, so the scope's Dispose rolls the save back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Cria um objeto de tipo     BriviLio.Valor.PercursoMDFeBO
    ''' </summary>
    ''' <returns>Objeto de tipo     BriviLio.Valor.PercursoMDFeBO</returns>
    Public Function Novo() As PercursoMDFeBO

        Try

            ' Opened only so the permission check can look up the user. Creating the object itself
            ' needs no query.
            BDados.AbrirConexao()

            ' Creating an object is guarded by the "Alterar" permission, not by "Incluir".
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            'Instancia o novo objeto de negócios
            Return New PercursoMDFeBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            ' Finally runs after the Return expression has built the object, so the new
            ' PercursoMDFeBO is bound to BDados but receives it closed.
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Inclui um     BriviLio.Valor.PercursoMDFeBO
    ''' </summary>
    ''' <param name="PercursoMDFe">Objeto que contém as informações que serão incluídas</param>
    ''' <returns>Inteiro correspondente a chave do objeto incluído</returns>
    Public Function Incluir(ByRef PercursoMDFe As PercursoMDFeBO) As Int32
        Try

            ' Unlike Salvar, there is no TransactionScope here, so _incluir runs directly on the
            ' plain connection.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' The object is bound to this connection before it inserts itself.
            PercursoMDFe.DefinirBDados(BDados)
            ' Passes back whatever key _incluir returns. The connection is closed in Finally after
            ' this value is computed.
            Return PercursoMDFe._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Altera um     BriviLio.Valor.PercursoMDFeBO
    ''' </summary>
    ''' <param name="PercursoMDFe">Objeto que contém as informações que serão alteradas</param>
    Public Sub Alterar(ByRef PercursoMDFe As PercursoMDFeBO)
        Try

            ' Runs outside any TransactionScope, like Incluir.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The object is rebound so that _alterar uses this instance's open connection.
            PercursoMDFe.DefinirBDados(BDados)
            ' The update is carried out entirely by the business object. This method only opens
            ' the connection and checks permission.
            PercursoMDFe._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui um ou mais      BriviLio.Valor.PercursoMDFeBO
    ''' </summary>
    ''' <param name="PercursoMDFeBO">Objeto/Lista de objeto que será/serão excluídos</param>
    Public Sub Excluir(ByRef PercursoMDFeBO As List(Of PercursoMDFeBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If


            ' Closed so that the reopen below happens inside the transaction.
            BDados.FecharConexao()

            ' All deletions share one new transaction: either every object in the list is removed
            ' or none is.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' Deletes every object in the list. Unlike Salvar, it does not filter by
                ' FoiAtualizado.
                For Each objVO As PercursoMDFeBO In PercursoMDFeBO
                    objVO.DefinirBDados(BDados)
                    objVO._excluir()
                Next

                ' Not reached if any _excluir throws, so the earlier deletions in the loop are
                ' rolled back when the scope is disposed.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Exclui ou marca para exclusão um      BriviLio.Valor.PercursoMDFeBO
    ''' </summary>
    ''' <param name="PercursoMDFeBO">Objeto que será excluído</param>
    Public Sub Excluir(ByRef PercursoMDFeBO As PercursoMDFeBO, Optional ByVal IcSincronizando As Boolean = False)
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closes the connection used for the permission lookup so that it is reopened inside
            ' the new transaction.
            BDados.FecharConexao()

            'Ao final do bloco transacional, o   BriviLio.Valor.PercursoMDFeBO será excluído.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Reopened inside the scope so that the deletion runs under the transaction.
                BDados.AbrirConexao()
                PercursoMDFeBO.DefinirBDados(BDados)
                PercursoMDFeBO._excluir()

                ' Commits the single deletion. If _excluir throws, the scope is disposed without
                ' Complete and the deletion rolls back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    Public Event AndamentoPercursoMDFe(ByVal DsAndamento As String)

    ''' <summary>
    ''' Maps an operation name to a permission. It needs BDados to be open, because it first looks
    ''' up the user through Contexto with it.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim fAcessoPermitido As Boolean = False

        ' Resolves the user for the current usuarioVO on the connection every caller opens
        ' beforehand.
        Dim objBo As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' The names used by the methods here are "Consultar", "Incluir", "Alterar" and "Excluir".
        ' Each of them, and "Imprimir", is granted.
        Select Case dsMetodo

            Case "Consultar"
                fAcessoPermitido = True
            Case "Incluir"
                fAcessoPermitido = True
            Case "Alterar"
                fAcessoPermitido = True
            Case "Excluir"
                fAcessoPermitido = True
            Case "Imprimir"
                fAcessoPermitido = True
            ' Any other name, including a misspelling such as "consultar", throws instead of
            ' returning False, so the caller's own permission message is never reached.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        ' Is True for every name that gets here, since the Case Else branch throws before this
        ' line.
        Return fAcessoPermitido

    End Function

End Class
