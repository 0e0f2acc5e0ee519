' Holds one combo-product item row, keyed by CdComboProduto, CdPessoaUsuaria and CdProduto, and
' moves it to and from storage through the IItemComboProdutoDAL that FabricaDeDados builds for
' each operation. The business setters record any real change in _icFoiAtualizado, which
' _consultar clears after loading. _salvar picks _incluir or _alterar from NoEdicaoObjeto, or asks
' the DAL whether the key exists when neither mode is set. Both of those run _validar first;
' _alterar then reloads a clone of the row and writes only if the stored values differ from this
' object's. The BancoDeDados given to the constructor or DefinirBDados is used by every DAL call
' and handed on to clones.
Imports System.Collections.Generic
Imports System.Reflection.MethodBase
Imports BriviLio.Valor.Comum.Base
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum.Exception
Imports System.Data.Common


Public Class ItemComboProdutoBO

#Region "Declaracao"

    ''' <summary>
    ''' The three key fields; _consultar, _existe, _excluir and the checksum lookup all receive them
    ''' together, and _validar rejects any left at zero.
    ''' </summary>
    Private _cdComboProduto As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdProduto As Integer
    Private _icSincronizado As Boolean
    Private _qtUnidade As Decimal
    Private _vlDesconto As Decimal
    Private _nmProduto As String

    ''' <summary>
    ''' Stamp of the stored row as last loaded; _validar compares it with the current stored value
    ''' before an Alterar-mode update.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so neither the checksum check nor the required-field
    ''' checks run.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Dirty flag: set by the seven business setters only when the value actually changes, cleared
    ''' at the end of _consultar, and read through FoiAtualizado.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer

#End Region

    ''' <summary>
    ''' Friend, so instances are created only inside this assembly; the given database object is
    ''' kept and passed to every DAL call.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region "Properts"
    Public Property CdComboProduto As Integer
        Get
            Return _cdComboProduto
        End Get
        Set(Value As Integer)
            ' Comparing first means assigning the same value leaves the dirty flag untouched; the
            ' other business setters follow the same pattern.
            If _cdComboProduto <> Value Then
                _cdComboProduto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(Value As Integer)
            If _cdPessoaUsuaria <> Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdProduto As Integer
        Get
            Return _cdProduto
        End Get
        Set(Value As Integer)
            If _cdProduto <> Value Then
                _cdProduto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(Value As Boolean)
            If _icSincronizado <> Value Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property QtUnidade As Decimal
        Get
            Return _qtUnidade
        End Get
        Set(Value As Decimal)
            If _qtUnidade <> Value Then
                _qtUnidade = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlDesconto As Decimal
        Get
            Return _vlDesconto
        End Get
        Set(Value As Decimal)
            If _vlDesconto <> Value Then
                _vlDesconto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmProduto As String
        Get
            Return _nmProduto
        End Get
        Set(Value As String)
            ' VB string inequality treats Nothing and String.Empty as equal, so switching between
            ' them does not mark the object as updated.
            If _nmProduto <> Value Then
                _nmProduto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

#End Region

