' Holds one BD record (DsConexao, NmBD, NmEstanciaBD, NoPorta, IdCliente and the other fields) and
' moves it to and from storage through an IBDDAL that FabricaDeDados creates for each operation.
' Setters raise an internal change flag only when a value really differs. _consultar clears that
' flag after loading, so FoiAtualizado reports whether anything was set since the last load.
' _salvar picks _incluir or _alterar from NoEdicaoObjeto, or from whether the row already exists.
' Both run _validar, which collects every problem into one ErroValidacaoException, and _alterar
' writes only when a freshly loaded copy of the row differs from this object.
Imports BriviLio.Valor.Comum
Public Class BDBO
#Region "Declaração de Variáveis..."
    Private _conexao As Data.Common.DbConnection
    Private _dsConexao As String
    Private _dsFormatoData As String
    Private _idBD As Int32
    Private _idCliente As Int32
    Private _nmBD As String
    Private _nmEstanciaBD As String
    Private _nmFantasiaCliente As String
    Private _noLocalidadeBD As Int32
    Private _noPorta As Int32
    Private _noTipoBD As Int32
    Private _nmApelido As String
    Private _cdCnpjOucCpf As String
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Decides the path _salvar takes, and whether _validar runs the checksum comparison. Its
    ''' setter does not touch the change flag.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Passed as the first argument to every DAL call, so every query and write goes to this
    ''' BancoDeDados.
    ''' </summary>
    Private _BDados As BancoDeDados

#End Region

#Region "Declaração de Variáveis 'Internal'..."
    ''' <summary>
    ''' Set by the tracked setters when a value changes, cleared at the end of _consultar, and read
    ''' by FoiAtualizado. Limpar does not reset it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean
#End Region

#Region "Criação de Construtores..."
    '	Construtor Para Classe
    Friend Sub New(ByRef BDados As BancoDeDados)


        '	Informa qual é o bando de dados que esta executando
        _BDados = BDados


    End Sub
#End Region


