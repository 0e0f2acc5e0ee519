' Reads, creates, changes and deletes RecebimentoPeloECFBO records through a data-access object
' from FabricaDeDados, working over one BancoDeDados connection held for the life of the instance.
' Each public method opens that connection, runs _acessoPermitido, does its work and closes the
' connection in Finally, while the Friend _consultar and _obter do the same reads on a connection
' the caller has already opened. Rows from the data reader are copied column by column into new
' business objects, with DBNull turned into 0, 0.0, False, String.Empty or the date #12:00:00 AM#.
' The list forms of Salvar and Excluir, and the single Excluir and Salvar, run their writes inside
' a new TransactionScope so that either all of them commit or none do.
Imports BriviLio.Valor.Comum
Imports System.Transactions
Imports System.Data.Common
Public Class RecebimentoPeloECFBP

    ''' <summary>
    ''' Set once by a constructor and never replaced; every method opens and closes it, and it is
    ''' handed to each business object (through its constructor or DefinirBDados) so the objects
    ''' work on this same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Only read by _acessoPermitido, which passes it to Contexto._obterUsuario together with
    ''' BDados.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    Public Sub New()
        ' Always throws, so an instance can only be built with a module or with an existing
        ' BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe RecebimentoPeloECFBP sem informar o módulo do Sistema")
    End Sub
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each of the twelve cases builds a BancoDeDados for the very module it matched, with an
        ' empty second argument; a module value outside these cases leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.COMUM
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.COMUM, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CONTABIL
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.CONTABIL, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CONTAS_RECEBER
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.CONTAS_RECEBER, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CONTAS_PAGAR
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.CONTAS_PAGAR, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.BANCOS
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.BANCOS, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.PATRIMONIO
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.PATRIMONIO, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.NOTA_FISCAL_ELETRONICA
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.NOTA_FISCAL_ELETRONICA, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CONTROLE_NEGOCIAL
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.CONTROLE_NEGOCIAL, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.LOJA
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.LOJA, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.VALOR_MOBILE
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.VALOR_MOBILE, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.MODULO_WEB_SERVICE
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.MODULO_WEB_SERVICE, "")

            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.FOLHA_DE_PAGAMENTO
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.FOLHA_DE_PAGAMENTO, "")

        End Select
        ' The user is stored whatever module was given.
        Me._usuarioVO = UsuarioVO

    End Sub
    ''' <summary>
    ''' Takes a BancoDeDados that already exists instead of creating one, so code in the same
    ''' assembly can share its connection and call _consultar or _obter while that connection is
    ''' already open.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados

        End Get
    End Property
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return Me._usuarioVO

        End Get
    End Property
    Public Event AndamentoRecebimentoPeloECF(ByVal DsAndamento As String)

    ''' <summary>
    ''' Every filter defaults to 0, or for the date to #12:00:00 AM#, which in VB is midnight of 1
    ''' January 0001; the same values are what Obter treats as "not informed". All five are passed
    ''' straight to the DAL, which decides how they filter.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtEmissao As Date = #12:00:00 AM#, Optional ByVal NoCOO As Integer = 0, Optional ByVal NoImpressora As Byte = 0, Optional ByVal NoRecebimentoPeloECF As Integer = 0) As List(Of RecebimentoPeloECFBO)
        Dim _RecebimentoPeloECFDAL As IRecebimentoPeloECFDAL = FabricaDeDados.FabricarRecebimentoPeloECFDAL
        ' Starts as Nothing so the Finally block can tell whether the reader was ever created.
        Dim _dr As Common.DbDataReader = Nothing
        Dim _ListRecebimentoPeloECF As New List(Of RecebimentoPeloECFBO)
        Try
            'abre conexão com o banco de dados

            BDados.AbrirConexao()

            ' Runs after the connection is open, since _acessoPermitido loads the user through
            ' BDados.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            'preenchendo o ListRecebimentoPeloECF
            _dr = _RecebimentoPeloECFDAL._consultar(Me.BDados, CdPessoaUsuaria, DtEmissao, NoCOO, NoImpressora, NoRecebimentoPeloECF)

            ' One new business object per row, each bound to this class's BDados; when the reader
            ' returns no rows the method returns an empty list, not Nothing.
            While _dr.Read

                Dim _RecebimentoPeloECF As New RecebimentoPeloECFBO(Me.BDados)
                With _RecebimentoPeloECF

                    ' Every column follows the same rule: DBNull becomes the type's default,
                    ' otherwise the reader value is assigned and converted at run time to the
                    ' property type, so a value that cannot be converted throws an
                    ' InvalidCastException here.
                    If Not _dr("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = _dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not _dr("Cd_TipoDocumentoECF") Is System.DBNull.Value Then
                        .CdTipoDocumentoECF = _dr("Cd_TipoDocumentoECF")
                    Else
                        .CdTipoDocumentoECF = 0
                    End If

                    If Not _dr("Cd_TipoRecebimentoECF") Is System.DBNull.Value Then
                        .CdTipoRecebimentoECF = _dr("Cd_TipoRecebimentoECF")
                    Else
                        .CdTipoRecebimentoECF = 0
                    End If

                    If Not _dr("Dt_Emissao") Is System.DBNull.Value Then
                        .DtEmissao = _dr("Dt_Emissao")
                    Else
                        ' A missing date becomes 1 January 0001 at midnight, the same value the
                        ' query methods take as "no date".
                        .DtEmissao = #12:00:00 AM#
                    End If

                    If Not _dr("Dt_Movimento") Is System.DBNull.Value Then
                        .DtMovimento = _dr("Dt_Movimento")
                    Else
                        .DtMovimento = #12:00:00 AM#
                    End If

                    If Not _dr("No_ChecksumPAF") Is System.DBNull.Value Then
                        ' No_ChecksumPAF and No_CheckSum are separate columns mapped to separate
                        ' properties; both fall back to 0.
                        .NoChecksumPAF = _dr("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = 0
                    End If

                    If Not _dr("No_COO") Is System.DBNull.Value Then
                        .NoCOO = _dr("No_COO")
                    Else
                        .NoCOO = 0
                    End If

                    If Not _dr("No_Impressora") Is System.DBNull.Value Then
                        .NoImpressora = _dr("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If

                    If Not _dr("No_Recebimento") Is System.DBNull.Value Then
                        .NoRecebimento = _dr("No_Recebimento")
                    Else
                        .NoRecebimento = 0
                    End If

                    If Not _dr("No_RecebimentoPeloECF") Is System.DBNull.Value Then
                        .NoRecebimentoPeloECF = _dr("No_RecebimentoPeloECF")
                    Else
                        .NoRecebimentoPeloECF = 0
                    End If

                    If Not _dr("Vl_Recebimento") Is System.DBNull.Value Then
                        .VlRecebimento = _dr("Vl_Recebimento")
                    Else
                        ' A null amount is read as 0.0, so a stored null and a zero receipt look
                        ' the same to the caller.
                        .VlRecebimento = 0.0
                    End If

                    If Not _dr("Nm_TipoRecebimentoECF") Is System.DBNull.Value Then
                        .NmTipoRecebimentoECF = _dr("Nm_TipoRecebimentoECF")
                    Else
                        .NmTipoRecebimentoECF = String.Empty
                    End If

                    If Not _dr("Nm_TipoDocumentoECF") Is System.DBNull.Value Then
                        .NmTipoDocumentoECF = _dr("Nm_TipoDocumentoECF")
                    Else
                        .NmTipoDocumentoECF = String.Empty
                    End If

                    If Not _dr("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = _dr("Ic_Sincronizado")
                    Else
                        ' A null sync flag reads as False.
                        .IcSincronizado = False
                    End If

                    If Not _dr("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = _dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                'adicionando o objeto a lista
                _ListRecebimentoPeloECF.Add(_RecebimentoPeloECF)
            End While

        Catch ex As Exception
            ' Rethrows whatever was raised, including the permission exception; the Finally block
            ' still runs first.
            Throw ex
        Finally
            'fecha conexão com o banco de dados
            BDados.FecharConexao()
            ' Closes the connection, then the reader if one was created; when the DAL call itself
            ' failed, _dr is still Nothing and only the connection is closed.
            If Not _dr Is Nothing Then
                _dr.Close()
            End If
        End Try
        ' The list holds the rows in the order the reader returned them.
        Return _ListRecebimentoPeloECF
    End Function

    ''' <summary>
    ''' Looks up a single record by the same five keys as Consultar, opening and closing the
    ''' connection itself.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCOO As Integer, ByRef NoImpressora As Byte, ByRef NoRecebimentoPeloECF As Integer) As RecebimentoPeloECFBO
        ' Refuses a lookup in which every key is at its "not informed" value; for example Obter(0,
        ' #12:00:00 AM#, 0, 0, 0) throws, while the same call with NoCOO = 15 goes on to the
        ' database.
        If CdPessoaUsuaria = 0 And DtEmissao = #12:00:00 AM# And NoCOO = 0 And NoImpressora = 0 And NoRecebimentoPeloECF = 0 Then
            Throw New System.Exception("Erro na consulta da RecebimentoPeloECF, não foi informado o código para pesquisa")
        End If
        Dim _RecebimentoPeloECFDAL As IRecebimentoPeloECFDAL = FabricaDeDados.FabricarRecebimentoPeloECFDAL
        ' Not given an initial value, but a VB reference-type local starts as Nothing, so the
        ' Finally check still works if an exception comes before the DAL call.
        Dim _dr As Common.DbDataReader
        Dim _RecebimentoPeloECFBO As RecebimentoPeloECFBO = Nothing
        Try
            'abre conexão com o banco de dados

            BDados.AbrirConexao()

            ' The read permission is checked with the name "Consultar", the same as for Consultar.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dr = _RecebimentoPeloECFDAL._obter(Me.BDados, CdPessoaUsuaria, DtEmissao, NoCOO, NoImpressora, NoRecebimentoPeloECF)
            ' Only the first row is read; any further rows are ignored, and with no row the method
            ' returns Nothing rather than throwing.
            If _dr.Read Then
                'populando o objeto
                Dim _RecebimentoPeloECF As New RecebimentoPeloECFBO(Me.BDados)
                With _RecebimentoPeloECF

                    ' Same DBNull-to-default mapping as in Consultar, column for column.
                    If Not _dr("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = _dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not _dr("Cd_TipoDocumentoECF") Is System.DBNull.Value Then
                        .CdTipoDocumentoECF = _dr("Cd_TipoDocumentoECF")
                    Else
                        .CdTipoDocumentoECF = 0
                    End If

                    If Not _dr("Cd_TipoRecebimentoECF") Is System.DBNull.Value Then
                        .CdTipoRecebimentoECF = _dr("Cd_TipoRecebimentoECF")
                    Else
                        .CdTipoRecebimentoECF = 0
                    End If

                    If Not _dr("Dt_Emissao") Is System.DBNull.Value Then
                        .DtEmissao = _dr("Dt_Emissao")
                    Else
                        .DtEmissao = #12:00:00 AM#
                    End If

                    If Not _dr("Dt_Movimento") Is System.DBNull.Value Then
                        .DtMovimento = _dr("Dt_Movimento")
                    Else
                        .DtMovimento = #12:00:00 AM#
                    End If

                    If Not _dr("No_ChecksumPAF") Is System.DBNull.Value Then
                        .NoChecksumPAF = _dr("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = 0
                    End If

                    If Not _dr("No_COO") Is System.DBNull.Value Then
                        .NoCOO = _dr("No_COO")
                    Else
                        .NoCOO = 0
                    End If

                    If Not _dr("No_Impressora") Is System.DBNull.Value Then
                        .NoImpressora = _dr("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If

                    If Not _dr("No_Recebimento") Is System.DBNull.Value Then
                        .NoRecebimento = _dr("No_Recebimento")
                    Else
                        .NoRecebimento = 0
                    End If

                    If Not _dr("No_RecebimentoPeloECF") Is System.DBNull.Value Then
                        .NoRecebimentoPeloECF = _dr("No_RecebimentoPeloECF")
                    Else
                        .NoRecebimentoPeloECF = 0
                    End If

                    If Not _dr("Vl_Recebimento") Is System.DBNull.Value Then
                        .VlRecebimento = _dr("Vl_Recebimento")
                    Else
                        .VlRecebimento = 0.0
                    End If

                    If Not _dr("Nm_TipoRecebimentoECF") Is System.DBNull.Value Then
                        .NmTipoRecebimentoECF = _dr("Nm_TipoRecebimentoECF")
                    Else
                        .NmTipoRecebimentoECF = String.Empty
                    End If

                    If Not _dr("Nm_TipoDocumentoECF") Is System.DBNull.Value Then
                        .NmTipoDocumentoECF = _dr("Nm_TipoDocumentoECF")
                    Else
                        .NmTipoDocumentoECF = String.Empty
                    End If

                    If Not _dr("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = _dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not _dr("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = _dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Set only after every column has been copied, so a conversion error leaves the
                ' result as Nothing.
                _RecebimentoPeloECFBO = _RecebimentoPeloECF
            End If
        Catch ex As Exception
            Throw ex
        Finally
            'fecha conexão com o banco de dados
            BDados.FecharConexao()
            ' The connection is closed before the reader, as in Consultar.
            If Not _dr Is Nothing Then
                _dr.Close()
            End If
        End Try
        Return _RecebimentoPeloECFBO
    End Function

    ''' <summary>
    ''' Same query and row mapping as Consultar, but it never opens or closes BDados: the caller
    ''' must have the connection open beforehand and closes it itself. Only the reader is closed
    ''' here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtEmissao As Date = #12:00:00 AM#, Optional ByVal NoCOO As Integer = 0, Optional ByVal NoImpressora As Byte = 0, Optional ByVal NoRecebimentoPeloECF As Integer = 0) As List(Of RecebimentoPeloECFBO)
        Dim _RecebimentoPeloECFDAL As IRecebimentoPeloECFDAL = FabricaDeDados.FabricarRecebimentoPeloECFDAL
        Dim _dr As Common.DbDataReader = Nothing
        Dim _ListRecebimentoPeloECF As New List(Of RecebimentoPeloECFBO)
        Try
            ' The permission check runs on the connection the caller opened.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            'preenchendo o ListRecebimentoPeloECF
            _dr = _RecebimentoPeloECFDAL._consultar(Me.BDados, CdPessoaUsuaria, DtEmissao, NoCOO, NoImpressora, NoRecebimentoPeloECF)
            ' Each object is bound to the shared BDados, so it keeps using the caller's
            ' connection.
            While _dr.Read
                Dim _RecebimentoPeloECF As New RecebimentoPeloECFBO(Me.BDados)
                With _RecebimentoPeloECF

                    ' Column mapping identical to Consultar; a change to one copy must be made in
                    ' all four reading methods.
                    If Not _dr("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = _dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not _dr("Cd_TipoDocumentoECF") Is System.DBNull.Value Then
                        .CdTipoDocumentoECF = _dr("Cd_TipoDocumentoECF")
                    Else
                        .CdTipoDocumentoECF = 0
                    End If

                    If Not _dr("Cd_TipoRecebimentoECF") Is System.DBNull.Value Then
                        .CdTipoRecebimentoECF = _dr("Cd_TipoRecebimentoECF")
                    Else
                        .CdTipoRecebimentoECF = 0
                    End If

                    If Not _dr("Dt_Emissao") Is System.DBNull.Value Then
                        .DtEmissao = _dr("Dt_Emissao")
                    Else
                        .DtEmissao = #12:00:00 AM#
                    End If

                    If Not _dr("Dt_Movimento") Is System.DBNull.Value Then
                        .DtMovimento = _dr("Dt_Movimento")
                    Else
                        .DtMovimento = #12:00:00 AM#
                    End If

                    If Not _dr("No_ChecksumPAF") Is System.DBNull.Value Then
                        .NoChecksumPAF = _dr("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = 0
                    End If

                    If Not _dr("No_COO") Is System.DBNull.Value Then
                        .NoCOO = _dr("No_COO")
                    Else
                        .NoCOO = 0
                    End If

                    If Not _dr("No_Impressora") Is System.DBNull.Value Then
                        .NoImpressora = _dr("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If

                    If Not _dr("No_Recebimento") Is System.DBNull.Value Then
                        .NoRecebimento = _dr("No_Recebimento")
                    Else
                        .NoRecebimento = 0
                    End If

                    If Not _dr("No_RecebimentoPeloECF") Is System.DBNull.Value Then
                        .NoRecebimentoPeloECF = _dr("No_RecebimentoPeloECF")
                    Else
                        .NoRecebimentoPeloECF = 0
                    End If

                    If Not _dr("Vl_Recebimento") Is System.DBNull.Value Then
                        .VlRecebimento = _dr("Vl_Recebimento")
                    Else
                        .VlRecebimento = 0.0
                    End If

                    If Not _dr("Nm_TipoRecebimentoECF") Is System.DBNull.Value Then
                        .NmTipoRecebimentoECF = _dr("Nm_TipoRecebimentoECF")
                    Else
                        .NmTipoRecebimentoECF = String.Empty
                    End If

                    If Not _dr("Nm_TipoDocumentoECF") Is System.DBNull.Value Then
                        .NmTipoDocumentoECF = _dr("Nm_TipoDocumentoECF")
                    Else
                        .NmTipoDocumentoECF = String.Empty
                    End If

                    If Not _dr("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = _dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not _dr("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = _dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                'adicionando o objeto a lista
                _ListRecebimentoPeloECF.Add(_RecebimentoPeloECF)
            End While
        Catch ex As Exception
            ' Rethrown after the Finally block has closed the reader; the connection is left as
            ' the caller had it.
            Throw ex
        Finally
            If Not _dr Is Nothing Then
                _dr.Close()
            End If
        End Try
        ' Empty list when no rows match.
        Return _ListRecebimentoPeloECF
    End Function

    ''' <summary>
    ''' Same single-record lookup as Obter, for callers that already hold the connection open; the
    ''' connection is neither opened nor closed here.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCOO As Integer, ByRef NoImpressora As Byte, ByRef NoRecebimentoPeloECF As Integer) As RecebimentoPeloECFBO
        ' Same guard as Obter: all five keys at 0 or #12:00:00 AM# throws before anything is read.
        If CdPessoaUsuaria = 0 And DtEmissao = #12:00:00 AM# And NoCOO = 0 And NoImpressora = 0 And NoRecebimentoPeloECF = 0 Then
            Throw New System.Exception("Erro na consulta da RecebimentoPeloECF, não foi informado o código para pesquisa")
        End If
        Dim _RecebimentoPeloECFDAL As IRecebimentoPeloECFDAL = FabricaDeDados.FabricarRecebimentoPeloECFDAL
        Dim _dr As Common.DbDataReader
        Dim _RecebimentoPeloECFBO As RecebimentoPeloECFBO = Nothing
        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _dr = _RecebimentoPeloECFDAL._obter(Me.BDados, CdPessoaUsuaria, DtEmissao, NoCOO, NoImpressora, NoRecebimentoPeloECF)
            ' First row only; Nothing when no row is found.
            If _dr.Read Then
                'populando o objeto
                Dim _RecebimentoPeloECF As New RecebimentoPeloECFBO(Me.BDados)
                With _RecebimentoPeloECF

                    ' Same DBNull-to-default rules as the other reading methods.
                    If Not _dr("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = _dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not _dr("Cd_TipoDocumentoECF") Is System.DBNull.Value Then
                        .CdTipoDocumentoECF = _dr("Cd_TipoDocumentoECF")
                    Else
                        .CdTipoDocumentoECF = 0
                    End If

                    If Not _dr("Cd_TipoRecebimentoECF") Is System.DBNull.Value Then
                        .CdTipoRecebimentoECF = _dr("Cd_TipoRecebimentoECF")
                    Else
                        .CdTipoRecebimentoECF = 0
                    End If

                    If Not _dr("Dt_Emissao") Is System.DBNull.Value Then
                        .DtEmissao = _dr("Dt_Emissao")
                    Else
                        .DtEmissao = #12:00:00 AM#
                    End If

                    If Not _dr("Dt_Movimento") Is System.DBNull.Value Then
                        .DtMovimento = _dr("Dt_Movimento")
                    Else
                        .DtMovimento = #12:00:00 AM#
                    End If

                    If Not _dr("No_ChecksumPAF") Is System.DBNull.Value Then
                        .NoChecksumPAF = _dr("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = 0
                    End If

                    If Not _dr("No_COO") Is System.DBNull.Value Then
                        .NoCOO = _dr("No_COO")
                    Else
                        .NoCOO = 0
                    End If

                    If Not _dr("No_Impressora") Is System.DBNull.Value Then
                        .NoImpressora = _dr("No_Impressora")
                    Else
                        .NoImpressora = 0
                    End If

                    If Not _dr("No_Recebimento") Is System.DBNull.Value Then
                        .NoRecebimento = _dr("No_Recebimento")
                    Else
                        .NoRecebimento = 0
                    End If

                    If Not _dr("No_RecebimentoPeloECF") Is System.DBNull.Value Then
                        .NoRecebimentoPeloECF = _dr("No_RecebimentoPeloECF")
                    Else
                        .NoRecebimentoPeloECF = 0
                    End If

                    If Not _dr("Vl_Recebimento") Is System.DBNull.Value Then
                        .VlRecebimento = _dr("Vl_Recebimento")
                    Else
                        .VlRecebimento = 0.0
                    End If

                    If Not _dr("Nm_TipoRecebimentoECF") Is System.DBNull.Value Then
                        .NmTipoRecebimentoECF = _dr("Nm_TipoRecebimentoECF")
                    Else
                        .NmTipoRecebimentoECF = String.Empty
                    End If

                    If Not _dr("Nm_TipoDocumentoECF") Is System.DBNull.Value Then
                        .NmTipoDocumentoECF = _dr("Nm_TipoDocumentoECF")
                    Else
                        .NmTipoDocumentoECF = String.Empty
                    End If

                    If Not _dr("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = _dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not _dr("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = _dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                _RecebimentoPeloECFBO = _RecebimentoPeloECF
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays open for the caller.
            If Not _dr Is Nothing Then
                _dr.Close()
            End If
        End Try
        ' Nothing when no row matched, otherwise the mapped object.
        Return _RecebimentoPeloECFBO
    End Function

    ''' <summary>
    ''' Saves a batch of objects in one transaction; the permission check uses the name "Alterar".
    ''' </summary>
    Public Sub Salvar(ByRef RecebimentoPeloECFBO As List(Of RecebimentoPeloECFBO))
        Try
            BDados.AbrirConexao()
            ' The check runs on its own connection, opened and then closed outside the transaction
            ' scope.
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed here so that the connection is opened again only after the scope below
            ' exists.
            BDados.FecharConexao()
            ' RequiresNew starts a fresh transaction even when the caller already has one, so this
            ' batch commits or rolls back on its own, apart from any outer transaction.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope, so the saves below run while this scope's transaction
                ' is the ambient one.
                BDados.AbrirConexao()

                For Each _RecebimentoPeloECFBO As RecebimentoPeloECFBO In RecebimentoPeloECFBO
                    ' Only objects flagged as changed are saved; in a list of three where only the
                    ' second has FoiAtualizado set, _salvar runs once. An empty list completes the
                    ' scope with no writes.
                    If _RecebimentoPeloECFBO.FoiAtualizado Then
                        ' Each object is rebound to this class's connection before saving,
                        ' whatever connection it held before.
                        _RecebimentoPeloECFBO.DefinirBDados(BDados)
                        _RecebimentoPeloECFBO._salvar()
                    End If
                Next


                ' Reached only when every _salvar returned without throwing; if one throws, End
                ' Using disposes the scope without Complete and the transaction is rolled back,
                ' and the exception goes on to the Catch.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            'fecha conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Saves one object in its own new transaction; unlike the list form, it does not look at
    ''' FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef RecebimentoPeloECFBO As RecebimentoPeloECFBO)
        Try
            ' Same order as the list form: check on a separate connection, close it, then reopen
            ' inside the scope.
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Binds the object to this class's connection so _salvar runs on the one opened
                ' inside the scope.
                RecebimentoPeloECFBO.DefinirBDados(BDados)
                RecebimentoPeloECFBO._salvar()

                ' If _salvar throws, this line is skipped and disposing the scope rolls the
                ' transaction back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            'fecha conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Creates an empty business object bound to BDados after an "Alterar" permission check; no row
    ''' is written.
    ''' </summary>
    Public Function Novo() As RecebimentoPeloECFBO
        Try
            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The Finally block closes the connection after this object is built, so the caller
            ' gets it with a closed connection; Salvar, Incluir and Alterar rebind it and open the
            ' connection again.
            Return New RecebimentoPeloECFBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            'fecha conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one object without a TransactionScope and returns whatever Integer _incluir yields.
    ''' </summary>
    Public Function Incluir(ByRef RecebimentoPeloECF As RecebimentoPeloECFBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Binding before the insert means _incluir uses the connection opened just above.
            RecebimentoPeloECF.DefinirBDados(BDados)
            Return RecebimentoPeloECF._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            'fecha conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one object on this class's connection, with no TransactionScope of its own, so it
    ''' joins an ambient transaction if the caller has one open.
    ''' </summary>
    Public Sub Alterar(ByRef RecebimentoPeloECF As RecebimentoPeloECFBO)
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Rebinding keeps the update on the connection this method opened and will close.
            RecebimentoPeloECF.DefinirBDados(BDados)
            RecebimentoPeloECF._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            'fecha conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every object in the list, with no FoiAtualizado filter, inside one new transaction;
    ''' if any _excluir throws, none of the deletions commit.
    ''' </summary>
    Public Sub Excluir(ByRef RecebimentoPeloECFBO As List(Of RecebimentoPeloECFBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            ' Checked on its own connection before the scope is created, as in Salvar.
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' Closed so that the reopen below happens inside the scope.
            BDados.FecharConexao()
            ' RequiresNew keeps these deletions out of any transaction the caller may already
            ' have.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each _RecebimentoPeloECFBO As RecebimentoPeloECFBO In RecebimentoPeloECFBO
                    ' Every object is rebound to the shared connection before its delete.
                    _RecebimentoPeloECFBO.DefinirBDados(BDados)
                    _RecebimentoPeloECFBO._excluir()
                Next
                ' Only reached when every delete succeeded; an empty list commits with nothing
                ' done.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            'fecha conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object form of Excluir; the delete runs in a transaction of its own, created with
    ''' RequiresNew.
    ''' </summary>
    Public Sub Excluir(ByRef RecebimentoPeloECFBO As RecebimentoPeloECFBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Opened after the scope starts, as in the other transactional methods.
                BDados.AbrirConexao()

                ' Rebinding means the delete uses this connection and not one the object may have
                ' held before.
                RecebimentoPeloECFBO.DefinirBDados(BDados)
                RecebimentoPeloECFBO._excluir()

                ' Skipped if _excluir throws, which leaves the transaction to roll back when the
                ' scope is disposed.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            'fecha conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks an operation name and returns True for the names it knows. Each public method opens
    ''' BDados before calling it, and _consultar and _obter expect the caller to have opened it
    ''' already.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _permitido As Boolean = False
        ' Loads the user from usuarioVO through BDados before the name is examined, so a failure
        ' there throws before any operation name is checked.
        Dim _usuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' Matches the exact name passed by the callers. For example, Salvar, Novo and Alterar all
        ' pass "Alterar" and get True, while a call with "Salvar" would fall through to Case Else.
        Select Case dsMetodo
            Case "Consultar"
                _permitido = True
            Case "Incluir"
                _permitido = True
            Case "Alterar"
                _permitido = True
            Case "Excluir"
                _permitido = True
            ' "Impremir" is matched as written; no method shown here passes it.
            Case "Impremir"
                _permitido = True
            Case Else
                ' Any name outside the five cases throws instead of returning False, and the
                ' message includes that name.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        ' In the shown cases this is True, because every other path has already thrown.
        Return _permitido
    End Function
End Class
