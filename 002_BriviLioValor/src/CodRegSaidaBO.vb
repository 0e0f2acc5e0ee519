' Holds one record keyed by CdCfop, CdPessoaUsuaria, TpProduto and TpRecebimento, and moves it to
' and from storage through an ICodRegSaidaDAL that FabricaDeDados builds for each operation.
' Tracked setters raise a dirty flag only when a value really changes, and _consultar loads the
' first matching row and then clears that flag. _salvar picks insert or update from
' NoEdicaoObjeto, or else by asking the DAL whether the key exists. Both paths validate first, and
' updates reload a clone from storage and write only when it differs from this object. Every DAL
' call uses the BancoDeDados set by the constructor or by DefinirBDados.
#Region "Imports"
Imports System.Data.Common
Imports BriviLio.Valor.DataAccess

#End Region

Public Class CodRegSaidaBO

#Region "Atributos"

    Private _cdCfop As String
    Private _cdCodIntegrado As Int32
    Private _cdContabil As String
    Private _cdPessoaUsuaria As Int32
    Private _icSincronizado As Boolean
    Private _nmDescProduto As String
    Private _nmDescRecebimento As String
    Private _tpProduto As Byte
    Private _tpRecebimento As Byte
    ''' <summary>
    ''' Filled from the No_CheckSum column by _consultar. In tpedAlterar mode _validar compares it
    ''' with the value now stored. Its setter leaves the dirty flag alone, and the change comparison
    ''' ignores it.
    ''' </summary>
    Private _noCheckSum as Integer
    ''' <summary>
    ''' Chooses the path in _salvar, and when it is tpedAlterar it turns on the checksum comparison
    ''' in _validar.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' While True, _validar returns at once, so inserts and updates reach the DAL with no checks at
    ''' all.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag: Nothing for a Boolean is False, so a new object starts clean. Tracked setters
    ''' raise it and _consultar clears it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer

#End Region

