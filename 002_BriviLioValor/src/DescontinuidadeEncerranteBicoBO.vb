' Holds one row of the DescontinuidadeEncerranteBico table in memory and moves it to and from the
' database through an IDescontinuidadeEncerranteBicoDAL obtained from FabricaDeDados, passing the
' BancoDeDados given at construction or through DefinirBDados. Each data property setter raises a
' dirty flag only when the value really changes, and _consultar lowers it after loading a row by
' the key pair CdDescontinuidadeEncerranteBico plus CdPessoaUsuaria. _salvar picks _incluir or
' _alterar from NoEdicaoObjeto, or else from whether the row already exists. Both paths run
' _validar, which gathers every rule violation and throws them together. _alterar writes only when
' a fresh reload of the same key differs from the object, and in Alterar mode an edit is refused
' when the stored checksum no longer matches NoCheckSum.
Imports System.Transactions
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Validador
#If COM_GUI = True Then
Imports BriviLio.Valor.Controlador
#End If
''' <summary>Representa a tabela DescontinuidadeEncerranteBico no Banco de Dados</summary>
Public Class DescontinuidadeEncerranteBicoBO

#Region "Construtores"
    ''' <summary>
    ''' Friend constructor, so instances are created inside this assembly; the same BancoDeDados is
    ''' later handed to every DAL call and to the objects created by _clonarObjeto and _validar.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Atributos"
