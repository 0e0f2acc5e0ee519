' Reads, creates, updates and deletes per-receipt item records (MFDItensPorCupomBO) on top of one
' shared BancoDeDados connection. Each public operation opens that connection, calls
' _acessoPermitido, and then does one of two things: it delegates to a DAL built by
' FabricaDeDados, or it calls the item object's own _salvar, _incluir, _alterar or _excluir. Each
' public operation closes the connection in Finally. Reads turn each DbDataReader row into an item
' bound to the same BancoDeDados, replacing database nulls with type defaults. Salvar and Excluir
' run their writes inside a new TransactionScope, so a list commits or rolls back as a whole. The
' Friend members skip connection handling and run on whatever connection state their caller set
' up.
Imports System.Transactions

Public Class MFDItensPorCupomBP
    ''' <summary>
    ''' Connection wrapper shared by every operation. Each item object receives it through its
    ''' constructor or DefinirBDados, so items and this class work on the same connection object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Identity stored as given and passed to Contexto._obterUsuario inside _acessoPermitido;
    ''' nothing here changes it.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    ''' <summary>
    ''' Parameterless construction is rejected outright, so no instance exists without going through
    ''' a constructor that sets up _BDados.
    ''' </summary>
    Sub New()
        Throw New BriviLio.Valor.ContrutorBPSemModuloException("Chamada ao Construtor da Classe MFDItensPorCupomBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a BancoDeDados for the chosen module, always with an empty second argument. The
    ''' Select lists ten modules; a value not listed leaves _BDados as Nothing, and every later
    ''' operation reaches BDados with it.
    ''' </summary>
    Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Pdv
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Pdv, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Faturamento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Faturamento, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Estoque, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Administracao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Administracao, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ValorDfe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorDfe, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CadastroCep
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CadastroCep, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CadastroTerceiros
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CadastroTerceiros, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Blocox
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Blocox, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados supplied from inside the assembly instead of creating one, so work
    ''' done here shares that caller's connection object.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Returns the very instance held in _BDados, so opening or closing it from outside affects
    ''' this object and every item bound to it.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoMFDItensPorCupom(ByVal DsAndamento As String)

    ''' <summary>
    ''' Returns one MFDItensPorCupomBO per row the DAL yields for the filters. The list is empty,
    ''' not Nothing, when no row matches. Omitted optional arguments arrive as 0, because Nothing
    ''' converts to 0 for Integer, and go unchanged to the DAL's _consultar.
    ''' </summary>
    Public Function Consultar(Optional ByVal CodigoItem As Integer = Nothing, Optional ByVal contCOOCupom As Integer = Nothing, Optional ByVal Ordem As Integer = Nothing) As List(Of BriviLio.Valor.MFDItensPorCupomBO)
        Dim MFDItensPorCupomDAL As BriviLio.Valor.IMFDItensPorCupomDAL = BriviLio.Valor.FabricaDeDados.FabricarMFDItensPorCupomDAL
        ' Starts as Nothing so the Finally block can tell whether a reader was ever obtained.
        Dim odrMFDItensPorCupom As System.Data.Common.DbDataReader = Nothing
        Dim Lista As New List(Of BriviLio.Valor.MFDItensPorCupomBO)
        Dim item As BriviLio.Valor.MFDItensPorCupomBO

        Try
            ' The connection is opened before the permission check because _acessoPermitido looks
            ' up the user through Contexto._obterUsuario using BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para consultar")
            ' The reader is forward-only, so each row is mapped into an item as the loop reaches
            ' it.
            odrMFDItensPorCupom = MFDItensPorCupomDAL._consultar(BDados, CodigoItem, contCOOCupom, Ordem)

            While odrMFDItensPorCupom.Read

                ' Each item gets this class's BancoDeDados, so later calls made through the item
                ' use the same connection.
                item = New BriviLio.Valor.MFDItensPorCupomBO(BDados)
                With item
                    ' Every column follows one rule: a DBNull becomes the type's default. That is
                    ' 0 for Byte, Integer and Decimal, False for Boolean, and the minimum Date for
                    ' Date. So a null Quantidade and a stored 0 both read back as 0. Columns
                    ' Ic_Sincronizado and No_CheckSum map to IcSincronizado and NoCheckSum.
                    If Not odrMFDItensPorCupom("AcresDescPosterior") Is DBNull.Value Then .AcresDescPosterior = CType(odrMFDItensPorCupom("AcresDescPosterior"), Byte) Else .AcresDescPosterior = CType(Nothing, Byte)
                    If Not odrMFDItensPorCupom("Cancelado") Is DBNull.Value Then .Cancelado = CType(odrMFDItensPorCupom("Cancelado"), Boolean) Else .Cancelado = CType(Nothing, Boolean)
                    If Not odrMFDItensPorCupom("CodigoItem") Is DBNull.Value Then .CodigoItem = CType(odrMFDItensPorCupom("CodigoItem"), Integer) Else .CodigoItem = CType(Nothing, Integer)
                    If Not odrMFDItensPorCupom("contCOOCupom") Is DBNull.Value Then .contCOOCupom = CType(odrMFDItensPorCupom("contCOOCupom"), Integer) Else .contCOOCupom = CType(Nothing, Integer)
                    If Not odrMFDItensPorCupom("HoraInicioCupom") Is DBNull.Value Then .HoraInicioCupom = CType(odrMFDItensPorCupom("HoraInicioCupom"), Date) Else .HoraInicioCupom = CType(Nothing, Date)
                    If Not odrMFDItensPorCupom("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(odrMFDItensPorCupom("Ic_Sincronizado"), Boolean) Else .IcSincronizado = CType(Nothing, Boolean)
                    If Not odrMFDItensPorCupom("Ordem") Is DBNull.Value Then .Ordem = CType(odrMFDItensPorCupom("Ordem"), Integer) Else .Ordem = CType(Nothing, Integer)
                    If Not odrMFDItensPorCupom("Quantidade") Is DBNull.Value Then .Quantidade = CType(odrMFDItensPorCupom("Quantidade"), Decimal) Else .Quantidade = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("SituacaoTributaria") Is DBNull.Value Then .SituacaoTributaria = CType(odrMFDItensPorCupom("SituacaoTributaria"), Integer) Else .SituacaoTributaria = CType(Nothing, Integer)
                    If Not odrMFDItensPorCupom("ValorAcrescimo") Is DBNull.Value Then .ValorAcrescimo = CType(odrMFDItensPorCupom("ValorAcrescimo"), Decimal) Else .ValorAcrescimo = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("ValorDesconto") Is DBNull.Value Then .ValorDesconto = CType(odrMFDItensPorCupom("ValorDesconto"), Decimal) Else .ValorDesconto = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("ValorPosterior") Is DBNull.Value Then .ValorPosterior = CType(odrMFDItensPorCupom("ValorPosterior"), Decimal) Else .ValorPosterior = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("ValorTotal") Is DBNull.Value Then .ValorTotal = CType(odrMFDItensPorCupom("ValorTotal"), Decimal) Else .ValorTotal = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("ValorUnitario") Is DBNull.Value Then .ValorUnitario = CType(odrMFDItensPorCupom("ValorUnitario"), Decimal) Else .ValorUnitario = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(odrMFDItensPorCupom("No_CheckSum"), Integer) Else .NoCheckSum = CType(Nothing, Integer)
                End With
                Lista.Add(item)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on every exception, closing the connection and then the reader.
            ' The IsNot Nothing guard covers failures that happen before the DAL returned a
            ' reader, such as in AbrirConexao or the permission check.
            BDados.FecharConexao()
            If odrMFDItensPorCupom IsNot Nothing Then odrMFDItensPorCupom.Close()
        End Try
        Return Lista
    End Function


    ''' <summary>
    ''' Returns the item for the key pair from the DAL's _obter, or Nothing when the reader yields
    ''' no row. Only the first row is mapped even if more come back.
    ''' </summary>
    Public Function Obter(ByRef Ordem As Integer, ByRef contCOOCupom As Integer) As BriviLio.Valor.MFDItensPorCupomBO
        ' An Integer equals Nothing when it is 0, so this throws only when both are 0, and it does
        ' so before any connection is opened. Ordem=0 with contCOOCupom=15 passes; Ordem=0 with
        ' contCOOCupom=0 throws.
        If Ordem = Nothing And contCOOCupom = Nothing Then Throw New Exception("Erro na consulta da MFDItensPorCupom, não foi informado o código para pesquisa")

        Dim MFDItensPorCupomDAL As BriviLio.Valor.IMFDItensPorCupomDAL = BriviLio.Valor.FabricaDeDados.FabricarMFDItensPorCupomDAL
        Dim odrMFDItensPorCupom As System.Data.Common.DbDataReader = Nothing
        ' Stays Nothing, and is returned as such, when Read finds no row.
        Dim item As BriviLio.Valor.MFDItensPorCupomBO = Nothing

        Try
            ' Same open, check, read and close sequence as Consultar.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para consultar")
            odrMFDItensPorCupom = MFDItensPorCupomDAL._obter(BDados, Ordem, contCOOCupom)

            If odrMFDItensPorCupom.Read Then

                item = New BriviLio.Valor.MFDItensPorCupomBO(BDados)
                With item
                    ' Same null-to-default column mapping as Consultar.
                    If Not odrMFDItensPorCupom("AcresDescPosterior") Is DBNull.Value Then .AcresDescPosterior = CType(odrMFDItensPorCupom("AcresDescPosterior"), Byte) Else .AcresDescPosterior = CType(Nothing, Byte)
                    If Not odrMFDItensPorCupom("Cancelado") Is DBNull.Value Then .Cancelado = CType(odrMFDItensPorCupom("Cancelado"), Boolean) Else .Cancelado = CType(Nothing, Boolean)
                    If Not odrMFDItensPorCupom("CodigoItem") Is DBNull.Value Then .CodigoItem = CType(odrMFDItensPorCupom("CodigoItem"), Integer) Else .CodigoItem = CType(Nothing, Integer)
                    If Not odrMFDItensPorCupom("contCOOCupom") Is DBNull.Value Then .contCOOCupom = CType(odrMFDItensPorCupom("contCOOCupom"), Integer) Else .contCOOCupom = CType(Nothing, Integer)
                    If Not odrMFDItensPorCupom("HoraInicioCupom") Is DBNull.Value Then .HoraInicioCupom = CType(odrMFDItensPorCupom("HoraInicioCupom"), Date) Else .HoraInicioCupom = CType(Nothing, Date)
                    If Not odrMFDItensPorCupom("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(odrMFDItensPorCupom("Ic_Sincronizado"), Boolean) Else .IcSincronizado = CType(Nothing, Boolean)
                    If Not odrMFDItensPorCupom("Ordem") Is DBNull.Value Then .Ordem = CType(odrMFDItensPorCupom("Ordem"), Integer) Else .Ordem = CType(Nothing, Integer)
                    If Not odrMFDItensPorCupom("Quantidade") Is DBNull.Value Then .Quantidade = CType(odrMFDItensPorCupom("Quantidade"), Decimal) Else .Quantidade = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("SituacaoTributaria") Is DBNull.Value Then .SituacaoTributaria = CType(odrMFDItensPorCupom("SituacaoTributaria"), Integer) Else .SituacaoTributaria = CType(Nothing, Integer)
                    If Not odrMFDItensPorCupom("ValorAcrescimo") Is DBNull.Value Then .ValorAcrescimo = CType(odrMFDItensPorCupom("ValorAcrescimo"), Decimal) Else .ValorAcrescimo = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("ValorDesconto") Is DBNull.Value Then .ValorDesconto = CType(odrMFDItensPorCupom("ValorDesconto"), Decimal) Else .ValorDesconto = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("ValorPosterior") Is DBNull.Value Then .ValorPosterior = CType(odrMFDItensPorCupom("ValorPosterior"), Decimal) Else .ValorPosterior = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("ValorTotal") Is DBNull.Value Then .ValorTotal = CType(odrMFDItensPorCupom("ValorTotal"), Decimal) Else .ValorTotal = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("ValorUnitario") Is DBNull.Value Then .ValorUnitario = CType(odrMFDItensPorCupom("ValorUnitario"), Decimal) Else .ValorUnitario = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(odrMFDItensPorCupom("No_CheckSum"), Integer) Else .NoCheckSum = CType(Nothing, Integer)
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If odrMFDItensPorCupom IsNot Nothing Then odrMFDItensPorCupom.Close()
        End Try
        ' Callers must test for Nothing before using the result, since an absent row is not an
        ' exception.
        Return item
    End Function

    ''' <summary>
    ''' Same filtering and mapping as Consultar, but it never opens or closes BDados. It runs
    ''' against the connection in whatever state the caller left it, and the permission check still
    ''' runs first.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CodigoItem As Integer = Nothing, Optional ByVal contCOOCupom As Integer = Nothing, Optional ByVal Ordem As Integer = Nothing) As List(Of BriviLio.Valor.MFDItensPorCupomBO)
        Dim MFDItensPorCupomDAL As BriviLio.Valor.IMFDItensPorCupomDAL = BriviLio.Valor.FabricaDeDados.FabricarMFDItensPorCupomDAL
        Dim odrMFDItensPorCupom As System.Data.Common.DbDataReader = Nothing
        Dim Lista As New List(Of BriviLio.Valor.MFDItensPorCupomBO)
        Dim item As BriviLio.Valor.MFDItensPorCupomBO

        Try
            If Not _acessoPermitido("Consultar") Then Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para consultar")
            odrMFDItensPorCupom = MFDItensPorCupomDAL._consultar(BDados, CodigoItem, contCOOCupom, Ordem)

            While odrMFDItensPorCupom.Read

                item = New BriviLio.Valor.MFDItensPorCupomBO(BDados)
                With item
                    If Not odrMFDItensPorCupom("AcresDescPosterior") Is DBNull.Value Then .AcresDescPosterior = CType(odrMFDItensPorCupom("AcresDescPosterior"), Byte) Else .AcresDescPosterior = CType(Nothing, Byte)
                    If Not odrMFDItensPorCupom("Cancelado") Is DBNull.Value Then .Cancelado = CType(odrMFDItensPorCupom("Cancelado"), Boolean) Else .Cancelado = CType(Nothing, Boolean)
                    If Not odrMFDItensPorCupom("CodigoItem") Is DBNull.Value Then .CodigoItem = CType(odrMFDItensPorCupom("CodigoItem"), Integer) Else .CodigoItem = CType(Nothing, Integer)
                    If Not odrMFDItensPorCupom("contCOOCupom") Is DBNull.Value Then .contCOOCupom = CType(odrMFDItensPorCupom("contCOOCupom"), Integer) Else .contCOOCupom = CType(Nothing, Integer)
                    If Not odrMFDItensPorCupom("HoraInicioCupom") Is DBNull.Value Then .HoraInicioCupom = CType(odrMFDItensPorCupom("HoraInicioCupom"), Date) Else .HoraInicioCupom = CType(Nothing, Date)
                    If Not odrMFDItensPorCupom("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(odrMFDItensPorCupom("Ic_Sincronizado"), Boolean) Else .IcSincronizado = CType(Nothing, Boolean)
                    If Not odrMFDItensPorCupom("Ordem") Is DBNull.Value Then .Ordem = CType(odrMFDItensPorCupom("Ordem"), Integer) Else .Ordem = CType(Nothing, Integer)
                    If Not odrMFDItensPorCupom("Quantidade") Is DBNull.Value Then .Quantidade = CType(odrMFDItensPorCupom("Quantidade"), Decimal) Else .Quantidade = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("SituacaoTributaria") Is DBNull.Value Then .SituacaoTributaria = CType(odrMFDItensPorCupom("SituacaoTributaria"), Integer) Else .SituacaoTributaria = CType(Nothing, Integer)
                    If Not odrMFDItensPorCupom("ValorAcrescimo") Is DBNull.Value Then .ValorAcrescimo = CType(odrMFDItensPorCupom("ValorAcrescimo"), Decimal) Else .ValorAcrescimo = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("ValorDesconto") Is DBNull.Value Then .ValorDesconto = CType(odrMFDItensPorCupom("ValorDesconto"), Decimal) Else .ValorDesconto = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("ValorPosterior") Is DBNull.Value Then .ValorPosterior = CType(odrMFDItensPorCupom("ValorPosterior"), Decimal) Else .ValorPosterior = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("ValorTotal") Is DBNull.Value Then .ValorTotal = CType(odrMFDItensPorCupom("ValorTotal"), Decimal) Else .ValorTotal = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("ValorUnitario") Is DBNull.Value Then .ValorUnitario = CType(odrMFDItensPorCupom("ValorUnitario"), Decimal) Else .ValorUnitario = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(odrMFDItensPorCupom("No_CheckSum"), Integer) Else .NoCheckSum = CType(Nothing, Integer)
                End With
                Lista.Add(item)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection is left as the caller had it.
            If odrMFDItensPorCupom IsNot Nothing Then odrMFDItensPorCupom.Close()
        End Try

        Return Lista
    End Function

    ''' <summary>
    ''' Same both-zero guard and single-row mapping as Obter, with no connection handling, so the
    ''' caller controls when BDados is opened and closed.
    ''' </summary>
    Friend Function _obter(ByRef Ordem As Integer, ByRef contCOOCupom As Integer) As BriviLio.Valor.MFDItensPorCupomBO
        If Ordem = Nothing And contCOOCupom = Nothing Then Throw New Exception("Erro na consulta da MFDItensPorCupom, não foi informado o código para pesquisa")

        Dim MFDItensPorCupomDAL As BriviLio.Valor.IMFDItensPorCupomDAL = BriviLio.Valor.FabricaDeDados.FabricarMFDItensPorCupomDAL
        Dim odrMFDItensPorCupom As System.Data.Common.DbDataReader = Nothing
        Dim item As BriviLio.Valor.MFDItensPorCupomBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para consultar")
            odrMFDItensPorCupom = MFDItensPorCupomDAL._obter(BDados, Ordem, contCOOCupom)

            If odrMFDItensPorCupom.Read Then

                item = New BriviLio.Valor.MFDItensPorCupomBO(BDados)
                With item
                    If Not odrMFDItensPorCupom("AcresDescPosterior") Is DBNull.Value Then .AcresDescPosterior = CType(odrMFDItensPorCupom("AcresDescPosterior"), Byte) Else .AcresDescPosterior = CType(Nothing, Byte)
                    If Not odrMFDItensPorCupom("Cancelado") Is DBNull.Value Then .Cancelado = CType(odrMFDItensPorCupom("Cancelado"), Boolean) Else .Cancelado = CType(Nothing, Boolean)
                    If Not odrMFDItensPorCupom("CodigoItem") Is DBNull.Value Then .CodigoItem = CType(odrMFDItensPorCupom("CodigoItem"), Integer) Else .CodigoItem = CType(Nothing, Integer)
                    If Not odrMFDItensPorCupom("contCOOCupom") Is DBNull.Value Then .contCOOCupom = CType(odrMFDItensPorCupom("contCOOCupom"), Integer) Else .contCOOCupom = CType(Nothing, Integer)
                    If Not odrMFDItensPorCupom("HoraInicioCupom") Is DBNull.Value Then .HoraInicioCupom = CType(odrMFDItensPorCupom("HoraInicioCupom"), Date) Else .HoraInicioCupom = CType(Nothing, Date)
                    If Not odrMFDItensPorCupom("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(odrMFDItensPorCupom("Ic_Sincronizado"), Boolean) Else .IcSincronizado = CType(Nothing, Boolean)
                    If Not odrMFDItensPorCupom("Ordem") Is DBNull.Value Then .Ordem = CType(odrMFDItensPorCupom("Ordem"), Integer) Else .Ordem = CType(Nothing, Integer)
                    If Not odrMFDItensPorCupom("Quantidade") Is DBNull.Value Then .Quantidade = CType(odrMFDItensPorCupom("Quantidade"), Decimal) Else .Quantidade = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("SituacaoTributaria") Is DBNull.Value Then .SituacaoTributaria = CType(odrMFDItensPorCupom("SituacaoTributaria"), Integer) Else .SituacaoTributaria = CType(Nothing, Integer)
                    If Not odrMFDItensPorCupom("ValorAcrescimo") Is DBNull.Value Then .ValorAcrescimo = CType(odrMFDItensPorCupom("ValorAcrescimo"), Decimal) Else .ValorAcrescimo = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("ValorDesconto") Is DBNull.Value Then .ValorDesconto = CType(odrMFDItensPorCupom("ValorDesconto"), Decimal) Else .ValorDesconto = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("ValorPosterior") Is DBNull.Value Then .ValorPosterior = CType(odrMFDItensPorCupom("ValorPosterior"), Decimal) Else .ValorPosterior = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("ValorTotal") Is DBNull.Value Then .ValorTotal = CType(odrMFDItensPorCupom("ValorTotal"), Decimal) Else .ValorTotal = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("ValorUnitario") Is DBNull.Value Then .ValorUnitario = CType(odrMFDItensPorCupom("ValorUnitario"), Decimal) Else .ValorUnitario = CType(Nothing, Decimal)
                    If Not odrMFDItensPorCupom("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(odrMFDItensPorCupom("No_CheckSum"), Integer) Else .NoCheckSum = CType(Nothing, Integer)
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If odrMFDItensPorCupom IsNot Nothing Then odrMFDItensPorCupom.Close()
        End Try
        ' Nothing when no row matched, as in Obter.
        Return item
    End Function

    ''' <summary>
    ''' Saves a batch atomically. The permission check runs on its own short-lived connection, which
    ''' is closed before the TransactionScope is created. The connection used for the writes is then
    ''' opened inside the new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef MFDItensPorCupomBO As List(Of BriviLio.Valor.MFDItensPorCupomBO))

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()

            ' RequiresNew starts a fresh transaction even when an ambient one exists, so this
            ' batch commits or rolls back independently of any outer transaction.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each item As BriviLio.Valor.MFDItensPorCupomBO In MFDItensPorCupomBO
                    ' Items whose FoiAtualizado is False are never passed to _salvar. An empty
                    ' list, or one with no changed items, completes a scope with no writes.
                    If item.FoiAtualizado Then
                        ' Rebinds the item to this instance's connection before _salvar, whatever
                        ' BancoDeDados the item was built with.
                        item.DefinirBDados(BDados)
                        item._salvar()
                    End If
                Next
                ' Reached only after every _salvar returned. Any exception skips it, so disposing
                ' the scope at End Using rolls back all writes of the batch.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection opened inside the scope, or the one from the permission check
            ' if that step threw.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item variant with the same check, close, reopen and RequiresNew sequence. There is no
    ''' FoiAtualizado test, so _salvar runs whether or not the item reports changes.
    ''' </summary>
    Public Sub Salvar(ByRef MFDItensPorCupomBO As BriviLio.Valor.MFDItensPorCupomBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                MFDItensPorCupomBO.DefinirBDados(BDados)
                MFDItensPorCupomBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns a blank item bound to BDados after the Alterar permission check. Finally runs after
    ''' the return value is produced, so the shared connection is already closed when the caller
    ''' receives the item.
    ''' </summary>
    Public Function Novo() As BriviLio.Valor.MFDItensPorCupomBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New BriviLio.Valor.MFDItensPorCupomBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Inserts one item on a plainly opened connection with no TransactionScope and returns the
    ''' Integer produced by the item's _incluir. The permission name checked is Incluir.
    ''' </summary>
    Public Function Incluir(ByRef MFDItensPorCupom As BriviLio.Valor.MFDItensPorCupomBO) As Integer

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para Incluir")
            MFDItensPorCupom.DefinirBDados(BDados)
            Return MFDItensPorCupom._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Updates one item through its _alterar under the Alterar permission, on a plain connection
    ''' without a transaction scope, unlike Salvar.
    ''' </summary>
    Public Sub Alterar(ByRef MFDItensPorCupom As BriviLio.Valor.MFDItensPorCupomBO)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para Alterar")
            MFDItensPorCupom.DefinirBDados(BDados)
            MFDItensPorCupom._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every item in the list inside one new transaction, calling _excluir on each with no
    ''' FoiAtualizado filter. An exception on any item leaves Complete uncalled, so none of the
    ''' deletes persist.
    ''' </summary>
    Public Sub Excluir(ByRef MFDItensPorCupomBO As List(Of BriviLio.Valor.MFDItensPorCupomBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each item As BriviLio.Valor.MFDItensPorCupomBO In MFDItensPorCupomBO
                    ' Each item is rebound to this connection before deletion, as in Salvar.
                    item.DefinirBDados(BDados)
                    item._excluir()
                Next
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete with the same permission, close, reopen and RequiresNew sequence as the
    ''' list overload.
    ''' </summary>
    Public Sub Excluir(ByRef MFDItensPorCupomBO As BriviLio.Valor.MFDItensPorCupomBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                MFDItensPorCupomBO.DefinirBDados(BDados)
                MFDItensPorCupomBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the user through Contexto._obterUsuario on BDados, so callers open the connection
    ''' before calling it. It then matches dsMetodo: Consultar, Incluir, Alterar, Excluir and
    ''' Imprimir set the result to True, and any other name throws instead of returning False.
    ''' Callers in this class pass only Consultar, Alterar, Incluir and Excluir.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim icPermitido As Boolean = False
        Dim usuario As BriviLio.Valor.UsuarioBO = BriviLio.Valor.Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                icPermitido = True
            Case "Incluir"
                icPermitido = True
            Case "Alterar"
                icPermitido = True
            Case "Excluir"
                icPermitido = True
            Case "Imprimir"
                icPermitido = True
            Case Else
                ' The message appends dsMetodo and a support hint. For example, dsMetodo "Gravar"
                ' produces "O usuário não tem permissão para modulo  : Gravar procure o suporte
                ' técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return icPermitido
    End Function

    ''' <summary>
    ''' Hands only BDados to the DAL's _excluir, with no permission check, no connection opening or
    ''' closing, and no transaction of its own. It passes no item or key, so the DAL call receives
    ''' nothing but the connection.
    ''' </summary>
    Friend Sub _excluir()
        Dim MFDItensPorCupomDAL As BriviLio.Valor.IMFDItensPorCupomDAL = BriviLio.Valor.FabricaDeDados.FabricarMFDItensPorCupomDAL
        MFDItensPorCupomDAL._excluir(BDados)
    End Sub
End Class
