' Holds one record keyed by CdPessoaUsuaria and NoColetaDeSangria, and moves it to and from
' storage through an IColetaDeSangriaDAL that FabricaDeDados builds for each operation. Tracked
' setters raise a dirty flag only on real changes, and _consultar loads the first matching row and
' then clears it. _salvar sends the object to insert or update by NoEdicaoObjeto, or else by
' whether the key already exists. Inserts take NoColetaDeSangria from the DAL when it is zero.
' Updates write only when a reloaded clone differs from this object, and every DAL call uses the
' BancoDeDados set by the constructor or DefinirBDados.
#Region "Imports"
Imports System.Data.Common
Imports BriviLio.Valor.DataAccess

#End Region

Public Class ColetaDeSangriaBO

#Region "Atributos"

    Private _conexao As DbConnection
    Private _cdPessoaUsuaria As Int32
    Private _dsObservacao As String
    Private _dtColetaSangria As Date
    Private _icSincronizado As Boolean
    Private _noColetaDeSangria As Int32
    Private _noLanCcBancaria As Int32
    Private _cdTipoSangria As Int32
    ''' <summary>
    ''' Filled from No_CheckSum by _consultar. Its setter leaves the dirty flag alone, and the
    ''' change comparison ignores it.
    ''' </summary>
    Private _noCheckSum as Integer
    ''' <summary>
    ''' Chooses between insert, update and the existence check in _salvar.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' While True, _validar returns at once.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Nothing for a Boolean is False, so a new object starts clean until a tracked setter changes
    ''' a value.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

#End Region

#Region "Construtores"

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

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

    Public Property DsObservacao As String
        Get
            Return _dsObservacao
        End Get
        Set(value As String)
            If _dsObservacao <> value Then
                _dsObservacao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Date is a value type, so Nothing here means its default value. DBNull loads and Limpar both
    ''' produce that default.
    ''' </summary>
    Public Property DtColetaSangria As Date
        Get
            Return _dtColetaSangria
        End Get
        Set(value As Date)
            If _dtColetaSangria <> value Then
                _dtColetaSangria = Value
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

    Public Property NoColetaDeSangria As Int32
        Get
            Return _noColetaDeSangria
        End Get
        Set(value As Int32)
            If _noColetaDeSangria <> value Then
                _noColetaDeSangria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoLanCcBancaria As Int32
        Get
            Return _noLanCcBancaria
        End Get
        Set(value As Int32)
            If _noLanCcBancaria <> value Then
                _noLanCcBancaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoSangria As Int32
        Get
            Return _cdTipoSangria
        End Get
        Set(value As Int32)
            If _cdTipoSangria <> value Then
                _cdTipoSangria = Value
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
    ''' Writes the fields directly, so the dirty flag is not changed. NoEdicaoObjeto,
    ''' IcSincronizando and BDados are kept.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = Nothing
        _dsObservacao = String.Empty
        _dtColetaSangria = Nothing
        _icSincronizado = Nothing
        _noColetaDeSangria = Nothing
        _noLanCcBancaria = Nothing
        _cdTipoSangria = Nothing
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' True once a tracked setter has changed a value since construction or the last _consultar.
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
        ' Both key parts must be non-zero. Nothing for Int32 is 0, so NoColetaDeSangria = 0 throws
        ' before any query.
        If Not CdPessoaUsuaria <> 0 OrElse Not NoColetaDeSangria <> Nothing Then
            Throw New Exception("Erro na consulta da ColetaDeSangria, não foi informado o código para pesquisa")
        End If

        Dim dal As IColetaDeSangriaDAL
        dal = FabricaDeDados.FabricarColetaDeSangriaDAL

        Dim dr As DbDataReader = Nothing
        Try
            ' The two trailing DAL arguments are passed as Nothing, and only the first row read is
            ' used.
            dr = dal._consultar(BDados, CdPessoaUsuaria, NoColetaDeSangria, Nothing, Nothing)

            ' With no row the fields stay as they were, but the flag is still reset below.
            If dr.Read() Then
                ' Each column is loaded through its setter. DBNull becomes String.Empty for text
                ' and the type default for numbers, dates and Booleans.
                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = Nothing
                End If
                If dr("Ds_Observacao") IsNot DBNull.Value Then
                    DsObservacao = dr("Ds_Observacao")
                Else
                    DsObservacao = String.Empty
                End If
                If dr("Dt_ColetaSangria") IsNot DBNull.Value Then
                    DtColetaSangria = dr("Dt_ColetaSangria")
                Else
                    DtColetaSangria = Nothing
                End If
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = dr("Ic_Sincronizado")
                Else
                    IcSincronizado = Nothing
                End If
                If dr("No_ColetaDeSangria") IsNot DBNull.Value Then
                    NoColetaDeSangria = dr("No_ColetaDeSangria")
                Else
                    NoColetaDeSangria = Nothing
                End If
                If dr("No_LanCcBancaria") IsNot DBNull.Value Then
                    NoLanCcBancaria = dr("No_LanCcBancaria")
                Else
                    NoLanCcBancaria = Nothing
                End If
                If dr("Cd_TipoSangria") IsNot DBNull.Value Then
                    CdTipoSangria = dr("Cd_TipoSangria")
                Else
                    CdTipoSangria = Nothing
                End If

                If dr("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = dr("No_CheckSum")
                Else
                    NoCheckSum = Nothing
                End If
            End If
            ' Loading went through the setters, which raised the flag, so it is cleared here to
            ' mark the object as matching storage.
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
            ' An explicit edit mode decides first. Otherwise the DAL checks whether the two key
            ' values already exist, and that chooses update or insert.
            If NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.tpedIncluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.tpedAlterar Then
                _alterar()
            Else
                Dim dal As IColetaDeSangriaDAL = FabricaDeDados.FabricarColetaDeSangriaDAL
                If dal._existe(BDados, CdPessoaUsuaria, NoColetaDeSangria) Then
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
    ''' _validar runs before an identifier is assigned, so it sees NoColetaDeSangria exactly as the
    ''' caller set it.
    ''' </summary>
    Friend Function _incluir() As Int32

        Try
            Dim dal As IColetaDeSangriaDAL = FabricaDeDados.FabricarColetaDeSangriaDAL
            _validar()

            ' Zero means no number yet. For example, with NoColetaDeSangria = 0 and the DAL
            ' reporting 42, the record is inserted as 42 and 42 is returned. A non-zero value is
            ' kept as given.
            If NoColetaDeSangria = Nothing Then
                NoColetaDeSangria = _consultarIdentificadorColetaDeSangria(dal)
            End If

            dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
        Return NoColetaDeSangria
    End Function

    ''' <summary>
    ''' Returns NoColetaDeSangria whether or not a write took place.
    ''' </summary>
    Friend Function _alterar()

        Try
            _validar()

            Dim dal As IColetaDeSangriaDAL = FabricaDeDados.FabricarColetaDeSangriaDAL

            ' Compares with the stored row through a reloaded clone, and unchanged records skip
            ' the DAL update.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            Else
                Return NoColetaDeSangria
            End If

        Catch ex As Exception
            Throw ex
        End Try
        Return NoColetaDeSangria
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As IColetaDeSangriaDAL = FabricaDeDados.FabricarColetaDeSangriaDAL
            ' Deletes by the two key values only.
            dal._excluir(BDados, CdPessoaUsuaria, NoColetaDeSangria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


#End Region

#Region "MétodosPrivados"

    ''' <summary>
    ''' Copies this object, reloads the copy from storage and compares the two. If no row matches,
    ''' the copy keeps the copied values and the result is no change.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim obj As ColetaDeSangriaBO = _clonarObjeto()
        obj._consultar()
        Return Not _objetoEIgual(obj)
    End Function

    ''' <summary>
    ''' Copies the seven fields that _objetoEIgual compares. NoCheckSum, NoEdicaoObjeto and
    ''' IcSincronizando stay at their defaults on the clone.
    ''' </summary>
    Friend Function _clonarObjeto() As ColetaDeSangriaBO
        Dim clone As New ColetaDeSangriaBO(BDados)
        With clone
            .CdPessoaUsuaria = CdPessoaUsuaria
            .DsObservacao = DsObservacao
            .DtColetaSangria = DtColetaSangria
            .IcSincronizado = IcSincronizado
            .NoColetaDeSangria = NoColetaDeSangria
            .NoLanCcBancaria = NoLanCcBancaria
            .CdTipoSangria = CdTipoSangria
        End With
        Return clone
    End Function

    ''' <summary>
    ''' Equality over those seven fields, stopping at the first difference. DsObservacao uses VB
    ''' string equality, so Nothing equals String.Empty.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ColetaDeSangriaBO As ColetaDeSangriaBO) As Boolean
        With ColetaDeSangriaBO
            If Not .CdPessoaUsuaria = CdPessoaUsuaria Then
                Return False
            ElseIf Not .DsObservacao = DsObservacao Then
                Return False
            ElseIf Not .DtColetaSangria = DtColetaSangria Then
                Return False
            ElseIf Not .IcSincronizado = IcSincronizado Then
                Return False
            ElseIf Not .NoColetaDeSangria = NoColetaDeSangria Then
                Return False
            ElseIf Not .NoLanCcBancaria = NoLanCcBancaria Then
                Return False
            ElseIf Not .CdTipoSangria = CdTipoSangria Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

    ''' <summary>
    ''' Returns the identifier the DAL reports for the current BancoDeDados; _incluir uses it when
    ''' NoColetaDeSangria is zero.
    ''' </summary>
    Private Function _consultarIdentificadorColetaDeSangria(ByRef dal As IColetaDeSangriaDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Returns at once while IcSincronizando is set. Otherwise any errors in ListErrors are thrown
    ''' together in one ErroValidacaoException.
    ''' </summary>
    Private Sub _validar()

        Dim dal As IColetaDeSangriaDAL = FabricaDeDados.FabricarColetaDeSangriaDAL

        Dim ListErrors As New List(Of ExceptionValidacaoVO)
        Dim ErroValidacao As Boolean = False

        If IcSincronizando Then
            Exit Sub
        End If

        If ErroValidacao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", NoColetaDeSangria.ToString), Nothing, ListErrors)
        End If

    End Sub

#End Region

End Class
