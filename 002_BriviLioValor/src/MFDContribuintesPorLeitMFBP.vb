' Reads, creates, saves and deletes MFDContribuintesPorLeitMFBO records through a data-access
' object from FabricaDeDados, using a BancoDeDados chosen by system module or shared by a caller.
' The public methods each open the connection, run the permission check _acessoPermitido, do their
' work and close the connection in Finally. The Friend queries skip opening and closing so they
' can run on a connection the caller already holds. Query rows come back as a DbDataReader and are
' mapped field by field onto new business objects, with database nulls replaced by fixed defaults.
' Batch saves and deletes run inside a new TransactionScope so that every item is committed
' together or none is.
Imports BriviLio.Valor.Comum

''' <summary>
''' MFDContribuintesPorLeitMFBP
''' </summary>
Public Class MFDContribuintesPorLeitMFBP

#Region "Variáveis"
    ''' <summary>
    ''' Connection wrapper used by every query and handed to each business object, either through
    ''' its constructor or through DefinirBDados; it is set once by a constructor and exposed
    ''' read-only through BDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Current user's data, passed with BDados to Contexto._obterUsuario during each permission
    ''' check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
#End Region

#Region "Construtores"
    ''' <summary>
    '''  Construtor principal, caso não passe no parametro da chamada o módulo do sistema
    ''' </summary>
    Public Sub New()
        ' Always throws, so an instance can be built only through a constructor that supplies a
        ' module or an existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe MFDContribuintesPorLeitMFBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Construtor principal caso passe como parametro o módulo 
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each listed module gets its own BancoDeDados built for that same module; for example,
        ' ModuloSistema.NFe yields New BancoDeDados(ModuloSistema.NFe). A value not matched by any
        ' Case leaves _BDados as Nothing, and the first method that calls BDados.AbrirConexao then
        ' fails.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.ECF
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ECF)
            Case Enumerador.ModuloSistema.NFCe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFCe)
            Case Enumerador.ModuloSistema.NFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFe)
            Case Enumerador.ModuloSistema.CFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CFe)
            Case Enumerador.ModuloSistema.NFSe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFSe)
            Case Enumerador.ModuloSistema.CFeSAT
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CFeSAT)
            Case Enumerador.ModuloSistema.BackupValor
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BackupValor)
            Case Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Valor)
            Case Enumerador.ModuloSistema.NFSeBauru
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFSeBauru)
            Case Enumerador.ModuloSistema.CFeSATBauru
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CFeSATBauru)
        End Select
        ' The user is stored whatever the module, since every permission check reads it.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados owned by the caller, letting Friend methods such as _consultar and
    ''' _obter work on a connection the caller has already opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Read-only, so the connection can be set only by a constructor.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Read-only view of the stored user; using a different user requires a new instance.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