#Region "Construtores"

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    Public Property CdCfop As String
        Get
            Return _cdCfop
        End Get
        Set(value As String)
            ' VB string equality treats Nothing and String.Empty as equal, so switching between
            ' them does not mark the object as updated. The other string setters behave the same
            ' way.
            If _cdCfop <> value Then
                _cdCfop = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCodIntegrado As Int32
        Get
            Return _cdCodIntegrado
        End Get
        Set(value As Int32)
            If _cdCodIntegrado <> value Then
                _cdCodIntegrado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdContabil As String
        Get
            Return _cdContabil
        End Get
        Set(value As String)
            If _cdContabil <> value Then
                _cdContabil = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Int32)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmDescProduto As String
        Get
            Return _nmDescProduto
        End Get
        Set(value As String)
            If _nmDescProduto <> value Then
                _nmDescProduto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmDescRecebimento As String
        Get
            Return _nmDescRecebimento
        End Get
        Set(value As String)
            If _nmDescRecebimento <> value Then
                _nmDescRecebimento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property TpProduto As Byte
        Get
            Return _tpProduto
        End Get
        Set(value As Byte)
            If _tpProduto <> value Then
                _tpProduto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property TpRecebimento As Byte
        Get
            Return _tpRecebimento
        End Get
        Set(value As Byte)
            If _tpRecebimento <> value Then
                _tpRecebimento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Metodos Públicos"

    ''' <summary>
    ''' Writes the fields directly and bypasses the setters, so the dirty flag keeps its value.
    ''' Numbers, Bytes and Booleans go to their zero defaults and strings to String.Empty.
    ''' NoEdicaoObjeto, IcSincronizando and BDados are left as they are.
    ''' </summary>
    Public Sub Limpar()
        _cdCfop = String.Empty
        _cdCodIntegrado = Nothing
        _cdContabil = String.Empty
        _cdPessoaUsuaria = Nothing
        _icSincronizado = Nothing
        _nmDescProduto = String.Empty
        _nmDescRecebimento = String.Empty
        _tpProduto = Nothing
        _tpRecebimento = Nothing
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' True once any tracked setter has changed a value since construction or since the last
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Metodos Friends"

    Friend Sub _consultar()
        ' The full key is required. For Byte, Nothing means 0, so both type checks demand a
        ' non-zero value. For example, TpProduto = 3 with TpRecebimento = 0 throws before the
        ' database is touched.
        If CdCfop = String.Empty OrElse Not CdPessoaUsuaria <> 0 OrElse Not TpProduto <> Nothing OrElse TpRecebimento = Nothing Then
            Throw New Exception("Erro na consulta da CodRegSaida, não foi informado o código para pesquisa")
        End If

        Dim dal As ICodRegSaidaDAL
        dal = FabricaDeDados.FabricarCodRegSaidaDAL

        Dim dr As DbDataReader = Nothing
        Try
            ' Only the first row the DAL returns for the four key values is used.
            dr = dal._consultar(BDados, CdCfop, CdPessoaUsuaria, TpProduto, TpRecebimento)

            ' If no row comes back, the fields keep their current values, yet the dirty flag is
            ' still cleared below.
            If dr.Read() Then
                If dr("Cd_Cfop") IsNot DBNull.Value Then
                    ' Each column is loaded through its setter. DBNull becomes String.Empty for
                    ' text and the type default for numbers and Booleans.
                    CdCfop = dr("Cd_Cfop")
                Else
                    CdCfop = String.Empty
                End If
                If dr("Cd_CodIntegrado") IsNot DBNull.Value Then
                    CdCodIntegrado = dr("Cd_CodIntegrado")
                Else
                    CdCodIntegrado = Nothing
                End If
                If dr("Cd_Contabil") IsNot DBNull.Value Then
                    CdContabil = dr("Cd_Contabil")
                Else
                    CdContabil = String.Empty
                End If
                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = Nothing
                End If
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = dr("Ic_Sincronizado")
                Else
                    IcSincronizado = Nothing
                End If
                If dr("Nm_DescProduto") IsNot DBNull.Value Then
                    NmDescProduto = dr("Nm_DescProduto")
                Else
                    NmDescProduto = String.Empty
                End If
                If dr("Nm_DescRecebimento") IsNot DBNull.Value Then
                    NmDescRecebimento = dr("Nm_DescRecebimento")
                Else
                    NmDescRecebimento = String.Empty
                End If
                If dr("Tp_Produto") IsNot DBNull.Value Then
                    TpProduto = dr("Tp_Produto")
                Else
                    TpProduto = Nothing
                End If
                If dr("Tp_Recebimento") IsNot DBNull.Value Then
                    TpRecebimento = dr("Tp_Recebimento")

                Else
                    TpRecebimento = Nothing
                End If

                If dr("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = dr("No_CheckSum")
                Else
                    NoCheckSum = Nothing
                End If
            End If
            ' The setters above raised the flag while loading, so it is reset here to mark the
            ' object as matching storage.
            _icFoiAtualizado = False

        Catch ex As Exception

            Throw ex

        Finally
            ' The reader is closed whether the query succeeded or threw.
            If Not dr Is Nothing Then dr.Close()
        End Try

    End Sub

    Friend Sub _salvar()

        Try
            ' An explicit edit mode decides first, and for any other mode the DAL existence check
            ' decides. On that check path NoEdicaoObjeto is not tpedAlterar, so _validar skips the
            ' checksum comparison even when the row exists.
            If NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.tpedIncluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.tpedAlterar Then
                _alterar()
            Else
                Dim dal As ICodRegSaidaDAL = FabricaDeDados.FabricarCodRegSaidaDAL
                If dal._existe(BDados, CdCfop, CdPessoaUsuaria, TpProduto, TpRecebimento) Then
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
    ''' Validates and then hands the whole object to the DAL insert. No identifier is fetched here,
    ''' so the key must already be complete.
    ''' </summary>
    Friend Function _incluir() As Int32

        Try
            Dim dal As ICodRegSaidaDAL = FabricaDeDados.FabricarCodRegSaidaDAL
            _validar()

            dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validation runs first, so a stale checksum or a missing key stops the update. The DAL write
    ''' happens only when the stored row differs from this object.
    ''' </summary>
    Friend Function _alterar()

        Try
            _validar()

            Dim dal As ICodRegSaidaDAL = FabricaDeDados.FabricarCodRegSaidaDAL

            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As ICodRegSaidaDAL = FabricaDeDados.FabricarCodRegSaidaDAL
            ' Deletes by the four key values now held; the other fields play no part.
            dal._excluir(BDados, CdCfop, CdPessoaUsuaria, TpProduto, TpRecebimento)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


