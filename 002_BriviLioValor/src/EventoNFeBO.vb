Imports System.Transactions
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' Classe de negocio basica que corresponde ao mapeamento da tabela EventoNFe
''' </summary>
Public Class EventoNFeBO


    Private _cdPessoaUsuaria As Int32
    Private _dsChaveNfe As String
    Private _dsCnpjOuCpf As String
    Private _dsEvento As String
    Private _dsProtocolo As String
    Private _hrAutorizacao As DateTime
    Private _hrEvento As DateTime
    Private _icSincronizado As Boolean
    Private _noNsu As Int32
    Private _noSequenciaEvento As Int32
    Private _noTipoEvento As Int32
    Private _noVersaoLeiaute As Decimal
    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    ' Variavei de conexao com banco de dados
    Private _BDados As BancoDeDados

    ' Flag indicando se encontra alterado
    Private _icFoiAtualizado As Boolean = Nothing

    ''' <summary>
    ''' Construtor padrao da classe 
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub New(ByRef BDados As BancoDeDados)
        ' The connection object is kept as given, and clones made by _clonarObjeto receive
        ' this same BDados.
        _BDados = BDados
    End Sub


    ''' <summary>
    ''' Representatividade para o campo CdPessoaUsuaria da tabela de EventoNFe<br/>
    ''' Descrição Não inf
    ''' </summary>
    Public Property CdPessoaUsuaria() As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Int32)
            ' The setters raise the change flag only when the value really differs, so
            ' assigning the current value leaves FoiAtualizado as it was.
            If Not _cdPessoaUsuaria = Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Representatividade para o campo DsChaveNfe da tabela de EventoNFe<br/>
    ''' Descrição Não inf
    ''' </summary>
    Public Property DsChaveNfe() As String
        Get
            Return _dsChaveNfe
        End Get
        Set(ByVal Value As String)
            ' With Visual Basic string comparison, Nothing and String.Empty are equal, so
            ' switching between them is not counted as a change.
            If _dsChaveNfe <> Value Then
                _dsChaveNfe = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Representatividade para o campo DsCnpjOuCpf da tabela de EventoNFe<br/>
    ''' Descrição Não inf
    ''' </summary>
    Public Property DsCnpjOuCpf() As String
        Get
            Return _dsCnpjOuCpf
        End Get
        Set(ByVal Value As String)
            If _dsCnpjOuCpf <> Value Then
                _dsCnpjOuCpf = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Representatividade para o campo DsEvento da tabela de EventoNFe<br/>
    ''' Descrição Não inf
    ''' </summary>
    Public Property DsEvento() As String
        Get
            Return _dsEvento
        End Get
        Set(ByVal Value As String)
            If _dsEvento <> Value Then
                _dsEvento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Representatividade para o campo DsProtocolo da tabela de EventoNFe<br/>
    ''' Descrição Não inf
    ''' </summary>
    Public Property DsProtocolo() As String
        Get
            Return _dsProtocolo
        End Get
        Set(ByVal Value As String)
            If _dsProtocolo <> Value Then
                _dsProtocolo = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Representatividade para o campo HrAutorizacao da tabela de EventoNFe<br/>
    ''' Descrição Não inf
    ''' </summary>
    Public Property HrAutorizacao() As DateTime
        Get
            Return _hrAutorizacao
        End Get
        Set(ByVal Value As DateTime)
            If Not _hrAutorizacao = Value Then
                _hrAutorizacao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Representatividade para o campo HrEvento da tabela de EventoNFe<br/>
    ''' Descrição Não inf
    ''' </summary>
    Public Property HrEvento() As DateTime
        Get
            Return _hrEvento
        End Get
        Set(ByVal Value As DateTime)
            If Not _hrEvento = Value Then
                _hrEvento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Representatividade para o campo IcSincronizado da tabela de EventoNFe<br/>
    ''' Descrição Não inf
    ''' </summary>
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If Not _icSincronizado = Value Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Representatividade para o campo NoNsu da tabela de EventoNFe<br/>
    ''' Descrição Não inf
    ''' </summary>
    Public Property NoNsu() As Int32
        Get
            Return _noNsu
        End Get
        Set(ByVal Value As Int32)
            If Not _noNsu = Value Then
                _noNsu = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Representatividade para o campo NoSequenciaEvento da tabela de EventoNFe<br/>
    ''' Descrição Não inf
    ''' </summary>
    Public Property NoSequenciaEvento() As Int32
        Get
            Return _noSequenciaEvento
        End Get
        Set(ByVal Value As Int32)
            If Not _noSequenciaEvento = Value Then
                _noSequenciaEvento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Representatividade para o campo NoTipoEvento da tabela de EventoNFe<br/>
    ''' Descrição Não inf
    ''' </summary>
    Public Property NoTipoEvento() As Int32
        Get
            Return _noTipoEvento
        End Get
        Set(ByVal Value As Int32)
            If Not _noTipoEvento = Value Then
                _noTipoEvento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Representatividade para o campo NoVersaoLeiaute da tabela de EventoNFe<br/>
    ''' Descrição Não inf
    ''' </summary>
    Public Property NoVersaoLeiaute() As Decimal
        Get
            Return _noVersaoLeiaute
        End Get
        Set(ByVal Value As Decimal)
            If Not _noVersaoLeiaute = Value Then
                _noVersaoLeiaute = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Representatividade para o campo NoCheckSum da tabela de EventoNFe<br/>
    ''' Descrição Não inf
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)
            ' Unlike the column properties, this setter never raises the change flag. The
            ' checksum is also neither copied by _clonarObjeto nor compared by _objetoEIgual.
            _noCheckSum = value
        End Set
    End Property
    ''' <summary>
    ''' Informa o estado do objeto, alteração, inclusão ou exclusão
    ''' </summary>
    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            ' The edit state and the sync flag do not touch the change flag.
            _noEdicaoObjeto = value
        End Set
    End Property
    ''' <summary>
    ''' Informa se o objeto esta sendo sincronizado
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
    ''' Encontra-se disponível para que possa ser consultado e passado como parâmetro para as transacoes das classes DAL de acesso a dados
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            BDados = _BDados
        End Get
    End Property


    ''' <summary>
    ''' Limpa as propriedades do objeto
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Limpar()
        ' The fields are written directly rather than through the properties, so Limpar leaves
        ' the change flag, NoNota, NoEdicaoObjeto and IcSincronizando as they were. Nothing
        ' gives 0 for the numbers and False for the booleans.
        _cdPessoaUsuaria = Nothing
        _dsChaveNfe = String.Empty
        _dsCnpjOuCpf = String.Empty
        _dsEvento = String.Empty
        _dsProtocolo = String.Empty
        ' MinValue matches what _consultar stores for a null date column. A cleared object and
        ' a loaded row with null dates therefore compare equal.
        _hrAutorizacao = DateTime.MinValue
        _hrEvento = DateTime.MinValue
        _icSincronizado = Nothing
        _noNsu = Nothing
        _noSequenciaEvento = Nothing
        _noTipoEvento = Nothing
        _noVersaoLeiaute = Nothing
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' Informa se o objeto foi atualizado sem ser gravado no Banco de Dados
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Define qual objeto de conexão (BancoDeDados) deve ser utilizado pelo objeto
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Verifica os atributos com valores que posteriormente serão identificadores e garante que nenhum valor inválido seja fornecido
    ''' </summary>
    Friend Sub _consultar()
        ' The key is CdPessoaUsuaria plus NoNsu, and zero in either part counts as not
        ' supplied.
        If CdPessoaUsuaria = 0 OrElse NoNsu = 0 Then
            Throw New Exception("Erro na consulta da EventoNFe, não foi informado o código para pesquisa")
        End If

        Dim dal As IEventoNFeDAL = FabricaDeDados.FabricarEventoNFeDAL()
        Dim dr As DbDataReader = Nothing

        Try
            dr = dal._consultar(BDados, CdPessoaUsuaria, NoNsu, "", "", "", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' When no row matches, the properties keep their current values and no error is
            ' raised.
            If dr.Read() Then
                If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                    CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                Else
                    CdPessoaUsuaria = Nothing
                End If
                If Not dr("Ds_ChaveNfe") Is DBNull.Value Then
                    DsChaveNfe = CStr(dr("Ds_ChaveNfe"))
                Else
                    DsChaveNfe = String.Empty
                End If
                If Not dr("Ds_CnpjOuCpf") Is DBNull.Value Then
                    DsCnpjOuCpf = CStr(dr("Ds_CnpjOuCpf"))
                Else
                    DsCnpjOuCpf = String.Empty
                End If
                If Not dr("Ds_Evento") Is DBNull.Value Then
                    DsEvento = CStr(dr("Ds_Evento"))
                Else
                    DsEvento = String.Empty
                End If
                If Not dr("Ds_Protocolo") Is DBNull.Value Then
                    DsProtocolo = CStr(dr("Ds_Protocolo"))
                Else
                    DsProtocolo = String.Empty
                End If
                If Not dr("Hr_Autorizacao") Is DBNull.Value Then
                    HrAutorizacao = CDate(dr("Hr_Autorizacao"))
                Else
                    ' Assigning Nothing to a DateTime stores DateTime.MinValue.
                    HrAutorizacao = Nothing
                End If
                If Not dr("Hr_Evento") Is DBNull.Value Then
                    HrEvento = CDate(dr("Hr_Evento"))
                Else
                    HrEvento = Nothing
                End If
                If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                    IcSincronizado = CBool(dr("Ic_Sincronizado"))
                Else
                    IcSincronizado = Nothing
                End If
                If Not dr("No_Nsu") Is DBNull.Value Then
                    NoNsu = CInt(dr("No_Nsu"))
                Else
                    NoNsu = Nothing
                End If
                If Not dr("No_SequenciaEvento") Is DBNull.Value Then
                    NoSequenciaEvento = CInt(dr("No_SequenciaEvento"))
                Else
                    NoSequenciaEvento = Nothing
                End If
                If Not dr("No_TipoEvento") Is DBNull.Value Then
                    NoTipoEvento = CInt(dr("No_TipoEvento"))
                Else
                    NoTipoEvento = Nothing
                End If
                If Not dr("No_VersaoLeiaute") Is DBNull.Value Then
                    NoVersaoLeiaute = CDec(dr("No_VersaoLeiaute"))
                Else
                    NoVersaoLeiaute = Nothing
                End If
                If Not dr("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = CInt(dr("No_CheckSum"))
                Else
                    ' CInt(Nothing) is 0, the same value Limpar leaves in the checksum.
                    NoCheckSum = CInt(Nothing)
                End If

            End If
            ' This must run after the loads above, because each setter raises the flag when
            ' the stored value differs from the one in memory. It also runs when no row was
            ' found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed even when one of the conversions above fails.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Persiste objeto na base de dados, caso já exista o registro no banco de dados é feita a atualização da informação, caso contrário é feita inclusão
    ''' </summary>
    Friend Sub _salvar()
        Dim EventoNFeDAL As IEventoNFeDAL

        Try

            ' An explicit edit state decides the operation. The key is looked up only when the
            ' state is neither Incluir nor Alterar.
            If Me.NoEdicaoObjeto = TipoEdicao.Incluir Then

                _incluir()

            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alterar Then

                _alterar()

            Else

                EventoNFeDAL = FabricaDeDados.FabricarEventoNFeDAL()
                ' Existence is checked by the same key that _consultar and _excluir use,
                ' CdPessoaUsuaria plus NoNsu.
                If EventoNFeDAL._existe(BDados, Me.CdPessoaUsuaria, Me.NoNsu) Then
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
    ''' Persiste objeto na base de dados, inclui um novo registro
    ''' </summary>
    Friend Function _incluir() As Int32
        Dim dal As IEventoNFeDAL
        Try
            dal = FabricaDeDados.FabricarEventoNFeDAL()
            ' Validation runs before the insert, so a validation error stops the write.
            ' Validation is skipped while IcSincronizando is True.
            _validar()

            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Persiste objeto na base de dados, é feita a alteração do registro no banco de dados 
    ''' </summary>
    Friend Function _alterar()
        Dim dal As IEventoNFeDAL
        Try
            ' Validation comes before the comparison, so an invalid object fails even when it
            ' matches the stored row.
            _validar()
            dal = FabricaDeDados.FabricarEventoNFeDAL()

            ' The update is sent only when a compared column differs from the stored row. A
            ' change made only to NoCheckSum or NoNota is not written by this path.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Exclui registro na base de dados que representa os dados contidos nas propriedades do objeto
    ''' </summary>
    Friend Sub _excluir()
        Dim dal As IEventoNFeDAL

        Try
            dal = FabricaDeDados.FabricarEventoNFeDAL()
            ' The delete uses only the key and does not run _validar.
            dal._excluir(BDados, Me.CdPessoaUsuaria, Me.NoNsu)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Valida objeto para o BD
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim eventoNFeOld As EventoNFeBO
        ' The clone carries the key so that _consultar can find the stored row and overwrite
        ' the clone's other values. If no row exists, the clone keeps the copied values,
        ' compares equal, and no update is sent. _consultar throws when either part of the key
        ' is zero.
        eventoNFeOld = _clonarObjeto()
        eventoNFeOld._consultar()
        Return Not _objetoEIgual(eventoNFeOld)
    End Function
    ''' <summary>
    ''' Cria uma cópia do objeto com os mesmos valores
    ''' </summary>
    Friend Function _clonarObjeto() As EventoNFeBO
        Dim eventoNFeClone As EventoNFeBO
        eventoNFeClone = New EventoNFeBO(BDados)
        ' NoCheckSum, NoNota, NoEdicaoObjeto and IcSincronizando are not copied. The setters
        ' raise the clone's change flag, and _consultar clears it again.
        With eventoNFeClone
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsChaveNfe = Me.DsChaveNfe
            .DsCnpjOuCpf = Me.DsCnpjOuCpf
            .DsEvento = Me.DsEvento
            .DsProtocolo = Me.DsProtocolo
            .HrAutorizacao = Me.HrAutorizacao
            .HrEvento = Me.HrEvento
            .IcSincronizado = Me.IcSincronizado
            .NoNsu = Me.NoNsu
            .NoSequenciaEvento = Me.NoSequenciaEvento
            .NoTipoEvento = Me.NoTipoEvento
            .NoVersaoLeiaute = Me.NoVersaoLeiaute
        End With
        Return eventoNFeClone
    End Function
    ''' <summary>
    ''' Compara dois objetos e retorna se os mesmos são iguais
    ''' </summary>
    Friend Function _objetoEIgual(ByVal EventoNFeBO As EventoNFeBO) As Boolean
        With EventoNFeBO
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
            ' Nothing and String.Empty compare equal here, just as in the setters.
            If Not .DsChaveNfe = Me.DsChaveNfe Then Return False
            If Not .DsCnpjOuCpf = Me.DsCnpjOuCpf Then Return False
            If Not .DsEvento = Me.DsEvento Then Return False
            If Not .DsProtocolo = Me.DsProtocolo Then Return False
            ' DateTime equality is exact to the tick. If the stored value keeps less precision
            ' than the value in memory, the row counts as changed.
            If Not .HrAutorizacao = Me.HrAutorizacao Then Return False
            If Not .HrEvento = Me.HrEvento Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
            If Not .NoNsu = Me.NoNsu Then Return False
            If Not .NoSequenciaEvento = Me.NoSequenciaEvento Then Return False
            If Not .NoTipoEvento = Me.NoTipoEvento Then Return False
            ' Decimal equality ignores scale, so 1.0 and 1.00 compare equal.
            If Not .NoVersaoLeiaute = Me.NoVersaoLeiaute Then Return False
        End With

        Return True
    End Function

    ''' <summary>
    ''' Verifica se já existe um identificador para a classe. Caso exista retorna o valor encontrado, caso não exista, retorna 0
    ''' </summary>
    Private Function _consultarIdentificadorEventoNFe(ByRef dal As IEventoNFeDAL) As Int32
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Referencia o relacionamento com a notas através do evento
    ''' </summary>
    Private _noNota As Integer
    Public Property NoNota() As Integer
        Get
            Return _noNota
        End Get
        Set(ByVal Value As Integer)
            ' NoNota raises the change flag like the column properties. It is not cleared by
            ' Limpar, copied by _clonarObjeto or compared by _objetoEIgual.
            If Not _noNota = Value Then
                _noNota = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Verifica em todas as propriedades da classe para garantir que nenhum valor inválido será fornecido à camada de persistência.
    ''' </summary>
    Private Sub _validar()
        Dim dal As IEventoNFeDAL = FabricaDeDados.FabricarEventoNFeDAL()
        Dim listaExvo As New List(Of ExceptionValidacaoVO)
        Dim temErro As Boolean = False

        ' não validar enquanto estiver sincronizando
        If IcSincronizando Then
            Exit Sub
        End If

        If temErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.NoNsu.ToString), Nothing, listaExvo)
        End If
    End Sub

End Class