Private _cdBico As Byte
Private _cdCnpjEmpresaFezManutencaoBomba As String
Private _cdCpfTecnicoFezManutencaoBomba As String
Private _cdDescontinuidadeEncerranteBico As Integer
Private _cdPessoaUsuaria As Integer
Private _dsJustificativa As String
Private _dsLacreBombaAplicado As String
Private _dsLacreBombaRemovido As String
Private _dsMedidaAdotadaParaCorrecao As String
Private _dsMotivo As String
Private _dtDescontinuidadeEncerranteBico As DateTime
Private _icHouveSubstituicaoDaCPU As Boolean
Private _icSincronizado As Boolean
Private _nmEmpresaFezManutencaoBomba As String
''' <summary>
''' Checksum column read and written like any other data field, distinct from _noCheckSum below,
''' which acts as the version stamp.
''' </summary>
Private _noChecksumPAF As Integer
Private _noEncerranteAntesDescontinuidade As Decimal
Private _noEncerranteAposDescontinuidade As Decimal
Private _noSequenciaDeEncerranteAnterior As Integer
Private _noSequenciaDeEncerrantePosterior As Integer
Private _qtVariacaoEncerrante As Double
''' <summary>
''' Version stamp that _validar compares with the stored value in Alterar mode; it is left out of
''' the dirty flag, the clone and the equality check.
''' </summary>
Private _noCheckSum As Integer
''' <summary>
''' Edit mode that steers _salvar and turns on the checksum check in _validar; any value other than
''' Incluir or Alterar makes _salvar ask the DAL whether the row exists.
''' </summary>
Private _noEdicaoObjeto As TipoEdicao
''' <summary>
''' When True, _validar returns at once and no rule is checked, not even the required keys.
''' </summary>
Private _icSincronizando As Boolean
Private _BDados As BancoDeDados
''' <summary>
''' Dirty flag raised by the data setters on a real change and lowered at the end of _consultar;
''' Nothing here means False, and Limpar leaves it untouched.
''' </summary>
Private _icFoiAtualizado As Boolean = Nothing
Private _idConexaoCarregada As Integer
#End Region

#Region "Propriedades"
''' <summary>
''' Like every data property down to QtVariacaoEncerrante, the setter exits early on an equal value,
''' so assigning the same number again does not mark the object as updated.
''' </summary>
Public Property CdBico As Byte
        Get
            Return _cdBico
        End Get
        Set(value As Byte)
            If _cdBico = value Then
                Exit Property
            End If
            _cdBico = value
            _icFoiAtualizado = True
        End Set
End Property
''' <summary>
''' String = treats Nothing and an empty string as equal, so assigning String.Empty over Nothing
''' exits early and leaves the dirty flag as it was.
''' </summary>
Public Property CdCnpjEmpresaFezManutencaoBomba As String
        Get
            Return _cdCnpjEmpresaFezManutencaoBomba
        End Get
        Set(value As String)
            If _cdCnpjEmpresaFezManutencaoBomba = value Then
                Exit Property
            End If
            _cdCnpjEmpresaFezManutencaoBomba = value
            _icFoiAtualizado = True
        End Set
End Property
Public Property CdCpfTecnicoFezManutencaoBomba As String
        Get
            Return _cdCpfTecnicoFezManutencaoBomba
        End Get
        Set(value As String)
            If _cdCpfTecnicoFezManutencaoBomba = value Then
                Exit Property
            End If
            _cdCpfTecnicoFezManutencaoBomba = value
            _icFoiAtualizado = True
        End Set
End Property
Public Property CdDescontinuidadeEncerranteBico As Integer
        Get
            Return _cdDescontinuidadeEncerranteBico
        End Get
        Set(value As Integer)
            If _cdDescontinuidadeEncerranteBico = value Then
                Exit Property
            End If
            _cdDescontinuidadeEncerranteBico = value
            _icFoiAtualizado = True
        End Set
End Property
Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If _cdPessoaUsuaria = value Then
                Exit Property
            End If
            _cdPessoaUsuaria = value
            _icFoiAtualizado = True
        End Set
End Property
Public Property DsJustificativa As String
        Get
            Return _dsJustificativa
        End Get
        Set(value As String)
            If _dsJustificativa = value Then
                Exit Property
            End If
            _dsJustificativa = value
            _icFoiAtualizado = True
        End Set
End Property
Public Property DsLacreBombaAplicado As String
        Get
            Return _dsLacreBombaAplicado
        End Get
        Set(value As String)
            If _dsLacreBombaAplicado = value Then
                Exit Property
            End If
            _dsLacreBombaAplicado = value
            _icFoiAtualizado = True
        End Set
End Property
Public Property DsLacreBombaRemovido As String
        Get
            Return _dsLacreBombaRemovido
        End Get
        Set(value As String)
            If _dsLacreBombaRemovido = value Then
                Exit Property
            End If
            _dsLacreBombaRemovido = value
            _icFoiAtualizado = True
        End Set
End Property
Public Property DsMedidaAdotadaParaCorrecao As String
        Get
            Return _dsMedidaAdotadaParaCorrecao
        End Get
        Set(value As String)
            If _dsMedidaAdotadaParaCorrecao = value Then
                Exit Property
            End If
            _dsMedidaAdotadaParaCorrecao = value
            _icFoiAtualizado = True
        End Set
End Property
Public Property DsMotivo As String
        Get
            Return _dsMotivo
        End Get
        Set(value As String)
            If _dsMotivo = value Then
                Exit Property
            End If
            _dsMotivo = value
            _icFoiAtualizado = True
        End Set
End Property
''' <summary>
''' DateTime equality compares ticks, so any difference in time of day counts as a change.
''' </summary>
Public Property DtDescontinuidadeEncerranteBico As DateTime
        Get
            Return _dtDescontinuidadeEncerranteBico
        End Get
        Set(value As DateTime)
            If _dtDescontinuidadeEncerranteBico = value Then
                Exit Property
            End If
            _dtDescontinuidadeEncerranteBico = value
            _icFoiAtualizado = True
        End Set
End Property
Public Property IcHouveSubstituicaoDaCPU As Boolean
        Get
            Return _icHouveSubstituicaoDaCPU
        End Get
        Set(value As Boolean)
            If _icHouveSubstituicaoDaCPU = value Then
                Exit Property
            End If
            _icHouveSubstituicaoDaCPU = value
            _icFoiAtualizado = True
        End Set
End Property
Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If _icSincronizado = value Then
                Exit Property
            End If
            _icSincronizado = value
            _icFoiAtualizado = True
        End Set
End Property
Public Property NmEmpresaFezManutencaoBomba As String
        Get
            Return _nmEmpresaFezManutencaoBomba
        End Get
        Set(value As String)
            If _nmEmpresaFezManutencaoBomba = value Then
                Exit Property
            End If
            _nmEmpresaFezManutencaoBomba = value
            _icFoiAtualizado = True
        End Set
End Property
Public Property NoChecksumPAF As Integer
        Get
            Return _noChecksumPAF
        End Get
        Set(value As Integer)
            If _noChecksumPAF = value Then
                Exit Property
            End If
            _noChecksumPAF = value
            _icFoiAtualizado = True
        End Set
