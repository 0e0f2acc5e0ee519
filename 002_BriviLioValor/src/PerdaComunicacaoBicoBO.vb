Option Strict Off
Imports System
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.OO.Exception
Imports BriviLio.Valor.DAL.DAO

''' <summary>
''' Objeto de negócio PerdaComunicacaoBico
''' </summary>
Public Class PerdaComunicacaoBicoBO

    '---------------------------------------------------------------------------------------
    ' Propriedades de instância
    '---------------------------------------------------------------------------------------

#Region "Propriedades de instância"

    Private _cdBico As Byte
    Private _cdPerdaComunicacaoBico As Integer
    Private _cdPessoaUsuaria As Integer
    Private _dtInicioPerda As DateTime
    Private _dtRetornoComunicacao As DateTime
    Private _icSincronizado As Boolean
    Private _noAndamentoImpressao As Integer
    Private _noAndamentoRegistro As Integer
    Private _noCooRelAlertaComunicacao As Integer
    Private _noCooRelPerdaComunicacao As Integer
    Private _noCooRelRetornoComunicacao As Integer
    Private _noEncerrantePerda As Double
    Private _noEncerranteRetono As Double
    Private _noImpressoraRelAlertaComunicacao As Byte
    Private _noImpressoraRelPerdaComunicacao As Byte
    Private _noImpressoraRelRetornoComunicacao As Byte
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Enumerador.TipoEdicao

    Dim _icSincronizando As Boolean
    ''' <summary>
    ''' Nothing converts to False for a Boolean. The setters set it True on a real change, and only
    ''' _consultar clears it.
    ''' </summary>
    Dim _icFoiAtualizado As Boolean = Nothing

#End Region

    '---------------------------------------------------------------------------------------
    ' Propriedades públicas
    '---------------------------------------------------------------------------------------

#Region "Propriedades públicas"

    ''' <summary>
    ''' Código do bico - Chave Primária
    ''' </summary>
    ''' <value>Criar valor na propriedade CdBico de PerdaComunicacaoBico</value>
    ''' <returns>Obtém valor da propriedade CdBico de PerdaComunicacaoBico</returns>
    Public Property CdBico As Byte
        Get
            Return _cdBico
        End Get
        Set(value As Byte)
            ' Assigning the value already held does not raise the change flag. Every setter
            ' follows this pattern except NoCheckSum, NoEdicaoObjeto and IcSincronizando.
            If _cdBico <> value Then
                _cdBico = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Código de identificação da perda 
    ''' </summary>
    ''' <value>Criar valor na propriedade CdPerdaComunicacaoBico de PerdaComunicacaoBico</value>
    ''' <returns>Obtém valor da propriedade CdPerdaComunicacaoBico de PerdaComunicacaoBico</returns>
    Public Property CdPerdaComunicacaoBico As Integer
        Get
            Return _cdPerdaComunicacaoBico
        End Get
        Set(value As Integer)
            If _cdPerdaComunicacaoBico <> value Then
                _cdPerdaComunicacaoBico = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Código da pessoa usuária que realizou o registro da perda de comunicação. 
    ''' </summary>
    ''' <value>Criar valor na propriedade CdPessoaUsuaria de PerdaComunicacaoBico</value>
    ''' <returns>Obtém valor da propriedade CdPessoaUsuaria de PerdaComunicacaoBico</returns>
    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Data e hora do início da perda de comunicação 
    ''' </summary>
    ''' <value>Criar valor na propriedade DtInicioPerda de PerdaComunicacaoBico</value>
    ''' <returns>Obtém valor da propriedade DtInicioPerda de PerdaComunicacaoBico</returns>
    Public Property DtInicioPerda As DateTime
        Get
            Return _dtInicioPerda
        End Get
        Set(value As DateTime)
            If _dtInicioPerda <> value Then
                _dtInicioPerda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Data e hora da ocorrência de retorno de comunicação 
    ''' </summary>
    ''' <value>Criar valor na propriedade DtRetornoComunicacao de PerdaComunicacaoBico</value>
    ''' <returns>Obtém valor da propriedade DtRetornoComunicacao de PerdaComunicacaoBico</returns>
    Public Property DtRetornoComunicacao As DateTime
        Get
            Return _dtRetornoComunicacao
        End Get
        Set(value As DateTime)
            If _dtRetornoComunicacao <> value Then
                _dtRetornoComunicacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Marcar se a perda de comunicação foi sincronizada com o servidor em caso dos dispositivos ficarem em modo offline 
    ''' </summary>
    ''' <value>Criar valor na propriedade IcSincronizado de PerdaComunicacaoBico</value>
    ''' <returns>Obtém valor da propriedade IcSincronizado de PerdaComunicacaoBico</returns>
    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Número do andamento da operação de impressão &lt;br /&gt;
    ''' 0 - Não Iniciado&lt;br /&gt;
    ''' 1 - Em Andamento&lt;br /&gt;
    ''' 2 - Executado&lt;br /&gt;
    ''' 3 - Executado com Erro
    ''' </summary>
    ''' <value>Criar valor na propriedade NoAndamentoImpressao de PerdaComunicacaoBico</value>
    ''' <returns>Obtém valor da propriedade NoAndamentoImpressao de PerdaComunicacaoBico</returns>
    Public Property NoAndamentoImpressao As Integer
        Get
            Return _noAndamentoImpressao
        End Get
        Set(value As Integer)
            If _noAndamentoImpressao <> value Then
                _noAndamentoImpressao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Número do andamento da operação de registro&lt;br /&gt;
    ''' 0 - Não Iniciado&lt;br /&gt;
    ''' 1 - Em Andamento&lt;br /&gt;
    ''' 2 - Executado&lt;br /&gt;
    ''' 3 - Executado com Erro
    ''' </summary>
    ''' <value>Criar valor na propriedade NoAndamentoRegistro de PerdaComunicacaoBico</value>
    ''' <returns>Obtém valor da propriedade NoAndamentoRegistro de PerdaComunicacaoBico</returns>
    Public Property NoAndamentoRegistro As Integer
        Get
            Return _noAndamentoRegistro
        End Get
        Set(value As Integer)
            If _noAndamentoRegistro <> value Then
                _noAndamentoRegistro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Número do COO do cupom emitido com o relatório de Alerta de Perda de Comunicação do sistema&lt;br /&gt;
    ''' Campo somente usado quando Errando = 4 - Alerta Emitido, funcionalidade não implantada na versão 7.3.2
    ''' </summary>
    ''' <value>Criar valor na propriedade NoCooRelAlertaComunicacao de PerdaComunicacaoBico</value>
    ''' <returns>Obtém valor da propriedade NoCooRelAlertaComunicacao de PerdaComunicacaoBico</returns>
    Public Property NoCooRelAlertaComunicacao As Integer
        Get
            Return _noCooRelAlertaComunicacao
        End Get
        Set(value As Integer)
            If _noCooRelAlertaComunicacao <> value Then
                _noCooRelAlertaComunicacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Número do COO do cupom emitido com o relatório de Perda de Comunicação com o servidor 
    ''' </summary>
    ''' <value>Criar valor na propriedade NoCooRelPerdaComunicacao de PerdaComunicacaoBico</value>
    ''' <returns>Obtém valor da propriedade NoCooRelPerdaComunicacao de PerdaComunicacaoBico</returns>
    Public Property NoCooRelPerdaComunicacao As Integer
        Get
            Return _noCooRelPerdaComunicacao
        End Get
        Set(value As Integer)
            If _noCooRelPerdaComunicacao <> value Then
                _noCooRelPerdaComunicacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Número do COO do cupom emitido com o relatório de Perda de Comunicação com o servidor 
    ''' </summary>
    ''' <value>Criar valor na propriedade NoCooRelRetornoComunicacao de PerdaComunicacaoBico</value>
    ''' <returns>Obtém valor da propriedade NoCooRelRetornoComunicacao de PerdaComunicacaoBico</returns>
    Public Property NoCooRelRetornoComunicacao As Integer
        Get
            Return _noCooRelRetornoComunicacao
        End Get
        Set(value As Integer)
            If _noCooRelRetornoComunicacao <> value Then
                _noCooRelRetornoComunicacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Valor do encerrante no início da perda de comunicação 
    ''' </summary>
    ''' <value>Criar valor na propriedade NoEncerrantePerda de PerdaComunicacaoBico</value>
    ''' <returns>Obtém valor da propriedade NoEncerrantePerda de PerdaComunicacaoBico</returns>
    Public Property NoEncerrantePerda As Double
        Get
            Return _noEncerrantePerda
        End Get
        Set(value As Double)
            If _noEncerrantePerda <> value Then
                _noEncerrantePerda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Valor do encerrante no início da perda de comunicação 
    ''' </summary>
    ''' <value>Criar valor na propriedade NoEncerranteRetono de PerdaComunicacaoBico</value>
    ''' <returns>Obtém valor da propriedade NoEncerranteRetono de PerdaComunicacaoBico</returns>
    Public Property NoEncerranteRetono As Double
        Get
            Return _noEncerranteRetono
        End Get
        Set(value As Double)
            If _noEncerranteRetono <> value Then
                _noEncerranteRetono = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Número da impressora que emitiu o relatório de início da perda de comunicação com o servidor&lt;br /&gt;
    ''' Campo não utilizado nesta versão. 
    ''' </summary>
    ''' <value>Criar valor na propriedade NoImpressoraRelAlertaComunicacao de PerdaComunicacaoBico</value>
    ''' <returns>Obtém valor da propriedade NoImpressoraRelAlertaComunicacao de PerdaComunicacaoBico</returns>
    Public Property NoImpressoraRelAlertaComunicacao As Byte
        Get
            Return _noImpressoraRelAlertaComunicacao
        End Get
        Set(value As Byte)
            If _noImpressoraRelAlertaComunicacao <> value Then
                _noImpressoraRelAlertaComunicacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Número da impressora que emitiu o relatório de início da perda de comunicação com o servidor 
    ''' </summary>
    ''' <value>Criar valor na propriedade NoImpressoraRelPerdaComunicacao de PerdaComunicacaoBico</value>
    ''' <returns>Obtém valor da propriedade NoImpressoraRelPerdaComunicacao de PerdaComunicacaoBico</returns>
    Public Property NoImpressoraRelPerdaComunicacao As Byte
        Get
            Return _noImpressoraRelPerdaComunicacao
        End Get
        Set(value As Byte)
            If _noImpressoraRelPerdaComunicacao <> value Then
                _noImpressoraRelPerdaComunicacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Número da impressora que emitiu o relatório de retorno de comunicação &lt;br /&gt;
    ''' Campo não utilizado nesta versão. 
    ''' </summary>
    ''' <value>Criar valor na propriedade NoImpressoraRelRetornoComunicacao de PerdaComunicacaoBico</value>
    ''' <returns>Obtém valor da propriedade NoImpressoraRelRetornoComunicacao de PerdaComunicacaoBico</returns>
    Public Property NoImpressoraRelRetornoComunicacao As Byte
        Get
            Return _noImpressoraRelRetornoComunicacao
        End Get
        Set(value As Byte)
            If _noImpressoraRelRetornoComunicacao <> value Then
                _noImpressoraRelRetornoComunicacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Valor que é empregado no controle transacional 
    ''' </summary>
    ''' <value>Criar valor na propriedade NoCheckSum de PerdaComunicacaoBico</value>
    ''' <returns>Obtém valor da propriedade NoCheckSum de PerdaComunicacaoBico</returns>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            ' No change flag is raised here, so setting the checksum alone never makes
            ' FoiAtualizado True.
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Número de identificação do tipo de operação de persistência&lt;br /&gt;
    ''' 1 - Incluir&lt;br /&gt;
    ''' 2 - Alterar
    ''' </summary>
    ''' <value>Criar valor na propriedade NoEdicaoObjeto de PerdaComunicacaoBico</value>
    ''' <returns>Obtém valor da propriedade NoEdicaoObjeto de PerdaComunicacaoBico</returns>
    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' Colocar o objeto do negócio como sincronizando.
    ''' </summary>
    ''' <value>Criar valor na propriedade IcSincronizando de PerdaComunicacaoBico</value>
    ''' <returns>Obtém valor da propriedade IcSincronizando de PerdaComunicacaoBico</returns>
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Dim _BDados As BancoDeDados
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

    '---------------------------------------------------------------------------------------
    ' Construtores
    '---------------------------------------------------------------------------------------

#Region "Construtores"

    Dim _idConexaoCarregada As Integer

    ''' <summary>
    ''' Only code in this assembly can create the object. BDados is kept for all later loads and
    ''' saves.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

    '---------------------------------------------------------------------------------------
    ' Métodos/Funções de instância
    '---------------------------------------------------------------------------------------

