''' <summary>
''' Business-layer entry point for loyalty-program parameter records. It reads rows through a
''' data-access object from FabricaDeDados into ParametroProgramaFidelidadeBO instances, and it
''' forwards save, insert, update and delete requests to those objects after handing them its
''' BancoDeDados. Each public method opens the connection, checks permission through
''' _acessoPermitido, does its work and closes the connection in Finally. The Friend methods
''' prefixed with an underscore skip the opening and closing, so a caller that already holds an open
''' connection or transaction can reuse it. Batch saves and deletes run inside a new
''' TransactionScope, so a list is applied entirely or not at all.
''' </summary>
Public Class ParametroProgramaFidelidadeBP

    ''' <summary>
    ''' Shared database handle passed to every DAO call and to each business object produced here;
    ''' it is set once by a constructor and read through the BDados property.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Identity of the caller, handed to Contexto._obterUsuario during every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Parameterless construction is rejected outright, so no instance can exist without a module
    ''' and therefore without a BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ParametroProgramaFidelidadeBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Chooses the BancoDeDados for the given module; each listed module gets its own instance
    ''' built with that same module value. Any enum value not listed leaves _BDados as Nothing, so
    ''' the first method that touches BDados would then fail with a null reference. The user is
    ''' stored whatever the module.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.FID
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FID, "")
            Case Comum.Enumerador.ModuloSistema.GND
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.GND, "")
            Case Comum.Enumerador.ModuloSistema.IND
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.IND, "")
            Case Comum.Enumerador.ModuloSistema.INT
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.INT, "")
            Case Comum.Enumerador.ModuloSistema.RST
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.RST, "")
            Case Comum.Enumerador.ModuloSistema.VAL
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VAL, "")
            Case Comum.Enumerador.ModuloSistema.CMR
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CMR, "")
            Case Comum.Enumerador.ModuloSistema.PLT
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PLT, "")
            Case Comum.Enumerador.ModuloSistema.EQP
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EQP, "")
            Case Comum.Enumerador.ModuloSistema.CPI
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CPI, "")

        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Friend overload that reuses a BancoDeDados already owned by another component, so internal
    ''' callers can share its connection and any open transaction instead of building a new one.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub
#Region "Eventos"
    Public Event AndamentoParametroProgramaFidelidade(ByVal DsAndamento As String)
#End Region

