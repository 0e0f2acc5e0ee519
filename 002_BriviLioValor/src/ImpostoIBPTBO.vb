Imports System.Data.Common
Imports BriviLio.Valor.Comum
''' <summary>
''' Classe de objeto de negócio referente à tabela ImpostoIBPT
''' </summary>
''' <remarks>
''' Classe gerada automaticamente.
''' </remarks>
Public Class ImpostoIBPTBO
#Region "Atributos"
    ''' <summary>
    ''' Fields hold the row's columns. Keys are CdNCM, CdUF, NoEx and NoTipo. For NoTipo, -1 means
    ''' "not set", while for the other keys 0 means "not set".
    ''' </summary>
    Private _cdNCM As Integer
    Private _cdUF As Integer
    Private _icSincronizado As Boolean
    Private _noEx As Integer
    Private _noTipo As Integer
    Private _txAliquotaEstadual As Decimal
    Private _txAliquotaFederalSeProdutoImportado As Decimal
    Private _txAliquotaFederalSeProdutoNacional As Decimal
    Private _txAliquotaMunicipal As Decimal
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Starts False. Setters set it only when a value really changes. _consultar clears it after
    ''' loading a row.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer
#End Region
#Region "Construtor"
    ''' <summary>
    ''' Cria o objeto de negócio na base de dados informada
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region
#Region "Propriedades"
    ''' <summary>
    ''' Chave da tabela.
    ''' Não permite valores nulos.
    ''' Valor padrão: zero.
    ''' </summary>
    ''' <value>Cd NCM</value>
    ''' <returns>Cd NCM</returns>
    Public Property CdNCM() As Integer
        Get
            Return _cdNCM
        End Get
        Set(ByVal value As Integer)
            ' Assigning the current value again leaves _icFoiAtualizado untouched. Only a real
            ' change marks the object as updated.
            If _cdNCM <> value Then
                _cdNCM = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Chave da tabela.
    ''' Não permite valores nulos.
    ''' </summary>
    ''' <value>Cd UF</value>
    ''' <returns>Cd UF</returns>
    Public Property CdUF() As Integer
        Get
            Return _cdUF
        End Get
        Set(ByVal value As Integer)
            If _cdUF <> value Then
                _cdUF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Não permite valores nulos.
    ''' Valor padrão: false.
    ''' </summary>
    ''' <value>Ic Sincronizado</value>
    ''' <returns>Ic Sincronizado</returns>
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Não permite valores nulos.
    ''' </summary>
    ''' <value>No Ex</value>
    ''' <returns>No Ex</returns>
    Public Property NoEx() As Integer
        Get
            Return _noEx
        End Get
        Set(ByVal value As Integer)
            If _noEx <> value Then
                _noEx = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Não permite valores nulos.
    ''' </summary>
    ''' <value>No Tipo</value>
    ''' <returns>No Tipo</returns>
    Public Property NoTipo() As Integer
        Get
            Return _noTipo
        End Get
        Set(ByVal value As Integer)
            If _noTipo <> value Then
                _noTipo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Não permite valores nulos.
    ''' </summary>
    ''' <value>Tx Aliquota Estadual</value>
    ''' <returns>Tx Aliquota Estadual</returns>
    Public Property TxAliquotaEstadual() As Decimal
        Get
            Return _txAliquotaEstadual
        End Get
        Set(ByVal value As Decimal)
            If _txAliquotaEstadual <> value Then
                _txAliquotaEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Não permite valores nulos.
    ''' </summary>
    ''' <value>Tx Aliquota Federal Se Produto Importado</value>
    ''' <returns>Tx Aliquota Federal Se Produto Importado</returns>
    Public Property TxAliquotaFederalSeProdutoImportado() As Decimal
        Get
            Return _txAliquotaFederalSeProdutoImportado
        End Get
        Set(ByVal value As Decimal)
            If _txAliquotaFederalSeProdutoImportado <> value Then
                _txAliquotaFederalSeProdutoImportado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Não permite valores nulos.
    ''' </summary>
    ''' <value>Tx Aliquota Federal Se Produto Nacional</value>
    ''' <returns>Tx Aliquota Federal Se Produto Nacional</returns>
    Public Property TxAliquotaFederalSeProdutoNacional() As Decimal
        Get
            Return _txAliquotaFederalSeProdutoNacional
        End Get
        Set(ByVal value As Decimal)
            If _txAliquotaFederalSeProdutoNacional <> value Then
                _txAliquotaFederalSeProdutoNacional = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Não permite valores nulos.
    ''' </summary>
    ''' <value>Tx Aliquota Municipal</value>
    ''' <returns>Tx Aliquota Municipal</returns>
    Public Property TxAliquotaMunicipal() As Decimal
        Get
            Return _txAliquotaMunicipal
        End Get
        Set(ByVal value As Decimal)
            If _txAliquotaMunicipal <> value Then
                _txAliquotaMunicipal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Não permite valores nulos.
    ''' Valor padrão: zero.
    ''' </summary>
    ''' <value>No CheckSum</value>
    ''' <returns>No CheckSum</returns>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Unlike the data properties, setting the checksum never marks the object as updated,
            ' so loading it does not count as an edit.
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Mantem o tipo e objeto para saber se o registro sera incluido ou alterado
    ''' </summary>
    ''' <value>No Edicao Objeto</value>
    ''' <returns>No Edicao Objeto</returns>
    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' Seta o valor enquanto estiver efetuando a sincronização
    ''' </summary>
    ''' <value>Ic Sincronizando</value>
    ''' <returns>Ic Sincronizando</returns>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Definição da base de dados
    ''' </summary>
    ''' <returns>BriviLio.Valor.Comum.BancoDeDados</returns>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region
