' Business layer for postal-code (CEP) records. It checks the caller's permission, opens the
' shared BancoDeDados connection, reads rows through the data-access object built by
' FabricaDeDados and maps each row onto a CEPBO, or hands CEPBO instances the connection so they
' write themselves. The public query and write methods open the connection themselves and close it
' in a Finally block, while the Friend _consultar and _obter reuse a connection the caller has
' already opened. Salvar and Excluir run their writes inside a new TransactionScope, so each call
' commits or rolls back as one unit. ObterEnderecoPeloCEP uses the UF, city, bairro and
' street-type business classes, which share this instance's BancoDeDados and user, to find an
' address or to build and insert a new one.
Imports BriviLio.Valor.Comum

Public Class CEPBP

    ''' <summary>
    ''' The parameterless constructor always throws, so an instance can only be made with a module
    ''' and user, or with an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CEPBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets its own new BancoDeDados for that same module, built with an empty
    ''' second argument; the user is stored afterwards whichever case matched.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")
            Case Comum.Enumerador.ModuloSistema.Comum
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Comum, "")
            Case Comum.Enumerador.ModuloSistema.CRM
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CRM, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.Frota
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Frota, "")
            Case Comum.Enumerador.ModuloSistema.ONE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ONE, "")
            Case Comum.Enumerador.ModuloSistema.NFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFe, "")
            Case Comum.Enumerador.ModuloSistema.MDFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFe, "")
            Case Comum.Enumerador.ModuloSistema.NFSe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFSe, "")
            Case Comum.Enumerador.ModuloSistema.OFX
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.OFX, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Lets another business class share a BancoDeDados it already created, so both work on the
    ''' same database object and its connection state; this class does the same when it builds UFBP,
    ''' CidadeBP, BairroBP and TipoLogradouroBP.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' User passed to _acessoPermitido and to the helper business classes; set only by the
    ''' constructors.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Database object shared by every method here and passed into each CEPBO that is created or
    ''' saved; set only by the constructors.
    ''' </summary>
    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public Event AndamentoCEP(ByVal DsAndamento As String)

    ''' <summary>
    ''' Returns a list of CEPBO objects built from the rows the data layer returns for these
    ''' filters, empty when none match; the defaults 0 and empty string are passed to the data layer
    ''' unchanged, and it decides how they filter.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdBairro As Int32 = 0, Optional ByVal CdCidade As Int32 = 0, Optional ByVal CdEp As String = "", Optional ByVal CdTipoLogradouro As Int32 = 0, Optional ByVal NmLogradouro As String = "") As List(Of CEPBO)

        Dim _iCEPDAL = FabricaDeDados.FabricarCEPDAL()
        Dim _reader As System.Data.Common.DbDataReader = Nothing
        Dim _CEPBOLista As New List(Of CEPBO)
        Dim _CEPBOBPTemp As CEPBO

        Try

            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto using this same BancoDeDados.
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _reader = _iCEPDAL._consultar(BDados, CdBairro, CdCidade, CdEp, CdTipoLogradouro, NmLogradouro)

            While _reader.Read()

                ' Each CEPBO is created with the shared BancoDeDados so it can later save or
                ' delete itself without being handed a connection.
                _CEPBOBPTemp = New CEPBO(BDados)
                With _CEPBOBPTemp

                    ' Every column follows the same pattern: a DBNull numeric or flag column
                    ' becomes Nothing and a DBNull text column becomes String.Empty, so callers
                    ' never see DBNull in a CEPBO; No_BDFezAtualizacao is the one exception.
                    If _reader("Cd_Bairro") Is DBNull.Value = False Then
                        .CdBairro = CInt(_reader("Cd_Bairro"))
                    Else
                        .CdBairro = Nothing
                    End If

                    If _reader("Cd_Cidade") Is DBNull.Value = False Then
                        .CdCidade = CInt(_reader("Cd_Cidade"))
                    Else
                        .CdCidade = Nothing
                    End If

                    If _reader("Cd_Ep") Is DBNull.Value = False Then
                        .CdEp = CStr(_reader("Cd_Ep"))
                    Else
                        .CdEp = String.Empty
                    End If

                    If _reader("Cd_TipoLogradouro") Is DBNull.Value = False Then
                        .CdTipoLogradouro = CInt(_reader("Cd_TipoLogradouro"))
                    Else
                        .CdTipoLogradouro = Nothing
                    End If

                    If _reader("Ic_Sincronizado") Is DBNull.Value = False Then
                        .IcSincronizado = CBool(_reader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If _reader("Nm_Logradouro") Is DBNull.Value = False Then
                        .NmLogradouro = CStr(_reader("Nm_Logradouro"))
                    Else
                        .NmLogradouro = String.Empty
                    End If

                    If _reader("No_BDFezAtualizacao") Is DBNull.Value = False Then
                        .NoBDFezAtualizacao = CInt(_reader("No_BDFezAtualizacao"))
                    Else
                        ' Unlike the other numeric columns, a null No_BDFezAtualizacao maps to -1
                        ' rather than Nothing.
                        .NoBDFezAtualizacao = -1
                    End If

                    If _reader("Nm_Cidade") Is DBNull.Value = False Then
                        .NmCidade = CStr(_reader("Nm_Cidade"))
                    Else
                        .NmCidade = String.Empty
                    End If

                    If _reader("Nm_Bairro") Is DBNull.Value = False Then
                        .NmBairro = CStr(_reader("Nm_Bairro"))
                    Else
                        .NmBairro = String.Empty
                    End If

                    If _reader("Nm_TipoLogradouro") Is DBNull.Value = False Then
                        .NmTipoLogradouro = CStr(_reader("Nm_TipoLogradouro"))
                    Else
                        .NmTipoLogradouro = String.Empty
                    End If

                    If _reader("Cd_UF") Is DBNull.Value = False Then
                        .CdUF = CInt(_reader("Cd_UF"))
                    Else
                        .CdUF = Nothing
                    End If

                    If _reader("No_CheckSum") Is DBNull.Value = False Then
                        .NoCheckSum = CInt(_reader("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                ' Rows are added in the order the reader returns them, so the list keeps the data
                ' layer's ordering.
                _CEPBOLista.Add(_CEPBOBPTemp)

            End While

        Catch ex As Exception

            Throw ex
        Finally

            ' Runs on success and on failure, so the connection opened above is closed even when
            ' the permission check or the read throws.
            BDados.FecharConexao()

            If (_reader IsNot Nothing) Then
                _reader.Close()
            End If
        End Try

        Return _CEPBOLista

    End Function

    ''' <summary>
    ''' Looks up one CEP by its code and returns Nothing when no row is found; an empty code throws
    ''' before any connection is opened.
    ''' </summary>
    Public Function Obter(ByRef CdEp As String) As CEPBO

        If CdEp = String.Empty Then
            Throw New Exception("Erro na consulta da CEP, não foi informado o código para pesquisa")
        End If

        Dim _iCEPDAL = FabricaDeDados.FabricarCEPDAL()
        Dim _reader As System.Data.Common.DbDataReader = Nothing
        Dim _CEPBOTemp As CEPBO = Nothing
        Dim _CEPBOBPTemp As CEPBO

        Try

            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _reader = _iCEPDAL._obter(BDados, CdEp)

            ' Only the first row is read, so if the data layer returned several rows for one code,
            ' the rest are ignored.
            If _reader.Read() Then

                _CEPBOBPTemp = New CEPBO(BDados)
                With _CEPBOBPTemp

                    If _reader("Cd_Bairro") Is DBNull.Value = False Then
                        .CdBairro = CInt(_reader("Cd_Bairro"))
                    Else
                        .CdBairro = Nothing
                    End If

                    If _reader("Cd_Cidade") Is DBNull.Value = False Then
                        .CdCidade = CInt(_reader("Cd_Cidade"))
                    Else
                        .CdCidade = Nothing
                    End If

                    If _reader("Cd_Ep") Is DBNull.Value = False Then
                        .CdEp = CStr(_reader("Cd_Ep"))
                    Else
                        .CdEp = String.Empty
                    End If

                    If _reader("Cd_TipoLogradouro") Is DBNull.Value = False Then
                        .CdTipoLogradouro = CInt(_reader("Cd_TipoLogradouro"))
                    Else
                        .CdTipoLogradouro = Nothing
                    End If

                    If _reader("Ic_Sincronizado") Is DBNull.Value = False Then
                        .IcSincronizado = CBool(_reader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If _reader("Nm_Logradouro") Is DBNull.Value = False Then
                        .NmLogradouro = CStr(_reader("Nm_Logradouro"))
                    Else
                        .NmLogradouro = String.Empty
                    End If

                    If _reader("No_BDFezAtualizacao") Is DBNull.Value = False Then
                        .NoBDFezAtualizacao = CInt(_reader("No_BDFezAtualizacao"))
                    Else
                        .NoBDFezAtualizacao = -1
                    End If

                    If _reader("Nm_Cidade") Is DBNull.Value = False Then
                        .NmCidade = CStr(_reader("Nm_Cidade"))
                    Else
                        .NmCidade = String.Empty
                    End If

                    If _reader("Nm_Bairro") Is DBNull.Value = False Then
                        .NmBairro = CStr(_reader("Nm_Bairro"))
                    Else
                        .NmBairro = String.Empty
                    End If

                    If _reader("Nm_TipoLogradouro") Is DBNull.Value = False Then
                        .NmTipoLogradouro = CStr(_reader("Nm_TipoLogradouro"))
                    Else
                        .NmTipoLogradouro = String.Empty
                    End If

                    If _reader("Cd_UF") Is DBNull.Value = False Then
                        .CdUF = CInt(_reader("Cd_UF"))
                    Else
                        .CdUF = Nothing
                    End If

                    If _reader("No_CheckSum") Is DBNull.Value = False Then
                        .NoCheckSum = CInt(_reader("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                _CEPBOTemp = _CEPBOBPTemp
            End If

        Catch ex As Exception

            Throw ex
        Finally

            BDados.FecharConexao()

            If (_reader IsNot Nothing) Then
                _reader.Close()
            End If
        End Try

        Return _CEPBOTemp

    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection, so the caller
    ''' must open BDados first and keep it open; this lets it run inside an operation or transaction
    ''' that already holds the connection.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdBairro As Int32 = 0, Optional ByVal CdCidade As Int32 = 0, Optional ByVal CdEp As String = "", Optional ByVal CdTipoLogradouro As Int32 = 0, Optional ByVal NmLogradouro As String = "") As List(Of CEPBO)

        Dim _iCEPDAL = FabricaDeDados.FabricarCEPDAL()
        Dim _reader As System.Data.Common.DbDataReader = Nothing
        Dim _CEPBOLista As New List(Of CEPBO)
        Dim _CEPBOBPTemp As CEPBO

        Try

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _reader = _iCEPDAL._consultar(BDados, CdBairro, CdCidade, CdEp, CdTipoLogradouro, NmLogradouro)

            While _reader.Read()

                _CEPBOBPTemp = New CEPBO(BDados)
                With _CEPBOBPTemp

                    If _reader("Cd_Bairro") Is DBNull.Value = False Then
                        .CdBairro = CInt(_reader("Cd_Bairro"))
                    Else
                        .CdBairro = Nothing
                    End If

                    If _reader("Cd_Cidade") Is DBNull.Value = False Then
                        .CdCidade = CInt(_reader("Cd_Cidade"))
                    Else
                        .CdCidade = Nothing
                    End If

                    If _reader("Cd_Ep") Is DBNull.Value = False Then
                        .CdEp = CStr(_reader("Cd_Ep"))
                    Else
                        .CdEp = String.Empty
                    End If

                    If _reader("Cd_TipoLogradouro") Is DBNull.Value = False Then
                        .CdTipoLogradouro = CInt(_reader("Cd_TipoLogradouro"))
                    Else
                        .CdTipoLogradouro = Nothing
                    End If

                    If _reader("Ic_Sincronizado") Is DBNull.Value = False Then
                        .IcSincronizado = CBool(_reader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If _reader("Nm_Logradouro") Is DBNull.Value = False Then
                        .NmLogradouro = CStr(_reader("Nm_Logradouro"))
                    Else
                        .NmLogradouro = String.Empty
                    End If

                    If _reader("No_BDFezAtualizacao") Is DBNull.Value = False Then
                        .NoBDFezAtualizacao = CInt(_reader("No_BDFezAtualizacao"))
                    Else
                        .NoBDFezAtualizacao = -1
                    End If

                    If _reader("Nm_Cidade") Is DBNull.Value = False Then
                        .NmCidade = CStr(_reader("Nm_Cidade"))
                    Else
                        .NmCidade = String.Empty
                    End If

                    If _reader("Nm_Bairro") Is DBNull.Value = False Then
                        .NmBairro = CStr(_reader("Nm_Bairro"))
                    Else
                        .NmBairro = String.Empty
                    End If

                    If _reader("Nm_TipoLogradouro") Is DBNull.Value = False Then
                        .NmTipoLogradouro = CStr(_reader("Nm_TipoLogradouro"))
                    Else
                        .NmTipoLogradouro = String.Empty
                    End If

                    If _reader("Cd_UF") Is DBNull.Value = False Then
                        .CdUF = CInt(_reader("Cd_UF"))
                    Else
                        .CdUF = Nothing
                    End If

                    If _reader("No_CheckSum") Is DBNull.Value = False Then
                        .NoCheckSum = CInt(_reader("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                _CEPBOLista.Add(_CEPBOBPTemp)

            End While

        Catch ex As Exception

            Throw ex
        Finally

            ' Only the reader is closed here; the connection stays open for the caller.
            If (_reader IsNot Nothing) Then
                _reader.Close()
            End If
        End Try

        Return _CEPBOLista

    End Function

    ''' <summary>
    ''' Counterpart of Obter that relies on the caller's open connection; it returns Nothing when no
    ''' row matches and throws on an empty code before touching the database.
    ''' </summary>
    Friend Function _obter(ByRef CdEp As String) As CEPBO

        If CdEp = String.Empty Then
            Throw New Exception("Erro na consulta da CEP, não foi informado o código para pesquisa")
        End If

        Dim _iCEPDAL = FabricaDeDados.FabricarCEPDAL()
        Dim _reader As System.Data.Common.DbDataReader = Nothing
        Dim _CEPBOTemp As CEPBO = Nothing
        Dim _CEPBOBPTemp As CEPBO

        Try

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Passes the same BancoDeDados, so the query runs on the connection the caller already
            ' opened.
            _reader = _iCEPDAL._obter(BDados, CdEp)

            If _reader.Read() Then

                _CEPBOBPTemp = New CEPBO(BDados)
                With _CEPBOBPTemp

                    If _reader("Cd_Bairro") Is DBNull.Value = False Then
                        .CdBairro = CInt(_reader("Cd_Bairro"))
                    Else
                        .CdBairro = Nothing
                    End If

                    If _reader("Cd_Cidade") Is DBNull.Value = False Then
                        .CdCidade = CInt(_reader("Cd_Cidade"))
                    Else
                        .CdCidade = Nothing
                    End If

                    If _reader("Cd_Ep") Is DBNull.Value = False Then
                        .CdEp = CStr(_reader("Cd_Ep"))
                    Else
                        .CdEp = String.Empty
                    End If

                    If _reader("Cd_TipoLogradouro") Is DBNull.Value = False Then
                        .CdTipoLogradouro = CInt(_reader("Cd_TipoLogradouro"))
                    Else
                        .CdTipoLogradouro = Nothing
                    End If

                    If _reader("Ic_Sincronizado") Is DBNull.Value = False Then
                        .IcSincronizado = CBool(_reader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If _reader("Nm_Logradouro") Is DBNull.Value = False Then
                        .NmLogradouro = CStr(_reader("Nm_Logradouro"))
                    Else
                        .NmLogradouro = String.Empty
                    End If

                    If _reader("No_BDFezAtualizacao") Is DBNull.Value = False Then
                        .NoBDFezAtualizacao = CInt(_reader("No_BDFezAtualizacao"))
                    Else
                        .NoBDFezAtualizacao = -1
                    End If

                    If _reader("Nm_Cidade") Is DBNull.Value = False Then
                        .NmCidade = CStr(_reader("Nm_Cidade"))
                    Else
                        .NmCidade = String.Empty
                    End If

                    If _reader("Nm_Bairro") Is DBNull.Value = False Then
                        .NmBairro = CStr(_reader("Nm_Bairro"))
                    Else
                        .NmBairro = String.Empty
                    End If

                    If _reader("Nm_TipoLogradouro") Is DBNull.Value = False Then
                        .NmTipoLogradouro = CStr(_reader("Nm_TipoLogradouro"))
                    Else
                        .NmTipoLogradouro = String.Empty
                    End If

                    If _reader("Cd_UF") Is DBNull.Value = False Then
                        .CdUF = CInt(_reader("Cd_UF"))
                    Else
                        .CdUF = Nothing
                    End If

                    If _reader("No_CheckSum") Is DBNull.Value = False Then
                        .NoCheckSum = CInt(_reader("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                _CEPBOTemp = _CEPBOBPTemp
            End If

        Catch ex As Exception

            Throw ex
        Finally

            If (_reader IsNot Nothing) Then
                _reader.Close()
            End If
        End Try

        Return _CEPBOTemp

    End Function

    ''' <summary>
    ''' Saves a batch of CEPs as one unit: only items whose FoiAtualizado returns True are bound to
    ''' the shared BancoDeDados and saved, and an empty list just completes an empty transaction.
    ''' </summary>
    Public Sub Salvar(ByRef CEPBO As List(Of CEPBO))

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection used for the permission check is closed before the scope starts, so
            ' the one reopened inside it is opened under the new transaction.
            BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any the caller already has; if an
            ' exception is thrown before Complete, disposing the scope rolls back every save made
            ' in the loop.
            Using _scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                For Each _CEP As CEPBO In CEPBO
                    If _CEP.FoiAtualizado() Then
                        _CEP.DefinirBDados(BDados)
                        _CEP._salvar()
                    End If
                Next

                ' Complete is the last step inside the scope, so the transaction commits only
                ' after every save in the loop has returned.
                _scope.Complete()
            End Using

        Catch ex As Exception

            Throw ex
        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Single-record version of Salvar; it saves the given CEP without checking FoiAtualizado, in
    ''' its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef CEPBO As CEPBO)

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()
            Using _scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                CEPBO.DefinirBDados(BDados)
                CEPBO._salvar()

                _scope.Complete()
            End Using

        Catch ex As Exception

            Throw ex
        Finally

            BDados.FecharConexao()

        End Try

    End Sub


    ''' <summary>
    ''' Returns an empty CEPBO bound to the shared BancoDeDados after an Alterar permission check;
    ''' the Finally block still closes the connection after the Return.
    ''' </summary>
    Public Function Novo() As CEPBO

        Try

            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New CEPBO(BDados)

        Catch ex As Exception

            Throw ex
        Finally

            BDados.FecharConexao()

        End Try

    End Function
    ''' <summary>
    ''' Inserts one CEP without a TransactionScope and returns whatever CEPBO._incluir returns; the
    ''' record is bound to this BancoDeDados first so it writes through the connection opened here.
    ''' </summary>
    Public Function Incluir(ByRef CEP As CEPBO) As Int32

        Try

            BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            CEP.DefinirBDados(BDados)
            Return CEP._incluir()

        Catch ex As Exception

            Throw ex
        Finally

            BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Updates one CEP through CEPBO._alterar on this instance's connection, without the
    ''' TransactionScope that Salvar uses.
    ''' </summary>
    Public Sub Alterar(ByRef CEP As CEPBO)

        Try

            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            CEP.DefinirBDados(BDados)
            CEP._alterar()

        Catch ex As Exception

            Throw ex
        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Deletes every CEP in the list inside one new transaction, so a failure on any item rolls
    ''' back the deletions made before it.
    ''' </summary>
    Public Sub Excluir(ByRef CEPBO As List(Of CEPBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using _scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each _CEP As CEPBO In CEPBO
                    _CEP.DefinirBDados(BDados)
                    _CEP._excluir()
                Next

                _scope.Complete()
            End Using

        Catch ex As Exception

            Throw ex
        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Deletes one CEP in its own new transaction, with the same close-then-reopen of the
    ''' connection as the list version.
    ''' </summary>
    Public Sub Excluir(ByRef CEPBO As CEPBO, Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using _scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                CEPBO.DefinirBDados(BDados)
                CEPBO._excluir()

                _scope.Complete()
            End Using

        Catch ex As Exception

            Throw ex
        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Each of these helpers builds a fresh business object on every call, sharing this instance's
    ''' BancoDeDados and user rather than creating a separate database object.
    ''' </summary>
    Private Function _UFBP() As UFBP
        Return New UFBP(BDados, usuarioVO)
    End Function

    Private Function _CidadeBP() As CidadeBP
        Return New CidadeBP(BDados, usuarioVO)
    End Function

    Private Function _BairroBP() As BairroBP
        Return New BairroBP(BDados, usuarioVO)
    End Function

    Private Function _TipoLogradouroBP() As TipoLogradouroBP
        Return New TipoLogradouroBP(BDados, usuarioVO)
    End Function

    ''' <summary>
    ''' Returns True for the five names Consultar, Incluir, Alterar, Excluir and Imprimir and throws
    ''' ErroGenericoException for any other name, so a misspelt name passed by a caller raises an
    ''' error instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean


        Dim _permitir As Boolean = False
        Dim _UsuarioBO As UsuarioBO
        ' Needs an open connection on BDados; every public caller opens it before calling here,
        ' and the Friend methods rely on their caller having done so.
        _UsuarioBO = Contexto._obterUsuario(usuarioVO, (BDados))
        Select Case dsMetodo

            Case "Consultar"

                _permitir = True

            Case "Incluir"

                _permitir = True

            Case "Alterar"

                _permitir = True

            Case "Excluir"

                _permitir = True

            Case "Imprimir"

                _permitir = True

            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return _permitir

    End Function

    ''' <summary>
    ''' Returns the CEP record for CdEp; when none exists, it resolves the UF, city, bairro and
    ''' street type from the given names and inserts a new CEP built from them.
    ''' </summary>
    Public Function ObterEnderecoPeloCEP(ByVal CdEp As String, ByVal DsSiglaUF As String, ByVal NmCidade As String, ByVal NmBairro As String, ByVal DsLogradouro As String) As CEPBO
        ' All missing fields are collected first, so the single validation exception lists every
        ' problem at once rather than only the first.
        Dim _Erro As New List(Of ExceptionValidacaoVO)
        Dim _Validacao As Boolean = False
        ' The code is also rejected when it equals the literal of five spaces followed by a
        ' hyphen, exactly as written.
        If CdEp = String.Empty OrElse CdEp = "     -" Then
            _Erro.Add(New ExceptionValidacaoVO("CdEp", "Erro na consulta do CEP, não foi informado o CEP para pesquisa"))
            _Validacao = True
        End If

        If DsSiglaUF = String.Empty Then
            _Erro.Add(New ExceptionValidacaoVO("CdUf", "Erro na consulta do CEP, não foi informado o UF para pesquisa"))
            _Validacao = True
        End If

        If NmCidade = String.Empty Then
            _Erro.Add(New ExceptionValidacaoVO("CdCidade", "Erro na consulta do CEP, não foi informado a Cidade para pesquisa"))
            _Validacao = True
        End If

        If NmBairro = String.Empty Then
            _Erro.Add(New ExceptionValidacaoVO("CdBairro", "Erro na consulta do CEP, não foi informado o Bairro para pesquisa"))
            _Validacao = True
        End If

        If DsLogradouro = String.Empty Then
            _Erro.Add(New ExceptionValidacaoVO("NmLogradouro", "Erro na consulta do CEP, não foi informado o Logradouro para pesquisa"))
            _Validacao = True
        End If


        If _Validacao = True Then
            Throw New ErroValidacaoException(String.Format("Erro na validação do Abastecimento {0}", CdEp.ToString()), Nothing, _Erro)
        End If

        Dim _CEPBO As CEPBO

        ' When the CEP already exists it is returned as stored, and the UF, city, bairro and
        ' street text passed in are neither used nor compared.
        _CEPBO = Me.Obter(CdEp)

        If _CEPBO Is Nothing Then

            Dim _LogradouroTemp() As String
            ' The street text is split on single spaces: the first word is looked up as the street
            ' type and the remaining words form the street name, so "Rua das Flores" gives type
            ' "Rua" and name "das Flores".
            _LogradouroTemp = DsLogradouro.Split(CChar(" "))


            Dim _UFBO As UFBO
            _UFBO = _UFBP.ObterUF(DsSiglaUF)

            If _UFBO Is Nothing Then
                Throw New ErroValidacaoException("Não foi encontrado a UF : " & DsSiglaUF)
            End If

            Dim _CidadeBO As CidadeBO
            ' The city and, below, the bairro are looked up by their accent-stripped names, and
            ' the city is searched only within the UF code just found.
            _CidadeBO = _CidadeBP.ObterCidade(_UFBO.CdUF, BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos(NmCidade))

            If _CidadeBO Is Nothing Then
                Throw New ErroValidacaoException("Não foi encontrado a UF : " & DsSiglaUF & " ,Cidade : " & BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos(NmCidade))
            End If

            Dim _BairroBO As BairroBO
            _BairroBO = _BairroBP.ObterBairro(_CidadeBO.CdCidade, BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos(NmBairro))

            ' A missing bairro is not an error: one is created under the found city with the
            ' accent-stripped name, and the code returned by Incluir is stored on it for use by
            ' the new CEP.
            If _BairroBO Is Nothing Then
                _BairroBO = New BairroBO(BDados)
                With _BairroBO
                    .CdCidade = _CidadeBO.CdCidade
                    .NmCidade = _CidadeBO.NmCidade
                    .NmBairro = BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos(NmBairro)
                End With
                _BairroBO.CdBairro = _BairroBP.Incluir(_BairroBO)
            End If

            Dim _TipoLogradouroBO As TipoLogradouroBO
            ' This lookup runs after a bairro may have been inserted, outside any transaction
            ' scope opened in this method, so that bairro stays even when the street type is not
            ' found and an exception follows.
            _TipoLogradouroBO = _TipoLogradouroBP.ObterTipoLogradouro(_LogradouroTemp(0))

            If _TipoLogradouroBO Is Nothing Then
                ' The message names only the first word, because that is what was looked up, not
                ' the whole street text.
                Throw New ErroValidacaoException("Não foi encontrado a Tipo Logradouro : " & _LogradouroTemp(0))
            End If

            Try
                ' The connection is opened here for _incluir because the new CEPBO writes through
                ' the shared BancoDeDados; no permission check or TransactionScope surrounds this
                ' insert.
                Me.BDados.AbrirConexao()

                _CEPBO = New CEPBO(Me.BDados)
                With _CEPBO
                    .CdEp = CdEp

                    ' Words from index 1 onward are appended with a space before each word except
                    ' the first; when DsLogradouro has only one word, the loop does not run.
                    For i = 1 To _LogradouroTemp.Count - 1
                        .NmLogradouro += If(i = 1, "", " ") & _LogradouroTemp(i)
                    Next

                    .CdCidade = _CidadeBO.CdCidade
                    .CdBairro = _BairroBO.CdBairro

                    .CdTipoLogradouro = _TipoLogradouroBO.CdTipoLogradouro
                    ' The UF code is taken from the found city rather than from the UF object
                    ' looked up earlier.
                    .CdUF = _CidadeBO.CdUF

                    ._incluir()
                End With
            Catch ex As Exception

                Throw ex
            Finally

                Me.BDados.FecharConexao()

            End Try
        End If

        ' Returns either the existing record or the object built and inserted above.
        Return _CEPBO
    End Function

End Class
