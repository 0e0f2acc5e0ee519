' Holds one record keyed by CdConPag and CdPessoaUsuaria, with up to five periods, each described
' by a start (QtDe), an end (QtA), a closing value (QtFechamento), a payment value (QtPagamento)
' and a text, plus a billing type and a day count. Rows are read, checked for existence, inserted,
' updated and deleted through the IConPagDAL that FabricaDeDados builds, and every one of those
' calls receives the BancoDeDados held in BDados. _salvar picks _incluir or _alterar, and both run
' _validar before writing. _alterar also writes only when _registroFoiAlterado, which loads a
' clone from the database and compares it with _objetoEIgual, finds a difference. The property
' setters set a shared flag that _consultar clears. Callers must fill both keys before _consultar,
' and should set DiaSelecionado before saving because it chooses the limits that _validar applies.
Imports System.Data.Common

Public Class ConPagBO

    Private _cdConPag As Integer
    Private _cdPessoaUsuaria As Integer
    Private _icSincronizado As Boolean
    Private _noTipoFaturamento As Integer
    ''' <summary>
    ''' End value of each of the five periods; _validar requires one of them to reach the closing
    ''' limit.
    ''' </summary>
    Private _qtA1 As Byte
    Private _qtA2 As Byte
    Private _qtA3 As Byte
    Private _qtA4 As Byte
    Private _qtA5 As Byte
    ''' <summary>
    ''' Start value of each period; QtDe1 must be 1 and each later start must follow the previous
    ''' end by exactly one.
    ''' </summary>
    Private _qtDe1 As Byte
    Private _qtDe2 As Byte
    Private _qtDe3 As Byte
    Private _qtDe4 As Byte
    Private _qtDe5 As Byte
    Private _qtDiasPrazo As Integer
    ''' <summary>
    ''' Closing value of each period; it is required and capped whenever the matching QtA is above
    ''' zero.
    ''' </summary>
    Private _qtFechamento1 As Byte
    Private _qtFechamento2 As Byte
    Private _qtFechamento3 As Byte
    Private _qtFechamento4 As Byte
    Private _qtFechamento5 As Byte
    ''' <summary>
    ''' Payment value of each period, checked by the same rules as the closing values.
    ''' </summary>
    Private _qtPagamento1 As Byte
    Private _qtPagamento2 As Byte
    Private _qtPagamento3 As Byte
    Private _qtPagamento4 As Byte
    Private _qtPagamento5 As Byte
    ''' <summary>
    ''' Text fields are loaded and cleared, but _validar does not check them and _objetoEIgual does
    ''' not compare them.
    ''' </summary>
    Private _dsTipoPeriodo As String
    Private _dsPeriodo1 As String
    Private _dsPeriodo2 As String
    Private _dsPeriodo3 As String
    Private _dsPeriodo4 As String
    Private _dsPeriodo5 As String
    ''' <summary>
    ''' Value read from No_CheckSum; during an update _validar compares it with the value the DAL
    ''' returns for the row.
    ''' </summary>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Chooses the save path in _salvar and turns on the checksum check in _validar.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns before any check runs.
    ''' </summary>
    Private _icSincronizando As Boolean

    ''' <summary>
    ''' Connection handed to every DAL call and to every clone made by _clonarObjeto.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag: set by the setters of the data properties and cleared at the end of _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer

    ''' <summary>
    ''' Only code in the same assembly can create instances, and each instance is bound to a
    ''' database object from the start.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)

        Me._BDados = BDados

    End Sub

    ''' <summary>
    ''' Every data property follows this pattern: the flag is raised only when the new value
    ''' differs, so assigning the current value leaves FoiAtualizado unchanged.
    ''' </summary>
    Public Property CdConPag As Integer
        Set(ByVal value As Integer)
            If Me._cdConPag <> value Then
                Me._cdConPag = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._cdConPag
        End Get
    End Property
    Public Property CdPessoaUsuaria As Integer
        Set(ByVal value As Integer)
            If Me._cdPessoaUsuaria <> value Then
                Me._cdPessoaUsuaria = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._cdPessoaUsuaria
        End Get
    End Property
    Public Property IcSincronizado As Boolean
        Set(ByVal value As Boolean)
            If Me._icSincronizado <> value Then
                Me._icSincronizado = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._icSincronizado
        End Get
    End Property
    Public Property NoTipoFaturamento As Integer
        Set(ByVal value As Integer)
            If Me._noTipoFaturamento <> value Then
                Me._noTipoFaturamento = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._noTipoFaturamento
        End Get
    End Property
    Public Property QtA1 As Byte
        Set(ByVal value As Byte)
            If Me._qtA1 <> value Then
                Me._qtA1 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._qtA1
        End Get
    End Property
    Public Property QtA2 As Byte
        Set(ByVal value As Byte)
            If Me._qtA2 <> value Then
                Me._qtA2 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._qtA2
        End Get
    End Property
    Public Property QtA3 As Byte
        Set(ByVal value As Byte)
            If Me._qtA3 <> value Then
                Me._qtA3 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._qtA3
        End Get
    End Property
    Public Property QtA4 As Byte
        Set(ByVal value As Byte)
            If Me._qtA4 <> value Then
                Me._qtA4 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._qtA4
        End Get
    End Property
    Public Property QtA5 As Byte
        Set(ByVal value As Byte)
            If Me._qtA5 <> value Then
                Me._qtA5 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._qtA5
        End Get
    End Property
    Public Property QtDe1 As Byte
        Set(ByVal value As Byte)
            If Me._qtDe1 <> value Then
                Me._qtDe1 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._qtDe1
        End Get
    End Property
    Public Property QtDe2 As Byte
        Set(ByVal value As Byte)
            If Me._qtDe2 <> value Then
                Me._qtDe2 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._qtDe2
        End Get
    End Property
    Public Property QtDe3 As Byte
        Set(ByVal value As Byte)
            If Me._qtDe3 <> value Then
                Me._qtDe3 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._qtDe3
        End Get
    End Property
    Public Property QtDe4 As Byte
        Set(ByVal value As Byte)
            If Me._qtDe4 <> value Then
                Me._qtDe4 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._qtDe4
        End Get
    End Property
    Public Property QtDe5 As Byte
        Set(ByVal value As Byte)
            If Me._qtDe5 <> value Then
                Me._qtDe5 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._qtDe5
        End Get
    End Property
    Public Property QtDiasPrazo As Integer
        Set(ByVal value As Integer)
            If Me._qtDiasPrazo <> value Then
                Me._qtDiasPrazo = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._qtDiasPrazo
        End Get
    End Property
    Public Property QtFechamento1 As Byte
        Set(ByVal value As Byte)
            If Me._qtFechamento1 <> value Then
                Me._qtFechamento1 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._qtFechamento1
        End Get
    End Property
    Public Property QtFechamento2 As Byte
        Set(ByVal value As Byte)
            If Me._qtFechamento2 <> value Then
                Me._qtFechamento2 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._qtFechamento2
        End Get
    End Property
    Public Property QtFechamento3 As Byte
        Set(ByVal value As Byte)
            If Me._qtFechamento3 <> value Then
                Me._qtFechamento3 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._qtFechamento3
        End Get
    End Property
    Public Property QtFechamento4 As Byte
        Set(ByVal value As Byte)
            If Me._qtFechamento4 <> value Then
                Me._qtFechamento4 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._qtFechamento4
        End Get
    End Property
    Public Property QtFechamento5 As Byte
        Set(ByVal value As Byte)
            If Me._qtFechamento5 <> value Then
                Me._qtFechamento5 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._qtFechamento5
        End Get
    End Property
    Public Property QtPagamento1 As Byte
        Set(ByVal value As Byte)
            If Me._qtPagamento1 <> value Then
                Me._qtPagamento1 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._qtPagamento1
        End Get
    End Property
    Public Property QtPagamento2 As Byte
        Set(ByVal value As Byte)
            If Me._qtPagamento2 <> value Then
                Me._qtPagamento2 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._qtPagamento2
        End Get
    End Property
    Public Property QtPagamento3 As Byte
        Set(ByVal value As Byte)
            If Me._qtPagamento3 <> value Then
                Me._qtPagamento3 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._qtPagamento3
        End Get
    End Property
    Public Property QtPagamento4 As Byte
        Set(ByVal value As Byte)
            If Me._qtPagamento4 <> value Then
                Me._qtPagamento4 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._qtPagamento4
        End Get
    End Property
    Public Property QtPagamento5 As Byte
        Set(ByVal value As Byte)
            If Me._qtPagamento5 <> value Then
                Me._qtPagamento5 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._qtPagamento5
        End Get
    End Property
    ''' <summary>
    ''' VB string comparison treats Nothing and String.Empty as equal, so replacing one with the
    ''' other does not raise the flag.
    ''' </summary>
    Public Property DsTipoPeriodo As String
        Set(ByVal value As String)
            If Me._dsTipoPeriodo <> value Then
                Me._dsTipoPeriodo = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._dsTipoPeriodo
        End Get
    End Property
    Public Property DsPeriodo1 As String
        Set(ByVal value As String)
            If Me._dsPeriodo1 <> value Then
                Me._dsPeriodo1 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._dsPeriodo1
        End Get
    End Property
    Public Property DsPeriodo2 As String
        Set(ByVal value As String)
            If Me._dsPeriodo2 <> value Then
                Me._dsPeriodo2 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._dsPeriodo2
        End Get
    End Property
    Public Property DsPeriodo3 As String
        Set(ByVal value As String)
            If Me._dsPeriodo3 <> value Then
                Me._dsPeriodo3 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._dsPeriodo3
        End Get
    End Property
    Public Property DsPeriodo4 As String
        Set(ByVal value As String)
            If Me._dsPeriodo4 <> value Then
                Me._dsPeriodo4 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._dsPeriodo4
        End Get
    End Property
    Public Property DsPeriodo5 As String
        Set(ByVal value As String)
            If Me._dsPeriodo5 <> value Then
                Me._dsPeriodo5 = value
                Me._icFoiAtualizado = True
            End If
        End Set
        Get
            Return Me._dsPeriodo5
        End Get
    End Property
    ''' <summary>
    ''' Unlike the data properties, this setter and the next two never raise the dirty flag, so
    ''' changing them alone does not make FoiAtualizado return True.
    ''' </summary>
    Public Property NoCheckSum As Int32
        Set(ByVal value As Int32)
            Me._noCheckSum = value
        End Set
        Get
            Return Me._noCheckSum
        End Get
    End Property
    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
        Get
            Return Me._noEdicaoObjeto
        End Get
    End Property
    Public Property IcSincronizando As Boolean
        Set(ByVal value As Boolean)
            Me._icSincronizando = value
        End Set
        Get
            Return Me._icSincronizando
        End Get
    End Property
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    ''' <summary>
    ''' Writes the fields directly rather than through the setters, so the dirty flag keeps its
    ''' value. Numeric and Boolean fields become 0 or False and strings become empty.
    ''' NoEdicaoObjeto, IcSincronizando, DiaSelecionado and the connection are left as they are.
    ''' </summary>
    Public Sub Limpar()
        Me._cdConPag = Nothing
        Me._cdPessoaUsuaria = Nothing
        Me._icSincronizado = Nothing
        Me._noTipoFaturamento = Nothing
        Me._qtA1 = Nothing
        Me._qtA2 = Nothing
        Me._qtA3 = Nothing
        Me._qtA4 = Nothing
        Me._qtA5 = Nothing
        Me._qtDe1 = Nothing
        Me._qtDe2 = Nothing
        Me._qtDe3 = Nothing
        Me._qtDe4 = Nothing
        Me._qtDe5 = Nothing
        Me._qtDiasPrazo = Nothing
        Me._qtFechamento1 = Nothing
        Me._qtFechamento2 = Nothing
        Me._qtFechamento3 = Nothing
        Me._qtFechamento4 = Nothing
        Me._qtFechamento5 = Nothing
        Me._qtPagamento1 = Nothing
        Me._qtPagamento2 = Nothing
        Me._qtPagamento3 = Nothing
        Me._qtPagamento4 = Nothing
        Me._qtPagamento5 = Nothing
        Me._dsTipoPeriodo = String.Empty
        Me._dsPeriodo1 = String.Empty
        Me._dsPeriodo2 = String.Empty
        Me._dsPeriodo3 = String.Empty
        Me._dsPeriodo4 = String.Empty
        Me._dsPeriodo5 = String.Empty
        Me._noCheckSum = Nothing
    End Sub
    ''' <summary>
    ''' Returns True if any data setter changed a value since construction or since the last
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the connection used by later DAL calls and by clones made after this call.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads the row matching both keys into this object. A key of 0 counts as missing, because
    ''' comparing an Integer with Nothing compares it with 0.
    ''' </summary>
    Friend Sub _consultar()
        If Me.CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ConPag, não foi informado o código CdPessoaUsuaria para pesquisa da con")
        End If
        If Me.CdConPag = Nothing Then
            Throw New Exception("Erro na consulta da ConPag, não foi informado o código CdConPag para pesquisa")
        End If

        Dim _ConPagDAL As IConPagDAL = FabricaDeDados.FabricarConPagDAL()
        Dim dr As DbDataReader = Nothing

        Try
            ' The fourth argument is always passed as 0.
            dr = _ConPagDAL._consultar(Me.BDados, Me.CdConPag, Me.CdPessoaUsuaria, 0)

            ' Only the first row is read. If no row is found, every property keeps its current
            ' value, but the dirty flag is still cleared below.
            If dr.Read() Then

                ' Each column passes through its property setter, and the reader value is
                ' converted to the property type. For example, a Qt_A1 value of 300 cannot become
                ' a Byte, and the conversion raises an overflow. A DBNull value becomes 0, False
                ' or an empty string.
                If dr.Item("Cd_ConPag") IsNot System.DBNull.Value Then Me.CdConPag = dr.Item("Cd_ConPag") Else Me.CdConPag = Nothing
                If dr.Item("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then Me.CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria") Else Me.CdPessoaUsuaria = Nothing
                If dr.Item("Ic_Sincronizado") IsNot System.DBNull.Value Then Me.IcSincronizado = dr.Item("Ic_Sincronizado") Else Me.IcSincronizado = Nothing
                If dr.Item("No_TipoFaturamento") IsNot System.DBNull.Value Then Me.NoTipoFaturamento = dr.Item("No_TipoFaturamento") Else Me.NoTipoFaturamento = Nothing
                If dr.Item("Qt_A1") IsNot System.DBNull.Value Then Me.QtA1 = dr.Item("Qt_A1") Else Me.QtA1 = Nothing
                If dr.Item("Qt_A2") IsNot System.DBNull.Value Then Me.QtA2 = dr.Item("Qt_A2") Else Me.QtA2 = Nothing
                If dr.Item("Qt_A3") IsNot System.DBNull.Value Then Me.QtA3 = dr.Item("Qt_A3") Else Me.QtA3 = Nothing
                If dr.Item("Qt_A4") IsNot System.DBNull.Value Then Me.QtA4 = dr.Item("Qt_A4") Else Me.QtA4 = Nothing
                If dr.Item("Qt_A5") IsNot System.DBNull.Value Then Me.QtA5 = dr.Item("Qt_A5") Else Me.QtA5 = Nothing
                If dr.Item("Qt_De1") IsNot System.DBNull.Value Then Me.QtDe1 = dr.Item("Qt_De1") Else Me.QtDe1 = Nothing
                If dr.Item("Qt_De2") IsNot System.DBNull.Value Then Me.QtDe2 = dr.Item("Qt_De2") Else Me.QtDe2 = Nothing
                If dr.Item("Qt_De3") IsNot System.DBNull.Value Then Me.QtDe3 = dr.Item("Qt_De3") Else Me.QtDe3 = Nothing
                If dr.Item("Qt_De4") IsNot System.DBNull.Value Then Me.QtDe4 = dr.Item("Qt_De4") Else Me.QtDe4 = Nothing
                If dr.Item("Qt_De5") IsNot System.DBNull.Value Then Me.QtDe5 = dr.Item("Qt_De5") Else Me.QtDe5 = Nothing
                If dr.Item("Qt_DiasPrazo") IsNot System.DBNull.Value Then Me.QtDiasPrazo = dr.Item("Qt_DiasPrazo") Else Me.QtDiasPrazo = Nothing
                If dr.Item("Qt_Fechamento1") IsNot System.DBNull.Value Then Me.QtFechamento1 = dr.Item("Qt_Fechamento1") Else Me.QtFechamento1 = Nothing
                If dr.Item("Qt_Fechamento2") IsNot System.DBNull.Value Then Me.QtFechamento2 = dr.Item("Qt_Fechamento2") Else Me.QtFechamento2 = Nothing
                If dr.Item("Qt_Fechamento3") IsNot System.DBNull.Value Then Me.QtFechamento3 = dr.Item("Qt_Fechamento3") Else Me.QtFechamento3 = Nothing
                If dr.Item("Qt_Fechamento4") IsNot System.DBNull.Value Then Me.QtFechamento4 = dr.Item("Qt_Fechamento4") Else Me.QtFechamento4 = Nothing
                If dr.Item("Qt_Fechamento5") IsNot System.DBNull.Value Then Me.QtFechamento5 = dr.Item("Qt_Fechamento5") Else Me.QtFechamento5 = Nothing
                If dr.Item("Qt_Pagamento1") IsNot System.DBNull.Value Then Me.QtPagamento1 = dr.Item("Qt_Pagamento1") Else Me.QtPagamento1 = Nothing
                If dr.Item("Qt_Pagamento2") IsNot System.DBNull.Value Then Me.QtPagamento2 = dr.Item("Qt_Pagamento2") Else Me.QtPagamento2 = Nothing
                If dr.Item("Qt_Pagamento3") IsNot System.DBNull.Value Then Me.QtPagamento3 = dr.Item("Qt_Pagamento3") Else Me.QtPagamento3 = Nothing
                If dr.Item("Qt_Pagamento4") IsNot System.DBNull.Value Then Me.QtPagamento4 = dr.Item("Qt_Pagamento4") Else Me.QtPagamento4 = Nothing
                If dr.Item("Qt_Pagamento5") IsNot System.DBNull.Value Then Me.QtPagamento5 = dr.Item("Qt_Pagamento5") Else Me.QtPagamento5 = Nothing
                If dr.Item("Ds_TipoPeriodo") IsNot System.DBNull.Value Then Me.DsTipoPeriodo = dr.Item("Ds_TipoPeriodo") Else Me.DsTipoPeriodo = String.Empty
                If dr.Item("Ds_Periodo1") IsNot System.DBNull.Value Then Me.DsPeriodo1 = dr.Item("Ds_Periodo1") Else Me.DsPeriodo1 = String.Empty
                If dr.Item("Ds_Periodo2") IsNot System.DBNull.Value Then Me.DsPeriodo2 = dr.Item("Ds_Periodo2") Else Me.DsPeriodo2 = String.Empty
                If dr.Item("Ds_Periodo3") IsNot System.DBNull.Value Then Me.DsPeriodo3 = dr.Item("Ds_Periodo3") Else Me.DsPeriodo3 = String.Empty
                If dr.Item("Ds_Periodo4") IsNot System.DBNull.Value Then Me.DsPeriodo4 = dr.Item("Ds_Periodo4") Else Me.DsPeriodo4 = String.Empty
                If dr.Item("Ds_Periodo5") IsNot System.DBNull.Value Then Me.DsPeriodo5 = dr.Item("Ds_Periodo5") Else Me.DsPeriodo5 = String.Empty
                If dr.Item("No_CheckSum") IsNot System.DBNull.Value Then Me.NoCheckSum = dr.Item("No_CheckSum") Else Me.NoCheckSum = Nothing
            End If
            ' Cleared after the setters have run, so a freshly loaded object reports no changes.
            Me._icFoiAtualizado = False

        Catch ex As Exception
            Throw ex

        Finally
            ' The reader is closed on both success and failure, and the finally block also covers
            ' the case where the DAL call threw before dr was assigned.
            If dr IsNot Nothing Then dr.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Inclusao always inserts and Alteracao always updates. Any other mode asks the DAL whether
    ''' the key pair already exists and updates if it does, or inserts if it does not.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then

                Me._incluir()

            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then

                Me._alterar()

            Else

                Dim _ConPagDAL As IConPagDAL = FabricaDeDados.FabricarConPagDAL()

                If _ConPagDAL._existe(Me.BDados, Me.CdConPag, Me.CdPessoaUsuaria) Then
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
    ''' Returns the key that was used, which is the one generated here when CdConPag was 0.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim _ConPagDAL As IConPagDAL = FabricaDeDados.FabricarConPagDAL
            ' The key is obtained before _validar, so the required check on CdConPag passes for
            ' new records.
            If Me.CdConPag = Nothing Then
                Me.CdConPag = Me._consultarIdentificadorConPag(_ConPagDAL)
            End If

            Me._validar()

            ' The whole object is passed, so the DAL reads the values it writes straight from
            ' these properties.
            _ConPagDAL._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try

        Return Me.CdConPag
    End Function
    ''' <summary>
    ''' Validation runs before the comparison, so an outdated checksum or invalid data raises an
    ''' error even when nothing has changed.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()

            Dim _ConPagDAL As IConPagDAL = FabricaDeDados.FabricarConPagDAL

            ' Skips the database write when the stored row already matches the compared fields.
            If Me._registroFoiAlterado() Then
                _ConPagDAL._alterar(Me.BDados, Me)
            Else
                Exit Function
            End If
        Catch ex As Exception
            Throw ex
        End Try

        Return Me.CdConPag
    End Function
    ''' <summary>
    ''' Deletes by the two keys only. Validation and the edit mode play no part here.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim _ConPagDAL As IConPagDAL = FabricaDeDados.FabricarConPagDAL

            _ConPagDAL._excluir(Me.BDados, Me.CdConPag, Me.CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when the stored row differs from this object in any compared field. If no row
    ''' exists, the clone keeps the values copied from this object, so the comparison finds them
    ''' equal and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        ' A clone is used so that loading the stored row does not overwrite the caller's unsaved
        ' values.
        Dim _ConPag As ConPagBO = Me._clonarObjeto()
        _ConPag._consultar()

        Return Not Me._objetoEIgual(_ConPag)

    End Function
    ''' <summary>
    ''' Copies the keys and the numeric and Boolean fields through the setters, and shares this
    ''' object's connection. The text fields, checksum, edit mode and DiaSelecionado are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As ConPagBO
        Dim _ConPag As New ConPagBO(Me.BDados)

        With _ConPag
            .CdConPag = Me.CdConPag
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcSincronizado = Me.IcSincronizado
            .NoTipoFaturamento = Me.NoTipoFaturamento
            .QtA1 = Me.QtA1
            .QtA2 = Me.QtA2
            .QtA3 = Me.QtA3
            .QtA4 = Me.QtA4
            .QtA5 = Me.QtA5
            .QtDe1 = Me.QtDe1
            .QtDe2 = Me.QtDe2
            .QtDe3 = Me.QtDe3
            .QtDe4 = Me.QtDe4
            .QtDe5 = Me.QtDe5
            .QtDiasPrazo = Me.QtDiasPrazo
            .QtFechamento1 = Me.QtFechamento1
            .QtFechamento2 = Me.QtFechamento2
            .QtFechamento3 = Me.QtFechamento3
            .QtFechamento4 = Me.QtFechamento4
            .QtFechamento5 = Me.QtFechamento5
            .QtPagamento1 = Me.QtPagamento1
            .QtPagamento2 = Me.QtPagamento2
            .QtPagamento3 = Me.QtPagamento3
            .QtPagamento4 = Me.QtPagamento4
            .QtPagamento5 = Me.QtPagamento5
        End With

        Return _ConPag

    End Function
    ''' <summary>
    ''' Compares the same fields that _clonarObjeto copies and stops at the first difference, so
    ''' texts and the checksum never affect the result.
    ''' </summary>
    Friend Function _objetoEIgual(ConPagBO As ConPagBO) As Boolean
        With ConPagBO
            If .CdConPag <> Me.CdConPag Then
                Return False
            ElseIf .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            ElseIf .IcSincronizado <> Me.IcSincronizado Then
                Return False
            ElseIf .NoTipoFaturamento <> Me.NoTipoFaturamento Then
                Return False
            ElseIf .QtA1 <> Me.QtA1 Then
                Return False
            ElseIf .QtA2 <> Me.QtA2 Then
                Return False
            ElseIf .QtA3 <> Me.QtA3 Then
                Return False
            ElseIf .QtA4 <> Me.QtA4 Then
                Return False
            ElseIf .QtA5 <> Me.QtA5 Then
                Return False
            ElseIf .QtDe1 <> Me.QtDe1 Then
                Return False
            ElseIf .QtDe2 <> Me.QtDe2 Then
                Return False
            ElseIf .QtDe3 <> Me.QtDe3 Then
                Return False
            ElseIf .QtDe4 <> Me.QtDe4 Then
                Return False
            ElseIf .QtDe5 <> Me.QtDe5 Then
                Return False
            ElseIf .QtDiasPrazo <> Me.QtDiasPrazo Then
                Return False
            ElseIf .QtFechamento1 <> Me.QtFechamento1 Then
                Return False
            ElseIf .QtFechamento2 <> Me.QtFechamento2 Then
                Return False
            ElseIf .QtFechamento3 <> Me.QtFechamento3 Then
                Return False
            ElseIf .QtFechamento4 <> Me.QtFechamento4 Then
                Return False
            ElseIf .QtFechamento5 <> Me.QtFechamento5 Then
                Return False
            ElseIf .QtPagamento1 <> Me.QtPagamento1 Then
                Return False
            ElseIf .QtPagamento2 <> Me.QtPagamento2 Then
                Return False
            ElseIf .QtPagamento3 <> Me.QtPagamento3 Then
                Return False
            ElseIf .QtPagamento4 <> Me.QtPagamento4 Then
                Return False
            ElseIf .QtPagamento5 <> Me.QtPagamento5 Then
                Return False
            End If
        End With

        Return True
    End Function
    ''' <summary>
    ''' 1 selects weekday limits in _validar, and any other value selects day-of-month limits. No
    ''' setter, Limpar or the database touches this field.
    ''' </summary>
    Public DiaSelecionado As Integer
    ''' <summary>
    ''' Delegates to the DAL, using the same connection as the insert that follows.
    ''' </summary>
    Private Function _consultarIdentificadorConPag(ByRef dal As IConPagDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function
    ''' <summary>
    ''' Collects every failure into one list before throwing, so the caller sees all problems at
    ''' once instead of only the first.
    ''' </summary>
    Private Sub _validar()

        Dim ConPagDAL As IConPagDAL = FabricaDeDados.FabricarConPagDAL()

        Dim lista As New List(Of ExceptionValidacaoVO)
        Dim Erro As Boolean = False

        If Me.IcSincronizando Then
            Exit Sub
        End If

        ' Only in Alteracao mode: the checksum held here must equal the one currently stored for
        ' the key pair, otherwise the update is refused.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
            If Not ConPagDAL._obterNoCheckSum(Me.BDados, Me.CdConPag, Me.CdPessoaUsuaria) = Me.NoCheckSum Then
                lista.Add(New ExceptionValidacaoVO("CdConPag", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                Erro = True
            End If
        End If

        ' A value of 0 counts as missing for each of these three fields.
        If Me.CdPessoaUsuaria = Nothing Then
            lista.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            Erro = True
        End If
        If Me.CdConPag = Nothing Then
            lista.Add(New ExceptionValidacaoVO("CdConPag", "Obrigatório"))
            Erro = True
        End If
        If Me.NoTipoFaturamento = Nothing Then
            lista.Add(New ExceptionValidacaoVO("NoTipoFaturamento", "Obrigatório"))
            Erro = True
        End If

        ' With weekday limits both values are 7. Otherwise closing is 31 and payment is 28.
        Dim maxFechamento As Integer = 0
        Dim msgFechamento As String = String.Empty
        Dim maxPagamento As Integer = 0
        Dim msgPagemento As String = String.Empty

        If Me.DiaSelecionado = 1 Then
            maxFechamento = 7
            maxPagamento = 7
            msgFechamento = "Para faturamento baseado em dia da semana, é necessário que o periodo seja fechado com o sábado"
            msgPagemento = "Para faturamento baseado em dia da semana, o máximo para faturamento e/ou é sábado"
        Else
            msgFechamento = "Para faturamento baseado em dia do mês, é necessário que o periodo seja fechado com dia 31"
            msgPagemento = "Para faturamento baseado em dia da semana, o máximo para faturamento e/ou é dia 28"

            maxFechamento = 31
            maxPagamento = 28
        End If

        ' Applies to both limit modes, so the first period must always start at 1.
        If Me.QtDe1 <> 1 Then
            lista.Add(New ExceptionValidacaoVO("QtDe1", "Para faturamento baseado em dias da semana, o inicio do período deverá obrigatoriamente ser domingo"))
            Erro = True
        End If

        ' The values are widened to Integer first so the Byte subtraction cannot overflow. For
        ' example, with QtA1 = 10, QtDe2 must be 11; QtDe2 = 5 gives -5 and is rejected.
        If Me.QtDe2 > 0 AndAlso CInt(Me.QtDe2) - CInt(Me.QtA1) <> 1 Then
            lista.Add(New ExceptionValidacaoVO("QtDe2", "O período inicial 2 deverá ser a data final do período 1 + 1"))
            Erro = True
        End If

        If Me.QtDe3 > 0 AndAlso CInt(Me.QtDe3) - CInt(Me.QtA2) <> 1 Then
            lista.Add(New ExceptionValidacaoVO("QtDe3", "O período inicial 3 deverá ser a data final do período 2 + 1"))
            Erro = True
        End If

        If Me.QtDe4 > 0 AndAlso CInt(Me.QtDe4) - CInt(Me.QtA3) <> 1 Then
            lista.Add(New ExceptionValidacaoVO("QtDe4", "O período inicial 4 deverá ser a data final do período 3 + 1"))
            Erro = True
        End If

        If Me.QtDe5 > 0 AndAlso CInt(Me.QtDe5) - CInt(Me.QtA4) <> 1 Then
            lista.Add(New ExceptionValidacaoVO("QtDe5", "O período inicial 5 deverá ser a data final do período 4 + 1"))
            Erro = True
        End If

        ' A start of 0 means the period is unused, so only used periods are checked against the
        ' upper limit.
        If Me.QtDe2 > 0 AndAlso Me.QtDe2 > maxFechamento Then
            lista.Add(New ExceptionValidacaoVO("QtDe2", "Valor informado no inicio do período 2 é maior que o permitido"))
            Erro = True
        End If

        If Me.QtDe3 > 0 AndAlso Me.QtDe3 > maxFechamento Then
            lista.Add(New ExceptionValidacaoVO("QtDe3", "Valor informado no inicio do período 3 é maior que o permitido"))
            Erro = True
        End If

        If Me.QtDe4 > 0 AndAlso Me.QtDe4 > maxFechamento Then
            lista.Add(New ExceptionValidacaoVO("QtDe4", "Valor informado no inicio do período 4 é maior que o permitido"))
            Erro = True
        End If

        If Me.QtDe5 > 0 AndAlso Me.QtDe5 > maxFechamento Then
            lista.Add(New ExceptionValidacaoVO("QtDe5", "Valor informado no inicio do período 5 é maior que o permitido"))
            Erro = True
        End If

        ' At least one end must equal the limit. For example, with weekday limits and periods 1–3
        ' and 4–6, no QtA is 7, so the error is attached to the highest used period, QtA2.
        If maxFechamento > 0 And Me.QtA5 <> maxFechamento And Me.QtA4 <> maxFechamento And Me.QtA3 <> maxFechamento And Me.QtA2 <> maxFechamento And Me.QtA1 <> maxFechamento Then
            If Me.QtDe5 > 0 Then
                lista.Add(New ExceptionValidacaoVO("QtA5", msgFechamento))
            ElseIf Me.QtDe4 > 0 Then
                lista.Add(New ExceptionValidacaoVO("QtA4", msgFechamento))
            ElseIf Me.QtDe3 > 0 Then
                lista.Add(New ExceptionValidacaoVO("QtA3", msgFechamento))
            ElseIf Me.QtDe2 > 0 Then
                lista.Add(New ExceptionValidacaoVO("QtA2", msgFechamento))
            ElseIf Me.QtDe1 > 0 Then
                lista.Add(New ExceptionValidacaoVO("QtA1", msgFechamento))
            End If
            Erro = True
        End If

        ' For each period whose end is above 0, the closing value must be non-zero and no greater
        ' than the payment cap. For example, with month limits, QtFechamento1 = 30 exceeds 28 and
        ' is rejected.
        If maxFechamento > 0 Then
            If Me.QtA1 > 0 And Me.QtFechamento1 = 0 Then
                lista.Add(New ExceptionValidacaoVO("QtFechamento1", "É obrigatório informar o fechamento 1"))
                Erro = True
            ElseIf Me.QtA1 > 0 And Me.QtFechamento1 > maxPagamento Then
                lista.Add(New ExceptionValidacaoVO("QtFechamento1", msgPagemento))
                Erro = True
            End If
            If Me.QtA2 > 0 And Me.QtFechamento2 = 0 Then
                lista.Add(New ExceptionValidacaoVO("QtFechamento2", "É obrigatório informar o fechamento 2"))
                Erro = True
            ElseIf Me.QtA2 > 0 And Me.QtFechamento2 > maxPagamento Then
                lista.Add(New ExceptionValidacaoVO("QtFechamento2", msgPagemento))
                Erro = True
            End If
            If Me.QtA3 > 0 And Me.QtFechamento3 = 0 Then
                lista.Add(New ExceptionValidacaoVO("QtFechamento3", "É obrigatório informar o fechamento 3"))
                Erro = True
            ElseIf Me.QtA3 > 0 And Me.QtFechamento3 > maxPagamento Then
                lista.Add(New ExceptionValidacaoVO("QtFechamento3", msgPagemento))
                Erro = True
            End If
            If Me.QtA4 > 0 And Me.QtFechamento4 = 0 Then
                lista.Add(New ExceptionValidacaoVO("QtFechamento4", "É obrigatório informar o fechamento 4"))
                Erro = True
            ElseIf Me.QtA4 > 0 And Me.QtFechamento4 > maxPagamento Then
                lista.Add(New ExceptionValidacaoVO("QtFechamento4", msgPagemento))
                Erro = True
            End If
            If Me.QtA5 > 0 And Me.QtFechamento5 = 0 Then
                lista.Add(New ExceptionValidacaoVO("QtFechamento5", "É obrigatório informar o fechamento 5"))
                Erro = True
            ElseIf Me.QtA5 > 0 And Me.QtFechamento5 > maxPagamento Then
                lista.Add(New ExceptionValidacaoVO("QtFechamento5", msgPagemento))
                Erro = True
            End If
        End If

        ' The same two rules apply to the payment values, using the same cap and message.
        If maxFechamento > 0 Then
            If Me.QtA1 > 0 And Me.QtPagamento1 = 0 Then
                lista.Add(New ExceptionValidacaoVO("QtPagamento1", "É obrigatório informar o pagamento 1"))
                Erro = True
            ElseIf Me.QtA1 > 0 And Me.QtPagamento1 > maxPagamento Then
                lista.Add(New ExceptionValidacaoVO("QtPagamento1", msgPagemento))
                Erro = True
            End If
            If Me.QtA2 > 0 And Me.QtPagamento2 = 0 Then
                lista.Add(New ExceptionValidacaoVO("QtPagamento2", "É obrigatório informar o pagamento 2"))
                Erro = True
            ElseIf Me.QtA2 > 0 And Me.QtPagamento2 > maxPagamento Then
                lista.Add(New ExceptionValidacaoVO("QtPagamento2", msgPagemento))
                Erro = True
            End If
            If Me.QtA3 > 0 And Me.QtPagamento3 = 0 Then
                lista.Add(New ExceptionValidacaoVO("QtPagamento3", "É obrigatório informar o pagamento 3"))
                Erro = True
            ElseIf Me.QtA3 > 0 And Me.QtPagamento3 > maxPagamento Then
                lista.Add(New ExceptionValidacaoVO("QtPagamento3", msgPagemento))
                Erro = True
            End If
            If Me.QtA4 > 0 And Me.QtPagamento4 = 0 Then
                lista.Add(New ExceptionValidacaoVO("QtPagamento4", "É obrigatório informar o pagamento 4"))
                Erro = True
            ElseIf Me.QtA4 > 0 And Me.QtPagamento4 > maxPagamento Then
                lista.Add(New ExceptionValidacaoVO("QtPagamento4", msgPagemento))
                Erro = True
            End If
            If Me.QtA5 > 0 And Me.QtPagamento5 = 0 Then
                lista.Add(New ExceptionValidacaoVO("QtPagamento5", "É obrigatório informar o pagamento 5"))
                Erro = True
            ElseIf Me.QtA5 > 0 And Me.QtPagamento5 > maxPagamento Then
                lista.Add(New ExceptionValidacaoVO("QtPagamento5", msgPagemento))
                Erro = True
            End If
        End If
        ' An end equal to its start is also rejected, so each used period must span at least two
        ' values. For example, QtDe1 = 1 with QtA1 = 1 fails.
        If maxFechamento > 0 Then
            If Me.QtDe1 > 0 And Me.QtA1 <= Me.QtDe1 Then
                lista.Add(New ExceptionValidacaoVO("QtA1", "O informado no final do período não pode ser menor que o inicio do período"))
                Erro = True
            End If
            If Me.QtDe2 > 0 And Me.QtA2 <= Me.QtDe2 Then
                lista.Add(New ExceptionValidacaoVO("QtA2", "O informado no final do período não pode ser menor que o inicio do período"))
                Erro = True
            End If
            If Me.QtDe3 > 0 And Me.QtA3 <= Me.QtDe3 Then
                lista.Add(New ExceptionValidacaoVO("QtA3", "O informado no final do período não pode ser menor que o inicio do período"))
                Erro = True
            End If
            If Me.QtDe4 > 0 And Me.QtA4 <= Me.QtDe4 Then
                lista.Add(New ExceptionValidacaoVO("QtA4", "O informado no final do período não pode ser menor que o inicio do período"))
                Erro = True
            End If
            If Me.QtDe5 > 0 And Me.QtA5 <= Me.QtDe5 Then
                lista.Add(New ExceptionValidacaoVO("QtA5", "O informado no final do período não pode ser menor que o inicio do período"))
                Erro = True
            End If
        End If

        ' The exception carries the whole list, so each entry names the property that failed
        ' together with its message.
        If Erro Then
            Erro = True
            Throw New ErroValidacaoException(String.Format("Erro na validação da CondPag {0}", Me.CdConPag.ToString()), Nothing, lista)
        End If

    End Sub

End Class
