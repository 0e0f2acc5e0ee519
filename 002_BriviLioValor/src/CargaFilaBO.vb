''' <summary>
''' Holds one queue-load record in memory and moves it to and from the database through an
''' ICargaFilaDAL from FabricaDeDados, always passing the BancoDeDados kept in _BDados. Most setters
''' raise _icFoiAtualizado only when the value really changes, and _consultar, which loads by the
''' pair CdCargaFila/CdPessoaUsuaria, clears that flag when it finishes. _salvar picks _incluir or
''' _alterar from NoEdicaoObjeto; when it is neither, it asks the DAL whether the key already
''' exists. Both paths call _validar before the DAL. _alterar writes only if _registroFoiAlterado,
''' which clones this object, reloads the clone from the database and compares the two field by
''' field.
''' </summary>
Public Class CargaFilaBO
 Private _conexao As Common.DbConnection     ' referência para conexao com banco de dados
 Private _cdCaixa As Integer
 Private _cdCargaFila As Integer
 Private _cdPessoaUsuaria As Integer
 Private _cdSequencialCartaFrete As Integer
 Private _cdTerminalDescarga As Integer
 Private _cdTransportadora As Integer
 Private _cdVeiculo As String
 Private _dsObervacao As String
 Private _dtChamadaDescarga As Date
 Private _dtChegada As Date
 Private _dtRetorno As Date
 Private _icSincronizado As Boolean
 Private _noChamadaFila As Integer
 Private _noCtrc As Integer
 Private _noNotaFiscal As Integer
 Private _noSituacao As Integer
 Private _qtPesoDestino As Decimal
 Private _qtPesoOrigem As Decimal
 Private _vlMercadoria As Decimal
 Private _nmTerminal As String
 Private _cdCaixaOrigem As Integer
 ''' <summary>
 ''' Concurrency stamp read with the record; _validar compares it with the database value only when
 ''' NoEdicaoObjeto is Alterar.
 ''' </summary>
 Private _noCheckSum As Integer
 ''' <summary>
 ''' Read by _salvar to choose insert or update, and by _validar to decide whether the checksum
 ''' check runs.
 ''' </summary>
 Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
 ''' <summary>
 ''' When True, _validar returns at once and skips every check, including the required key fields.
 ''' </summary>
 Private _icSincronizando As Boolean

  Private  _BDados As BancoDeDados
  ''' <summary>
  ''' Raised by the setters that compare old and new values, cleared at the end of _consultar, and
  ''' exposed through FoiAtualizado; Limpar does not reset it.
  ''' </summary>
  Private  _icFoiAtualizado As Boolean = False

 Private  _idConexaoCarregada As Integer

 ''' <summary>
 ''' The BancoDeDados given here is passed to every DAL call, and clones built by _clonarObjeto
 ''' receive the same instance.
 ''' </summary>
 Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region "Propriedades/Atributos"

 Public Property CdCaixa As Integer 
    Get
        Return _cdCaixa
    End Get
    Set(value As Integer)
        ' An equal value leaves the dirty flag untouched, so assigning the value already held,
        ' such as reloading the same column, does not mark the object as changed.
        If _cdCaixa = value Then
        Else
            _cdCaixa = value
            _icFoiAtualizado = True
        End If
    End Set
 End Property 
 
 Public Property CdCargaFila As Integer 
    Get
        Return _cdCargaFila
    End Get
    Set(value As Integer)
        If _cdCargaFila = value Then
        Else
            _cdCargaFila = value
            _icFoiAtualizado = True
        End If
    End Set
 End Property 
 
 Public Property CdPessoaUsuaria As Integer 
    Get
        Return _cdPessoaUsuaria
    End Get
    Set(value As Integer)
        If _cdPessoaUsuaria = value Then
        Else
            _cdPessoaUsuaria = value
            _icFoiAtualizado = True
        End If
    End Set
 End Property 
 
 Public Property CdSequencialCartaFrete As Integer 
    Get
        Return _cdSequencialCartaFrete
    End Get
    Set(value As Integer)
        If _cdSequencialCartaFrete = value Then
        Else
            _cdSequencialCartaFrete = value
            _icFoiAtualizado = True
        End If
    End Set
 End Property 
 
 Public Property CdTerminalDescarga As Integer 
    Get
        Return _cdTerminalDescarga
    End Get
    Set(value As Integer)
        If _cdTerminalDescarga = value Then
        Else
            _cdTerminalDescarga = value
            _icFoiAtualizado = True
        End If
    End Set
 End Property 
 
 Public Property CdTransportadora As Integer 
    Get
        Return _cdTransportadora
    End Get
    Set(value As Integer)
        If _cdTransportadora = value Then
        Else
            _cdTransportadora = value
            _icFoiAtualizado = True
        End If
    End Set
 End Property 
 
 Public Property CdVeiculo As String 
    Get
        Return _cdVeiculo
    End Get
    Set(value As String)
        ' VB string equality treats Nothing and String.Empty as equal, so changing CdVeiculo from
        ' Nothing to "" leaves _icFoiAtualizado unchanged.
        If _cdVeiculo = value Then
        Else
            _cdVeiculo = value
            _icFoiAtualizado = True
        End If
    End Set
 End Property 
 
 Public Property DsObervacao As String 
    Get
        Return _dsObervacao
    End Get
    Set(value As String)
        If _dsObervacao = value Then
        Else
            _dsObervacao = value
            _icFoiAtualizado = True
        End If
    End Set
 End Property 
 
 Public Property DtChamadaDescarga As Date 
    Get
        Return _dtChamadaDescarga
    End Get
    Set(value As Date)
        ' Date is a value type, so the Nothing used for missing dates is Date.MinValue and
        ' compares equal to any other Nothing date.
        If _dtChamadaDescarga = value Then
        Else
            _dtChamadaDescarga = value
            _icFoiAtualizado = True
        End If
    End Set
 End Property 
 
 Public Property DtChegada As Date 
    Get
        Return _dtChegada
    End Get
    Set(value As Date)
        If _dtChegada = value Then
        Else
            _dtChegada = value
            _icFoiAtualizado = True
        End If
    End Set
 End Property 
 
 Public Property DtRetorno As Date 
    Get
        Return _dtRetorno
    End Get
    Set(value As Date)
        If _dtRetorno = value Then
        Else
            _dtRetorno = value
            _icFoiAtualizado = True
        End If
    End Set
 End Property 
 
 Public Property IcSincronizado As Boolean 
    Get
        Return _icSincronizado
    End Get
    Set(value As Boolean)
        If _icSincronizado = value Then
        Else
            _icSincronizado = value
            _icFoiAtualizado = True
        End If
    End Set
 End Property 
 
 Public Property NoChamadaFila As Integer 
    Get
        Return _noChamadaFila
    End Get
    Set(value As Integer)
        If _noChamadaFila = value Then
        Else
            _noChamadaFila = value
            _icFoiAtualizado = True
        End If
    End Set
 End Property 
 
 Public Property NoCtrc As Integer 
    Get
        Return _noCtrc
    End Get
    Set(value As Integer)
        If _noCtrc = value Then
        Else
            _noCtrc = value
            _icFoiAtualizado = True
        End If
    End Set
 End Property 
 
 Public Property NoNotaFiscal As Integer 
    Get
        Return _noNotaFiscal
    End Get
    Set(value As Integer)
        If _noNotaFiscal = value Then
        Else
            _noNotaFiscal = value
            _icFoiAtualizado = True
        End If
    End Set
 End Property 
 
 Public Property NoSituacao As Integer 
    Get
        Return _noSituacao
    End Get
    Set(value As Integer)
        If _noSituacao = value Then
        Else
            _noSituacao = value
            _icFoiAtualizado = True
        End If
    End Set
 End Property 
 
 Public Property QtPesoDestino As Decimal 
    Get
        Return _qtPesoDestino
    End Get
    Set(value As Decimal)
        If _qtPesoDestino = value Then
        Else
            _qtPesoDestino = value
            _icFoiAtualizado = True
        End If
    End Set
 End Property 
 
 Public Property QtPesoOrigem As Decimal 
    Get
        Return _qtPesoOrigem
    End Get
    Set(value As Decimal)
        If _qtPesoOrigem = value Then
        Else
            _qtPesoOrigem = value
            _icFoiAtualizado = True
        End If
    End Set
 End Property 
 
 Public Property VlMercadoria As Decimal 
    Get
        Return _vlMercadoria
    End Get
    Set(value As Decimal)
        If _vlMercadoria = value Then
        Else
            _vlMercadoria = value
            _icFoiAtualizado = True
        End If
    End Set
 End Property 
 
 ' Colunas adcionais obtidas via join
 Public Property NmTerminal As String 
    Get
        Return _nmTerminal
    End Get
    Set(value As String)
        ' NmTerminal is filled by _consultar but is neither copied by _clonarObjeto nor compared
        ' by _objetoEIgual, so changing only this value does not make _registroFoiAlterado return
        ' True.
        If _nmTerminal = value Then
        Else
            _nmTerminal = value
            _icFoiAtualizado = True
        End If
    End Set
 End Property 
 
 ' Ú un c o   C a i x a   -   P a r a   I d e n t i f i c a r   a   F i l a   d a   C a i x a 
 Public Property CdCaixaOrigem As Integer 
    Get
        Return _cdCaixaOrigem
    End Get
    Set(value As Integer)
        If _cdCaixaOrigem = value Then
        Else
            _cdCaixaOrigem = value
            _icFoiAtualizado = True
        End If
    End Set
 End Property 
 
 ' N U M E R O   D E   C O N T R O L E   D E   A L T E R A Ç A O   N O   B A N C O   D E   D A D O S   -   E v i t a   A t u a l i z a r   d u a s   v e z e s   u m   m e s m o   r e g i s t r o   a o   m e s m o   t e m p o 
 Public Property NoCheckSum As Integer 
    Get
        Return _noCheckSum
    End Get
    Set(value As Integer)
         ' Unlike the data setters, this one never raises _icFoiAtualizado, and the value is not
         ' copied into clones.
         _noCheckSum = value
     End Set
 End Property 
 
 ' S E T E   U M   P A R A   E X C L U I R ,   1   - I N C L U I R ,   2   A L T E R A R  
 Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Get
        Return _noEdicaoObjeto
    End Get
    Set(value As Comum.Enumerador.TipoEdicao)
         ' Setting this does not mark the object as changed; it only steers _salvar and _validar.
         _noEdicaoObjeto = value
     End Set
 End Property 
 
 Public Property IcSincronizando As Boolean 
    Get
        Return _icSincronizando
    End Get
    Set(value As Boolean)
         ' Plain flag with no dirty tracking; it affects only _validar.
         _icSincronizando = value
     End Set
 End Property 
 
 ''' <summary>
 ''' Can be replaced only through DefinirBDados; every DAL call reads it from here.
 ''' </summary>
 Public ReadOnly Property BDados As BancoDeDados 
    Get
        Return _BDados
    End Get    
 End Property

