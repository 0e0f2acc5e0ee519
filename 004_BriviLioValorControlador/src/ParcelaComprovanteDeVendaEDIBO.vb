' Holds one installment of a card sale read from an EDI file and moves it to and from the database
' through the data-access object supplied by FabricaDeDados, always passing the shared
' BancoDeDados context. The data setters record whether any value really changed, and _consultar
' clears that record after loading, so FoiAtualizado reports edits made since the last load.
' _salvar picks insert or update from NoEdicaoObjeto, falling back to an existence check. An
' update first runs _validar, then reloads a clone through _registroFoiAlterado and compares it
' field by field with _objetoEIgual, writing only when they differ.
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum

''' <summary>
''' Instances can only be built inside this assembly, because the constructor is Friend. Each one
''' carries its own database context, which every persistence method hands to the data-access
''' object.
''' </summary>
Public Class ParcelaComprovanteDeVendaEDIBO
#Region "Atributos"
    Private _conexao As DbConnection
    Private _dtCreditoParcela As DateTime
    Private _idAdministradoraCartao As Integer
    Private _idArquivoEDI As Integer
    Private _idComprovanteVenda As Integer
    Private _idResumoDeVenda As Integer
    Private _noEstabelecimento As Integer
    Private _noParcela As Integer
    Private _vlDesconto As Decimal
    Private _vlLiquido As Decimal
    Private _vlParcela As Decimal
    ''' <summary>
    ''' Loaded from the No_CheckSum column. It is not copied by _clonarObjeto or compared by
    ''' _objetoEIgual, and its setter does not touch the change flag.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Decides which branch _salvar takes: insert, update, or an existence lookup for any other
    ''' value.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Assigning Nothing to a Boolean gives False. The data setters set this flag, and _consultar
    ''' clears it after loading.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
#End Region

