Imports System.Data.Common
Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' One imported settlement file: header data and totals, with a change flag set by every setter
''' except NoCheckSum's. Each load, save or delete builds a fresh IArquivoEDIDAL through
''' FabricaDeDados and works against the database held in BDados.
''' </summary>
Public Class ArquivoEDIBO
    Private _conexao As DbConnection
#Region "Atributos"
    Private _dsCodigoEstabelecimento As String


    Private _dsUsoAdministradoraCartao As String


    Private _dtEmissao As Date


    Private _HrInicioImportacao As Date


    Private _NmArquivo As String


    Private _idAdministradoraCartao As Integer


    Private _idArquivoEDI As Integer


    Private _nmEmpresa As String


    Private _noEstabelecimento As Integer


    Private _noSequenciaArquivo As Integer


    Private _noTipoArquivoEDI As Integer


    Private _noTipoMovimento As Integer


    Private _qtComprovanteVendaAcatado As Integer


    Private _qtComprovanteVendaRejeitado As Integer


    Private _qtRegistros As Integer


    Private _vlTotalBruto As Decimal


    Private _vlTotalDesconto As Integer


    Private _vlTotalGorjeta As Decimal


    Private _vlTotalLiquido As Decimal


    Private _vlTotalParceladoSemJuros As Decimal


    Private _vlTotalRejeitado As Decimal


    Private _vlTotalRotativo As Decimal


    Private _noCheckSum As Integer

#End Region

#Region "Construtores"

#End Region

#Region "Propriedades"

    Public Property DsCodigoEstabelecimento As String
        Get
            Return Me._dsCodigoEstabelecimento
        End Get
        Set(value As String)
            ' VB's = treats Nothing and String.Empty as equal strings, so replacing one with the
            ' other does not mark the object as changed. The flag is set only on a real change,
            ' and no setter clears it; only _consultar does.
            If Not Me._dsCodigoEstabelecimento = value Then
                Me._dsCodigoEstabelecimento = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsUsoAdministradoraCartao As String
        Get
            Return Me._dsUsoAdministradoraCartao
        End Get
        Set(value As String)
            If Not Me._dsUsoAdministradoraCartao = value Then
                Me._dsUsoAdministradoraCartao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtEmissao As Date
        Get
            Return Me._dtEmissao
        End Get
        Set(value As Date)
            If Not Me._dtEmissao = value Then
                Me._dtEmissao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrInicioImportacao As Date
        Get
            Return Me._HrInicioImportacao
        End Get
        Set(value As Date)
            If Not Me._HrInicioImportacao = value Then
                Me._HrInicioImportacao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmArquivo As String
        Get
            Return Me._NmArquivo
        End Get
        Set(value As String)
            If Not Me._NmArquivo = value Then
                Me._NmArquivo = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdAdministradoraCartao As Integer
        Get
            Return Me._idAdministradoraCartao
        End Get
        Set(value As Integer)
            If Not Me._idAdministradoraCartao = value Then
                Me._idAdministradoraCartao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdArquivoEDI As Integer
        Get
            Return Me._idArquivoEDI
        End Get
        Set(value As Integer)
            If Not Me._idArquivoEDI = value Then
                Me._idArquivoEDI = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmEmpresa As String
        Get
            Return Me._nmEmpresa
        End Get
        Set(value As String)
            If Not Me._nmEmpresa = value Then
                Me._nmEmpresa = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEstabelecimento As Integer
        Get
            Return Me._noEstabelecimento
        End Get
        Set(value As Integer)
            If Not Me._noEstabelecimento = value Then
                Me._noEstabelecimento = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoSequenciaArquivo As Integer
        Get
            Return Me._noSequenciaArquivo
        End Get
        Set(value As Integer)
            If Not Me._noSequenciaArquivo = value Then
                Me._noSequenciaArquivo = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoArquivoEDI As Integer
        Get
            Return Me._noTipoArquivoEDI
        End Get
        Set(value As Integer)
            If Not Me._noTipoArquivoEDI = value Then
                Me._noTipoArquivoEDI = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoMovimento As Integer
        Get
            Return Me._noTipoMovimento
        End Get
        Set(value As Integer)
            If Not Me._noTipoMovimento = value Then
                Me._noTipoMovimento = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtComprovanteVendaAcatado As Integer
        Get
            Return Me._qtComprovanteVendaAcatado
        End Get
        Set(value As Integer)
            If Not Me._qtComprovanteVendaAcatado = value Then
                Me._qtComprovanteVendaAcatado = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtComprovanteVendaRejeitado As Integer
        Get
            Return Me._qtComprovanteVendaRejeitado
        End Get
        Set(value As Integer)
            If Not Me._qtComprovanteVendaRejeitado = value Then
                Me._qtComprovanteVendaRejeitado = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtRegistros As Integer
        Get
            Return Me._qtRegistros
        End Get
        Set(value As Integer)
            If Not Me._qtRegistros = value Then
                Me._qtRegistros = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotalBruto As Decimal
        Get
            Return Me._vlTotalBruto
        End Get
        Set(value As Decimal)
            If Not Me._vlTotalBruto = value Then
                Me._vlTotalBruto = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotalDesconto As Integer
        Get
            Return Me._vlTotalDesconto
        End Get
        Set(value As Integer)
            If Not Me._vlTotalDesconto = value Then
                Me._vlTotalDesconto = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotalGorjeta As Decimal
        Get
            Return Me._vlTotalGorjeta
        End Get
        Set(value As Decimal)
            If Not Me._vlTotalGorjeta = value Then
                Me._vlTotalGorjeta = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotalLiquido As Decimal
        Get
            Return Me._vlTotalLiquido
        End Get
        Set(value As Decimal)
            If Not Me._vlTotalLiquido = value Then
                Me._vlTotalLiquido = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotalParceladoSemJuros As Decimal
        Get
            Return Me._vlTotalParceladoSemJuros
        End Get
        Set(value As Decimal)
            If Not Me._vlTotalParceladoSemJuros = value Then
                Me._vlTotalParceladoSemJuros = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotalRejeitado As Decimal
        Get
            Return Me._vlTotalRejeitado
        End Get
        Set(value As Decimal)
            If Not Me._vlTotalRejeitado = value Then
                Me._vlTotalRejeitado = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotalRotativo As Decimal
        Get
            Return Me._vlTotalRotativo
        End Get
        Set(value As Decimal)
            If Not Me._vlTotalRotativo = value Then
                Me._vlTotalRotativo = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum As Integer
        Get
            Return Me._noCheckSum
        End Get
        Set(value As Integer)
            ' Unlike the other setters, this one never marks the object as changed, so setting
            ' only the checksum leaves FoiAtualizado as it was.
            Me._noCheckSum = value
        End Set
    End Property


    ''' <summary>
    ''' Propriedade que armazena o tipo de edição que está sendo executada. O Enumerador TipoEdicao possui os valores: Inclusao=1, Alteracao=2, Exclusao=3.
    ''' </summary>
    ''' <value>Um valor TipoEdicao.</value>
    ''' <returns>Um valor TipoEdicao.</returns>
    ''' <remarks></remarks>
    Public Property NoEdicaoObjeto As TipoEdicao


    ''' <summary>
    ''' Propriedade booleana que indica se o objeto está sendo sincronizado com a base de dados.
    ''' </summary>
    ''' <value>Um valor booleano.</value>
    ''' <returns>Um valor booleano.</returns>
    ''' <remarks></remarks>
    Public Property IcSincronizando As Boolean


#End Region

#Region "IBO"


    ''' <summary>
    ''' Atributo privado que representa o banco de dados do sistema.
    ''' </summary>
    ''' <remarks></remarks>
    Private _BDados As BancoDeDados


    ''' <summary>
    ''' Propriedade que armazena o banco de dados do sistema.
    ''' </summary>
    ''' <value>Um banco de dados do sitema.</value>
    ''' <returns>Um banco de dados do sitema.</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property


    ''' <summary>
    ''' Construtor do objeto.
    ''' </summary>
    ''' <param name="BDados">Um banco de dados do sistema.</param>
    ''' <remarks></remarks>
    Friend Sub New(ByRef BDados As BancoDeDados)
        ' No field is initialised here, so strings start as Nothing until Limpar or a load sets
        ' them. As a Friend constructor, it can be called only from this assembly.
        Me._BDados = BDados
    End Sub

#End Region

#Region "Métodos"



    ''' <summary>
    ''' Método público que limpa os valores dos atributos da classe, prepando o objeto para ser editado. 
    ''' Impactando:
    ''' 1) Todos os atributos modificáveis do objeto são limpos.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Limpar()
        ' Fields are written directly, bypassing the setters, so the change flag keeps its current
        ' value. NmArquivo, HrInicioImportacao and NoAquivoEDI are not cleared.
        Me._dsCodigoEstabelecimento = String.Empty
        Me._dsUsoAdministradoraCartao = String.Empty
        ' Nothing in a Date field is Date.MinValue, and the numeric fields below become 0.
        Me._dtEmissao = Nothing
        Me._idAdministradoraCartao = Nothing
        Me._idArquivoEDI = Nothing
        Me._nmEmpresa = String.Empty
        Me._noEstabelecimento = Nothing
        Me._noSequenciaArquivo = Nothing
        Me._noTipoArquivoEDI = Nothing
        Me._noTipoMovimento = Nothing
        Me._qtComprovanteVendaAcatado = Nothing
        Me._qtComprovanteVendaRejeitado = Nothing
        Me._qtRegistros = Nothing
        Me._vlTotalBruto = Nothing
        Me._vlTotalDesconto = Nothing
        Me._vlTotalGorjeta = Nothing
        Me._vlTotalLiquido = Nothing
        Me._vlTotalParceladoSemJuros = Nothing
        Me._vlTotalRejeitado = Nothing
        Me._vlTotalRotativo = Nothing
        Me._noCheckSum = Nothing
    End Sub


    ''' <summary>
    ''' Atributo privado que indica se o objeto sofreu alguma mudança pós consulta ao banco de dados.
    ''' </summary>
    ''' <remarks></remarks>
    Private _icFoiAtualizado As Boolean = Nothing


    ''' <summary>
    ''' Método que identifica se o objeto sofreu alguma mudança após a consulta ao banco de dados.
    ''' </summary>
    ''' <returns>Um valor booleano.</returns>
    ''' <remarks></remarks>
    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    ''' <summary>
    ''' Método para definição de um novo banco de dados.
    ''' </summary>
    ''' <param name="BDados">Um banco de dados.</param>
    ''' <remarks></remarks>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' Later data-layer calls, and clones made afterwards, use the new database. Clones made
        ' earlier keep the old one.
        Me._BDados = BDados
    End Sub


    ''' <summary>
    ''' Método que preenche as propriedades do objeto com os dados carregados da base de dados.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _consultar()
        Dim DALObjeto As IArquivoEDIDAL = FabricaDeDados.FabricarArquivoEDIDAL()
        Dim DRConsulta As DbDataReader = Nothing


        Try
            DRConsulta = DALObjeto._consultar(Me.BDados, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing)

            ' Only the first row is read. When the query returns no row, every property keeps the
            ' value it had before the call. In _registroFoiAlterado this means a clone with no
            ' stored row compares equal to its source, and no update is sent.
            If DRConsulta.Read Then
                ' Null text columns load as String.Empty, never Nothing. Null numeric columns load
                ' as 0 and a null DtEmissao as Date.MinValue, so after loading a stored 0 cannot
                ' be told apart from a stored null.
                If Not DRConsulta("DsCodigoEstabelecimento") Is DBNull.Value Then Me.DsCodigoEstabelecimento = DRConsulta("DsCodigoEstabelecimento") Else Me.DsCodigoEstabelecimento = String.Empty
                If Not DRConsulta("DsUsoAdministradoraCartao") Is DBNull.Value Then Me.DsUsoAdministradoraCartao = DRConsulta("DsUsoAdministradoraCartao") Else Me.DsUsoAdministradoraCartao = String.Empty
                If Not DRConsulta("DtEmissao") Is DBNull.Value Then Me.DtEmissao = DRConsulta("DtEmissao") Else Me.DtEmissao = Nothing
                ' Column values reach the Integer properties through implicit conversion. A value
                ' outside the Integer range raises OverflowException, and the Finally block still
                ' closes the reader.
                If Not DRConsulta("IdAdministradoraCartao") Is DBNull.Value Then Me.IdAdministradoraCartao = DRConsulta("IdAdministradoraCartao") Else Me.IdAdministradoraCartao = Nothing
                If Not DRConsulta("IdArquivoEDI") Is DBNull.Value Then Me.IdArquivoEDI = DRConsulta("IdArquivoEDI") Else Me.IdArquivoEDI = Nothing
                If Not DRConsulta("NmEmpresa") Is DBNull.Value Then Me.NmEmpresa = DRConsulta("NmEmpresa") Else Me.NmEmpresa = String.Empty
                If Not DRConsulta("NoEstabelecimento") Is DBNull.Value Then Me.NoEstabelecimento = DRConsulta("NoEstabelecimento") Else Me.NoEstabelecimento = Nothing
                If Not DRConsulta("NoSequenciaArquivo") Is DBNull.Value Then Me.NoSequenciaArquivo = DRConsulta("NoSequenciaArquivo") Else Me.NoSequenciaArquivo = Nothing
                If Not DRConsulta("NoTipoArquivoEDI") Is DBNull.Value Then Me.NoTipoArquivoEDI = DRConsulta("NoTipoArquivoEDI") Else Me.NoTipoArquivoEDI = Nothing
                If Not DRConsulta("NoTipoMovimento") Is DBNull.Value Then Me.NoTipoMovimento = DRConsulta("NoTipoMovimento") Else Me.NoTipoMovimento = Nothing
                If Not DRConsulta("QtComprovanteVendaAcatado") Is DBNull.Value Then Me.QtComprovanteVendaAcatado = DRConsulta("QtComprovanteVendaAcatado") Else Me.QtComprovanteVendaAcatado = Nothing
                If Not DRConsulta("QtComprovanteVendaRejeitado") Is DBNull.Value Then Me.QtComprovanteVendaRejeitado = DRConsulta("QtComprovanteVendaRejeitado") Else Me.QtComprovanteVendaRejeitado = Nothing
                If Not DRConsulta("QtRegistros") Is DBNull.Value Then Me.QtRegistros = DRConsulta("QtRegistros") Else Me.QtRegistros = Nothing
                If Not DRConsulta("VlTotalBruto") Is DBNull.Value Then Me.VlTotalBruto = DRConsulta("VlTotalBruto") Else Me.VlTotalBruto = Nothing
                If Not DRConsulta("VlTotalDesconto") Is DBNull.Value Then Me.VlTotalDesconto = DRConsulta("VlTotalDesconto") Else Me.VlTotalDesconto = Nothing
                If Not DRConsulta("VlTotalGorjeta") Is DBNull.Value Then Me.VlTotalGorjeta = DRConsulta("VlTotalGorjeta") Else Me.VlTotalGorjeta = Nothing
                If Not DRConsulta("VlTotalLiquido") Is DBNull.Value Then Me.VlTotalLiquido = DRConsulta("VlTotalLiquido") Else Me.VlTotalLiquido = Nothing
                If Not DRConsulta("VlTotalParceladoSemJuros") Is DBNull.Value Then Me.VlTotalParceladoSemJuros = DRConsulta("VlTotalParceladoSemJuros") Else Me.VlTotalParceladoSemJuros = Nothing
                If Not DRConsulta("VlTotalRejeitado") Is DBNull.Value Then Me.VlTotalRejeitado = DRConsulta("VlTotalRejeitado") Else Me.VlTotalRejeitado = Nothing
                If Not DRConsulta("VlTotalRotativo") Is DBNull.Value Then Me.VlTotalRotativo = DRConsulta("VlTotalRotativo") Else Me.VlTotalRotativo = Nothing
                ' The column is read as No_CheckSum, with an underscore, unlike the property name.
                If Not DRConsulta("No_CheckSum") Is DBNull.Value Then Me.NoCheckSum = DRConsulta("No_CheckSum") Else Me.NoCheckSum = Nothing
            End If

            ' Every setter above sets _icFoiAtualizado to True when its value differs, so a load
            ' would otherwise leave the object marked as changed. Resetting it here makes
            ' FoiAtualizado report only edits made after the load. The reset also runs when no row
            ' was found.
            Me._icFoiAtualizado = False
        Catch erro As Exception
            Throw erro
        Finally
            ' DRConsulta stays Nothing when the data layer call itself throws, hence the check
            ' before Close.
            If Not DRConsulta Is Nothing Then
                DRConsulta.Close()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Método que realiza a persistência do objeto na base de dados, decidindo entre inclusão ou alteração baseado na existência do objeto no banco de dados.
    ''' Impactando: 
    ''' 1) Chamada de inclusão ou alteração.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _salvar()
        Try
            ' An explicit edit kind decides without touching the database. Any other value,
            ' Exclusao included, falls through to the existence check, so this method never
            ' deletes. Deletion goes through _excluir only.
            If Me.NoEdicaoObjeto = TipoEdicao.Inclusao Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alteracao Then
                Me._alterar()
            Else
                Dim DALObjeto As IArquivoEDIDAL = FabricaDeDados.FabricarArquivoEDIDAL()
                If DALObjeto._existe(Me.BDados) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch erro As Exception
            Throw erro
        End Try
    End Sub

    ''' <summary>
    ''' Método que realiza a inserção do objeto ArquivoEDI na base de dados.
    ''' </summary>
    ''' <returns>Um flag de status.</returns>
    ''' <remarks></remarks>
    Friend Function _incluir() As Integer
        Try
            Dim DALObjeto As IArquivoEDIDAL = FabricaDeDados.FabricarArquivoEDIDAL()
            If Me.IdArquivoEDI = 0 Then Me.IdArquivoEDI = Me._consultarIdentificadorArquivoEDI(DALObjeto)

            ' Validation comes before the insert, so a failing rule leaves the database untouched.
            Me._validar()

            DALObjeto._incluir(Me.BDados, Me)


        Catch erro As Exception
            Throw erro
        End Try
        Return Me.IdArquivoEDI
    End Function
    ''' <summary>
    ''' Método que identifica se alguma alteração foi realizado no objeto na base de dados e em caso afirmitivo procede com a alteração.
    ''' Impactando: 
    ''' 1) Alteração dos dados do objeto no banco de dados.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function _alterar()
        Try

            ' Validation runs before the comparison query, so any rule in _validar applies to
            ' every update attempt, whether or not the row changed.
            Me._validar()

            Dim DALObjeto As IArquivoEDIDAL = FabricaDeDados.FabricarArquivoEDIDAL()

            If Me._registroFoiAlterado Then

                DALObjeto._alterar(Me.BDados, Me)

            End If
        Catch erro As Exception
            Throw erro
        End Try
    End Function

    ''' <summary>
    ''' Método que realiza a exclusão da ArquivoEDI na base de dados.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub _excluir()
        Try

            Dim DALObjeto As IArquivoEDIDAL = FabricaDeDados.FabricarArquivoEDIDAL()

            ' The data layer receives only BDados here, as it does in _existe and _consultar; no
            ' field of this object is passed.
            DALObjeto._excluir(Me.BDados)
        Catch erro As Exception
            Throw erro
        End Try
    End Sub


    ''' <summary>
    ''' Método que identifica se o objeto sofreu alguma mudança na base de dados.
    ''' </summary>
    ''' <returns>Um valor booleano.</returns>
    ''' <remarks></remarks>
    Friend Function _registroFoiAlterado() As Boolean

        ' The stored row is read into a clone, not into Me, so this object's pending values are
        ' not overwritten. This costs one extra query on every save that goes through _alterar.
        Dim ArquivoEDIBOAuxiliar As ArquivoEDIBO = Me._clonarObjeto()

        ArquivoEDIBOAuxiliar._consultar()

        Return Not Me._objetoEIgual(ArquivoEDIBOAuxiliar)

    End Function

    ''' <summary>
    ''' Método que clona o objeto para posterior comparação para verificar se o objeto sofreu alguma mudança.
    ''' </summary>
    ''' <returns>Um objeto BO.</returns>
    ''' <remarks></remarks>
    Friend Function _clonarObjeto() As ArquivoEDIBO
        ' The clone receives this object's BDados, so it reads from the same database. NoCheckSum
        ' is not copied.
        Dim ArquivoEDIBOAuxiliar As New ArquivoEDIBO(Me.BDados)
        With ArquivoEDIBOAuxiliar
            .DsCodigoEstabelecimento = Me.DsCodigoEstabelecimento
            .DsUsoAdministradoraCartao = Me.DsUsoAdministradoraCartao
            .DtEmissao = Me.DtEmissao
            .IdAdministradoraCartao = Me.IdAdministradoraCartao
            .IdArquivoEDI = Me.IdArquivoEDI
            .NmEmpresa = Me.NmEmpresa
            .NoEstabelecimento = Me.NoEstabelecimento
            .NoSequenciaArquivo = Me.NoSequenciaArquivo
            .NoTipoArquivoEDI = Me.NoTipoArquivoEDI
            .NoTipoMovimento = Me.NoTipoMovimento
            .QtComprovanteVendaAcatado = Me.QtComprovanteVendaAcatado
            .QtComprovanteVendaRejeitado = Me.QtComprovanteVendaRejeitado
            .QtRegistros = Me.QtRegistros
            .VlTotalBruto = Me.VlTotalBruto
            .VlTotalDesconto = Me.VlTotalDesconto
            .VlTotalGorjeta = Me.VlTotalGorjeta
            .VlTotalLiquido = Me.VlTotalLiquido
            .VlTotalParceladoSemJuros = Me.VlTotalParceladoSemJuros
            .VlTotalRejeitado = Me.VlTotalRejeitado
            .VlTotalRotativo = Me.VlTotalRotativo
        End With
        Return ArquivoEDIBOAuxiliar
    End Function


    ''' <summary>
    ''' Método que verifica se o objeto passado possui todos os valores iguais ao atual objeto.
    ''' </summary>
    ''' <returns>Um valor booleano.</returns>
    ''' <remarks></remarks>
    Friend Function _objetoEIgual(ByVal ArquivoEDIBO As ArquivoEDIBO) As Boolean
        ' Only the twenty fields listed are compared. A field left out here, such as NoCheckSum,
        ' NoAquivoEDI, NmArquivo or HrInicioImportacao, never causes an update on its own. A new
        ' field has to be added both here and in _clonarObjeto.
        With ArquivoEDIBO


            ' The same VB rule applies here: Nothing and String.Empty compare equal. Decimal
            ' equality ignores scale, so 10.5 and 10.50 count as the same value.
            If Not .DsCodigoEstabelecimento = Me.DsCodigoEstabelecimento Then Return False
            If Not .DsUsoAdministradoraCartao = Me.DsUsoAdministradoraCartao Then Return False
            If Not .DtEmissao = Me.DtEmissao Then Return False
            If Not .IdAdministradoraCartao = Me.IdAdministradoraCartao Then Return False
            If Not .IdArquivoEDI = Me.IdArquivoEDI Then Return False
            If Not .NmEmpresa = Me.NmEmpresa Then Return False
            If Not .NoEstabelecimento = Me.NoEstabelecimento Then Return False
            If Not .NoSequenciaArquivo = Me.NoSequenciaArquivo Then Return False
            If Not .NoTipoArquivoEDI = Me.NoTipoArquivoEDI Then Return False
            If Not .NoTipoMovimento = Me.NoTipoMovimento Then Return False
            If Not .QtComprovanteVendaAcatado = Me.QtComprovanteVendaAcatado Then Return False
            If Not .QtComprovanteVendaRejeitado = Me.QtComprovanteVendaRejeitado Then Return False
            If Not .QtRegistros = Me.QtRegistros Then Return False
            If Not .VlTotalBruto = Me.VlTotalBruto Then Return False
            If Not .VlTotalDesconto = Me.VlTotalDesconto Then Return False
            If Not .VlTotalGorjeta = Me.VlTotalGorjeta Then Return False
            If Not .VlTotalLiquido = Me.VlTotalLiquido Then Return False
            If Not .VlTotalParceladoSemJuros = Me.VlTotalParceladoSemJuros Then Return False
            If Not .VlTotalRejeitado = Me.VlTotalRejeitado Then Return False
            If Not .VlTotalRotativo = Me.VlTotalRotativo Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' Faz a verificação no BO se o objeto ja existe no Banco, caso positivo retorna o nome do identificador do mesmo.
    ''' </summary>
    ''' <param name="dal">DAL usado na consulta.</param>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Private Function _consultarIdentificadorArquivoEDI(ByRef dal As IArquivoEDIDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

#End Region

#Region "Propriedades de Navegação"

#End Region


    ''' <summary>
    ''' Atributo privado que armazena o valor do identificador chave do objeto.
    ''' </summary>
    ''' <remarks></remarks>
    Private _noAquivoEDI As Integer
    ''' <summary>
    ''' Propriedade pública que armazena o valor do identificador chave do objeto, possui a regra de setar o flag FoiAtualizado para True caso o valor do atributo seja distinto do informado.
    ''' </summary>
    ''' <value>Um valor inteiro.</value>
    ''' <returns>Um valor inteiro.</returns>
    ''' <remarks></remarks>
    Public Property NoAquivoEDI As Integer
        Get
            Return Me._noAquivoEDI
        End Get
        Set(value As Integer)
            ' Same change rule as the other setters. NoAquivoEDI is not loaded by _consultar,
            ' copied by _clonarObjeto or compared by _objetoEIgual.
            If Not Me._noAquivoEDI = value Then
                Me._noAquivoEDI = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Propriedade pública que armazena uma lista das críticas existentes no arquivo.
    ''' </summary>
    ''' <value>Uma lista.</value>
    ''' <returns>Uma lista.</returns>
    ''' <remarks></remarks>
    Public Property ListCriticas As List(Of CriticaArquivoEDIBO)

    ''' <summary>
    ''' Método privado que realiza a validação dos campos para os campos de preenchimento obrigatório
    ''' Impactando: 
    ''' 1) Aciona um exceção do banco de dados caso alguma inconsistência seja encontrada.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub _validar()
        ' Both _incluir and _alterar call this before any write. The exception thrown below
        ' carries listErros and puts IdArquivoEDI in its message.
        Dim listErros As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False

        If icErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdArquivoEDI.ToString), Nothing, listErros)
        End If
    End Sub

    ''' <summary>
    ''' Plain holder for one validation problem row. Its setters do not touch the parent's change
    ''' flag.
    ''' </summary>
    Public Class CriticaArquivoEDIBO

        Private _vlIndexCritica As Integer
        Public Property VlIndexCritica As Integer
            Get
                Return _vlIndexCritica
            End Get
            Set(value As Integer)
                _vlIndexCritica = value
            End Set
        End Property

        Private _dsCritica As String
        Public Property DsCritica As String
            Get
                Return _dsCritica
            End Get
            Set(value As String)
                _dsCritica = value
            End Set
        End Property

        Private _nmCliente As String
        Public Property NmCliente As String
            Get
                Return _nmCliente
            End Get
            Set(value As String)
                _nmCliente = value
            End Set
        End Property

    End Class

    Friend Function _ValidarCriticas(ByVal ArquivoEDIBO As ArquivoEDIBO) As List(Of CriticaArquivoEDIBO)
        Dim DALObjeto As IArquivoEDIDAL = FabricaDeDados.FabricarArquivoEDIDAL()
        Dim DRConsulta As DbDataReader = Nothing

        ' This local list shadows the ListCriticas property, which is left as it is; callers get
        ' the results only through the return value. A query with no rows yields an empty list,
        ' not Nothing.
        Dim ListCriticas As New List(Of CriticaArquivoEDIBO)

        Try
            ' The object passed in, not Me, goes to the data layer; Me supplies only the database.
            DRConsulta = DALObjeto._ValidarCriticas(Me.BDados, ArquivoEDIBO)

            If DRConsulta.HasRows() Then
                While DRConsulta.Read()
                    Dim Classe As New CriticaArquivoEDIBO
                    ' Columns are read by position: 0 the index, 1 the description, 2 the client
                    ' name. The query must keep this order, and a null in any of them fails the
                    ' implicit conversion.
                    Classe.VlIndexCritica = DRConsulta(0)  'integer
                    Classe.DsCritica = DRConsulta(1)
                    Classe.NmCliente = DRConsulta(2)
                    ListCriticas.Add(Classe)
                End While
            End If

            Return ListCriticas

        Catch erro As Exception
            Throw erro
        Finally
            If Not DRConsulta Is Nothing Then
                DRConsulta.Close()
            End If
        End Try
    End Function

    Friend Sub _GerarComprovantesGeradosDeVendas(ByVal ArquivoEDIBO As ArquivoEDIBO)
        Dim DALObjeto As IArquivoEDIDAL = FabricaDeDados.FabricarArquivoEDIDAL()

        Try
            ' As in _ValidarCriticas, Me supplies only the database and the argument is what the
            ' data layer receives.
            DALObjeto._gerarComprovantesGeradosDeVendas(Me.BDados, ArquivoEDIBO)

        Catch erro As Exception
            Throw erro
        End Try
    End Sub

End Class