#Region "Criação de Propriedades..."

    '	Propriedade DsConexao
    Public Property DsConexao() As String
        Get
            Return _dsConexao
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so assigning "" to a
            ' field that was never set does not mark the object as changed.
            If _dsConexao <> value Then
                _dsConexao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    '	Propriedade DsFormatoData
    Public Property DsFormatoData() As String
        Get
            Return _dsFormatoData
        End Get
        Set(ByVal value As String)
            If _dsFormatoData <> value Then
                _dsFormatoData = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    '	Propriedade IdBD
    Public Property IdBD() As Int32
        Get
            Return _idBD
        End Get
        Set(ByVal value As Int32)
            ' IdBD is also the key for _consultar, _excluir, the existence check and the checksum
            ' lookup, so changing it retargets all of them.
            If _idBD <> value Then
                _idBD = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    '	Propriedade IdCliente
    Public Property IdCliente() As Int32
        Get
            Return _idCliente
        End Get
        Set(ByVal value As Int32)
            If _idCliente <> value Then
                _idCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    '	Propriedade NmBD
    Public Property NmBD() As String
        Get
            Return _nmBD
        End Get
        Set(ByVal value As String)
            If _nmBD <> value Then
                _nmBD = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    '	Propriedade NmEstanciaBD
    Public Property NmEstanciaBD() As String
        Get
            Return _nmEstanciaBD
        End Get
        Set(ByVal value As String)
            If _nmEstanciaBD <> value Then
                _nmEstanciaBD = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    '	Propriedade NmFantasiaCliente
    Public Property NmFantasiaCliente() As String
        Get
            Return _nmFantasiaCliente
        End Get
        Set(ByVal value As String)
            If _nmFantasiaCliente <> value Then
                _nmFantasiaCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    '	Propriedade NoLocalidadeBD
    Public Property NoLocalidadeBD() As Int32
        Get
            Return _noLocalidadeBD
        End Get
        Set(ByVal value As Int32)
            If _noLocalidadeBD <> value Then
                _noLocalidadeBD = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    '	Propriedade NoPorta
    Public Property NoPorta() As Int32
        Get
            Return _noPorta
        End Get
        Set(ByVal value As Int32)
            If _noPorta <> value Then
                _noPorta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    '	Propriedade NoTipoBD
    Public Property NoTipoBD() As Int32
        Get
            Return _noTipoBD
        End Get
        Set(ByVal value As Int32)
            If _noTipoBD <> value Then
                _noTipoBD = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NmApelido() As String
        Get
            Return _nmApelido
        End Get
        Set(ByVal value As String)
            If _nmApelido <> value Then
                _nmApelido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCnpjOucCpf() As String
        Get
            Return _cdCnpjOucCpf
        End Get
        Set(ByVal value As String)
            If _cdCnpjOucCpf <> value Then
                _cdCnpjOucCpf = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This value is loaded by _consultar and compared with the stored checksum in _validar. Its
    ''' setter does not raise the change flag, so loading or setting it alone leaves FoiAtualizado
    ''' untouched.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Set by the caller before _salvar. Incluir and Alterar force that operation, and any other
    ''' value makes _salvar ask the DAL whether IdBD exists.
    ''' </summary>
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given. It does not affect the change flag.
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property


    ''' <summary>
    ''' Read-only here, so DefinirBDados is the only way to point an existing object at another
    ''' BancoDeDados.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

#Region "Criação de Métodos..."
    '	Método Limpar
    Public Sub Limpar()

        'Limpa o objeto
        _dsConexao = String.Empty
        ' Assigns the fields directly rather than through the setters, so clearing does not raise
        ' the change flag. NoEdicaoObjeto, IcSincronizando and BDados keep their values.
        _dsFormatoData = String.Empty
        _idBD = 0
        _idCliente = 0
        _nmBD = String.Empty
        _nmEstanciaBD = String.Empty
        _nmFantasiaCliente = String.Empty
        _noLocalidadeBD = 0
        _noPorta = 0
        _noTipoBD = 0
        _nmApelido = String.Empty
        _cdCnpjOucCpf = String.Empty
        _noCheckSum = 0

    End Sub

    '	Método FoiAtualizado
    Public Function FoiAtualizado() As Boolean

        'Retorna se foi atualizado 
        Return _icFoiAtualizado

    End Function

    ''' <summary>
    ''' Replaces the BancoDeDados used by every later DAL call on this object. Objects already
    ''' created by _clonarObjeto keep the BancoDeDados they were built with.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)

        _BDados = BDados
    End Sub

    '	Método Consultar
    Friend Sub _consultar()

        'Verifica se tem registro a ser pesquisado
        If Me.IdBD = 0 Then Throw New Exception("Erro na consulta da BD, não foi informado o código para pesquisa")

        'Cria uma nova instacia TP DAL
        Dim dal As IBDDAL = FabricaDeDados.FabricarBDDAL()

        'Zera a variavel
        Dim reader As Data.Common.DbDataReader = Nothing

        ' Needs a nonzero IdBD, checked above. The reader is closed in Finally whether the read
        ' succeeds or throws. When no row is returned, every field keeps its current value, but
        ' the change flag is still cleared below.
        Try


            'Tenta Pesquisar o registro
            reader = dal._consultar(BDados, IdBD, 0, "")

            'Verifica se encontrou o registro no banco
            If reader.Read Then

                '	DsConexao
                If Not reader("DsConexao") Is DBNull.Value Then
                    ' Values go through the setters. A DBNull column becomes String.Empty for text
                    ' and 0 for numbers, so a stored null and an empty value load the same way.
                    DsConexao = reader("DsConexao")
                Else
                    DsConexao = String.Empty
                End If

                '	DsFormatoData
                If Not reader("DsFormatoData") Is DBNull.Value Then
                    DsFormatoData = reader("DsFormatoData")
                Else
                    DsFormatoData = String.Empty
                End If

                '	IdBD
                If Not reader("IdBD") Is DBNull.Value Then
                    ' IdBD is overwritten with the value from the row, so the object keeps the key
                    ' it was queried with unless the stored column is null, in which case it
                    ' becomes 0.
                    IdBD = reader("IdBD")
                Else
                    IdBD = 0
                End If

                '	IdCliente
                If Not reader("IdCliente") Is DBNull.Value Then
                    IdCliente = reader("IdCliente")
                Else
                    IdCliente = 0
                End If

                '	NmBD
                If Not reader("NmBD") Is DBNull.Value Then
                    NmBD = reader("NmBD")
                Else
                    NmBD = String.Empty
                End If

                '	NmEstanciaBD
                If Not reader("NmEstanciaBD") Is DBNull.Value Then
                    NmEstanciaBD = reader("NmEstanciaBD")
                Else
                    NmEstanciaBD = String.Empty
                End If

                '	NmFantasiaCliente
                If Not reader("NmFantasiaCliente") Is DBNull.Value Then
                    NmFantasiaCliente = reader("NmFantasiaCliente")
                Else
                    NmFantasiaCliente = String.Empty
                End If

                '	NoLocalidadeBD
                If Not reader("NoLocalidadeBD") Is DBNull.Value Then
                    NoLocalidadeBD = reader("NoLocalidadeBD")
                Else
                    NoLocalidadeBD = 0
                End If

                '	NoPorta
                If Not reader("NoPorta") Is DBNull.Value Then
                    NoPorta = reader("NoPorta")
                Else
                    NoPorta = 0
                End If

                '	NoTipoBD
                If Not reader("NoTipoBD") Is DBNull.Value Then
                    NoTipoBD = reader("NoTipoBD")
                Else
                    NoTipoBD = 0
                End If

                If Not reader("NmApelido") Is DBNull.Value Then
                    NmApelido = reader("NmApelido")
                Else
                    NmApelido = String.Empty
                End If

                If Not reader("CdCnpjOucCpf") Is DBNull.Value Then
                    CdCnpjOucCpf = reader("CdCnpjOucCpf")
                Else
                    CdCnpjOucCpf = String.Empty
                End If

                ' Read from the column No_CheckSum. The value is kept for the concurrency check in
                ' _validar.
                If Not reader("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = reader("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If
            End If

            ' Clearing the flag after the load makes freshly read values count as unchanged. For
            ' example, if NmBD is then set to a new name, FoiAtualizado returns True.
            _icFoiAtualizado = False

        Catch ex As Exception

            'Estoura a exessão
            Throw ex

        Finally

            'Verifica se o reader esta nullo
            If Not reader Is Nothing Then

                'Fecha o reader
                reader.Close()

            End If

        End Try

    End Sub

    '	Método Salvar
    Friend Sub _salvar()

        ' Exceptions from _incluir, _alterar or the DAL pass through unchanged. No step here
        ' catches validation errors.
        Try
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                'Consulta o objeto pois o pai ou rotina do programa não informou o tipo de uso desse objeto
                Dim dal As IBDDAL = FabricaDeDados.FabricarBDDAL()

                ' With no edit mode given, the row's existence for IdBD decides between update and
                ' insert. If IdBD is 0, that existence check decides the path.
                If dal._existe(BDados, IdBD) Then
                    _alterar()
                Else : _incluir()
                End If
            End If

        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    '	Método Incluir
    Friend Function _incluir() As Int32

        ' Builds its own DAL instance. The same instance supplies a new identifier when one is
        ' needed, and then performs the insert.
        Try

            'Cria uma nova instacia TP DAL
            Dim dal As IBDDAL = FabricaDeDados.FabricarBDDAL()

            ' An IdBD of 0 means no key was chosen, so the DAL supplies one. This must happen
            ' before _validar, whose IdBD check would otherwise reject the record.
            If Me.IdBD = 0 Then
                Me.IdBD = _consultarIdentificadorBD(dal)
            End If

            ' Validation runs before the insert, so a failing record never reaches dal._incluir.
            ' The IdBD assigned above stays on the object even if validation throws.
            _validar()

            'Tenta incluir o novo registro
            dal._incluir(BDados, Me)

        Catch ex As Exception

            Throw ex

        End Try

        '	Retorna o Identificador da BD 
        Return IdBD

    End Function

    '	Método Alterar
    Friend Function _alterar() As Object

        ' Validates first, so in Alterar mode a stale checksum raises ErroValidacaoException
        ' before any comparison or write happens.
        Try

            _validar()

            'Cria uma nova instacia TP DAL
            Dim dal As IBDDAL = FabricaDeDados.FabricarBDDAL()

            ' _registroFoiAlterado loads a copy from storage and compares it with this object.
            ' When they match, no write is sent and the function returns Nothing instead of IdBD.
            If _registroFoiAlterado() Then

                'Tenta alterar o registro
                dal._alterar(BDados, Me)

            Else

                Exit Function

            End If


        Catch ex As Exception

            Throw ex

        End Try

        '	Retorna o Identificador da BD 
        Return IdBD

    End Function

    '	Método Excluir
    Friend Sub _excluir()

        ' No validation or existence check runs before the delete. IdBD is handed to the DAL as it
        ' is, including 0.
        Try
            'Cria uma nova instacia TP DAL
            Dim dal As IBDDAL = FabricaDeDados.FabricarBDDAL()

            'Tenta excluir o registro
            dal._excluir(BDados, IdBD)

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

    '	Método _registroFoiAlterado
    Friend Function _registroFoiAlterado() As Boolean
        '	Clona Objeto
        Dim objetoBanco As BDBO = _clonarObjeto()

        '	Consulta objeto
        objetoBanco._consultar()

        '	Verifica se objAtual = objBanco
        Return Not _objetoEIgual(objetoBanco)

    End Function

    ''' <summary>
    ''' Used by _registroFoiAlterado. The copy shares BDados and IdBD with this object, and that
    ''' method then calls _consultar on it so that its fields hold the stored row while this object
    ''' keeps the caller's values. Values go through the copy's setters, so its change flag is set
    ''' until _consultar clears it.
    ''' </summary>
    Friend Function _clonarObjeto() As BDBO
        '	Instância novo objeto
        Dim objetoNovo As New BDBO(BDados)

        '	Passa valores
        With objetoNovo

            '	DsConexao
            .DsConexao = DsConexao

            '	DsFormatoData
            .DsFormatoData = DsFormatoData

            '	IdBD
            .IdBD = IdBD

            '	IdCliente
            .IdCliente = IdCliente

            '	NmBD
            .NmBD = NmBD

            '	NmEstanciaBD
            .NmEstanciaBD = NmEstanciaBD

            '	NmFantasiaCliente
            .NmFantasiaCliente = NmFantasiaCliente

            '	NoLocalidadeBD
            .NoLocalidadeBD = NoLocalidadeBD

            '	NoPorta
            .NoPorta = NoPorta

            '	NoTipoBD
            .NoTipoBD = NoTipoBD

        End With

        ' Fields not copied here, such as NoEdicaoObjeto and NoCheckSum, start at their defaults
        ' on the copy.
        Return objetoNovo

    End Function

    '	Método _objetoEIgual
    Friend Function _objetoEIgual(ByVal BDBO As BDBO) As Boolean

        '	esObjeto = objAtual
        With BDBO
            '	DsConexao
            If .DsConexao <> DsConexao Then Return False
            '	DsFormatoData
            If .DsFormatoData <> DsFormatoData Then Return False
            '	IdBD
            If .IdBD <> IdBD Then Return False
            '	IdCliente
            If .IdCliente <> IdCliente Then Return False
            '	NmBD
            If .NmBD <> NmBD Then Return False
            '	NmEstanciaBD
            If .NmEstanciaBD <> NmEstanciaBD Then Return False
            '	NmFantasiaCliente
            If .NmFantasiaCliente <> NmFantasiaCliente Then Return False
            '	NoLocalidadeBD
            If .NoLocalidadeBD <> NoLocalidadeBD Then Return False
            '	NoPorta
            If .NoPorta <> NoPorta Then Return False
            '	NoTipoBD
            If .NoTipoBD <> NoTipoBD Then Return False
        End With

        ' Reached only when DsConexao, DsFormatoData, IdBD, IdCliente, NmBD, NmEstanciaBD,
        ' NmFantasiaCliente, NoLocalidadeBD, NoPorta and NoTipoBD all match; the first field that
        ' differs returns False.
        Return True

    End Function

    ''' <summary>
    ''' Called only from _incluir when IdBD is 0. It reuses that method's DAL instance and returns
    ''' whatever identifier the DAL gives for the current BancoDeDados.
    ''' </summary>
    Private Function _consultarIdentificadorBD(ByRef dal As IBDDAL) As Int32


        'Entende-se que chegou aqui, então é inclusao de APP, deve ser consultado o identificaor da BD
        Return dal._consultarIdentificador(BDados)

    End Function

#End Region

#Region "Métodos Privados..."
    ''' <summary>
    ''' Checks every rule before throwing, so the caller receives all failures at once. For example,
    ''' IdBD 0 with an empty NmBD produces two ExceptionValidacaoVO entries and the message "Erro na
    ''' validação da 0".
    ''' </summary>
    Private Sub _validar()
        '	Valida os valores passados
        'Cria uma nova instacia TP DAL
        Dim dal As IBDDAL = FabricaDeDados.FabricarBDDAL()

        Dim lstExcecoes As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False

        ' Only in Alterar mode is the checksum stored for IdBD compared with the one captured by
        ' _consultar. For example, if the object loaded 7 and storage now holds 8, the change is
        ' rejected as out of date.
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then

            If _
                Not dal._obterNoCheckSum(BDados, Me.IdBD) = Me.NoCheckSum _
            Then
                lstExcecoes.Add( _
                    New ExceptionValidacaoVO("IdBD", _
                        "Esta alteração não é permitido pois o registro esta desatualizado " & _
                        "'Obtenha uma nova pesquisa antes de alteralo'" _
                    ) _
                )
                icErro = True
            End If
        End If


        'Id
        If IdBD = 0 Then
            ' Reachable from _alterar, and from _incluir only when the DAL returned 0 as the new
            ' identifier.
            lstExcecoes.Add( _
                New ExceptionValidacaoVO("IdBD", _
                    "Obrigatório" _
                ) _
            )
            icErro = True
        End If


        'IdCliente
        If IdCliente = 0 Then
            lstExcecoes.Add( _
                New ExceptionValidacaoVO("IdCliente", _
                    "Obrigatório" _
                ) _
            )
            icErro = True
        End If

        'NmEstanciaBD
        If NmEstanciaBD = String.Empty Then
            lstExcecoes.Add( _
                New ExceptionValidacaoVO("NmEstanciaBD", _
                    "Obrigatório" _
                ) _
            )
            icErro = True
        End If

        'NmBD
        If NmBD = String.Empty Then
            lstExcecoes.Add( _
                New ExceptionValidacaoVO("NmBD", _
                    "Obrigatório" _
                ) _
            )
            icErro = True
        End If

        'DsConexao
        If DsConexao = String.Empty Then
            lstExcecoes.Add( _
                New ExceptionValidacaoVO("DsConexao", _
                    "Obrigatório" _
                ) _
            )
            icErro = True
        End If

        ' ErroValidacaoException carries the list of field errors, with Nothing as its second
        ' argument.
        If icErro Then
            Throw New ErroValidacaoException( _
                String.Format("Erro na validação da {0}", IdBD.ToString), _
                Nothing, _
                lstExcecoes _
            )
        End If

    End Sub

#End Region

End Class