#End Region

#Region "MétodosPrivados"

    ''' <summary>
    ''' Copies this object, reloads the copy from storage and compares the two. If the key finds no
    ''' row, the copy keeps the copied values, compares equal and so reports no change.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim obj As CodRegSaidaBO = _clonarObjeto()
        obj._consultar()
        Return Not _objetoEIgual(obj)
    End Function

    ''' <summary>
    ''' The clone shares BDados and copies the nine fields that _objetoEIgual compares. NoCheckSum,
    ''' NoEdicaoObjeto and IcSincronizando stay at their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As CodRegSaidaBO
        Dim clone As New CodRegSaidaBO(BDados)
        With clone
            .CdCfop = CdCfop
            .CdCodIntegrado = CdCodIntegrado
            .CdContabil = CdContabil
            .CdPessoaUsuaria = CdPessoaUsuaria
            .IcSincronizado = IcSincronizado
            .NmDescProduto = NmDescProduto
            .NmDescRecebimento = NmDescRecebimento
            .TpProduto = TpProduto
            .TpRecebimento = TpRecebimento
        End With
        Return clone
    End Function

    ''' <summary>
    ''' Compares the same nine fields and stops at the first difference. Strings use VB equality, so
    ''' Nothing equals String.Empty.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal CodRegSaidaBO As CodRegSaidaBO) As Boolean
        With CodRegSaidaBO
            If Not .CdCfop = CdCfop Then
                Return False
            ElseIf Not .CdCodIntegrado = CdCodIntegrado Then
                Return False
            ElseIf Not .CdContabil = CdContabil Then
                Return False
            ElseIf Not .CdPessoaUsuaria = CdPessoaUsuaria Then
                Return False
            ElseIf Not .IcSincronizado = IcSincronizado Then
                Return False
            ElseIf Not .NmDescProduto = NmDescProduto Then
                Return False
            ElseIf Not .NmDescRecebimento = NmDescRecebimento Then
                Return False
            ElseIf Not .TpProduto = TpProduto Then
                Return False
            ElseIf Not .TpRecebimento = TpRecebimento Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

    ''' <summary>
    ''' Returns whatever identifier the DAL reports for the current BancoDeDados.
    ''' </summary>
    Private Function _consultarIdentificadorCodRegSaida(ByRef dal As ICodRegSaidaDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Collects each failed rule into ListErrors and throws a single ErroValidacaoException
    ''' carrying the whole list, so a caller sees every problem at once.
    ''' </summary>
    Private Sub _validar()

        Dim dal As ICodRegSaidaDAL = FabricaDeDados.FabricarCodRegSaidaDAL

        Dim ListErrors As New List(Of ExceptionValidacaoVO)
        Dim ErroValidacao As Boolean = False

        If IcSincronizando Then
            Exit Sub
        End If

        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.tpedAlterar Then

            ' Optimistic check: the checksum stored now for the key must equal the one loaded
            ' earlier. For example, loaded 17 but stored 18 means another save came in between,
            ' and the update is refused.
            Dim NoCheckSumLido As Integer = dal._obterNoCheckSum(BDados, CdCfop,CdPessoaUsuaria,TpProduto,TpRecebimento)

            If NoCheckSumLido <> NoCheckSum Then
                ListErrors.Add(New ExceptionValidacaoVO("TpRecebimento", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                ErroValidacao = True
            End If

        End If


        ' Zero counts as missing for the Int32 and Byte keys because Nothing is their default, so
        ' a real key value of 0 cannot pass.
        If CdPessoaUsuaria = Nothing Then
            ListErrors.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            ErroValidacao = True
        End If

        If CdCfop = String.Empty Then
            ListErrors.Add(New ExceptionValidacaoVO("CdCfop", "Obrigatório"))
            ErroValidacao = True
        End If

        If TpProduto = Nothing Then
            ListErrors.Add(New ExceptionValidacaoVO("TpProduto", "Obrigatório"))
            ErroValidacao = True
        End If

        If TpRecebimento = Nothing Then
            ListErrors.Add(New ExceptionValidacaoVO("TpRecebimento", "Obrigatório"))
            ErroValidacao = True
        End If

        If ErroValidacao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da CodRegSaida {0}", CdCfop), Nothing, ListErrors)
        End If

    End Sub

#End Region

End Class
