' Holds one record identified by five integers (CdCentroDeResultado, CdContaGerencial,
' CdPessoaUsuaria, NoAno, NoMes), a VlResultado total and twelve numbered decimal values, and
' moves it to and from storage through an ILanContaGerencialConsolidadoDAL obtained from
' FabricaDeDados. Setters raise a change flag only when a value really differs, and _consultar
' loads the row from a reader and then clears that flag. _salvar chooses insert or update from
' NoEdicaoObjeto, or else asks the DAL whether the key exists. Updates go through
' _registroFoiAlterado, which clones the object, reloads the clone from storage and compares it,
' so an unchanged row is not rewritten. Every DAL call uses the BancoDeDados held in _BDados.
Imports System.Data.Common

''' <summary>
''' Instances can only be built inside the assembly, because the constructor is Friend; callers
''' outside it receive ready objects and change them through the public properties.
''' </summary>
Public Class LanContaGerencialConsolidadoBO
    Private _cdCentroDeResultado As Integer
    Private _cdContaGerencial As Integer
    Private _cdPessoaUsuaria As Integer
    Private _icSincronizado As Boolean
    Private _noAno As Integer
    Private _noMes As Integer
    Private _vlResultado As Decimal
    Private _vlResultado01 As Decimal
    Private _vlResultado02 As Decimal
    Private _vlResultado03 As Decimal
    Private _vlResultado04 As Decimal
    Private _vlResultado05 As Decimal
    Private _vlResultado06 As Decimal
    Private _vlResultado07 As Decimal
    Private _vlResultado08 As Decimal
    Private _vlResultado09 As Decimal
    Private _vlResultado10 As Decimal
    Private _vlResultado11 As Decimal
    Private _vlResultado12 As Decimal
    ''' <summary>
    ''' Its setter never raises the change flag, and _objetoEIgual does not compare it, so a
    ''' checksum that differs on its own never causes an update.
    ''' </summary>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Read only by _salvar: IncluindoRegistro forces an insert, AlterandoRegistro forces an
    ''' update, and any other value leaves the choice to the DAL existence check.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' While True, _validar returns before doing anything, so insert and update paths skip
    ''' validation.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Nothing for a Boolean is False, so a new object starts unchanged; setters set it to True and
    ''' only _consultar resets it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer

    ''' <summary>
    ''' Stores the caller's BancoDeDados reference; every later DAL call passes it on unless
    ''' DefinirBDados replaces it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property CdCentroDeResultado As Integer
        Get
            Return _cdCentroDeResultado
        End Get
        Set
            ' The comparison comes first so that assigning the value already held (for example 5
            ' over 5) leaves _icFoiAtualizado as it was; the other key and value setters below
            ' follow the same pattern.
            If _cdCentroDeResultado <> Value Then
                _cdCentroDeResultado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdContaGerencial As Integer
        Get
            Return _cdContaGerencial
        End Get
        Set
            If _cdContaGerencial <> Value Then
                _cdContaGerencial = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set
            If _cdPessoaUsuaria <> Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set
            If _icSincronizado <> Value Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoAno As Integer
        Get
            Return _noAno
        End Get
        Set
            If _noAno <> Value Then
                _noAno = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoMes As Integer
        Get
            Return _noMes
        End Get
        Set
            If _noMes <> Value Then
                _noMes = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlResultado As Decimal
        Get
            Return _vlResultado
        End Get
        Set
            If _vlResultado <> Value Then
                _vlResultado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlResultado01 As Decimal
        Get
            Return _vlResultado01
        End Get
        Set
            If _vlResultado01 <> Value Then
                _vlResultado01 = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlResultado02 As Decimal
        Get
            Return _vlResultado02
        End Get
        Set
            If _vlResultado02 <> Value Then
                _vlResultado02 = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlResultado03 As Decimal
        Get
            Return _vlResultado03
        End Get
        Set
            If _vlResultado03 <> Value Then
                _vlResultado03 = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlResultado04 As Decimal
        Get
            Return _vlResultado04
        End Get
        Set
            If _vlResultado04 <> Value Then
                _vlResultado04 = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlResultado05 As Decimal
        Get
            Return _vlResultado05
        End Get
        Set
            If _vlResultado05 <> Value Then
                _vlResultado05 = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlResultado06 As Decimal
        Get
            Return _vlResultado06
        End Get
        Set
            If _vlResultado06 <> Value Then
                _vlResultado06 = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlResultado07 As Decimal
        Get
            Return _vlResultado07
        End Get
        Set
            If _vlResultado07 <> Value Then
                _vlResultado07 = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlResultado08 As Decimal
        Get
            Return _vlResultado08
        End Get
        Set
            If _vlResultado08 <> Value Then
                _vlResultado08 = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlResultado09 As Decimal
        Get
            Return _vlResultado09
        End Get
        Set
            If _vlResultado09 <> Value Then
                _vlResultado09 = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlResultado10 As Decimal
        Get
            Return _vlResultado10
        End Get
        Set
            If _vlResultado10 <> Value Then
                _vlResultado10 = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlResultado11 As Decimal
        Get
            Return _vlResultado11
        End Get
        Set
            If _vlResultado11 <> Value Then
                _vlResultado11 = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlResultado12 As Decimal
        Get
            Return _vlResultado12
        End Get
        Set
            If _vlResultado12 <> Value Then
                _vlResultado12 = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Assigned directly with no comparison and no change flag, unlike the key and value properties
    ''' above.
    ''' </summary>
    Public Property NoCheckSum As Int32
        Get
            Return _noCheckSum
        End Get
        Set
            _noCheckSum = Value
        End Set
    End Property

    Public Property NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set
            _noEdicaoObjeto = Value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set
            _icSincronizando = Value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Writes the fields directly, so the change flag is not touched, and Nothing becomes 0, 0D or
    ''' False for these types. NoEdicaoObjeto, IcSincronizando and BDados keep their values. With
    ''' the keys at zero afterwards, a call to _consultar throws until they are set again.
    ''' </summary>
    Public Sub Limpar()
        _cdCentroDeResultado = Nothing
        _cdContaGerencial = Nothing
        _cdPessoaUsuaria = Nothing
        _icSincronizado = Nothing
        _noAno = Nothing
        _noMes = Nothing
        _vlResultado = Nothing
        _vlResultado01 = Nothing
        _vlResultado02 = Nothing
        _vlResultado03 = Nothing
        _vlResultado04 = Nothing
        _vlResultado05 = Nothing
        _vlResultado06 = Nothing
        _vlResultado07 = Nothing
        _vlResultado08 = Nothing
        _vlResultado09 = Nothing
        _vlResultado10 = Nothing
        _vlResultado11 = Nothing
        _vlResultado12 = Nothing
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' True once any key or value setter has stored a different value since construction or since
    ''' the last _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the shared database reference; clones made by _clonarObjeto afterwards use the new
    ''' one.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' All five keys must be non-zero before the DAL is called. For example, NoMes = 0 throws here
    ''' at once. Only the first row the reader returns is read.
    ''' </summary>
    Friend Sub _consultar()
        If CdCentroDeResultado = 0 OrElse _
           CdContaGerencial = 0 OrElse _
           CdPessoaUsuaria = 0 OrElse _
           NoAno = 0 OrElse _
           NoMes = 0 _
        Then
            Throw New Exception("Erro na consulta da LanContaGerencialConsolidado, não foi informado o código para pesquisa")
        End If
        Dim dal As ILanContaGerencialConsolidadoDAL = FabricaDeDados.FabricarLanContaGerencialConsolidadoDAL()
        Dim dr As DbDataReader = Nothing
        Try
            ' The key values currently in the properties are the search arguments, and the columns
            ' read back then overwrite those same properties.
            dr = dal._consultar(BDados, CdCentroDeResultado,CdContaGerencial,CdPessoaUsuaria,NoAno,NoMes)
            If dr.Read Then
                ' A DBNull column becomes Nothing, which is 0 for integers, 0D for decimals and
                ' False for Boolean, so a null column reads back the same as a stored zero.
                If Not dr("Cd_CentroDeResultado") Is DBNull.Value Then
                    CdCentroDeResultado = CType(dr("Cd_CentroDeResultado"), Integer)
                Else
                    CdCentroDeResultado = Nothing
                End If
        
                If Not dr("Cd_ContaGerencial") Is DBNull.Value Then
                    CdContaGerencial = CType(dr("Cd_ContaGerencial"), Integer)
                Else
                    CdContaGerencial = Nothing
                End If
        
                If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                    CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                Else
                    CdPessoaUsuaria = Nothing
                End If
        
                If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                    IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                Else
                    IcSincronizado = Nothing
                End If
        
                If Not dr("No_Ano") Is DBNull.Value Then
                    NoAno = CType(dr("No_Ano"), Integer)
                Else
                    NoAno = Nothing
                End If
        
                If Not dr("No_Mes") Is DBNull.Value Then
                    NoMes = CType(dr("No_Mes"), Integer)
                Else
                    NoMes = Nothing
                End If
        
                If Not dr("Vl_Resultado") Is DBNull.Value Then
                    VlResultado = CType(dr("Vl_Resultado"), Decimal)
                Else
                    VlResultado = Nothing
                End If
        
                If Not dr("Vl_Resultado01") Is DBNull.Value Then
                    VlResultado01 = CType(dr("Vl_Resultado01"), Decimal)
                Else
                    VlResultado01 = Nothing
                End If
        
                If Not dr("Vl_Resultado02") Is DBNull.Value Then
                    VlResultado02 = CType(dr("Vl_Resultado02"), Decimal)
                Else
                    VlResultado02 = Nothing
                End If
        
                If Not dr("Vl_Resultado03") Is DBNull.Value Then
                    VlResultado03 = CType(dr("Vl_Resultado03"), Decimal)
                Else
                    VlResultado03 = Nothing
                End If
        
                If Not dr("Vl_Resultado04") Is DBNull.Value Then
                    VlResultado04 = CType(dr("Vl_Resultado04"), Decimal)
                Else
                    VlResultado04 = Nothing
                End If
        
                If Not dr("Vl_Resultado05") Is DBNull.Value Then
                    VlResultado05 = CType(dr("Vl_Resultado05"), Decimal)
                Else
                    VlResultado05 = Nothing
                End If
        
                If Not dr("Vl_Resultado06") Is DBNull.Value Then
                    VlResultado06 = CType(dr("Vl_Resultado06"), Decimal)
                Else
                    VlResultado06 = Nothing
                End If
        
                If Not dr("Vl_Resultado07") Is DBNull.Value Then
                    VlResultado07 = CType(dr("Vl_Resultado07"), Decimal)
                Else
                    VlResultado07 = Nothing
                End If
        
                If Not dr("Vl_Resultado08") Is DBNull.Value Then
                    VlResultado08 = CType(dr("Vl_Resultado08"), Decimal)
                Else
                    VlResultado08 = Nothing
                End If
        
                If Not dr("Vl_Resultado09") Is DBNull.Value Then
                    VlResultado09 = CType(dr("Vl_Resultado09"), Decimal)
                Else
                    VlResultado09 = Nothing
                End If
        
                If Not dr("Vl_Resultado10") Is DBNull.Value Then
                    VlResultado10 = CType(dr("Vl_Resultado10"), Decimal)
                Else
                    VlResultado10 = Nothing
                End If
        
                If Not dr("Vl_Resultado11") Is DBNull.Value Then
                    VlResultado11 = CType(dr("Vl_Resultado11"), Decimal)
                Else
                    VlResultado11 = Nothing
                End If
        
                If Not dr("Vl_Resultado12") Is DBNull.Value Then
                    VlResultado12 = CType(dr("Vl_Resultado12"), Decimal)
                Else
                    VlResultado12 = Nothing
                End If
                
                If Not dr("No_CheckSum") Is DBNull.Value Then
                    ' Converted with CInt, unlike the CType used for the other columns, and set
                    ' through a property that does not touch the change flag.
                    NoCheckSum = CInt(dr("No_CheckSum"))
                Else
                    NoCheckSum = Nothing
                End If
            End If
            ' Reached whether or not a row was read. It undoes the True set by the assignments
            ' above, so a freshly loaded object counts as unchanged. If no row came back, the
            ' properties keep their earlier values but are still marked unchanged.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the reader is closed even when a conversion above
            ' throws.
            If Not dr Is Nothing _
                Then dr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' With NoEdicaoObjeto at neither IncluindoRegistro nor AlterandoRegistro, the DAL is asked
    ''' whether a row exists for the five keys. If one exists the record is updated, otherwise it is
    ''' inserted, so the same call works for both new and stored records.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.IncluindoRegistro Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.AlterandoRegistro Then
                _alterar()
            Else
                Dim dal As ILanContaGerencialConsolidadoDAL = FabricaDeDados.FabricarLanContaGerencialConsolidadoDAL()
                If dal._existe(BDados, CdCentroDeResultado,CdContaGerencial,CdPessoaUsuaria,NoAno,NoMes) Then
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
    ''' Validates and then always calls the DAL insert, without checking FoiAtualizado or whether a
    ''' row already exists for the keys.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try   
            Dim dal As ILanContaGerencialConsolidadoDAL = FabricaDeDados.FabricarLanContaGerencialConsolidadoDAL()

            _validar()
            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates first, then writes only when _registroFoiAlterado finds a difference. This costs
    ''' one extra read of the stored row on every call.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim dal As ILanContaGerencialConsolidadoDAL = FabricaDeDados.FabricarLanContaGerencialConsolidadoDAL()

            ' Compares against the stored row, not against _icFoiAtualizado, so setting a value
            ' and then setting it back still counts as no change.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the five key values alone, with no validation and no check on whether the row
    ''' exists.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As ILanContaGerencialConsolidadoDAL = FabricaDeDados.FabricarLanContaGerencialConsolidadoDAL()
            dal._excluir(BDados, CdCentroDeResultado,CdContaGerencial,CdPessoaUsuaria,NoAno,NoMes)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The clone starts with this object's values, and _consultar then overwrites them with the
    ''' stored row. If no stored row is found, the clone keeps the copied values, the comparison
    ''' finds them equal and this returns False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objAntigo As LanContaGerencialConsolidadoBO = _clonarObjeto()
        objAntigo._consultar()
        Return Not _objetoEIgual(objAntigo)
    End Function

    ''' <summary>
    ''' The clone shares the same BancoDeDados and receives the keys and the thirteen decimal values
    ''' through its setters. NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As LanContaGerencialConsolidadoBO
        Dim _clone As New LanContaGerencialConsolidadoBO(BDados)
        With _clone
            .CdCentroDeResultado = CdCentroDeResultado
            .CdContaGerencial = CdContaGerencial
            .CdPessoaUsuaria = CdPessoaUsuaria
            .IcSincronizado = IcSincronizado
            .NoAno = NoAno
            .NoMes = NoMes
            .VlResultado = VlResultado
            .VlResultado01 = VlResultado01
            .VlResultado02 = VlResultado02
            .VlResultado03 = VlResultado03
            .VlResultado04 = VlResultado04
            .VlResultado05 = VlResultado05
            .VlResultado06 = VlResultado06
            .VlResultado07 = VlResultado07
            .VlResultado08 = VlResultado08
            .VlResultado09 = VlResultado09
            .VlResultado10 = VlResultado10
            .VlResultado11 = VlResultado11
            .VlResultado12 = VlResultado12
        End With
        Return _clone
    End Function

    ''' <summary>
    ''' Returns False at the first field that differs, checking keys first and then values. Decimal
    ''' equality is numeric, so 1.0 and 1.00 count as equal. NoCheckSum is not compared.
    ''' </summary>
    Friend Function _objetoEIgual(LanContaGerencialConsolidadoBO As LanContaGerencialConsolidadoBO) As Boolean
        With LanContaGerencialConsolidadoBO
            If Not .CdCentroDeResultado = CdCentroDeResultado _
                        Then Return False
            If Not .CdContaGerencial = CdContaGerencial _
                        Then Return False
            If Not .CdPessoaUsuaria = CdPessoaUsuaria _
                        Then Return False
            If Not .IcSincronizado = IcSincronizado _
                        Then Return False
            If Not .NoAno = NoAno _
                        Then Return False
            If Not .NoMes = NoMes _
                        Then Return False
            If Not .VlResultado = VlResultado _
                        Then Return False
            If Not .VlResultado01 = VlResultado01 _
                        Then Return False
            If Not .VlResultado02 = VlResultado02 _
                        Then Return False
            If Not .VlResultado03 = VlResultado03 _
                        Then Return False
            If Not .VlResultado04 = VlResultado04 _
                        Then Return False
            If Not .VlResultado05 = VlResultado05 _
                        Then Return False
            If Not .VlResultado06 = VlResultado06 _
                        Then Return False
            If Not .VlResultado07 = VlResultado07 _
                        Then Return False
            If Not .VlResultado08 = VlResultado08 _
                        Then Return False
            If Not .VlResultado09 = VlResultado09 _
                        Then Return False
            If Not .VlResultado10 = VlResultado10 _
                        Then Return False
            If Not .VlResultado11 = VlResultado11 _
                        Then Return False
            If Not .VlResultado12 = VlResultado12 _
                        Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' Passes the shared BancoDeDados to the DAL's _consultarIdentificador and returns the integer
    ''' it gives back.
    ''' </summary>
    Private Function _consultarIdentificadorLanContaGerencialConsolidado(ByRef dal As ILanContaGerencialConsolidadoDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Returns immediately while IcSincronizando is True. The error list and the abort flag are
    ''' created fresh on each call, so nothing carries over between validations. No check in this
    ''' code adds an error, so the method returns without throwing.
    ''' </summary>
    Private Sub _validar()
        Dim dal As ILanContaGerencialConsolidadoDAL = FabricaDeDados.FabricarLanContaGerencialConsolidadoDAL
        Dim _listaDeErros As New List(Of ExceptionValidacaoVO)
        Dim icAbortar As Boolean = False

        If IcSincronizando _
            Then Exit Sub

        If icAbortar Then
        End If
    End Sub

End Class