End Property
Public Property NoEncerranteAntesDescontinuidade As Decimal
        Get
            Return _noEncerranteAntesDescontinuidade
        End Get
        Set(value As Decimal)
            If _noEncerranteAntesDescontinuidade = value Then
                Exit Property
            End If
            _noEncerranteAntesDescontinuidade = value
            _icFoiAtualizado = True
        End Set
End Property
Public Property NoEncerranteAposDescontinuidade As Decimal
        Get
            Return _noEncerranteAposDescontinuidade
        End Get
        Set(value As Decimal)
            If _noEncerranteAposDescontinuidade = value Then
                Exit Property
            End If
            _noEncerranteAposDescontinuidade = value
            _icFoiAtualizado = True
        End Set
End Property
Public Property NoSequenciaDeEncerranteAnterior As Integer
        Get
            Return _noSequenciaDeEncerranteAnterior
        End Get
        Set(value As Integer)
            If _noSequenciaDeEncerranteAnterior = value Then
                Exit Property
            End If
            _noSequenciaDeEncerranteAnterior = value
            _icFoiAtualizado = True
        End Set
End Property
Public Property NoSequenciaDeEncerrantePosterior As Integer
        Get
            Return _noSequenciaDeEncerrantePosterior
        End Get
        Set(value As Integer)
            If _noSequenciaDeEncerrantePosterior = value Then
                Exit Property
            End If
            _noSequenciaDeEncerrantePosterior = value
            _icFoiAtualizado = True
        End Set
End Property
''' <summary>
''' Double comparison is exact, so a value differing only in its last bit still raises the dirty
''' flag.
''' </summary>
Public Property QtVariacaoEncerrante As Double
        Get
            Return _qtVariacaoEncerrante
        End Get
        Set(value As Double)
            If _qtVariacaoEncerrante = value Then
                Exit Property
            End If
            _qtVariacaoEncerrante = value
            _icFoiAtualizado = True
        End Set
End Property
''' <summary>
''' Unlike the data properties, this setter and the next two store unconditionally and never touch
''' the dirty flag, so changing only them keeps FoiAtualizado False.
''' </summary>
Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
End Property
Public Property NoEdicaoObjeto As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As TipoEdicao)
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