#Region "Construtor"

    ''' <summary>
    ''' The context passed in is stored as is and shared with every clone made by _clonarObjeto.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"
    Public Property DtCreditoParcela() As DateTime
        Get
            Return _dtCreditoParcela
        End Get
        Set(ByVal Value As DateTime)
            ' The flag is raised only on a real change. Setting VlParcela from 10 to 10 leaves it
            ' False, while setting it from 10 to 12 sets it True.
            If _dtCreditoParcela <> Value Then
                _dtCreditoParcela = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IdAdministradoraCartao() As Integer
        Get
            Return _idAdministradoraCartao
        End Get
        Set(ByVal Value As Integer)
            If _idAdministradoraCartao <> Value Then
                _idAdministradoraCartao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IdArquivoEDI() As Integer
        Get
            Return _idArquivoEDI
        End Get
        Set(ByVal Value As Integer)
            If _idArquivoEDI <> Value Then
                _idArquivoEDI = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IdComprovanteVenda() As Integer
        Get
            Return _idComprovanteVenda
        End Get
        Set(ByVal Value As Integer)
            If _idComprovanteVenda <> Value Then
                _idComprovanteVenda = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IdResumoDeVenda() As Integer
        Get
            Return _idResumoDeVenda
        End Get
        Set(ByVal Value As Integer)
            If _idResumoDeVenda <> Value Then
                _idResumoDeVenda = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoEstabelecimento() As Integer
        Get
            Return _noEstabelecimento
        End Get
        Set(ByVal Value As Integer)
            If _noEstabelecimento <> Value Then
                _noEstabelecimento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoParcela() As Integer
        Get
            Return _noParcela
        End Get
        Set(ByVal Value As Integer)
            If _noParcela <> Value Then
                _noParcela = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlDesconto() As Decimal
        Get
            Return _vlDesconto
        End Get
        Set(ByVal Value As Decimal)
            If _vlDesconto <> Value Then
                _vlDesconto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlLiquido() As Decimal
        Get
            Return _vlLiquido
        End Get
        Set(ByVal Value As Decimal)
            If _vlLiquido <> Value Then
                _vlLiquido = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlParcela() As Decimal
        Get
            Return _vlParcela
        End Get
        Set(ByVal Value As Decimal)
            If _vlParcela <> Value Then
                _vlParcela = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike the data properties above, this setter and the next two store the value without
    ''' marking the object as updated.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Value As Integer)
            _noCheckSum = Value
        End Set
    End Property
    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Value As TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Writes straight to the fields, bypassing the setters, so the change flag and NoEdicaoObjeto
    ''' keep their values. Nothing resets the numbers to 0 and the date to DateTime.MinValue.
    ''' </summary>
    Public Sub Limpar()
        _dtCreditoParcela = Nothing
        _idAdministradoraCartao = Nothing
        _idArquivoEDI = Nothing
        _idComprovanteVenda = Nothing
        _idResumoDeVenda = Nothing
        _noEstabelecimento = Nothing
        _noParcela = Nothing
        _vlDesconto = Nothing
        _vlLiquido = Nothing
        _vlParcela = Nothing
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' Returns True once any data setter has changed a value since construction or the last
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the database context, and every later load, save or delete uses the new one.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos de Controle Transacional"

    ''' <summary>
    ''' Carrega o objeto corrente com os dados do banco de dados.
    ''' </summary>
    Friend Sub _consultar()
        Dim dao As IParcelaComprovanteDeVendaEDIDAL = FabricaDeDados.FabricarParcelaComprovanteDeVendaEDIDAL
        Dim reader As DbDataReader = Nothing
        Try
            ' Only the shared context is passed as a real argument. The rest are Nothing and
            ' zeros.
            reader = dao._consultar(BDados, Nothing, 0, 0, 0, 0, 0)
            ' When no row comes back, no property is assigned and the object keeps its current
            ' values.
            If reader.Read Then
                ' Each column that is DBNull becomes 0, or Nothing (DateTime.MinValue) for the
                ' date. The stored value goes through the setter, which may raise the change flag
                ' while loading.
                If Not reader("DtCreditoParcela") Is DBNull.Value Then
                    Me.DtCreditoParcela = CDate(reader("DtCreditoParcela"))
                Else
                    Me.DtCreditoParcela = Nothing
                End If
                If Not reader("IdAdministradoraCartao") Is DBNull.Value Then
                    Me.IdAdministradoraCartao = CInt(reader("IdAdministradoraCartao"))
                Else
                    Me.IdAdministradoraCartao = 0
                End If
                If Not reader("IdArquivoEDI") Is DBNull.Value Then
                    Me.IdArquivoEDI = CInt(reader("IdArquivoEDI"))
                Else
                    Me.IdArquivoEDI = 0
                End If
                If Not reader("IdComprovanteVenda") Is DBNull.Value Then
                    Me.IdComprovanteVenda = CInt(reader("IdComprovanteVenda"))
                Else
                    Me.IdComprovanteVenda = 0
                End If
                If Not reader("IdResumoDeVenda") Is DBNull.Value Then
                    Me.IdResumoDeVenda = CInt(reader("IdResumoDeVenda"))
                Else
                    Me.IdResumoDeVenda = 0
                End If
                If Not reader("NoEstabelecimento") Is DBNull.Value Then
                    Me.NoEstabelecimento = CInt(reader("NoEstabelecimento"))
                Else
                    Me.NoEstabelecimento = 0
                End If
                If Not reader("NoParcela") Is DBNull.Value Then
                    Me.NoParcela = CInt(reader("NoParcela"))
                Else
                    Me.NoParcela = 0
                End If
                If Not reader("VlDesconto") Is DBNull.Value Then
                    Me.VlDesconto = CDec(reader("VlDesconto"))
                Else
                    Me.VlDesconto = 0
                End If
                If Not reader("VlLiquido") Is DBNull.Value Then
                    Me.VlLiquido = CDec(reader("VlLiquido"))
                Else
                    Me.VlLiquido = 0
                End If
                If Not reader("VlParcela") Is DBNull.Value Then
                    Me.VlParcela = CDec(reader("VlParcela"))
                Else
                    Me.VlParcela = 0
                End If
                If Not reader.Item("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CInt(reader.Item("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' Clearing the flag after the loads above means the values just read from the database
            ' do not count as user edits. This also happens when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closing in Finally frees the reader whether the read succeeded or threw.
            If Not reader Is Nothing Then
                reader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Salvar um objeto no banco de dados.
    ''' </summary>
    ''' <remarks>
    ''' Deve ser usado este método genérico para salvar que irá determinar
    ''' se o objeto será criado ou alterado no banco de dados.
    ''' </remarks>
    Friend Sub _salvar()
        Try
            ' For example, if NoEdicaoObjeto is neither Incluindo nor Alterando and dao._existe
            ' finds the record, the object is updated. Otherwise it is inserted.
            If Me.NoEdicaoObjeto = TipoEdicao.Incluindo Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alterando Then
                _alterar()
            Else
                Dim dao As IParcelaComprovanteDeVendaEDIDAL = FabricaDeDados.FabricarParcelaComprovanteDeVendaEDIDAL
                If dao._existe(BDados) Then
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
    ''' Inclui os dados do objeto no banco de dados.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim dao As IParcelaComprovanteDeVendaEDIDAL = FabricaDeDados.FabricarParcelaComprovanteDeVendaEDIDAL
            ' Validation runs before the insert, so a validation exception stops the write.
            _validar()
            dao._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Salva as alterações do objeto corrente no banco de dados.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim dao As IParcelaComprovanteDeVendaEDIDAL = FabricaDeDados.FabricarParcelaComprovanteDeVendaEDIDAL
            ' The update is skipped when the stored record already matches. This saves a write but
            ' costs an extra read through _registroFoiAlterado.
            If _registroFoiAlterado() Then
                dao._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Exclui o registro do banco de dados de acordo com os dados do objeto
    ''' corrente.
    ''' </summary>
    ''' <remarks>Deve ser usada transação</remarks>
    Friend Sub _excluir()
        Try
            Dim dao As IParcelaComprovanteDeVendaEDIDAL = FabricaDeDados.FabricarParcelaComprovanteDeVendaEDIDAL
            ' Only the context is passed on. There is no validation or change check before the
            ' delete.
            dao._excluir(BDados)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Consulta o registro do banco de dados correspondente aos dados do objeto
    ''' corrente e o compara com o estado atual do objeto, para verificar
    ''' se o registro foi alterado.
    ''' </summary>
    ''' <returns>True se o registro foi alterado, false se os dados são idênticos</returns>
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone is reloaded instead of this object, so this object's pending values and change
        ' flag stay as they are.
        Dim objAuxiliar As ParcelaComprovanteDeVendaEDIBO = _clonarObjeto()
        ' If the query returns no row, the clone keeps the copied values. It then compares equal,
        ' and _alterar does not write.
        objAuxiliar._consultar()
        Return Not _objetoEIgual(objAuxiliar)
    End Function

    ''' <summary>
    ''' Cria uma nova instância de ParcelaComprovanteDeVendaEDIBO carregada com os dados
    ''' do objeto corrente.
    ''' </summary>
    ''' <returns>Retorna uma instância idêntica do objeto corrente</returns>
    Friend Function _clonarObjeto() As ParcelaComprovanteDeVendaEDIBO
        ' Only the ten data fields are copied, not NoCheckSum, NoEdicaoObjeto or IcSincronizando.
        ' The new object uses the same context instance.
        Dim bo As New ParcelaComprovanteDeVendaEDIBO(BDados)
        With bo
            .DtCreditoParcela = Me.DtCreditoParcela
            .IdAdministradoraCartao = Me.IdAdministradoraCartao
            .IdArquivoEDI = Me.IdArquivoEDI
            .IdComprovanteVenda = Me.IdComprovanteVenda
            .IdResumoDeVenda = Me.IdResumoDeVenda
            .NoEstabelecimento = Me.NoEstabelecimento
            .NoParcela = Me.NoParcela
            .VlDesconto = Me.VlDesconto
            .VlLiquido = Me.VlLiquido
            .VlParcela = Me.VlParcela
        End With
        Return bo
    End Function

    ''' <summary>
    ''' Verifica se o objeto que foi passado possui os mesmos
    ''' dados que o objeto corrente.
    ''' </summary>
    ''' <param name="ParcelaComprovanteDeVendaEDIBO">Objeto com os dados a serem verificados</param>
    ''' <returns>True se os objetos são idênticos.
    ''' False se o objeto não possui as mesmas informações do objeto corrente</returns>
    Friend Function _objetoEIgual(ByVal ParcelaComprovanteDeVendaEDIBO As ParcelaComprovanteDeVendaEDIBO) As Boolean
        ' The fields are checked in a fixed order, and the first mismatch returns False. Decimal
        ' equality ignores trailing zeros, so 10.0 and 10.00 count as equal.
        With ParcelaComprovanteDeVendaEDIBO
            If .DtCreditoParcela <> Me.DtCreditoParcela Then Return False
            If .IdAdministradoraCartao <> Me.IdAdministradoraCartao Then Return False
            If .IdArquivoEDI <> Me.IdArquivoEDI Then Return False
            If .IdComprovanteVenda <> Me.IdComprovanteVenda Then Return False
            If .IdResumoDeVenda <> Me.IdResumoDeVenda Then Return False
            If .NoEstabelecimento <> Me.NoEstabelecimento Then Return False
            If .NoParcela <> Me.NoParcela Then Return False
            If .VlDesconto <> Me.VlDesconto Then Return False
            If .VlLiquido <> Me.VlLiquido Then Return False
            If .VlParcela <> Me.VlParcela Then Return False
            Return True
        End With
    End Function

#End Region

#Region "Métodos Privados"

    Private Function _consultarIdentificadorParcelaComprovanteDeVendaEDI(ByRef dal As IParcelaComprovanteDeVendaEDIDAL) As Integer
        ' Asks the given data-access object for an identifier, using only the current database
        ' context.
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        ' When erroEncontrado is set, an ErroValidacaoException is thrown carrying the collected
        ' list. Its message includes IdResumoDeVenda.
        Dim exceptionsVO As New List(Of ExceptionValidacaoVO)
        Dim erroEncontrado As Boolean = False
        If erroEncontrado Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", IdResumoDeVenda.ToString), Nothing, exceptionsVO)
        End If
    End Sub

#End Region

End Class