#Region "Métodos/Funções de instância"

    ''' <summary>
    ''' Assigns the fields directly, bypassing the setters, so FoiAtualizado keeps its previous
    ''' value. NoEdicaoObjeto, IcSincronizando and BDados are also left unchanged. Dates reset to
    ''' DateTime.MinValue.
    ''' </summary>
    Public Sub Limpar()
        _cdBico = 0
        _cdPerdaComunicacaoBico = 0
        _cdPessoaUsuaria = 0
        _dtInicioPerda = System.DateTime.MinValue
        _dtRetornoComunicacao = System.DateTime.MinValue
        _icSincronizado = False
        _noAndamentoImpressao = 0
        _noAndamentoRegistro = 0
        _noCooRelAlertaComunicacao = 0
        _noCooRelPerdaComunicacao = 0
        _noCooRelRetornoComunicacao = 0
        _noEncerrantePerda = 0
        _noEncerranteRetono = 0
        _noImpressoraRelAlertaComunicacao = 0
        _noImpressoraRelPerdaComunicacao = 0
        _noImpressoraRelRetornoComunicacao = 0
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' True once any tracked setter has changed a value since creation or since the last
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the database context used by later loads, saves and deletes of this object.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

    '---------------------------------------------------------------------------------------
    ' Métodos/Funções protegidos (Visíveis somente no assembly)
    '---------------------------------------------------------------------------------------

#Region "Métodos/Funções protegidos (Visíveis somente no assembly)"

    ''' <summary>
    ''' Consultar um registro da PerdaComunicacaoBico que contenha a chave primária 
    ''' informada.
    ''' </summary> 
    Friend Sub _consultar()

        ' The key is the three fields CdBico, CdPerdaComunicacaoBico and CdPessoaUsuaria. A 0 in
        ' any of them throws before the database is touched.
        If Not (CdBico <> 0 AndAlso CdPerdaComunicacaoBico <> 0) OrElse CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da PerdaComunicacaoBico, não foi informado o código para pesquisa")
        End If

        Dim dal As IPerdaComunicacaoBicoDAL = FabricaDeDados.FabricarPerdaComunicacaoBicoDAL()
        Dim objDataReader As System.Data.Common.DbDataReader = Nothing

        Try
            objDataReader = dal._consultar(BDados, CdBico, CdPerdaComunicacaoBico, CdPessoaUsuaria)
            ' With no matching row, the object keeps every value it had before the call, keys
            ' included.
            If (objDataReader.Read()) Then

                If Not (objDataReader.Item("Cd_Bico") Is System.DBNull.Value) Then
                    ' CdBico is a Byte, so a stored value outside 0 to 255 makes CType throw an
                    ' OverflowException.
                    CdBico = CType(objDataReader.Item("Cd_Bico"), Byte)
                Else
                    CdBico = 0
                End If
                If Not (objDataReader.Item("Cd_PerdaComunicacaoBico") Is System.DBNull.Value) Then
                    CdPerdaComunicacaoBico = CType(objDataReader.Item("Cd_PerdaComunicacaoBico"), Integer)
                Else
                    CdPerdaComunicacaoBico = 0
                End If
                If Not (objDataReader.Item("Cd_PessoaUsuaria") Is System.DBNull.Value) Then
                    CdPessoaUsuaria = CType(objDataReader.Item("Cd_PessoaUsuaria"), Integer)
                Else
                    CdPessoaUsuaria = 0
                End If
                If Not (objDataReader.Item("Dt_InicioPerda") Is System.DBNull.Value) Then
                    DtInicioPerda = CType(objDataReader.Item("Dt_InicioPerda"), DateTime)
                Else
                    ' Nothing gives DateTime.MinValue, the same value Limpar uses, so a null date
                    ' and a cleared date cannot be told apart.
                    DtInicioPerda = Nothing
                End If
                If Not (objDataReader.Item("Dt_RetornoComunicacao") Is System.DBNull.Value) Then
                    DtRetornoComunicacao = CType(objDataReader.Item("Dt_RetornoComunicacao"), DateTime)
                Else
                    DtRetornoComunicacao = Nothing
                End If
                If Not (objDataReader.Item("Ic_Sincronizado") Is System.DBNull.Value) Then
                    IcSincronizado = CType(objDataReader.Item("Ic_Sincronizado"), Boolean)
                Else
                    IcSincronizado = False
                End If
                If Not (objDataReader.Item("No_AndamentoImpressao") Is System.DBNull.Value) Then
                    NoAndamentoImpressao = CType(objDataReader.Item("No_AndamentoImpressao"), Integer)
                Else
                    NoAndamentoImpressao = 0
                End If
                If Not (objDataReader.Item("No_AndamentoRegistro") Is System.DBNull.Value) Then
                    NoAndamentoRegistro = CType(objDataReader.Item("No_AndamentoRegistro"), Integer)
                Else
                    NoAndamentoRegistro = 0
                End If
                If Not (objDataReader.Item("No_CooRelAlertaComunicacao") Is System.DBNull.Value) Then
                    NoCooRelAlertaComunicacao = CType(objDataReader.Item("No_CooRelAlertaComunicacao"), Integer)
                Else
                    NoCooRelAlertaComunicacao = 0
                End If
                If Not (objDataReader.Item("No_CooRelPerdaComunicacao") Is System.DBNull.Value) Then
                    NoCooRelPerdaComunicacao = CType(objDataReader.Item("No_CooRelPerdaComunicacao"), Integer)
                Else
                    NoCooRelPerdaComunicacao = 0
                End If
                If Not (objDataReader.Item("No_CooRelRetornoComunicacao") Is System.DBNull.Value) Then
                    NoCooRelRetornoComunicacao = CType(objDataReader.Item("No_CooRelRetornoComunicacao"), Integer)
                Else
                    NoCooRelRetornoComunicacao = 0
                End If
                If Not (objDataReader.Item("No_EncerrantePerda") Is System.DBNull.Value) Then
                    NoEncerrantePerda = CType(objDataReader.Item("No_EncerrantePerda"), Double)
                Else
                    NoEncerrantePerda = 0
                End If
                If Not (objDataReader.Item("No_EncerranteRetono") Is System.DBNull.Value) Then
                    NoEncerranteRetono = CType(objDataReader.Item("No_EncerranteRetono"), Double)
                Else
                    NoEncerranteRetono = 0
                End If
                If Not (objDataReader.Item("No_ImpressoraRelAlertaComunicacao") Is System.DBNull.Value) Then
                    NoImpressoraRelAlertaComunicacao = CType(objDataReader.Item("No_ImpressoraRelAlertaComunicacao"), Byte)
                Else
                    NoImpressoraRelAlertaComunicacao = 0
                End If
                If Not (objDataReader.Item("No_ImpressoraRelPerdaComunicacao") Is System.DBNull.Value) Then
                    NoImpressoraRelPerdaComunicacao = CType(objDataReader.Item("No_ImpressoraRelPerdaComunicacao"), Byte)
                Else
                    NoImpressoraRelPerdaComunicacao = 0
                End If
                If Not (objDataReader.Item("No_ImpressoraRelRetornoComunicacao") Is System.DBNull.Value) Then
                    NoImpressoraRelRetornoComunicacao = CType(objDataReader.Item("No_ImpressoraRelRetornoComunicacao"), Byte)
                Else
                    NoImpressoraRelRetornoComunicacao = 0
                End If
                ' Loaded so that _validar can later compare it with the checksum then stored.
                If Not (objDataReader.Item("No_CheckSum") Is System.DBNull.Value) Then
                    NoCheckSum = CType(objDataReader.Item("No_CheckSum"), Integer)
                Else
                    NoCheckSum = 0
                End If
            End If
            ' Loading goes through the setters, which raise the change flag. Clearing it here
            ' makes a freshly loaded object report FoiAtualizado = False. It is also cleared when
            ' no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closed in Finally so the reader is released whether loading succeeds or throws.
            If Not (objDataReader Is Nothing) Then objDataReader.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Persists this object as an insert or an update. Exceptions from either path reach the
    ''' caller.
    ''' </summary>
    Friend Sub _salvar()
        Try
            ' Incluir and Alterar are obeyed as given. For any other NoEdicaoObjeto value, the
            ' choice depends on whether the three-field key already exists.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                Dim dal As IPerdaComunicacaoBicoDAL = FabricaDeDados.FabricarPerdaComunicacaoBicoDAL()
                ' The existence check uses the same three-field key as the load and the delete.
                If dal._existe(BDados, Me.CdBico, Me.CdPerdaComunicacaoBico, Me.CdPessoaUsuaria) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Incluir um novo registro de PerdaComunicacaoBico com os dados do objeto do negócio.
    ''' </summary> 
    Friend Function _incluir() As Integer
        Try
            Dim dal As IPerdaComunicacaoBicoDAL = FabricaDeDados.FabricarPerdaComunicacaoBicoDAL()

            ' For an Integer, Nothing is 0, so both tests are the same. A new identifier is taken
            ' only when none is set, and before _validar, so the required check on
            ' CdPerdaComunicacaoBico passes.
            If CdPerdaComunicacaoBico = Nothing OrElse CdPerdaComunicacaoBico = 0 Then
                Me.CdPerdaComunicacaoBico = Me._consultarIdentificadorPerdaComunicacaoBico(dal)
            End If

            Me._validar()

            ' Once _validar returns, the row is written as is; no existence check is made here.
            dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Gravar um registro e/ou editar caso já exista o registro de
    ''' PerdaComunicacaoBico com os dados do objeto do negócio.
    ''' </summary> 
    Friend Function _alterar() As Object
        Try
            Me._validar()

            Dim dal As IPerdaComunicacaoBicoDAL = FabricaDeDados.FabricarPerdaComunicacaoBicoDAL()

            ' Writes only when at least one compared field differs from the stored row. Otherwise
            ' the database is not touched.
            If Me._registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Excluir um registro de PerdaComunicacaoBico que contenha 
    ''' a chave primária informada.
    ''' </summary> 
    Friend Sub _excluir()
        Try
            Dim dal As IPerdaComunicacaoBicoDAL = FabricaDeDados.FabricarPerdaComunicacaoBicoDAL()
            ' The delete uses the three-field key alone. NoCheckSum is not consulted here, so no
            ' stale-data check applies.
            dal._excluir(BDados, Me.CdBico, Me.CdPerdaComunicacaoBico, Me.CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Consulta se o registro já foi alterado.
    ''' <returns>True se o campo for alterado</returns>
    ''' </summary> 
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone copies the key and the current values, and _consultar then overwrites them
        ' with the stored row. If no row matches the key, the clone keeps the copied values,
        ' compares equal and this returns False, so _alterar writes nothing.
        Dim objLido As PerdaComunicacaoBicoBO = Me._clonarObjeto()
        objLido._consultar()
        Return Not (Me._objetoEIgual(objLido))
    End Function

    ''' <summary>
    ''' Cria um clone do objeto do negocio.
    ''' <returns>PerdaComunicacaoBico Objeto clonado do negócio</returns>
    ''' </summary> 
    Friend Function _clonarObjeto() As PerdaComunicacaoBicoBO
        With Me
            ' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied, and the clone shares
            ' this object's BDados.
            Dim obj As New PerdaComunicacaoBicoBO(BDados)

            obj.CdBico = .CdBico
            obj.CdPerdaComunicacaoBico = .CdPerdaComunicacaoBico
            obj.CdPessoaUsuaria = .CdPessoaUsuaria
            obj.DtInicioPerda = .DtInicioPerda
            obj.DtRetornoComunicacao = .DtRetornoComunicacao
            obj.IcSincronizado = .IcSincronizado
            obj.NoAndamentoImpressao = .NoAndamentoImpressao
            obj.NoAndamentoRegistro = .NoAndamentoRegistro
            obj.NoCooRelAlertaComunicacao = .NoCooRelAlertaComunicacao
            obj.NoCooRelPerdaComunicacao = .NoCooRelPerdaComunicacao
            obj.NoCooRelRetornoComunicacao = .NoCooRelRetornoComunicacao
            obj.NoEncerrantePerda = .NoEncerrantePerda
            obj.NoEncerranteRetono = .NoEncerranteRetono
            obj.NoImpressoraRelAlertaComunicacao = .NoImpressoraRelAlertaComunicacao
            obj.NoImpressoraRelPerdaComunicacao = .NoImpressoraRelPerdaComunicacao
            obj.NoImpressoraRelRetornoComunicacao = .NoImpressoraRelRetornoComunicacao

            Return obj
        End With
    End Function

    ''' <summary>
    ''' Verifica se o objeto do negocio e igual ao passado por parametro.
    ''' <param name="PerdaComunicacaoBicoBO">Objeto verificado com o objeto do negócio</param>
    ''' <returns>True se o objeto verificado e igual ao objeto do negocio</returns>
    ''' </summary> 
    Friend Function _objetoEIgual(ByVal PerdaComunicacaoBicoBO As PerdaComunicacaoBicoBO) As Boolean

        ' NoCheckSum is not compared, so a checksum difference alone does not count as a change.
        ' Doubles and DateTimes are compared exactly.
        With PerdaComunicacaoBicoBO
            If (.CdBico <> CdBico) Then Return False
            If (.CdPerdaComunicacaoBico <> CdPerdaComunicacaoBico) Then Return False
            If (.CdPessoaUsuaria <> CdPessoaUsuaria) Then Return False
            If (.DtInicioPerda <> DtInicioPerda) Then Return False
            If (.DtRetornoComunicacao <> DtRetornoComunicacao) Then Return False
            If (.IcSincronizado <> IcSincronizado) Then Return False
            If (.NoAndamentoImpressao <> NoAndamentoImpressao) Then Return False
            If (.NoAndamentoRegistro <> NoAndamentoRegistro) Then Return False
            If (.NoCooRelAlertaComunicacao <> NoCooRelAlertaComunicacao) Then Return False
            If (.NoCooRelPerdaComunicacao <> NoCooRelPerdaComunicacao) Then Return False
            If (.NoCooRelRetornoComunicacao <> NoCooRelRetornoComunicacao) Then Return False
            If (.NoEncerrantePerda <> NoEncerrantePerda) Then Return False
            If (.NoEncerranteRetono <> NoEncerranteRetono) Then Return False
            If (.NoImpressoraRelAlertaComunicacao <> NoImpressoraRelAlertaComunicacao) Then Return False
            If (.NoImpressoraRelPerdaComunicacao <> NoImpressoraRelPerdaComunicacao) Then Return False
            If (.NoImpressoraRelRetornoComunicacao <> NoImpressoraRelRetornoComunicacao) Then Return False
            Return True
        End With

    End Function

    ''' <summary>
    ''' Consultar o próximo identificador de um registro de PerdaComunicacaoBico para
    ''' permitir uma inclusão.
    ''' <param name="dal">DAL usado para consulta</param>
    ''' </summary> 
    Private Function _consultarIdentificadorPerdaComunicacaoBico(ByRef dal As IPerdaComunicacaoBicoDAL) As Integer
        ' The next identifier comes from the DAL, using this object's BDados.
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Verifica o preenchimento dos campos obrigatórios ou se a um conteúdo inválido.
    ''' </summary> 
    Private Sub _validar()
        Dim dal As IPerdaComunicacaoBicoDAL = FabricaDeDados.FabricarPerdaComunicacaoBicoDAL()
        Dim ocorrencias As New List(Of ExceptionValidacaoVO)
        Dim houveErroValidacao = False

        ' While IcSincronizando is True, none of the rules below are applied: neither the checksum
        ' check nor the required-key checks.
        If IcSincronizando Then Return

        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then

            ' Stale-data guard, applied only when NoEdicaoObjeto is Alterar. The NoCheckSum held
            ' since the last load must match the one now stored for the same three-field key. When
            ' _salvar reaches _alterar through its existence check, NoEdicaoObjeto is not Alterar
            ' and this check is not made.
            If dal._obterNoCheckSum(Me.BDados, Me.CdBico, Me.CdPerdaComunicacaoBico, Me.CdPessoaUsuaria) <> NoCheckSum Then
                ocorrencias.Add(New ExceptionValidacaoVO("CdPerdaComunicacaoBico", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                houveErroValidacao = True
            End If
        End If

        If Me.CdPessoaUsuaria = 0 Then
            ocorrencias.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            houveErroValidacao = True
        End If
        If Me.CdPerdaComunicacaoBico = 0 Then
            ocorrencias.Add(New ExceptionValidacaoVO("CdPerdaComunicacaoBico", "Obrigatório"))
            houveErroValidacao = True
        End If
        If Me.CdBico = 0 Then
            ocorrencias.Add(New ExceptionValidacaoVO("CdBico", "Obrigatório"))
            houveErroValidacao = True
        End If

        ' Every failure is added to ocorrencias, but the message names only the first missing key,
        ' in the order CdPessoaUsuaria, CdPerdaComunicacaoBico, CdBico. Example: with
        ' CdPessoaUsuaria = 5 and both other keys 0, ocorrencias holds two entries and the message
        ' names CdPerdaComunicacaoBico.
        If houveErroValidacao Then
            If Me.CdPessoaUsuaria = 0 Then
                Throw New ErroValidacaoException(String.Format("Erro na validação da PerdaComunicacaoBico o campo CdPessoaUsuaria {0}", Me.CdPessoaUsuaria.ToString & " é óbrigatorio "), Nothing, ocorrencias)
            End If
            If Me.CdPerdaComunicacaoBico = 0 Then
                Throw New ErroValidacaoException(String.Format("Erro na validação da  CdPerdaComunicacaoBico {0}", Me.CdPerdaComunicacaoBico.ToString & " é óbrigatorio "), Nothing, ocorrencias)
            End If
            If Me.CdBico = 0 Then
                Throw New ErroValidacaoException(String.Format("Erro na validação da  CdBico {0}", Me.CdBico.ToString & " é óbrigatorio "), Nothing, ocorrencias)
            End If
            Throw New ErroValidacaoException("Erro na validação da PerdaComunicacaoBico, o registro esta desatualizado", Nothing, ocorrencias)
        End If
    End Sub

#End Region

    '---------------------------------------------------------------------------------------
    ' Métodos/Funções HELPER
    '---------------------------------------------------------------------------------------

#Region "Métodos/Funções HELPER"

    ''' <summary>
    ''' Lists, as BicoBO, the nozzles for which an outage record is to be opened for the given user.
    ''' Only CdBico and NoUltEncerrante are filled. It uses the BDados passed in, not this object's,
    ''' and returns an empty list when no rows come back.
    ''' </summary>
    Public Function ConsultarIncluirPerdaDeComunicacao(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As List(Of BicoBO)

        Dim dal As IPerdaComunicacaoBicoDAL = FabricaDeDados.FabricarPerdaComunicacaoBicoDAL()
        Dim objDataReader As System.Data.Common.DbDataReader = Nothing
        Dim objListaRetorno As New List(Of BicoBO)

        Try
            objDataReader = dal._consultarIncluirPerdaDeComunicacao(BDados, CdPessoaUsuaria)
            While (objDataReader.Read())
                Dim item As New BicoBO(BDados)
                With item
                    If Not (objDataReader.Item("Cd_Bico") Is System.DBNull.Value) Then
                        .CdBico = CType(objDataReader.Item("Cd_Bico"), Byte)
                    Else
                        .CdBico = 0
                    End If
                    If Not (objDataReader.Item("No_UltEncerrante") Is System.DBNull.Value) Then
                        .NoUltEncerrante = CType(objDataReader.Item("No_UltEncerrante"), Double)
                    Else
                        .NoUltEncerrante = 0
                    End If
                End With
                objListaRetorno.Add(item)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed here even when reading fails.
            If Not (objDataReader Is Nothing) Then objDataReader.Close()
        End Try

        Return objListaRetorno
    End Function

    ''' <summary>
    ''' Lists the outage records to be closed for the given user, using the BDados passed in. Only
    ''' the three key fields are filled; the others keep their defaults and NoCheckSum is 0, so load
    ''' an item with _consultar before saving it as Alterar. An empty result gives an empty list.
    ''' </summary>
    Public Function ConsultarFecharPerdaDeComunicacao(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As List(Of PerdaComunicacaoBicoBO)

        Dim dal As IPerdaComunicacaoBicoDAL = FabricaDeDados.FabricarPerdaComunicacaoBicoDAL()
        Dim objDataReader As System.Data.Common.DbDataReader = Nothing
        Dim objListaRetorno As New List(Of PerdaComunicacaoBicoBO)

        Try
            objDataReader = dal._consultarFecharPerdaDeComunicacao(BDados, CdPessoaUsuaria)
            While (objDataReader.Read())
                ' Each item may report FoiAtualizado = True, because the key setters below raise
                ' the flag for any non-zero value.
                Dim item As New PerdaComunicacaoBicoBO(BDados)
                With item
                    If Not (objDataReader.Item("Cd_PessoaUsuaria") Is System.DBNull.Value) Then
                        .CdPessoaUsuaria = CType(objDataReader.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not (objDataReader.Item("Cd_Bico") Is System.DBNull.Value) Then
                        .CdBico = CType(objDataReader.Item("Cd_Bico"), Byte)
                    Else
                        .CdBico = 0
                    End If
                    If Not (objDataReader.Item("Cd_PerdaComunicacaoBico") Is System.DBNull.Value) Then
                        .CdPerdaComunicacaoBico = CType(objDataReader.Item("Cd_PerdaComunicacaoBico"), Integer)
                    Else
                        .CdPerdaComunicacaoBico = 0
                    End If
                End With
                objListaRetorno.Add(item)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not (objDataReader Is Nothing) Then objDataReader.Close()
        End Try

        Return objListaRetorno
    End Function

#End Region

End Class