#Region "Métodos Públicos"
    ''' <summary>
    '''Limpar os dados do objeto, deixando os atributos no mesmo estado que seriam se fossem criados agora, sem permitir compatibilidade com o registro já gravado no banco de dados.
    ''' </summary>
    ''' <remarks>
    ''' Utilizado quando quer utilizar um BO já instanciado para uma pesquisa reaproveitando o mesmo objeto
    ''' </remarks>
    Public Sub Limpar()
        ' Fields are written directly so _icFoiAtualizado is not changed. For Integer, Decimal and
        ' Boolean, Nothing gives 0, 0 and False. NoEdicaoObjeto, IcSincronizando and BDados are
        ' kept.
        _cdNCM = Nothing
        _cdUF = Nothing
        _icSincronizado = Nothing
        _noEx = Nothing
        ' -1 is the same "no type" value that _consultar checks and uses for a null No_Tipo, so a
        ' cleared object counts as having no NoTipo key.
        _noTipo = -1
        _txAliquotaEstadual = Nothing
        _txAliquotaFederalSeProdutoImportado = Nothing
        _txAliquotaFederalSeProdutoNacional = Nothing
        _txAliquotaMunicipal = Nothing
        _noCheckSum = Nothing
    End Sub
    ''' <summary>
    ''' Define se o objeto foi atualizado com a última pesquisa ou id
    ''' </summary>
    ''' <returns>boolean</returns>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Definição da base de dados
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region
#Region "Métodos Friend"
    ''' <summary>
    ''' Consultar um registro na tabela ImpostoIBPT pela chave primária.
    ''' Coloca os valores encontrados no objeto de negócio.
    ''' </summary>
    Friend Sub _consultar()
        ' Throws only when all four keys are empty at once (0, 0, 0, -1). If any one key is set,
        ' the query runs with the others as they stand, for example CdNCM 0 with CdUF 35.
        If CdNCM = Nothing AndAlso CdUF = Nothing AndAlso NoEx = Nothing AndAlso NoTipo = -1 Then
            Throw New System.Exception("Erro na consulta da ImpostoIBPT, não foi informado o código para pesquisa")
        End If
        Dim dal As IImpostoIBPTDAL = FabricaDeDados.FabricarImpostoIBPTDAL()
        Dim dr As Common.DbDataReader = Nothing
        Try
            dr = dal._consultar(BDados, CdNCM, CdUF, NoEx, NoTipo)
            ' When no row matches, every field keeps its current value. The flag below is still
            ' reset.
            If dr.Read() Then
                If dr("Cd_NCM") IsNot DBNull.Value Then
                    CdNCM = CInt(dr("Cd_NCM"))
                Else
                    ' Null keys become 0, the same empty value that Limpar gives.
                    CdNCM = 0
                End If
                If dr("Cd_UF") IsNot DBNull.Value Then
                    CdUF = CInt(dr("Cd_UF"))
                Else
                    CdUF = 0
                End If
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = CBool(dr("Ic_Sincronizado"))
                Else
                    IcSincronizado = False
                End If
                If dr("No_Ex") IsNot DBNull.Value Then
                    NoEx = CInt(dr("No_Ex"))
                Else
                    NoEx = 0
                End If
                If dr("No_Tipo") IsNot DBNull.Value Then
                    NoTipo = CInt(dr("No_Tipo"))
                Else
                    ' A null No_Tipo maps to -1, not 0, so it matches the empty-key check above.
                    NoTipo = -1
                End If
                If dr("Tx_AliquotaEstadual") IsNot DBNull.Value Then
                    TxAliquotaEstadual = CDec(dr("Tx_AliquotaEstadual"))
                Else
                    TxAliquotaEstadual = 0
                End If
                If dr("Tx_AliquotaFederalSeProdutoImportado") IsNot DBNull.Value Then
                    TxAliquotaFederalSeProdutoImportado = CDec(dr("Tx_AliquotaFederalSeProdutoImportado"))
                Else
                    TxAliquotaFederalSeProdutoImportado = 0
                End If
                If dr("Tx_AliquotaFederalSeProdutoNacional") IsNot DBNull.Value Then
                    TxAliquotaFederalSeProdutoNacional = CDec(dr("Tx_AliquotaFederalSeProdutoNacional"))
                Else
                    TxAliquotaFederalSeProdutoNacional = 0
                End If
                If dr("Tx_AliquotaMunicipal") IsNot DBNull.Value Then
                    TxAliquotaMunicipal = CDec(dr("Tx_AliquotaMunicipal"))
                Else
                    TxAliquotaMunicipal = 0
                End If
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = CInt(dr("No_CheckSum"))
                Else
                    NoCheckSum = 0
                End If
            End If
            ' The setters above set the flag whenever a loaded value differs from the previous
            ' one. Clearing it here makes FoiAtualizado False right after a load.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed both when the row is read and when reading throws.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Salva o objeto, isso é, insere ou atualiza um registro na tabela ImpostoIBPT.
    ''' </summary>
    Friend Sub _salvar()
        Try
            ' Inclusao always inserts and Edicao always updates. Any other mode asks the DAL
            ' whether the key exists and then updates or inserts.
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Edicao Then
                _alterar()
            Else
                ' This path reaches _alterar with a mode other than Edicao.
                If FabricaDeDados.FabricarImpostoIBPTDAL()._existe(BDados, CdNCM, CdUF, NoEx, NoTipo) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Inserir um registro na tabela ImpostoIBPT.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim dal As IImpostoIBPTDAL = FabricaDeDados.FabricarImpostoIBPTDAL()
            ' Validation runs before the DAL call, so a validation error writes nothing.
            _validar()
            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Salvar alterações de um registro da tabela ImpostoIBPT.
    ''' </summary>
    Friend Function _alterar()
        Try
            ' Validation comes first. The update is sent only if some compared field differs from
            ' the stored row.
            _validar()
            Dim dal As IImpostoIBPTDAL = FabricaDeDados.FabricarImpostoIBPTDAL()
            If _registroFoiAlterado() Then dal._alterar(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Exclui um registro da tabela ImpostoIBPT.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As IImpostoIBPTDAL = FabricaDeDados.FabricarImpostoIBPTDAL()
            dal._excluir(BDados, CdNCM, CdUF, NoEx, NoTipo)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Verifica se o objeto tem alguma informação diferente do que está no banco de dados
    ''' </summary>
    ''' <returns>boolean</returns>
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone is reloaded by key, which overwrites its fields with the stored values. The
        ' comparison is therefore this object against the database. If no stored row exists, the
        ' clone keeps these values and the result is False.
        Dim imposto_IBPTBO As ImpostoIBPTBO = _clonarObjeto()
        imposto_IBPTBO._consultar()
        Return Not _objetoEIgual(imposto_IBPTBO)
    End Function
    ''' <summary>
    ''' Faz a clonagem de um objeto de negócio
    ''' </summary>
    ''' <returns>ImpostoIBPTBO</returns>
    Friend Function _clonarObjeto() As ImpostoIBPTBO
        ' Copies the nine data fields only. NoCheckSum, NoEdicaoObjeto and IcSincronizando stay at
        ' their defaults, and the clone uses the same BDados.
        Dim imposto_IBPTBO As New ImpostoIBPTBO(BDados)
        With imposto_IBPTBO
            .CdNCM = CdNCM
            .CdUF = CdUF
            .IcSincronizado = IcSincronizado
            .NoEx = NoEx
            .NoTipo = NoTipo
            .TxAliquotaEstadual = TxAliquotaEstadual
            .TxAliquotaFederalSeProdutoImportado = TxAliquotaFederalSeProdutoImportado
            .TxAliquotaFederalSeProdutoNacional = TxAliquotaFederalSeProdutoNacional
            .TxAliquotaMunicipal = TxAliquotaMunicipal
        End With
        Return imposto_IBPTBO
    End Function
    ''' <summary>
    ''' Verifica se o objeto passado é identico a este
    ''' </summary>
    ''' <returns>boolean</returns>
    Friend Function _objetoEIgual(ByVal ImpostoIBPTBO As ImpostoIBPTBO) As Boolean
        ' NoCheckSum is not compared, so a checksum difference alone never counts as a change.
        ' Decimal compares by value, so 2.50 equals 2.5.
        With ImpostoIBPTBO
            If Not .CdNCM = CdNCM Then Return False
            If Not .CdUF = CdUF Then Return False
            If Not .IcSincronizado = IcSincronizado Then Return False
            If Not .NoEx = NoEx Then Return False
            If Not .NoTipo = NoTipo Then Return False
            If Not .TxAliquotaEstadual = TxAliquotaEstadual Then Return False
            If Not .TxAliquotaFederalSeProdutoImportado = TxAliquotaFederalSeProdutoImportado Then Return False
            If Not .TxAliquotaFederalSeProdutoNacional = TxAliquotaFederalSeProdutoNacional Then Return False
            If Not .TxAliquotaMunicipal = TxAliquotaMunicipal Then Return False
        End With
        Return True
    End Function
#End Region
#Region "Métodos Privados"
    Private Function _consultarIdentificadorImpostoIBPT(ByRef dal As IImpostoIBPTDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function
    ''' <summary>
    ''' Validar os valores preenchidos
    ''' Se encontrar problemas dispara exceptions
    ''' </summary>
    ''' <remarks>
    ''' Para adicionar validações de negócio crie um método numerado para a validação e 
    ''' o adicione no método principal de validação.
    ''' Ese método não está disponível para client, apenas para uso da classe.
    ''' </remarks>
    Private Sub _validar()
        Dim dal As IImpostoIBPTDAL = FabricaDeDados.FabricarImpostoIBPTDAL()
        Dim erros As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim foi_validado_com_erro As Boolean = False
        ' During synchronization every check below is skipped, including the required CdNCM.
        If IcSincronizando Then Exit Sub
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Edicao Then
            Dim noCheckSumAtual As Integer = dal._obterNoCheckSum(BDados, CdNCM, CdUF, NoEx, NoTipo)
        End If
        ' CdNCM 0 counts as missing. Errors are collected and thrown together below.
        If CdNCM = Nothing Then
            erros.Add(New ExceptionValidacaoVO("CdImpostoIBPT", "Obrigatório"))
            foi_validado_com_erro = True
        End If
        If foi_validado_com_erro Then
            ' The message carries CdNCM, for example "Erro na validação da Imposto IBPT 0".
            Throw New ErroValidacaoException(String.Format("Erro na validação da Imposto IBPT {0}", CdNCM.ToString), Nothing, erros)
        End If
    End Sub
#End Region
End Class