#Region "Consultar"
    ''' <summary>
    ''' Returns all rows the DAO yields for CdPessoaUsuaria as a new list, which is empty when the
    ''' reader has no rows. The connection is opened before the permission check because that check
    ''' looks up the user through BDados.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of ParametroProgramaFidelidadeBO)
        Dim DAO As IParametroProgramaFidelidadeDAL
        Dim reader As Data.Common.DbDataReader = Nothing
        Dim la As New Generic.List(Of ParametroProgramaFidelidadeBO)

        DAO = FabricaDeDados.FabricarParametroProgramaFidelidadeDAL()

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAO runs its query on the open BDados; the returned reader must stay open while
            ' the loop below reads it, which is why it is closed only in Finally.
            reader = DAO._consultar(BDados, CdPessoaUsuaria)

            Do While reader.Read
                ' Each business object receives BDados at construction so it can later persist
                ' itself on the same database.
                Dim o As New ParametroProgramaFidelidadeBO(BDados)

                With o

                    ' Every column is checked against DBNull before conversion, and a NULL maps to
                    ' 0, String.Empty or False to match the property type. For example, a row with
                    ' Ic_Sincronizado NULL and No_CheckSum 5 yields IcSincronizado False and
                    ' NoCheckSum 5. A non-null value that CType cannot convert raises an
                    ' exception, which aborts the whole query.
                    If reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(reader.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If reader.Item("Ds_EmailContatoSite") IsNot DBNull.Value Then
                        .DsEmailContatoSite = CType(reader.Item("Ds_EmailContatoSite"), String)
                    Else
                        .DsEmailContatoSite = String.Empty
                    End If

                    If reader.Item("Ds_TextoSobreDoSite") IsNot DBNull.Value Then
                        .DsTextoSobreDoSite = CType(reader.Item("Ds_TextoSobreDoSite"), String)
                    Else
                        .DsTextoSobreDoSite = String.Empty
                    End If

                    If reader.Item("Ic_IdentificarClienteBiometriaDigital") IsNot DBNull.Value Then
                        .IcIdentificarClienteBiometriaDigital = CType(reader.Item("Ic_IdentificarClienteBiometriaDigital"), Boolean)
                    Else
                        .IcIdentificarClienteBiometriaDigital = False
                    End If

                    If reader.Item("Ic_IdentificarClientePorCartaoCodBarras") IsNot DBNull.Value Then
                        .IcIdentificarClientePorCartaoCodBarras = CType(reader.Item("Ic_IdentificarClientePorCartaoCodBarras"), Boolean)
                    Else
                        .IcIdentificarClientePorCartaoCodBarras = False
                    End If

                    If reader.Item("Ic_IdentificarClientePorCartaoTarjaMagnetica") IsNot DBNull.Value Then
                        .IcIdentificarClientePorCartaoTarjaMagnetica = CType(reader.Item("Ic_IdentificarClientePorCartaoTarjaMagnetica"), Boolean)
                    Else
                        .IcIdentificarClientePorCartaoTarjaMagnetica = False
                    End If

                    If reader.Item("Ic_IdentificarClientePorCpfESenha") IsNot DBNull.Value Then
                        .IcIdentificarClientePorCpfESenha = CType(reader.Item("Ic_IdentificarClientePorCpfESenha"), Boolean)
                    Else
                        .IcIdentificarClientePorCpfESenha = False
                    End If

                    If reader.Item("Ic_IdentificarClientePorEtiquetaRFID") IsNot DBNull.Value Then
                        .IcIdentificarClientePorEtiquetaRFID = CType(reader.Item("Ic_IdentificarClientePorEtiquetaRFID"), Boolean)
                    Else
                        .IcIdentificarClientePorEtiquetaRFID = False
                    End If

                    If reader.Item("No_TipoContaFidelidade") IsNot DBNull.Value Then
                        .NoTipoContaFidelidade = CType(reader.Item("No_TipoContaFidelidade"), Integer)
                    Else
                        .NoTipoContaFidelidade = 0
                    End If

                    If reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(reader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(reader.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                la.Add(o)
            Loop

        Catch ex As Exception
            ' Any failure, including the permission error, reaches the caller, and the partly
            ' built list is discarded.
            Throw ex
        Finally
            ' Closing happens whether the query succeeded or failed; reader is tested for Nothing
            ' because an exception before the DAO call leaves it unassigned.
            BDados.FecharConexao()
            If Not reader Is Nothing Then reader.Close()
        End Try

        Return la
    End Function
#End Region
#Region "Obter"
    ''' <summary>
    ''' Loads a single record by code. For an Integer, a code of 0 equals Nothing and is rejected
    ''' before any database work, so Obter(0) throws immediately. When the reader returns no row,
    ''' the method returns Nothing rather than throwing.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer) As ParametroProgramaFidelidadeBO
        If CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ParametroProgramaFidelidade, não foi informado o código para pesquisa")
        End If

        Dim DAO As IParametroProgramaFidelidadeDAL
        Dim reader As Data.Common.DbDataReader = Nothing
        Dim o As ParametroProgramaFidelidadeBO = Nothing

        DAO = FabricaDeDados.FabricarParametroProgramaFidelidadeDAL()

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            reader = DAO._obter(BDados, CdPessoaUsuaria)

            ' Only the first row is read; any further rows the DAO returns are ignored.
            If reader.Read() Then

                ' The object is created only after a row is confirmed, so a missing record never
                ' produces a blank object.
                o = New ParametroProgramaFidelidadeBO(BDados)
                With o

                    ' Same NULL-to-default mapping as Consultar, column for column.
                    If reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(reader.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If reader.Item("Ds_EmailContatoSite") IsNot DBNull.Value Then
                        .DsEmailContatoSite = CType(reader.Item("Ds_EmailContatoSite"), String)
                    Else
                        .DsEmailContatoSite = String.Empty
                    End If

                    If reader.Item("Ds_TextoSobreDoSite") IsNot DBNull.Value Then
                        .DsTextoSobreDoSite = CType(reader.Item("Ds_TextoSobreDoSite"), String)
                    Else
                        .DsTextoSobreDoSite = String.Empty
                    End If

                    If reader.Item("Ic_IdentificarClienteBiometriaDigital") IsNot DBNull.Value Then
                        .IcIdentificarClienteBiometriaDigital = CType(reader.Item("Ic_IdentificarClienteBiometriaDigital"), Boolean)
                    Else
                        .IcIdentificarClienteBiometriaDigital = False
                    End If

                    If reader.Item("Ic_IdentificarClientePorCartaoCodBarras") IsNot DBNull.Value Then
                        .IcIdentificarClientePorCartaoCodBarras = CType(reader.Item("Ic_IdentificarClientePorCartaoCodBarras"), Boolean)
                    Else
                        .IcIdentificarClientePorCartaoCodBarras = False
                    End If

                    If reader.Item("Ic_IdentificarClientePorCartaoTarjaMagnetica") IsNot DBNull.Value Then
                        .IcIdentificarClientePorCartaoTarjaMagnetica = CType(reader.Item("Ic_IdentificarClientePorCartaoTarjaMagnetica"), Boolean)
                    Else
                        .IcIdentificarClientePorCartaoTarjaMagnetica = False
                    End If

                    If reader.Item("Ic_IdentificarClientePorCpfESenha") IsNot DBNull.Value Then
                        .IcIdentificarClientePorCpfESenha = CType(reader.Item("Ic_IdentificarClientePorCpfESenha"), Boolean)
                    Else
                        .IcIdentificarClientePorCpfESenha = False
                    End If

                    If reader.Item("Ic_IdentificarClientePorEtiquetaRFID") IsNot DBNull.Value Then
                        .IcIdentificarClientePorEtiquetaRFID = CType(reader.Item("Ic_IdentificarClientePorEtiquetaRFID"), Boolean)
                    Else
                        .IcIdentificarClientePorEtiquetaRFID = False
                    End If

                    If reader.Item("No_TipoContaFidelidade") IsNot DBNull.Value Then
                        .NoTipoContaFidelidade = CType(reader.Item("No_TipoContaFidelidade"), Integer)
                    Else
                        .NoTipoContaFidelidade = 0
                    End If

                    If reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(reader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(reader.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Connection and reader are released on both success and failure, as in Consultar.
            BDados.FecharConexao()
            If Not reader Is Nothing Then reader.Close()
        End Try

        Return o
    End Function
#End Region

#Region "Consultar - Uso Interno"
    ''' <summary>
    ''' Internal twin of Consultar with identical mapping, but it neither opens nor closes the
    ''' connection. The caller must already have BDados open, typically inside its own transaction,
    ''' and stays responsible for closing it.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of ParametroProgramaFidelidadeBO)
        Dim DAO As IParametroProgramaFidelidadeDAL
        Dim reader As Data.Common.DbDataReader = Nothing
        Dim la As New Generic.List(Of ParametroProgramaFidelidadeBO)

        DAO = FabricaDeDados.FabricarParametroProgramaFidelidadeDAL()

        Try

            ' The permission check still runs here and, through Contexto._obterUsuario, uses the
            ' caller's open BDados.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            reader = DAO._consultar(BDados, CdPessoaUsuaria)


            Do While reader.Read
                Dim o As New ParametroProgramaFidelidadeBO(BDados)

                With o

                    ' The defaults on NULL match the public methods: 0, String.Empty or False.
                    If reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(reader.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If reader.Item("Ds_EmailContatoSite") IsNot DBNull.Value Then
                        .DsEmailContatoSite = CType(reader.Item("Ds_EmailContatoSite"), String)
                    Else
                        .DsEmailContatoSite = String.Empty
                    End If

                    If reader.Item("Ds_TextoSobreDoSite") IsNot DBNull.Value Then
                        .DsTextoSobreDoSite = CType(reader.Item("Ds_TextoSobreDoSite"), String)
                    Else
                        .DsTextoSobreDoSite = String.Empty
                    End If

                    If reader.Item("Ic_IdentificarClienteBiometriaDigital") IsNot DBNull.Value Then
                        .IcIdentificarClienteBiometriaDigital = CType(reader.Item("Ic_IdentificarClienteBiometriaDigital"), Boolean)
                    Else
                        .IcIdentificarClienteBiometriaDigital = False
                    End If

                    If reader.Item("Ic_IdentificarClientePorCartaoCodBarras") IsNot DBNull.Value Then
                        .IcIdentificarClientePorCartaoCodBarras = CType(reader.Item("Ic_IdentificarClientePorCartaoCodBarras"), Boolean)
                    Else
                        .IcIdentificarClientePorCartaoCodBarras = False
                    End If

                    If reader.Item("Ic_IdentificarClientePorCartaoTarjaMagnetica") IsNot DBNull.Value Then
                        .IcIdentificarClientePorCartaoTarjaMagnetica = CType(reader.Item("Ic_IdentificarClientePorCartaoTarjaMagnetica"), Boolean)
                    Else
                        .IcIdentificarClientePorCartaoTarjaMagnetica = False
                    End If

                    If reader.Item("Ic_IdentificarClientePorCpfESenha") IsNot DBNull.Value Then
                        .IcIdentificarClientePorCpfESenha = CType(reader.Item("Ic_IdentificarClientePorCpfESenha"), Boolean)
                    Else
                        .IcIdentificarClientePorCpfESenha = False
                    End If

                    If reader.Item("Ic_IdentificarClientePorEtiquetaRFID") IsNot DBNull.Value Then
                        .IcIdentificarClientePorEtiquetaRFID = CType(reader.Item("Ic_IdentificarClientePorEtiquetaRFID"), Boolean)
                    Else
                        .IcIdentificarClientePorEtiquetaRFID = False
                    End If

                    If reader.Item("No_TipoContaFidelidade") IsNot DBNull.Value Then
                        .NoTipoContaFidelidade = CType(reader.Item("No_TipoContaFidelidade"), Integer)
                    Else
                        .NoTipoContaFidelidade = 0
                    End If

                    If reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(reader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(reader.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                la.Add(o)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection belongs to the caller and is left open.
            If Not reader Is Nothing Then reader.Close()
        End Try

        Return la
    End Function
#End Region

#Region "Obter - Uso Interno"

    ''' <summary>
    ''' Internal twin of Obter, with the same zero-code rejection and single-row read and returning
    ''' Nothing when no row is found. It relies on the caller having opened BDados and leaves it
    ''' open.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer) As ParametroProgramaFidelidadeBO
        If CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ParametroProgramaFidelidade, não foi informado o código para pesquisa")
        End If

        Dim DAO As IParametroProgramaFidelidadeDAL
        Dim reader As Data.Common.DbDataReader = Nothing
        Dim o As ParametroProgramaFidelidadeBO = Nothing

        DAO = FabricaDeDados.FabricarParametroProgramaFidelidadeDAL()

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            reader = DAO._obter(BDados, CdPessoaUsuaria)

            ' A missing row leaves o as Nothing, which is what the method returns.
            If reader.Read() Then

                o = New ParametroProgramaFidelidadeBO(BDados)
                With o

                    If reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(reader.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If reader.Item("Ds_EmailContatoSite") IsNot DBNull.Value Then
                        .DsEmailContatoSite = CType(reader.Item("Ds_EmailContatoSite"), String)
                    Else
                        .DsEmailContatoSite = String.Empty
                    End If

                    If reader.Item("Ds_TextoSobreDoSite") IsNot DBNull.Value Then
                        .DsTextoSobreDoSite = CType(reader.Item("Ds_TextoSobreDoSite"), String)
                    Else
                        .DsTextoSobreDoSite = String.Empty
                    End If

                    If reader.Item("Ic_IdentificarClienteBiometriaDigital") IsNot DBNull.Value Then
                        .IcIdentificarClienteBiometriaDigital = CType(reader.Item("Ic_IdentificarClienteBiometriaDigital"), Boolean)
                    Else
                        .IcIdentificarClienteBiometriaDigital = False
                    End If

                    If reader.Item("Ic_IdentificarClientePorCartaoCodBarras") IsNot DBNull.Value Then
                        .IcIdentificarClientePorCartaoCodBarras = CType(reader.Item("Ic_IdentificarClientePorCartaoCodBarras"), Boolean)
                    Else
                        .IcIdentificarClientePorCartaoCodBarras = False
                    End If

                    If reader.Item("Ic_IdentificarClientePorCartaoTarjaMagnetica") IsNot DBNull.Value Then
                        .IcIdentificarClientePorCartaoTarjaMagnetica = CType(reader.Item("Ic_IdentificarClientePorCartaoTarjaMagnetica"), Boolean)
                    Else
                        .IcIdentificarClientePorCartaoTarjaMagnetica = False
                    End If

                    If reader.Item("Ic_IdentificarClientePorCpfESenha") IsNot DBNull.Value Then
                        .IcIdentificarClientePorCpfESenha = CType(reader.Item("Ic_IdentificarClientePorCpfESenha"), Boolean)
                    Else
                        .IcIdentificarClientePorCpfESenha = False
                    End If

                    If reader.Item("Ic_IdentificarClientePorEtiquetaRFID") IsNot DBNull.Value Then
                        .IcIdentificarClientePorEtiquetaRFID = CType(reader.Item("Ic_IdentificarClientePorEtiquetaRFID"), Boolean)
                    Else
                        .IcIdentificarClientePorEtiquetaRFID = False
                    End If

                    If reader.Item("No_TipoContaFidelidade") IsNot DBNull.Value Then
                        .NoTipoContaFidelidade = CType(reader.Item("No_TipoContaFidelidade"), Integer)
                    Else
                        .NoTipoContaFidelidade = 0
                    End If

                    If reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(reader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(reader.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If


        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is released here; the caller closes the connection.
            If Not reader Is Nothing Then reader.Close()
        End Try

        Return o
    End Function
#End Region
#Region "Salvar"

    ''' <summary>
    ''' Persists only the objects whose FoiAtualizado is set, all in one transaction. For a list of
    ''' three where only the second object changed, only that one calls _salvar. An empty list, or
    ''' one with no changes, still opens and completes an empty transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroProgramaFidelidadeBO As List(Of ParametroProgramaFidelidadeBO))
        Try
            ' The connection is opened only for the permission lookup and closed again before the
            ' scope is created. The reopen at the start of the scope then happens inside the new
            ' ambient transaction, so the connection can enlist in it.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            ' RequiresNew starts a separate transaction even if the caller already has one, so
            ' this batch commits or rolls back independently of any outer scope.
            Using t As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each o As ParametroProgramaFidelidadeBO In ParametroProgramaFidelidadeBO
                    If o.FoiAtualizado Then
                        ' Each object is pointed at this class's BDados before saving, so its
                        ' write uses the connection opened inside the scope.
                        o.DefinirBDados(BDados)
                        o._salvar()
                    End If
                Next
                ' Complete is reached only after every changed object has saved. If any _salvar
                ' throws, the Using block is left without Complete and every save made in this
                ' batch rolls back.
                t.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope has been disposed and closes the connection whether the batch
            ' committed or rolled back.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object save. Unlike the list overload, it calls _salvar without checking
    ''' FoiAtualizado, inside its own new transaction that commits only if _salvar returns normally.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroProgramaFidelidadeBO As ParametroProgramaFidelidadeBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using t As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ParametroProgramaFidelidadeBO.DefinirBDados(BDados)
                ParametroProgramaFidelidadeBO._salvar()
                t.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Creates an unsaved business object bound to BDados after checking the Alterar permission.
    ''' The connection opened for the check is closed in Finally before the caller receives the
    ''' object, so the object holds BDados but no open connection.
    ''' </summary>
    Public Function Novo() As ParametroProgramaFidelidadeBO
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New ParametroProgramaFidelidadeBO(BDados)

        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one object and returns the Integer produced by its _incluir. No TransactionScope is
    ''' created here, so the insert runs on the plain connection opened above, which Finally closes
    ''' even after the Return.
    ''' </summary>
    Public Function Incluir(ByRef ParametroProgramaFidelidade As ParametroProgramaFidelidadeBO) As Integer

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ParametroProgramaFidelidade.DefinirBDados(BDados)

            Return ParametroProgramaFidelidade._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Updates one object through _alterar on this class's connection, without a TransactionScope;
    ''' the connection is closed in Finally whether the update succeeds or throws.
    ''' </summary>
    Public Sub Alterar(ByRef ParametroProgramaFidelidade As ParametroProgramaFidelidadeBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ParametroProgramaFidelidade.DefinirBDados(BDados)
            ParametroProgramaFidelidade._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every object in the list, whatever its change flag, inside one new transaction, so
    ''' if _excluir fails for any item no deletion from this call is committed. The connection is
    ''' closed before the scope and reopened inside it, as in Salvar.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroProgramaFidelidadeBO As List(Of ParametroProgramaFidelidadeBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using t As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each o As ParametroProgramaFidelidadeBO In ParametroProgramaFidelidadeBO
                    o.DefinirBDados(BDados)
                    o._excluir()
                Next
                t.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes one object in its own new transaction, which commits only when _excluir returns
    ''' without error; the connection handling mirrors the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroProgramaFidelidadeBO As ParametroProgramaFidelidadeBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using t As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ParametroProgramaFidelidadeBO.DefinirBDados(BDados)
                ParametroProgramaFidelidadeBO._excluir()
                t.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether the named operation may run. It first fetches the user through
    ''' Contexto._obterUsuario with usuarioVO and BDados, so BDados must already be open. Every
    ''' group may run Consultar, Incluir, Alterar, Excluir and Imprimir, so these five names yield
    ''' True.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim permitido As Boolean = False

        Dim usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        'Verifica se o método é executado por todos os grupos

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
            ' Any other operation name is treated as a denied module and raises
            ' ErroGenericoException with the name in the message, instead of returning False.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return permitido
    End Function
End Class