#Region "Métodos"
    ''' <summary>
    ''' Writes the fields directly rather than through the setters, so the dirty flag is not raised;
    ''' edit mode, the synchronizing flag and the database are kept.
    ''' </summary>
    Public Sub Limpar()
        _cdBico = Nothing
        _cdCnpjEmpresaFezManutencaoBomba = String.Empty
        _cdCpfTecnicoFezManutencaoBomba = String.Empty
        _cdDescontinuidadeEncerranteBico = Nothing
        _cdPessoaUsuaria = Nothing
        _dsJustificativa = String.Empty
        _dsLacreBombaAplicado = String.Empty
        _dsLacreBombaRemovido = String.Empty
        _dsMedidaAdotadaParaCorrecao = String.Empty
        _dsMotivo = String.Empty
        _dtDescontinuidadeEncerranteBico = Nothing
        _icHouveSubstituicaoDaCPU = Nothing
        _icSincronizado = Nothing
        _nmEmpresaFezManutencaoBomba = String.Empty
        _noChecksumPAF = Nothing
        _noEncerranteAntesDescontinuidade = Nothing
        _noEncerranteAposDescontinuidade = Nothing
        _noSequenciaDeEncerranteAnterior = Nothing
        _noSequenciaDeEncerrantePosterior = Nothing
        _qtVariacaoEncerrante = Nothing
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' True once any data setter has changed a value since the last successful _consultar, or since
    ''' creation if _consultar never completed.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Swaps the database used by later calls; objects already cloned keep the one they were built
    ''' with.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        '* Setando o BD
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads the row for the current key pair into this object, overwriting every data property and
    ''' NoCheckSum when the row is found.
    ''' </summary>
    Friend Sub _consultar()
        '* Validando o autoincremento
        If CdDescontinuidadeEncerranteBico = Nothing OrElse CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da DescontinuidadeEncerranteBico, não foi informado o código para pesquisa")
        End If

        '* Na consulta pelo DAL pode ser utilizado uma outra connection ou não.
        Dim DescontinuidadeEncerranteBicoDAL As IDescontinuidadeEncerranteBicoDAL = FabricaDeDados.FabricarDescontinuidadeEncerranteBicoDAL
        ' Starts as Nothing so the Finally block can tell whether the DAL call ever returned a
        ' reader.
        Dim leitor As Common.DbDataReader = Nothing

        Try
            leitor = DescontinuidadeEncerranteBicoDAL._consultar(BDados, CdDescontinuidadeEncerranteBico, CdPessoaUsuaria)
            ' Only the first row is read; when the key matches no row every property keeps its
            ' current value, which makes _registroFoiAlterado report no change.
            If leitor.Read Then
                ' Each column falls back to its type's default when DBNull: 0 for numbers,
                ' String.Empty for text, False for flags and DateTime.MinValue for the date.
                If Not leitor.Item("Cd_Bico") Is DBNull.Value Then CdBico = CType(leitor.Item("Cd_Bico"), Byte) Else CdBico = 0
                If Not leitor.Item("Cd_CnpjEmpresaFezManutencaoBomba") Is DBNull.Value Then CdCnpjEmpresaFezManutencaoBomba = CType(leitor.Item("Cd_CnpjEmpresaFezManutencaoBomba"), String) Else CdCnpjEmpresaFezManutencaoBomba = String.Empty
                If Not leitor.Item("Cd_CpfTecnicoFezManutencaoBomba") Is DBNull.Value Then CdCpfTecnicoFezManutencaoBomba = CType(leitor.Item("Cd_CpfTecnicoFezManutencaoBomba"), String) Else CdCpfTecnicoFezManutencaoBomba = String.Empty
                ' The key columns are copied back too, so the object ends up with the exact values
                ' stored in the row.
                If Not leitor.Item("Cd_DescontinuidadeEncerranteBico") Is DBNull.Value Then CdDescontinuidadeEncerranteBico = CType(leitor.Item("Cd_DescontinuidadeEncerranteBico"), Integer) Else CdDescontinuidadeEncerranteBico = 0
                If Not leitor.Item("Cd_PessoaUsuaria") Is DBNull.Value Then CdPessoaUsuaria = CType(leitor.Item("Cd_PessoaUsuaria"), Integer) Else CdPessoaUsuaria = 0
                If Not leitor.Item("Ds_Justificativa") Is DBNull.Value Then DsJustificativa = CType(leitor.Item("Ds_Justificativa"), String) Else DsJustificativa = String.Empty
                If Not leitor.Item("Ds_LacreBombaAplicado") Is DBNull.Value Then DsLacreBombaAplicado = CType(leitor.Item("Ds_LacreBombaAplicado"), String) Else DsLacreBombaAplicado = String.Empty
                If Not leitor.Item("Ds_LacreBombaRemovido") Is DBNull.Value Then DsLacreBombaRemovido = CType(leitor.Item("Ds_LacreBombaRemovido"), String) Else DsLacreBombaRemovido = String.Empty
                If Not leitor.Item("Ds_MedidaAdotadaParaCorrecao") Is DBNull.Value Then DsMedidaAdotadaParaCorrecao = CType(leitor.Item("Ds_MedidaAdotadaParaCorrecao"), String) Else DsMedidaAdotadaParaCorrecao = String.Empty
                If Not leitor.Item("Ds_Motivo") Is DBNull.Value Then DsMotivo = CType(leitor.Item("Ds_Motivo"), String) Else DsMotivo = String.Empty
                If Not leitor.Item("Dt_DescontinuidadeEncerranteBico") Is DBNull.Value Then DtDescontinuidadeEncerranteBico = CType(leitor.Item("Dt_DescontinuidadeEncerranteBico"), DateTime) Else DtDescontinuidadeEncerranteBico = Nothing
                If Not leitor.Item("Ic_HouveSubstituicaoDaCPU") Is DBNull.Value Then IcHouveSubstituicaoDaCPU = CType(leitor.Item("Ic_HouveSubstituicaoDaCPU"), Boolean) Else IcHouveSubstituicaoDaCPU = Nothing
                If Not leitor.Item("Ic_Sincronizado") Is DBNull.Value Then IcSincronizado = CType(leitor.Item("Ic_Sincronizado"), Boolean) Else IcSincronizado = Nothing
                If Not leitor.Item("Nm_EmpresaFezManutencaoBomba") Is DBNull.Value Then NmEmpresaFezManutencaoBomba = CType(leitor.Item("Nm_EmpresaFezManutencaoBomba"), String) Else NmEmpresaFezManutencaoBomba = String.Empty
                If Not leitor.Item("No_ChecksumPAF") Is DBNull.Value Then NoChecksumPAF = CType(leitor.Item("No_ChecksumPAF"), Integer) Else NoChecksumPAF = 0
                If Not leitor.Item("No_EncerranteAntesDescontinuidade") Is DBNull.Value Then NoEncerranteAntesDescontinuidade = CType(leitor.Item("No_EncerranteAntesDescontinuidade"), Decimal) Else NoEncerranteAntesDescontinuidade = Nothing
                If Not leitor.Item("No_EncerranteAposDescontinuidade") Is DBNull.Value Then NoEncerranteAposDescontinuidade = CType(leitor.Item("No_EncerranteAposDescontinuidade"), Decimal) Else NoEncerranteAposDescontinuidade = Nothing
                If Not leitor.Item("No_SequenciaDeEncerranteAnterior") Is DBNull.Value Then NoSequenciaDeEncerranteAnterior = CType(leitor.Item("No_SequenciaDeEncerranteAnterior"), Integer) Else NoSequenciaDeEncerranteAnterior = 0
                If Not leitor.Item("No_SequenciaDeEncerrantePosterior") Is DBNull.Value Then NoSequenciaDeEncerrantePosterior = CType(leitor.Item("No_SequenciaDeEncerrantePosterior"), Integer) Else NoSequenciaDeEncerrantePosterior = 0
                If Not leitor.Item("Qt_VariacaoEncerrante") Is DBNull.Value Then QtVariacaoEncerrante = CType(leitor.Item("Qt_VariacaoEncerrante"), Double) Else QtVariacaoEncerrante = 0.0
                ' NoCheckSum is refreshed here, which is what lets a later Alterar pass the
                ' version check in _validar.
                If Not leitor.Item("No_CheckSum") Is DBNull.Value Then NoCheckSum = CType(leitor.Item("No_CheckSum"), Integer) Else NoCheckSum = 0
            End If
            ' The setters above may have raised the dirty flag, so it is lowered only after the
            ' whole row is copied; an exception skips this line and leaves the flag as it was.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on both success and failure, but only if the DAL returned one.
            If Not leitor Is Nothing Then
                leitor.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches to _incluir for Incluir and _alterar for Alterar; any other mode asks the DAL
    ''' whether the key pair exists and updates or inserts accordingly.
    ''' </summary>
    Friend Sub _salvar()
        Try
            '* Checando se o registro existe
            If NoEdicaoObjeto = TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim DescontinuidadeEncerranteBicoDAL As IDescontinuidadeEncerranteBicoDAL = FabricaDeDados.FabricarDescontinuidadeEncerranteBicoDAL
                ' In this path NoEdicaoObjeto is not Alterar, so the checksum check in _validar
                ' does not run even when _alterar is chosen.
                If DescontinuidadeEncerranteBicoDAL._existe(BDados, CdDescontinuidadeEncerranteBico, CdPessoaUsuaria) Then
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
    ''' Inserts the row, first obtaining a new identifier from the DAL when
    ''' CdDescontinuidadeEncerranteBico is 0.
    ''' </summary>
    Friend Function _incluir() As Integer

        Try
            Dim DescontinuidadeEncerranteBicoDAL As IDescontinuidadeEncerranteBicoDAL = FabricaDeDados.FabricarDescontinuidadeEncerranteBicoDAL
            ' The identifier must be filled before _validar, because validation rejects a zero
            ' CdDescontinuidadeEncerranteBico; a nonzero value supplied by the caller is kept as
            ' is.
            If CdDescontinuidadeEncerranteBico = 0 Then
                CdDescontinuidadeEncerranteBico = _consultarIdentificadorDescontinuidadeEncerranteBico(DescontinuidadeEncerranteBicoDAL)
            End If
            ' A validation failure throws here, so the DAL insert is never reached with invalid
            ' data.
            _validar()
            '* Incluindo DescontinuidadeEncerranteBico
            DescontinuidadeEncerranteBicoDAL._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates first, then updates only when the stored row differs from this object, which saves
    ''' a write when nothing really changed.
    ''' </summary>
    Friend Function _alterar() As Object
        Try
            '* Validações 
            _validar()

            '* Alterando a DescontinuidadeEncerranteBico
            Dim DescontinuidadeEncerranteBicoDAL As IDescontinuidadeEncerranteBicoDAL = FabricaDeDados.FabricarDescontinuidadeEncerranteBicoDAL
            ' Comparison is against a fresh database read, not against the FoiAtualizado flag, so
            ' values set back to their loaded state do not trigger an update.
            If _registroFoiAlterado() Then
                DescontinuidadeEncerranteBicoDAL._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the key pair alone; neither validation nor the checksum is checked before the
    ''' call.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim DescontinuidadeEncerranteBicoDAL As IDescontinuidadeEncerranteBicoDAL = FabricaDeDados.FabricarDescontinuidadeEncerranteBicoDAL
            DescontinuidadeEncerranteBicoDAL._excluir(BDados, CdDescontinuidadeEncerranteBico, CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds a copy carrying the same key, reloads it from the database, and reports True when any
    ''' of the compared fields differ from this object.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim DescontinuidadeEncerranteBicoBO As DescontinuidadeEncerranteBicoBO = _clonarObjeto()
        ' _consultar overwrites the copy's data fields with the stored values; if no row is found
        ' the copy keeps this object's values and the result is False.
        DescontinuidadeEncerranteBicoBO._consultar()
        Return Not _objetoEIgual(DescontinuidadeEncerranteBicoBO)
    End Function

    ''' <summary>
    ''' Copies the twenty data properties through their setters into a new object sharing the same
    ''' database; NoCheckSum, NoEdicaoObjeto and IcSincronizando keep their defaults on the copy.
    ''' </summary>
    Friend Function _clonarObjeto() As DescontinuidadeEncerranteBicoBO
        _clonarObjeto = New DescontinuidadeEncerranteBicoBO(BDados)
        With _clonarObjeto
            .CdBico = CdBico
            .CdCnpjEmpresaFezManutencaoBomba = CdCnpjEmpresaFezManutencaoBomba
            .CdCpfTecnicoFezManutencaoBomba = CdCpfTecnicoFezManutencaoBomba
            .CdDescontinuidadeEncerranteBico = CdDescontinuidadeEncerranteBico
            .CdPessoaUsuaria = CdPessoaUsuaria
            .DsJustificativa = DsJustificativa
            .DsLacreBombaAplicado = DsLacreBombaAplicado
            .DsLacreBombaRemovido = DsLacreBombaRemovido
            .DsMedidaAdotadaParaCorrecao = DsMedidaAdotadaParaCorrecao
            .DsMotivo = DsMotivo
            .DtDescontinuidadeEncerranteBico = DtDescontinuidadeEncerranteBico
            .IcHouveSubstituicaoDaCPU = IcHouveSubstituicaoDaCPU
            .IcSincronizado = IcSincronizado
            .NmEmpresaFezManutencaoBomba = NmEmpresaFezManutencaoBomba
            .NoChecksumPAF = NoChecksumPAF
            .NoEncerranteAntesDescontinuidade = NoEncerranteAntesDescontinuidade
            .NoEncerranteAposDescontinuidade = NoEncerranteAposDescontinuidade
            .NoSequenciaDeEncerranteAnterior = NoSequenciaDeEncerranteAnterior
            .NoSequenciaDeEncerrantePosterior = NoSequenciaDeEncerrantePosterior
            .QtVariacaoEncerrante = QtVariacaoEncerrante
        End With
    End Function

    ''' <summary>
    ''' Compares the same twenty data properties, returning False at the first difference;
    ''' NoCheckSum is not compared, and for strings Nothing and String.Empty count as equal.
    ''' </summary>
    Friend Function _objetoEIgual(DescontinuidadeEncerranteBicoBO As DescontinuidadeEncerranteBicoBO) As Boolean
        With DescontinuidadeEncerranteBicoBO
            If .CdBico <> CdBico Then Return False
            If .CdCnpjEmpresaFezManutencaoBomba <> CdCnpjEmpresaFezManutencaoBomba Then Return False
            If .CdCpfTecnicoFezManutencaoBomba <> CdCpfTecnicoFezManutencaoBomba Then Return False
            If .CdDescontinuidadeEncerranteBico <> CdDescontinuidadeEncerranteBico Then Return False
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
            If .DsJustificativa <> DsJustificativa Then Return False
            If .DsLacreBombaAplicado <> DsLacreBombaAplicado Then Return False
            If .DsLacreBombaRemovido <> DsLacreBombaRemovido Then Return False
            If .DsMedidaAdotadaParaCorrecao <> DsMedidaAdotadaParaCorrecao Then Return False
            If .DsMotivo <> DsMotivo Then Return False
            If .DtDescontinuidadeEncerranteBico <> DtDescontinuidadeEncerranteBico Then Return False
            If .IcHouveSubstituicaoDaCPU <> IcHouveSubstituicaoDaCPU Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .NmEmpresaFezManutencaoBomba <> NmEmpresaFezManutencaoBomba Then Return False
            If .NoChecksumPAF <> NoChecksumPAF Then Return False
            If .NoEncerranteAntesDescontinuidade <> NoEncerranteAntesDescontinuidade Then Return False
            If .NoEncerranteAposDescontinuidade <> NoEncerranteAposDescontinuidade Then Return False
            If .NoSequenciaDeEncerranteAnterior <> NoSequenciaDeEncerranteAnterior Then Return False
            If .NoSequenciaDeEncerrantePosterior <> NoSequenciaDeEncerrantePosterior Then Return False
            If .QtVariacaoEncerrante <> QtVariacaoEncerrante Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' Asks the DAL for the next identifier on the current database; used only by _incluir when the
    ''' key is 0.
    ''' </summary>
    Private Function _consultarIdentificadorDescontinuidadeEncerranteBico(ByRef dal As IDescontinuidadeEncerranteBicoDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Collects every broken rule into a list and throws one ErroValidacaoException listing all of
    ''' them, so the caller sees every problem at once rather than only the first.
    ''' </summary>
    Private Sub _validar()
        Dim DescontinuidadeEncerranteBicoDAL As IDescontinuidadeEncerranteBicoDAL = FabricaDeDados.FabricarDescontinuidadeEncerranteBicoDAL
        Dim erros As New List(Of ExceptionValidacaoVO)
        Dim icPossuiErros As Boolean = False

        '* Tentando bloquear o update duplo - verificação pelo checksum
        If IcSincronizando Then
            Exit Sub
        End If

        ' Version check only in Alterar mode: the checksum stored for this key must equal
        ' NoCheckSum, which is filled by _consultar, so editing an object that was never loaded or
        ' was loaded before another save fails here.
        If NoEdicaoObjeto = TipoEdicao.Alterar Then
            '* Validando a versão do checksum
            If DescontinuidadeEncerranteBicoDAL._obterNoCheckSum(Me.BDados, Me.CdDescontinuidadeEncerranteBico, Me.CdPessoaUsuaria) <> Me.NoCheckSum Then
                erros.Add(New ExceptionValidacaoVO("CdDescontinuidadeEncerranteBico", "Esta alteração não é permitido pois o registro esta desatualizado '" & "Obtenha uma nova pesquisa antes de alteralo" & "'"))
                icPossuiErros = True
            End If
        End If


        '* Validando a chave primária
        If CdPessoaUsuaria = Nothing Then
            erros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria"))
            icPossuiErros = True
        End If
        If CdDescontinuidadeEncerranteBico = Nothing Then
            erros.Add(New ExceptionValidacaoVO("CdDescontinuidadeEncerranteBico", "Obrigatório CdDescontinuidadeEncerranteBico"))
            icPossuiErros = True
        End If

        '* Validando a chave estrangeira
        If CdBico = Nothing Then
            erros.Add(New ExceptionValidacaoVO("CdBico", "Obrigatório CdBico"))
            icPossuiErros = True
        End If

        '*	Validando o fechamento
        Dim FechamentoDiarioBO As FechamentoDiarioBO = New FechamentoDiarioBO(Me.BDados)
        With FechamentoDiarioBO
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            ._consultar()
        End With

        ' An unset date is DateTime.MinValue, which equals Nothing and is reported as missing.
        If DtDescontinuidadeEncerranteBico = Nothing Then
            erros.Add(New ExceptionValidacaoVO("DtDescontinuidadeEncerranteBico", "Obrigatório DtDescontinuidadeEncerranteBico"))
            icPossuiErros = True
        ElseIf Not DtDescontinuidadeEncerranteBico > DateTime.Parse(CStr(FechamentoDiarioBO.DtFechamentoGerencial)) Then
            erros.Add(New ExceptionValidacaoVO("DtDescontinuidadeEncerranteBico", " O movimento desse dia foi fechado, operação não permitida."))
            icPossuiErros = True
        End If

        ' String.Empty compared with = also matches Nothing, so an unset motive fails the same way
        ' as an empty one.
        If DsMotivo = String.Empty Then
            erros.Add(New ExceptionValidacaoVO("DsMotivo", "Obrigatório DsMotivo"))
            icPossuiErros = True
        End If

        If DsJustificativa = String.Empty Then
            erros.Add(New ExceptionValidacaoVO("DsJustificativa", "Obrigatório DsJustificativa"))
            icPossuiErros = True
        End If

        If DsMedidaAdotadaParaCorrecao = String.Empty Then
            erros.Add(New ExceptionValidacaoVO("DsMedidaAdotadaParaCorrecao", "Obrigatório DsMedidaAdotadaParaCorrecao"))
            icPossuiErros = True
        End If

        ' When the CPU was replaced, the maintenance company, its CNPJ, the technician's CPF and
        ' both seal descriptions become required; otherwise they are not checked at all.
        If IcHouveSubstituicaoDaCPU = True Then
            If NmEmpresaFezManutencaoBomba = String.Empty Then
                erros.Add(New ExceptionValidacaoVO("NmEmpresaFezManutencaoBomba", "Obrigatório NmEmpresaFezManutencaoBomba"))
                icPossuiErros = True
            End If

            ' The empty test runs on the result of Texto.SubstituiCaracteresEspeciais, while
            ' CNPJ.Validar receives the raw value; the format check runs only when the first test
            ' passes.
            If Texto.SubstituiCaracteresEspeciais(CdCnpjEmpresaFezManutencaoBomba) = String.Empty Then
                erros.Add(New ExceptionValidacaoVO("CdCnpjEmpresaFezManutencaoBomba", "Obrigatório CdCnpjEmpresaFezManutencaoBomba"))
                icPossuiErros = True
            ElseIf Not CNPJ.Validar(CdCnpjEmpresaFezManutencaoBomba) Then
                erros.Add(New ExceptionValidacaoVO("CdCnpjEmpresaFezManutencaoBomba", "CNPJ inválido CdCnpjEmpresaFezManutencaoBomba"))
                icPossuiErros = True
            End If

            ' Same two-step rule for the technician's CPF: first the result of
            ' Texto.SubstituiCaracteresEspeciais must not be empty, then CPF.Validar is called on
            ' the raw value.
            If Texto.SubstituiCaracteresEspeciais(CdCpfTecnicoFezManutencaoBomba) = String.Empty Then
                erros.Add(New ExceptionValidacaoVO("CdCpfTecnicoFezManutencaoBomba", "Obrigatório CdCpfTecnicoFezManutencaoBomba"))
                icPossuiErros = True
            ElseIf Not CPF.Validar(CdCpfTecnicoFezManutencaoBomba) Then
                erros.Add(New ExceptionValidacaoVO("CdCpfTecnicoFezManutencaoBomba", "CPF inválido CdCpfTecnicoFezManutencaoBomba"))
                icPossuiErros = True
            End If


            If DsLacreBombaAplicado = String.Empty Then
                erros.Add(New ExceptionValidacaoVO("DsLacreBombaAplicado", "Obrigatório DsLacreBombaAplicado"))
                icPossuiErros = True
            End If

            If DsLacreBombaRemovido = String.Empty Then
                erros.Add(New ExceptionValidacaoVO("DsLacreBombaRemovido", "Obrigatório DsLacreBombaRemovido"))
                icPossuiErros = True
            End If
        End If

        ' Throws only after every rule has run, passing the full error list; the message carries
        ' the current CdDescontinuidadeEncerranteBico, which is 0 when that key was never set.
        If icPossuiErros Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Descontinuidade Encerrante Bico {0}", Me.CdDescontinuidadeEncerranteBico.ToString()), Nothing, erros)
        End If

    End Sub

#End Region

End Class