#Region "Eventos"

    ''' <summary>
    ''' Declares a progress notification that hands a description string to its handlers.
    ''' </summary>
    Public Event AndamentoMFDContribuintesPorLeitMF(ByVal DsAndamento As String)
#End Region

#Region "Metodos"

    ''' <summary>
    ''' método consultar que retorna uma coleção de objetos do tipo MFDContribuintesPorLeitMFBO
    ''' </summary>
    Public Function Consultar(Optional ByVal CNPJ As String = "") As List(Of MFDContribuintesPorLeitMFBO)

        ' A new data-access object is fabricated on each call; it supplies the reader, while the
        ' connection comes from BDados.
        Dim MFDContribuintesPorLeitMFDAL As IMFDContribuintesPorLeitMFDAL = FabricaDeDados.FabricarMFDContribuintesPorLeitMFDAL()
        Dim DR As Common.DbDataReader = Nothing
        Dim Colecao As List(Of MFDContribuintesPorLeitMFBO) = New List(Of MFDContribuintesPorLeitMFBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' An empty CNPJ, the default, is passed through unchanged; how it filters the rows is
            ' decided by the data-access _consultar.
            DR = MFDContribuintesPorLeitMFDAL._consultar(BDados, CNPJ)
            ' One business object is created per row, in the order the reader returns them; when
            ' there are no rows, the result is an empty list, never Nothing.
            While DR.Read
                Dim MFDContribuintesPorLeitMFBO As New MFDContribuintesPorLeitMFBO(BDados)
                With MFDContribuintesPorLeitMFBO
                    ' Each column follows the same rule. A DBNull becomes a fixed default:
                    ' String.Empty for text, 0 for the integers and the byte, DateTime.MinValue
                    ' for dates, False for the flag and 0D for ValorGT. Any other value is
                    ' converted with CStr or CType, which throws if the stored value cannot be
                    ' converted.
                    If Not DR.Item("CNPJ") Is DBNull.Value Then
                        .CNPJ = CStr(DR.Item("CNPJ"))
                    Else
                        .CNPJ = String.Empty
                    End If
                    If Not DR.Item("CodificacaoGT") Is DBNull.Value Then
                        .CodificacaoGT = CStr(DR.Item("CodificacaoGT"))
                    Else
                        .CodificacaoGT = String.Empty
                    End If
                    ' Null counters become 0, so a null column and a stored zero look the same to
                    ' callers.
                    If Not DR.Item("contCOOLeitMF") Is DBNull.Value Then
                        .contCOOLeitMF = CType(DR.Item("contCOOLeitMF"), Integer)
                    Else
                        .contCOOLeitMF = 0
                    End If
                    If Not DR.Item("contCRO") Is DBNull.Value Then
                        .contCRO = CType(DR.Item("contCRO"), Integer)
                    Else
                        .contCRO = 0
                    End If
                    ' A null DataHoraProg is stored as DateTime.MinValue, so code reading it
                    ' should treat that value as not set rather than as a real date.
                    If Not DR.Item("DataHoraProg") Is DBNull.Value Then
                        .DataHoraProg = CType(DR.Item("DataHoraProg"), DateTime)
                    Else
                        .DataHoraProg = DateTime.MinValue
                    End If
                    If Not DR.Item("HoraInicioLeitMF") Is DBNull.Value Then
                        .HoraInicioLeitMF = CType(DR.Item("HoraInicioLeitMF"), DateTime)
                    Else
                        .HoraInicioLeitMF = DateTime.MinValue
                    End If
                    ' CType to Byte throws an OverflowException for stored values outside 0 to
                    ' 255.
                    If Not DR.Item("HorarioVerao") Is DBNull.Value Then
                        .HorarioVerao = CType(DR.Item("HorarioVerao"), Byte)
                    Else
                        .HorarioVerao = 0
                    End If
                    ' The column is named Ic_Sincronizado while the property is IcSincronizado;
                    ' No_CheckSum maps to NoCheckSum in the same way.
                    If Not DR.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(DR.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DR.Item("InscEstadual") Is DBNull.Value Then
                        .InscEstadual = CStr(DR.Item("InscEstadual"))
                    Else
                        .InscEstadual = String.Empty
                    End If
                    If Not DR.Item("InscMunicipal") Is DBNull.Value Then
                        .InscMunicipal = CStr(DR.Item("InscMunicipal"))
                    Else
                        .InscMunicipal = String.Empty
                    End If
                    If Not DR.Item("Ordem") Is DBNull.Value Then
                        .Ordem = CType(DR.Item("Ordem"), Integer)
                    Else
                        .Ordem = 0
                    End If
                    If Not DR.Item("TipoImpressora") Is DBNull.Value Then
                        .TipoImpressora = CStr(DR.Item("TipoImpressora"))
                    Else
                        .TipoImpressora = String.Empty
                    End If
                    If Not DR.Item("UF") Is DBNull.Value Then
                        .UF = CStr(DR.Item("UF"))
                    Else
                        .UF = String.Empty
                    End If
                    ' Decimal keeps the stored amount without floating-point rounding; for
                    ' example, 1234.56 stays 1234.56, and a null gives 0D.
                    If Not DR.Item("ValorGT") Is DBNull.Value Then
                        .ValorGT = CType(DR.Item("ValorGT"), Decimal)
                    Else
                        .ValorGT = 0D
                    End If
                    If Not DR.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(DR.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' The object is added only after all fields are set, so a conversion failure on
                ' any column escapes the loop and the partly built list is never returned.
                Colecao.Add(MFDContribuintesPorLeitMFBO)
            End While
        Catch Exp As Exception
            Throw Exp
        Finally
            ' The connection is closed before the reader, and both closes happen on success and on
            ' failure. The reader is closed only if the data-access call got far enough to return
            ' one.
            BDados.FecharConexao()
            If DR IsNot Nothing Then
                DR.Close()
            End If
        End Try
        Return Colecao
    End Function
    ''' <summary>
    ''' Método Obter
    ''' </summary>
    Public Function Obter(ByRef CNPJ As String) As MFDContribuintesPorLeitMFBO
        ' Checked before any connection is opened, so an empty CNPJ throws without touching the
        ' database.
        If CNPJ = String.Empty Then
            Throw New Exception("Erro na consulta da MFDContribuintesPorLeitMF, não foi informado o código para pesquisa")
        End If

        Dim MFDContribuintesPorLeitMFDAL As IMFDContribuintesPorLeitMFDAL = FabricaDeDados.FabricarMFDContribuintesPorLeitMFDAL()
        Dim DR As Common.DbDataReader
        Dim Retorno As MFDContribuintesPorLeitMFBO = Nothing

        Try
            ' Same open-then-check order as Consultar, because the permission check needs the
            ' connection.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DR = MFDContribuintesPorLeitMFDAL._obter(BDados, CNPJ)
            ' Only the first row is mapped and any further rows are ignored; when there is no row,
            ' the method returns Nothing rather than throwing.
            If DR.Read Then
                Dim MFDContribuintesPorLeitMF As New MFDContribuintesPorLeitMFBO(BDados)
                With MFDContribuintesPorLeitMF
                    If Not DR.Item("CNPJ") Is DBNull.Value Then
                        .CNPJ = CStr(DR.Item("CNPJ"))
                    Else
                        .CNPJ = String.Empty
                    End If
                    If Not DR.Item("CodificacaoGT") Is DBNull.Value Then
                        .CodificacaoGT = CStr(DR.Item("CodificacaoGT"))
                    Else
                        .CodificacaoGT = String.Empty
                    End If
                    If Not DR.Item("contCOOLeitMF") Is DBNull.Value Then
                        .contCOOLeitMF = CType(DR.Item("contCOOLeitMF"), Integer)
                    Else
                        .contCOOLeitMF = 0
                    End If
                    If Not DR.Item("contCRO") Is DBNull.Value Then
                        .contCRO = CType(DR.Item("contCRO"), Integer)
                    Else
                        .contCRO = 0
                    End If
                    If Not DR.Item("DataHoraProg") Is DBNull.Value Then
                        .DataHoraProg = CType(DR.Item("DataHoraProg"), DateTime)
                    Else
                        .DataHoraProg = DateTime.MinValue
                    End If
                    If Not DR.Item("HoraInicioLeitMF") Is DBNull.Value Then
                        .HoraInicioLeitMF = CType(DR.Item("HoraInicioLeitMF"), DateTime)
                    Else
                        .HoraInicioLeitMF = DateTime.MinValue
                    End If
                    If Not DR.Item("HorarioVerao") Is DBNull.Value Then
                        .HorarioVerao = CType(DR.Item("HorarioVerao"), Byte)
                    Else
                        .HorarioVerao = 0
                    End If
                    If Not DR.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(DR.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DR.Item("InscEstadual") Is DBNull.Value Then
                        .InscEstadual = CStr(DR.Item("InscEstadual"))
                    Else
                        .InscEstadual = String.Empty
                    End If
                    If Not DR.Item("InscMunicipal") Is DBNull.Value Then
                        .InscMunicipal = CStr(DR.Item("InscMunicipal"))
                    Else
                        .InscMunicipal = String.Empty
                    End If
                    If Not DR.Item("Ordem") Is DBNull.Value Then
                        .Ordem = CType(DR.Item("Ordem"), Integer)
                    Else
                        .Ordem = 0
                    End If
                    If Not DR.Item("TipoImpressora") Is DBNull.Value Then
                        .TipoImpressora = CStr(DR.Item("TipoImpressora"))
                    Else
                        .TipoImpressora = String.Empty
                    End If
                    If Not DR.Item("UF") Is DBNull.Value Then
                        .UF = CStr(DR.Item("UF"))
                    Else
                        .UF = String.Empty
                    End If
                    If Not DR.Item("ValorGT") Is DBNull.Value Then
                        .ValorGT = CType(DR.Item("ValorGT"), Decimal)
                    Else
                        .ValorGT = 0D
                    End If
                    If Not DR.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(DR.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                Retorno = MFDContribuintesPorLeitMF
            End If
        Catch Exp As Exception
            Throw Exp
        Finally
            BDados.FecharConexao()
            If DR IsNot Nothing Then
                DR.Close()
            End If
        End Try
        ' Callers must test for Nothing, which means no record matched CNPJ.
        Return Retorno
    End Function

    ''' <summary>
    ''' método consultar que retorna uma coleção de objetos do tipo MFDContribuintesPorLeitMFBO
    ''' </summary>
    Friend Function _consultar(Optional ByVal CNPJ As String = "") As List(Of MFDContribuintesPorLeitMFBO)
        ' Same mapping as Consultar but without opening or closing BDados; the caller must already
        ' have the connection open and is responsible for closing it.
        Dim MFDContribuintesPorLeitMFDAL As IMFDContribuintesPorLeitMFDAL = FabricaDeDados.FabricarMFDContribuintesPorLeitMFDAL()
        Dim DR As Common.DbDataReader = Nothing
        Dim Colecao As List(Of MFDContribuintesPorLeitMFBO) = New List(Of MFDContribuintesPorLeitMFBO)

        Try
            ' The permission check runs on the caller's open connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DR = MFDContribuintesPorLeitMFDAL._consultar(BDados, CNPJ)
            While DR.Read
                Dim MFDContribuintesPorLeitMFBO As New MFDContribuintesPorLeitMFBO(BDados)
                With MFDContribuintesPorLeitMFBO
                    If Not DR.Item("CNPJ") Is DBNull.Value Then
                        .CNPJ = CStr(DR.Item("CNPJ"))
                    Else
                        .CNPJ = String.Empty
                    End If
                    If Not DR.Item("CodificacaoGT") Is DBNull.Value Then
                        .CodificacaoGT = CStr(DR.Item("CodificacaoGT"))
                    Else
                        .CodificacaoGT = String.Empty
                    End If
                    If Not DR.Item("contCOOLeitMF") Is DBNull.Value Then
                        .contCOOLeitMF = CType(DR.Item("contCOOLeitMF"), Integer)
                    Else
                        .contCOOLeitMF = 0
                    End If
                    If Not DR.Item("contCRO") Is DBNull.Value Then
                        .contCRO = CType(DR.Item("contCRO"), Integer)
                    Else
                        .contCRO = 0
                    End If
                    If Not DR.Item("DataHoraProg") Is DBNull.Value Then
                        .DataHoraProg = CType(DR.Item("DataHoraProg"), DateTime)
                    Else
                        .DataHoraProg = DateTime.MinValue
                    End If
                    If Not DR.Item("HoraInicioLeitMF") Is DBNull.Value Then
                        .HoraInicioLeitMF = CType(DR.Item("HoraInicioLeitMF"), DateTime)
                    Else
                        .HoraInicioLeitMF = DateTime.MinValue
                    End If
                    If Not DR.Item("HorarioVerao") Is DBNull.Value Then
                        .HorarioVerao = CType(DR.Item("HorarioVerao"), Byte)
                    Else
                        .HorarioVerao = 0
                    End If
                    If Not DR.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(DR.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DR.Item("InscEstadual") Is DBNull.Value Then
                        .InscEstadual = CStr(DR.Item("InscEstadual"))
                    Else
                        .InscEstadual = String.Empty
                    End If
                    If Not DR.Item("InscMunicipal") Is DBNull.Value Then
                        .InscMunicipal = CStr(DR.Item("InscMunicipal"))
                    Else
                        .InscMunicipal = String.Empty
                    End If
                    If Not DR.Item("Ordem") Is DBNull.Value Then
                        .Ordem = CType(DR.Item("Ordem"), Integer)
                    Else
                        .Ordem = 0
                    End If
                    If Not DR.Item("TipoImpressora") Is DBNull.Value Then
                        .TipoImpressora = CStr(DR.Item("TipoImpressora"))
                    Else
                        .TipoImpressora = String.Empty
                    End If
                    If Not DR.Item("UF") Is DBNull.Value Then
                        .UF = CStr(DR.Item("UF"))
                    Else
                        .UF = String.Empty
                    End If
                    If Not DR.Item("ValorGT") Is DBNull.Value Then
                        .ValorGT = CType(DR.Item("ValorGT"), Decimal)
                    Else
                        .ValorGT = 0D
                    End If
                    If Not DR.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(DR.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                Colecao.Add(MFDContribuintesPorLeitMFBO)
            End While
        Catch Exp As Exception
            Throw Exp
        Finally
            ' Only the reader is closed here, leaving the shared connection open for the caller.
            If DR IsNot Nothing Then
                DR.Close()
            End If
        End Try
        Return Colecao
    End Function

    ''' <summary>
    ''' Método Obter
    ''' </summary>
    Friend Function _obter(ByRef CNPJ As String) As MFDContribuintesPorLeitMFBO
        ' Same rules as Obter: an empty CNPJ throws and a missing row returns Nothing, but the
        ' connection is neither opened nor closed here.
        If CNPJ = String.Empty Then
            Throw New Exception("Erro na consulta da MFDContribuintesPorLeitMF, não foi informado o código para pesquisa")
        End If

        Dim MFDContribuintesPorLeitMFDAL As IMFDContribuintesPorLeitMFDAL = FabricaDeDados.FabricarMFDContribuintesPorLeitMFDAL()
        Dim DR As Common.DbDataReader
        Dim Retorno As MFDContribuintesPorLeitMFBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DR = MFDContribuintesPorLeitMFDAL._obter(BDados, CNPJ)
            ' As in Obter, only the first matching row is used.
            If DR.Read Then
                Dim MFDContribuintesPorLeitMF As New MFDContribuintesPorLeitMFBO(BDados)
                With MFDContribuintesPorLeitMF
                    If Not DR.Item("CNPJ") Is DBNull.Value Then
                        .CNPJ = CStr(DR.Item("CNPJ"))
                    Else
                        .CNPJ = String.Empty
                    End If
                    If Not DR.Item("CodificacaoGT") Is DBNull.Value Then
                        .CodificacaoGT = CStr(DR.Item("CodificacaoGT"))
                    Else
                        .CodificacaoGT = String.Empty
                    End If
                    If Not DR.Item("contCOOLeitMF") Is DBNull.Value Then
                        .contCOOLeitMF = CType(DR.Item("contCOOLeitMF"), Integer)
                    Else
                        .contCOOLeitMF = 0
                    End If
                    If Not DR.Item("contCRO") Is DBNull.Value Then
                        .contCRO = CType(DR.Item("contCRO"), Integer)
                    Else
                        .contCRO = 0
                    End If
                    If Not DR.Item("DataHoraProg") Is DBNull.Value Then
                        .DataHoraProg = CType(DR.Item("DataHoraProg"), DateTime)
                    Else
                        .DataHoraProg = DateTime.MinValue
                    End If
                    If Not DR.Item("HoraInicioLeitMF") Is DBNull.Value Then
                        .HoraInicioLeitMF = CType(DR.Item("HoraInicioLeitMF"), DateTime)
                    Else
                        .HoraInicioLeitMF = DateTime.MinValue
                    End If
                    If Not DR.Item("HorarioVerao") Is DBNull.Value Then
                        .HorarioVerao = CType(DR.Item("HorarioVerao"), Byte)
                    Else
                        .HorarioVerao = 0
                    End If
                    If Not DR.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CType(DR.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DR.Item("InscEstadual") Is DBNull.Value Then
                        .InscEstadual = CStr(DR.Item("InscEstadual"))
                    Else
                        .InscEstadual = String.Empty
                    End If
                    If Not DR.Item("InscMunicipal") Is DBNull.Value Then
                        .InscMunicipal = CStr(DR.Item("InscMunicipal"))
                    Else
                        .InscMunicipal = String.Empty
                    End If
                    If Not DR.Item("Ordem") Is DBNull.Value Then
                        .Ordem = CType(DR.Item("Ordem"), Integer)
                    Else
                        .Ordem = 0
                    End If
                    If Not DR.Item("TipoImpressora") Is DBNull.Value Then
                        .TipoImpressora = CStr(DR.Item("TipoImpressora"))
                    Else
                        .TipoImpressora = String.Empty
                    End If
                    If Not DR.Item("UF") Is DBNull.Value Then
                        .UF = CStr(DR.Item("UF"))
                    Else
                        .UF = String.Empty
                    End If
                    If Not DR.Item("ValorGT") Is DBNull.Value Then
                        .ValorGT = CType(DR.Item("ValorGT"), Decimal)
                    Else
                        .ValorGT = 0D
                    End If
                    If Not DR.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(DR.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                Retorno = MFDContribuintesPorLeitMF
            End If

        Catch Exp As Exception
            Throw Exp
        Finally
            If DR IsNot Nothing Then
                DR.Close()
            End If
        End Try
        Return Retorno
    End Function


    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True; for example, a list of three where only
    ''' the second was changed calls _salvar once. An empty list still opens and completes the
    ''' transaction with no writes.
    ''' </summary>
    Public Sub Salvar(ByRef MFDContribuintesPorLeitMFBO As List(Of MFDContribuintesPorLeitMFBO))
        Try
            ' The permission check runs on its own short-lived connection, outside the
            ' transaction.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection is closed after the check and reopened inside the scope, so it is
            ' opened after the TransactionScope exists, which is when ADO.NET connections join the
            ' ambient transaction.
            Me.BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any the caller has open, so these
            ' writes commit or roll back on their own.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                For Each MFDContribuintesPorLeitMF As MFDContribuintesPorLeitMFBO In MFDContribuintesPorLeitMFBO
                    If MFDContribuintesPorLeitMF.FoiAtualizado Then
                        ' Each item is pointed at this class's connection before saving, so all
                        ' writes go through the same connection inside the scope.
                        MFDContribuintesPorLeitMF.DefinirBDados(Me.BDados)
                        MFDContribuintesPorLeitMF._salvar()
                    End If
                Next
                ' Reached only if every _salvar succeeded. An exception skips it, and disposing
                ' the scope then rolls back every write made in the loop.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on both paths, closing the connection opened inside the scope.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item version of Salvar; it saves the object whatever its FoiAtualizado value, under
    ''' its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef MFDContribuintesPorLeitMFBO As MFDContribuintesPorLeitMFBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                MFDContribuintesPorLeitMFBO.DefinirBDados(Me.BDados)
                MFDContribuintesPorLeitMFBO._salvar()

                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Método usado para gerar um objeto MFDContribuintesPorLeitMF novo
    ''' </summary>
    Public Function Novo() As MFDContribuintesPorLeitMFBO
        ' Checks the Alterar permission, not Incluir, before handing out a new object.
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The returned object holds BDados, whose connection the Finally closes before the
            ' caller gets the object; later calls on this class open it again.
            Return New MFDContribuintesPorLeitMFBO(BDados)

        Catch Exp As Exception
            Throw Exp
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts without a TransactionScope and returns the Integer produced by the object's
    ''' _incluir.
    ''' </summary>
    Public Function Incluir(ByRef MFDContribuintesPorLeitMF As MFDContribuintesPorLeitMFBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            MFDContribuintesPorLeitMF.DefinirBDados(Me.BDados)
            Return MFDContribuintesPorLeitMF._incluir()
        Catch Exp As Exception
            Throw Exp
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates through the object's _alterar on the open connection, without the TransactionScope
    ''' that Salvar uses.
    ''' </summary>
    Public Sub Alterar(ByRef MFDContribuintesPorLeitMF As MFDContribuintesPorLeitMFBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            MFDContribuintesPorLeitMF.DefinirBDados(Me.BDados)
            MFDContribuintesPorLeitMF._alterar()
        Catch Exp As Exception
            Throw Exp
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one new transaction. If
    ''' any _excluir throws, the scope is disposed without Complete and all deletions in the batch
    ''' roll back.
    ''' </summary>
    Public Sub Excluir(ByRef MFDContribuintesPorLeitMFBO As List(Of MFDContribuintesPorLeitMFBO),
                       Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Each object is bound to this class's connection before its delete, so all
                ' deletions share the connection opened inside the scope.
                For Each MFDContribuintesPorLeitMF As MFDContribuintesPorLeitMFBO In MFDContribuintesPorLeitMFBO
                    MFDContribuintesPorLeitMF.DefinirBDados(Me.BDados)
                    MFDContribuintesPorLeitMF._excluir()
                Next

                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item delete that follows the same order as the list version: check, close, create the
    ''' scope, reopen, then delete.
    ''' </summary>
    Public Sub Excluir(ByRef MFDContribuintesPorLeitMFBO As MFDContribuintesPorLeitMFBO,
                       Optional ByVal IcSincronizando As Boolean = False)
        Try

            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                MFDContribuintesPorLeitMFBO.DefinirBDados(Me.BDados)
                MFDContribuintesPorLeitMFBO._excluir()

                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' The answer depends only on dsMetodo: each of the five names in the Select returns True and
    ''' any other name throws ErroGenericoException, so False is never returned.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim retorno As Boolean = False
        ' Loads the user through Contexto with the current user data and BDados, which is why each
        ' public caller opens the connection first; the Friend queries rely on their caller having
        ' opened it.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                retorno = True
            Case "Incluir"
                retorno = True
            Case "Alterar"
                retorno = True
            Case "Excluir"
                retorno = True
            Case "Imprimir"
                retorno = True
            Case Else
                ' A method name not in the list, such as a misspelled one, ends here with an
                ' exception rather than a False result.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return retorno
    End Function

#End Region

#Region "Metodos Internos"
    ''' <summary>
    ''' Delegates straight to the object's _incluir, with no permission check and no connection
    ''' handling of its own.
    ''' </summary>
    Friend Sub _incluir(ByRef MFDContribuintesPorLeitMFBO As MFDContribuintesPorLeitMFBO)
        MFDContribuintesPorLeitMFBO._incluir()
    End Sub

    ''' <summary>
    ''' Calls the data-access _excluir with only BDados and no business object, and does no
    ''' permission check, transaction or connection handling of its own.
    ''' </summary>
    Friend Sub _excluir()
        Dim MFDContribuintesPorLeitMFDAL As IMFDContribuintesPorLeitMFDAL = FabricaDeDados.FabricarMFDContribuintesPorLeitMFDAL()
        MFDContribuintesPorLeitMFDAL._excluir(Me.BDados)
    End Sub


#End Region


End Class