#Region "Properts Tecnicas"

    ''' <summary>
    ''' The technical properties below store the value without comparing and never touch the dirty
    ''' flag.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(Value As Integer)
            _noCheckSum = Value
        End Set
    End Property
    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(Value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

#End Region

#Region "Metodos Publicos"

    ''' <summary>
    ''' Writes the fields directly, bypassing the setters, so the dirty flag keeps its current
    ''' value; Nothing here yields 0 for the numbers and False for the Boolean, while the name
    ''' becomes an empty string. NoEdicaoObjeto, IcSincronizando and the database reference are left
    ''' as they are.
    ''' </summary>
    Public Sub Limpar()
        _cdComboProduto = Nothing
        _cdPessoaUsuaria = Nothing
        _cdProduto = Nothing
        _icSincronizado = Nothing
        _qtUnidade = Nothing
        _vlDesconto = Nothing
        _vlItemProduto = Nothing
        _vlTotalItem = Nothing
        _nmProduto = String.Empty
        _noCheckSum = Nothing
    End Sub
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Metodos de Persistencia Publicos"

#Region "Metodos de Persistencia Internos"

    Friend Sub _consultar()
        ' Throws if any of the three key fields is zero; for example keys (5, 7, 0) fail on
        ' CdProduto alone.
        If Not (CdComboProduto <> 0 AndAlso CdPessoaUsuaria <> 0) OrElse CdProduto = 0 Then
            Throw New Exception("Erro na consulta da ItemComboProduto, não foi informado o código para pesquisa")
        End If


        Dim ItemComboProdutoDAL As IItemComboProdutoDAL = FabricaDeDados.FabricarItemComboProdutoDAL()
        Dim reader As DbDataReader = Nothing
        Try
            reader = ItemComboProdutoDAL._consultar(BDados, CdComboProduto, CdPessoaUsuaria, CdProduto)
            ' Only the first row is read; if none comes back the properties keep the values they
            ' had, including the keys used for the search.
            If reader.Read() Then

                ' Each column goes through its property setter, so a NULL becomes 0, False or an
                ' empty string rather than a null value.
                If Not reader("Cd_ComboProduto") Is DBNull.Value Then
                    Me.CdComboProduto = CType(reader("Cd_ComboProduto"), Integer)
                Else
                    Me.CdComboProduto = Nothing
                End If

                If Not reader("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = CType(reader("Cd_PessoaUsuaria"), Integer)
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If

                If Not reader("Cd_Produto") Is DBNull.Value Then
                    Me.CdProduto = CType(reader("Cd_Produto"), Integer)
                Else
                    Me.CdProduto = Nothing
                End If

                If Not reader("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = CType(reader("Ic_Sincronizado"), Boolean)
                Else
                    Me.IcSincronizado = Nothing
                End If

                If Not reader("Qt_Unidade") Is DBNull.Value Then
                    Me.QtUnidade = CType(reader("Qt_Unidade"), Decimal)
                Else
                    Me.QtUnidade = Nothing
                End If

                If Not reader("Vl_Desconto") Is DBNull.Value Then
                    Me.VlDesconto = CType(reader("Vl_Desconto"), Decimal)
                Else
                    Me.VlDesconto = Nothing
                End If

                If Not reader("Nm_Produto") Is DBNull.Value Then
                    Me.NmProduto = CType(reader("Nm_Produto"), String)
                Else
                    Me.NmProduto = String.Empty
                End If

                If Not reader("Vl_ItemProduto") Is DBNull.Value Then
                    Me.VlItemProduto = CType(reader("Vl_ItemProduto"), Decimal)
                Else
                    Me.VlItemProduto = Nothing
                End If

                If Not reader("Vl_TotalItem") Is DBNull.Value Then
                    Me.VlTotalItem = CType(reader("Vl_TotalItem"), Decimal)
                Else
                    Me.VlTotalItem = Nothing
                End If

                ' A NULL checksum becomes 0, which must then match the stored value for an
                ' Alterar-mode validation to pass.
                If Not reader("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CType(reader("No_CheckSum"), Integer)
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' Reset after loading so the setters used above do not make a freshly read object
            ' report FoiAtualizado as True; this also runs when no row was found.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether the load succeeded or threw.
            If Not (reader Is Nothing) Then
                reader.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                ' With no explicit mode, the DAL's existence check on the three keys decides
                ' between update and insert; on this path NoEdicaoObjeto is not Alterar, so
                ' _validar skips the checksum comparison.
                Dim ItemComboProdutoDAL As IItemComboProdutoDAL = FabricaDeDados.FabricarItemComboProdutoDAL()
                If ItemComboProdutoDAL._existe(BDados, CdComboProduto, CdPessoaUsuaria, CdProduto) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try
            Dim ItemComboProdutoDAL As IItemComboProdutoDAL = FabricaDeDados.FabricarItemComboProdutoDAL()

            ' Validation runs before the DAL receives this object, so an invalid item throws
            ' ErroValidacaoException and nothing is inserted.
            _validar()

            ItemComboProdutoDAL._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex

        End Try
    End Function

    Friend Function _alterar()
        Try
            _validar()

            Dim ItemComboProdutoDAL As IItemComboProdutoDAL = FabricaDeDados.FabricarItemComboProdutoDAL()

            ' Compares against a fresh read of the stored row; when every compared field already
            ' matches, no update is sent to the DAL.
            Dim registroAlterado As Boolean = _registroFoiAlterado()

            If registroAlterado Then
                ItemComboProdutoDAL._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim ItemComboProdutoDAL As IItemComboProdutoDAL = FabricaDeDados.FabricarItemComboProdutoDAL()

            ItemComboProdutoDAL._excluir(BDados, CdComboProduto, CdPessoaUsuaria, CdProduto)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone has the same keys, so its _consultar overwrites its fields with the stored row
        ' while this object keeps the pending values. If no row is found the clone keeps the
        ' copied values and the result is False.
        Dim ItemComboProdutoBORef As ItemComboProdutoBO = _clonarObjeto()
        ItemComboProdutoBORef._consultar()

        Return Not _objetoEIgual(ItemComboProdutoBORef)
    End Function

    Friend Function _clonarObjeto() As ItemComboProdutoBO
        ' Only the seven fields checked by _objetoEIgual are copied; checksum, edit mode,
        ' VlItemProduto and VlTotalItem keep their defaults on the clone.
        Dim itemComboProdutoRef As New ItemComboProdutoBO(Me.BDados)

        With itemComboProdutoRef
            .CdComboProduto = Me.CdComboProduto
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProduto = Me.CdProduto
            .IcSincronizado = Me.IcSincronizado
            .QtUnidade = Me.QtUnidade
            .VlDesconto = Me.VlDesconto
            .NmProduto = Me.NmProduto

        End With

        Return itemComboProdutoRef
    End Function

    ''' <summary>
    ''' Field-by-field check over the keys, IcSincronizado, QtUnidade, VlDesconto and NmProduto;
    ''' VlItemProduto, VlTotalItem and NoCheckSum are not part of equality.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ItemComboProdutoBO As ItemComboProdutoBO) As Boolean
        Dim itemComboProduto As ItemComboProdutoBO = ItemComboProdutoBO

        If itemComboProduto.CdComboProduto <> CdComboProduto Then Return False
        If itemComboProduto.CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
        If itemComboProduto.CdProduto <> CdProduto Then Return False
        If itemComboProduto.IcSincronizado <> IcSincronizado Then Return False
        If itemComboProduto.QtUnidade <> QtUnidade Then Return False
        If itemComboProduto.VlDesconto <> VlDesconto Then Return False
        If itemComboProduto.NmProduto <> NmProduto Then Return False

        Return True
    End Function

    Private Function _consultarIdentificadorItemComboProduto(ByRef dal As IItemComboProdutoDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

#End Region

#Region "Metodos de Persistencia Complementares"

#End Region

#End Region

#Region "Tabelas Estrangeiras"

#Region "Itens Embutidos"

#End Region

#End Region


    ''' <summary>
    ''' Loaded by _consultar and cleared by Limpar, but its setter does not mark the object as
    ''' updated, and it is neither copied by _clonarObjeto nor compared by _objetoEIgual.
    ''' </summary>
    Private _vlItemProduto As Decimal

    Public Property VlItemProduto As Decimal
        Get
            Return Me._vlItemProduto
        End Get
        Set(Value As Decimal)
            Me._vlItemProduto = Value
        End Set
    End Property
    ''' <summary>
    ''' Handled like _vlItemProduto: loaded and cleared, but not tracked, cloned or compared.
    ''' </summary>
    Private _vlTotalItem As Decimal

    Public Property VlTotalItem As Decimal
        Get
            Return Me._vlTotalItem
        End Get
        Set(Value As Decimal)
            Me._vlTotalItem = Value
        End Set
    End Property

    ''' <summary>
    ''' Collects every failed rule into validacoes before throwing once, so a caller receives all
    ''' problems together, each tagged with a property name.
    ''' </summary>
    Private Sub _validar()
        Dim itemComboProdutoDAL As IItemComboProdutoDAL = FabricaDeDados.FabricarItemComboProdutoDAL()

        Dim validacoes As New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = False

        If IcSincronizando Then
            Exit Sub
        End If

        ' Optimistic concurrency check: in Alterar mode the stored checksum for the keys must
        ' equal the one loaded by _consultar, otherwise the record is reported as outdated.
        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            Dim checkSum As Integer = itemComboProdutoDAL._obterNoCheckSum(BDados, CdComboProduto, CdPessoaUsuaria, CdProduto)

            If checkSum <> NoCheckSum Then
                validacoes.Add(New ExceptionValidacaoVO("CdComboProduto", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If

        If CdPessoaUsuaria = 0 Then
            validacoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria"))
            erro = True
        End If

        If CdComboProduto = 0 Then
            validacoes.Add(New ExceptionValidacaoVO("CdComboProduto", "Obrigatório"))
            erro = True
        End If

        If CdProduto = 0 Then
            validacoes.Add(New ExceptionValidacaoVO("CdProduto", "Obrigatório"))
            erro = True
        End If

        ' Zero counts as missing, so an item with no discount or with zero quantity is rejected.
        If VlDesconto = 0 Then
            validacoes.Add(New ExceptionValidacaoVO("VlDesconto", "Obrigatório"))
            erro = True
        End If

        If QtUnidade = 0 Then
            validacoes.Add(New ExceptionValidacaoVO("QtUnidade", "Obrigatório"))
            erro = True
        End If


        If erro Then
            ' The message carries only CdComboProduto; the per-field details travel in the
            ' validacoes list.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Item Combo Produto {0}", CdComboProduto.ToString), Nothing, validacoes)
        End If
    End Sub

End Class