#End Region

#Region "Operações"

    ''' <summary>
    ''' Writes the fields directly, so the dirty flag keeps its value; dates become Date.MinValue,
    ''' and _cdCaixaOrigem, _noEdicaoObjeto and _icSincronizando are left as they are.
    ''' </summary>
    Public Sub Limpar()
 _cdCaixa = 0
 _cdCargaFila = 0
 _cdPessoaUsuaria = 0
 _cdSequencialCartaFrete = 0
 _cdTerminalDescarga = 0
 _cdTransportadora = 0
 _cdVeiculo = String.Empty
 _dsObervacao = String.Empty
 _dtChamadaDescarga = Nothing
 _dtChegada = Nothing
 _dtRetorno = Nothing
 _icSincronizado = False
 _noChamadaFila = 0
 _noCtrc = 0
 _noNotaFiscal = 0
 _noSituacao = 0
 _qtPesoDestino = 0.0
 _qtPesoOrigem = 0.0
 _vlMercadoria = 0.0
 _nmTerminal = String.Empty
 _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' True if any tracking setter received a different value since construction or since the last
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Redefine o banco de dados sobre o qual as DAL's trabalharão
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' Later DAL calls and clones made afterwards use the new instance; clones that already
        ' exist keep the old one.
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Recupera o registro no banco de acordo com os atributos que compoem sua chave
    ''' primária
    ''' </summary>
 Friend Sub _consultar()
            ' For Integer, Nothing means 0, so a key with CdCargaFila = 5 and CdPessoaUsuaria = 0
            ' throws here before the DAL is reached.
            If CdCargaFila = Nothing OrElse CdPessoaUsuaria = Nothing Then
                Throw New Exception("Erro na consulta da CargaFila, não foi informado o código para pesquisa")
            End If

            Dim dal As ICargaFilaDAL = FabricaDeDados.FabricarCargaFilaDAL()
            Dim dr As Common.DbDataReader = Nothing

            Try
                ' Only the first row of the returned reader is read; any further rows are ignored.
                dr = dal._consultar(BDados, CdCargaFila, CdPessoaUsuaria)

            ' If no row comes back, every property keeps its current value, yet the dirty flag
            ' below is still cleared.
            If dr.Read() Then
     ' Each column goes through its property setter; DBNull becomes 0, String.Empty, False or
     ' Date.MinValue, and other values are converted implicitly to the property type.
     If Not dr("Cd_Caixa") Is DBNull.Value Then
            CdCaixa = dr.Item("Cd_Caixa")
        Else
            CdCaixa = 0
        End If
        If Not dr("Cd_CargaFila") Is DBNull.Value Then
            CdCargaFila = dr.Item("Cd_CargaFila")
        Else
            CdCargaFila = 0
        End If
        If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
            CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
        Else
            CdPessoaUsuaria = 0
        End If
        If Not dr("Cd_SequencialCartaFrete") Is DBNull.Value Then
            CdSequencialCartaFrete = dr.Item("Cd_SequencialCartaFrete")
        Else
            CdSequencialCartaFrete = 0
        End If
        If Not dr("Cd_TerminalDescarga") Is DBNull.Value Then
            CdTerminalDescarga = dr.Item("Cd_TerminalDescarga")
        Else
            CdTerminalDescarga = 0
        End If
        If Not dr("Cd_Transportadora") Is DBNull.Value Then
            CdTransportadora = dr.Item("Cd_Transportadora")
        Else
            CdTransportadora = 0
        End If
        If Not dr("Cd_Veiculo") Is DBNull.Value Then
            CdVeiculo = dr.Item("Cd_Veiculo")
        Else
            CdVeiculo = String.Empty
        End If
        If Not dr("Ds_Obervacao") Is DBNull.Value Then
            DsObervacao = dr.Item("Ds_Obervacao")
        Else
            DsObervacao = String.Empty
        End If
        If Not dr("Dt_ChamadaDescarga") Is DBNull.Value Then
            DtChamadaDescarga = dr.Item("Dt_ChamadaDescarga")
        Else
            DtChamadaDescarga = Nothing
        End If
        If Not dr("Dt_Chegada") Is DBNull.Value Then
            DtChegada = dr.Item("Dt_Chegada")
        Else
            DtChegada = Nothing
        End If
        If Not dr("Dt_Retorno") Is DBNull.Value Then
            DtRetorno = dr.Item("Dt_Retorno")
        Else
            DtRetorno = Nothing
        End If
        If Not dr("Ic_Sincronizado") Is DBNull.Value Then
            IcSincronizado = dr.Item("Ic_Sincronizado")
        Else
            IcSincronizado = False
        End If
        If Not dr("No_ChamadaFila") Is DBNull.Value Then
            NoChamadaFila = dr.Item("No_ChamadaFila")
        Else
            NoChamadaFila = 0
        End If
        If Not dr("No_Ctrc") Is DBNull.Value Then
            NoCtrc = dr.Item("No_Ctrc")
        Else
            NoCtrc = 0
        End If
        If Not dr("No_NotaFiscal") Is DBNull.Value Then
            NoNotaFiscal = dr.Item("No_NotaFiscal")
        Else
            NoNotaFiscal = 0
        End If
        If Not dr("No_Situacao") Is DBNull.Value Then
            NoSituacao = dr.Item("No_Situacao")
        Else
            NoSituacao = 0
        End If
        If Not dr("Qt_PesoDestino") Is DBNull.Value Then
            QtPesoDestino = dr.Item("Qt_PesoDestino")
        Else
            QtPesoDestino = 0
        End If
        If Not dr("Qt_PesoOrigem") Is DBNull.Value Then
            QtPesoOrigem = dr.Item("Qt_PesoOrigem")
        Else
            QtPesoOrigem = 0
        End If
        If Not dr("Vl_Mercadoria") Is DBNull.Value Then
            VlMercadoria = dr.Item("Vl_Mercadoria")
        Else
            VlMercadoria = 0
        End If
        If Not dr("Nm_Terminal") Is DBNull.Value Then
            NmTerminal = dr.Item("Nm_Terminal")
        Else
            NmTerminal = String.Empty
        End If
        If Not dr("No_CheckSum") Is DBNull.Value Then
            NoCheckSum = dr.Item("No_CheckSum")
        Else
            NoCheckSum = 0
        End If
            End If
           ' Runs after the setters, so a freshly loaded object reports FoiAtualizado = False even
           ' though each assignment above may have raised the flag.
           _icFoiAtualizado = False

            Catch ex As Exception
                Throw ex
            Finally
                ' The reader is closed on success and on failure alike, because it is released in
                ' Finally.
                If dr IsNot Nothing Then dr.Close()
            End Try

        End Sub

        ''' <summary>
        ''' Decide qual operação será executada - inclusao ou alteração
        ''' </summary>
        Friend Sub _salvar()
            Try
                ' An explicit Incluir or Alterar wins; no existence check is made in those cases.
                If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                    _incluir()
                ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                    _alterar()
                Else
                    Dim dal As ICargaFilaDAL = FabricaDeDados.FabricarCargaFilaDAL()
                    ' Any other NoEdicaoObjeto value relies on the database: an existing key leads
                    ' to update, a missing one to insert. Because _validar checks the checksum
                    ' only for Alterar, no checksum check runs on this path.
                    If dal._existe(BDados, CdCargaFila, CdPessoaUsuaria) Then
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
        ''' Executa a inclusão na classe de DAL
        ''' </summary>
        Friend Function _incluir() As Integer
            Try
    Dim dal As ICargaFilaDAL = FabricaDeDados.FabricarCargaFilaDAL()
            
            ' Validation runs before the DAL is reached, so missing keys throw
            ' ErroValidacaoException and nothing is inserted.
            _validar()

     ' The DAL receives the whole object and reads the values to insert from it.
     dal._incluir(BDados, Me)
            Catch ex As Exception
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Executa a alteração na classe de DAL
        ''' </summary>
        Friend Function _alterar()
            Try
            ' Validation comes first, so a missing key or a stale checksum throws before the extra
            ' read done by _registroFoiAlterado.
            _validar()

            Dim dal As ICargaFilaDAL = FabricaDeDados.FabricarCargaFilaDAL()

    ' Skips the write when the stored row already matches all compared fields, at the cost of one
    ' more database read per update.
    If _registroFoiAlterado() Then

       dal._alterar(BDados, Me)

    End If


            Catch ex As Exception
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Executa a exclusão na classe de DAL
        ''' </summary>
        Friend Sub _excluir()
            Try
                Dim dal As ICargaFilaDAL = FabricaDeDados.FabricarCargaFilaDAL()

    ' Deletes by key alone; no _validar call is made here, so neither the checksum nor the
    ' zero-key checks apply.
    dal._excluir(BDados, CdCargaFila, CdPessoaUsuaria)

            Catch ex As Exception
            Throw ex
            End Try
        End Sub

    ''' <summary>
    ''' Example: this object has VlMercadoria = 150.00 and the row has 100.00; the clone reloads
    ''' 100.00, the comparison fails and the result is True. If no row exists for the key, the clone
    ''' keeps the copied values, so the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim cloneCargaFilaBO As CargaFilaBO
        cloneCargaFilaBO = _clonarObjeto()
        cloneCargaFilaBO._consultar()
        Return Not _objetoEIgual(cloneCargaFilaBO)
End Function

Friend Function _clonarObjeto() As CargaFilaBO
    Dim _clone As CargaFilaBO
    ' The clone shares this object's BancoDeDados, so its reload reads the same database.
    _clone = New CargaFilaBO(BDados)
    With _clone
     ' Only the 19 data fields are copied; NmTerminal, CdCaixaOrigem, NoCheckSum, NoEdicaoObjeto
     ' and IcSincronizando keep their defaults in the clone.
     .CdCaixa = Me.CdCaixa
        .CdCargaFila = Me.CdCargaFila
        .CdPessoaUsuaria = Me.CdPessoaUsuaria
        .CdSequencialCartaFrete = Me.CdSequencialCartaFrete
        .CdTerminalDescarga = Me.CdTerminalDescarga
        .CdTransportadora = Me.CdTransportadora
        .CdVeiculo = Me.CdVeiculo
        .DsObervacao = Me.DsObervacao
        .DtChamadaDescarga = Me.DtChamadaDescarga
        .DtChegada = Me.DtChegada
        .DtRetorno = Me.DtRetorno
        .IcSincronizado = Me.IcSincronizado
        .NoChamadaFila = Me.NoChamadaFila
        .NoCtrc = Me.NoCtrc
        .NoNotaFiscal = Me.NoNotaFiscal
        .NoSituacao = Me.NoSituacao
        .QtPesoDestino = Me.QtPesoDestino
        .QtPesoOrigem = Me.QtPesoOrigem
        .VlMercadoria = Me.VlMercadoria

    End With
    Return _clone
 End Function

''' <summary>
''' Returns False at the first field that differs and True only if all 19 data fields match; strings
''' use VB equality, so Nothing and "" count as equal.
''' </summary>
Friend  Function _objetoEIgual(CargaFilaBO As CargaFilaBO) As Boolean
    With CargaFilaBO
        If Not .CdCaixa = CdCaixa Then Return False
        If Not .CdCargaFila = CdCargaFila Then Return False
        If Not .CdPessoaUsuaria = CdPessoaUsuaria Then Return False
        If Not .CdSequencialCartaFrete = CdSequencialCartaFrete Then Return False
        If Not .CdTerminalDescarga = CdTerminalDescarga Then Return False
        If Not .CdTransportadora = CdTransportadora Then Return False
        If Not .CdVeiculo = CdVeiculo Then Return False
        If Not .DsObervacao = DsObervacao Then Return False
        If Not .DtChamadaDescarga = DtChamadaDescarga Then Return False
        If Not .DtChegada = DtChegada Then Return False
        If Not .DtRetorno = DtRetorno Then Return False
        If Not .IcSincronizado = IcSincronizado Then Return False
        If Not .NoChamadaFila = NoChamadaFila Then Return False
        If Not .NoCtrc = NoCtrc Then Return False
        If Not .NoNotaFiscal = NoNotaFiscal Then Return False
        If Not .NoSituacao = NoSituacao Then Return False
        If Not .QtPesoDestino = QtPesoDestino Then Return False
        If Not .QtPesoOrigem = QtPesoOrigem Then Return False
        If Not .VlMercadoria = VlMercadoria Then Return False

End With
 Return True 
End Function


        ''' <summary>
        ''' consulta reponsável por capturar o identificador
        ''' utilizado para novos registros
        ''' </summary>
        Private Function _consultarIdentificadorCargaFila(ByRef dal As ICargaFilaDAL) As Integer
            ' Returns whatever identifier the DAL's _consultarIdentificador gives for the current
            ' BancoDeDados.
            Return dal._consultarIdentificador(BDados)
        End Function

        ''' <summary>
        ''' Valida o objeto, procurando por inconsistencias antes de ir ao banco de dados
        ''' </summary>
        Private Sub _validar()
            ' Problems are collected into exceptionsVO and thrown together at the end, so one call
            ' can report several fields at once.
            Dim dal As ICargaFilaDAL = FabricaDeDados.FabricarCargaFilaDAL()
            Dim exceptionsVO As New List(Of ExceptionValidacaoVO)
            Dim erroValidacao As Boolean = False

            ' Returns before any check, so while synchronising even a zero key passes validation.
            If IcSincronizando Then
                Return
            End If
 
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                'Verifica se o registro que ele carregou alterar não esta desatualizado

                Dim noCheckSumBanco = dal._obterNoCheckSum(BDados, CdCargaFila, CdPessoaUsuaria)

                ' Example: the record was loaded with NoCheckSum = 7 and another write has since
                ' made the database value 8; the mismatch adds an error for CdCargaFila.
                If Not noCheckSumBanco = Me.NoCheckSum Then
                exceptionsVO.Add(New ExceptionValidacaoVO("CdCargaFila", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                    erroValidacao = True
                End If
            End If
            ' Both key fields must be non-zero; each zero adds its own "Obrigatório" entry.
            If CdPessoaUsuaria = 0 Then
                exceptionsVO.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
                erroValidacao = True
            End If
            If CdCargaFila = 0 Then
                exceptionsVO.Add(New ExceptionValidacaoVO("CdCargaFila", "Obrigatório"))
                erroValidacao = True
            End If


            If erroValidacao Then
                ' The message includes the current key, such as "Erro na validação da Carga Fila
                ' 0" when CdCargaFila is missing, and the collected list travels with the
                ' exception.
                Throw New ErroValidacaoException(String.Format("Erro na validação da Carga Fila {0}", CdCargaFila.ToString), Nothing, exceptionsVO)
            End If

        End Sub

#End Region

End Class
