' Holds one row identified by CNPJ and moves it between memory and the database through a DAL
' interface obtained from FabricaDeDados, passing the shared BancoDeDados to every DAL call.
' Column setters raise a change flag only when a value really changes, and _consultar clears that
' flag after loading. _salvar chooses insert or update from NoEdicaoObjeto, or from an existence
' check when neither mode is set. An update first runs _validar, which compares the checksum held
' in memory with the stored one. It then writes only if a freshly loaded copy of the row differs
' from the current values, so NoCheckSum should come from a prior _consultar before an update.
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Enumerador

Public Class MFDContribuintesPorLeitMFBO

#Region " Atributos "

    Private _conexao As DbConnection 
    Private _cNPJ As String 
    Private _codificacaoGT As String 
    Private _contCOOLeitMF As Int32 
    Private _contCRO As Int32 
    Private _dataHoraProg As Date 
    Private _horaInicioLeitMF As Date 
    Private _horarioVerao As Byte 
    Private _icSincronizado As Boolean 
    Private _inscEstadual As String 
    Private _inscMunicipal As String 
    Private _ordem As Int32 
    Private _tipoImpressora As String 
    Private _uF As String 
    Private _valorGT As Decimal 
    ''' <summary>
    ''' Stored checksum of the row as last loaded; _validar compares it with the database value, and
    ''' its setter never raises the change flag.
    ''' </summary>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Chooses the path taken by _salvar and whether _validar performs the checksum check.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once and skips every check.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Connection context handed to every DAL call and to clones made by _clonarObjeto.
    ''' </summary>
    Private _BDados As BancoDeDados 
    ''' <summary>
    ''' Raised by any column setter whose value actually changes; _consultar clears it after
    ''' loading, and FoiAtualizado reports it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

#End Region

#Region " Construtores "

    ''' <summary>
    ''' Friend, so only code in the same assembly can create instances; the reference is kept until
    ''' DefinirBDados replaces it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region " Propriedades que representam colunas do banco de dados "

        ''' <summary>
        ''' Key used by every DAL lookup, existence check, checksum read and delete in this class.
        ''' </summary>
        Public Property CNPJ() As String 

            Get
                Return Me._cNPJ
            End Get

            Set( ByVal value As String )

                ' Assigning an equal value leaves the change flag alone. VB string comparison
                ' treats Nothing and String.Empty as equal, so setting String.Empty on a Nothing
                ' field does not mark the object as changed.
                If Me._cNPJ <> value Then

                    Me._cNPJ = value

                    Me._icFoiAtualizado = True

                End If

            End Set

        End Property

        Public Property CodificacaoGT() As String 

            Get
                Return Me._codificacaoGT
            End Get

            Set( ByVal value As String )

                If Me._codificacaoGT <> value Then

                    Me._codificacaoGT = value

                    Me._icFoiAtualizado = True

                End If

            End Set

        End Property

        ''' <summary>
        ''' Uses the same compare-then-flag pattern as the string columns; setting the current value
        ''' again does not raise the change flag.
        ''' </summary>
        Public Property contCOOLeitMF() As Int32 

            Get
                Return Me._contCOOLeitMF
            End Get

            Set( ByVal value As Int32 )

                If Me._contCOOLeitMF <> value Then

                    Me._contCOOLeitMF = value

                    Me._icFoiAtualizado = True

                End If

            End Set

        End Property

        Public Property contCRO() As Int32 

            Get
                Return Me._contCRO
            End Get

            Set( ByVal value As Int32 )

                If Me._contCRO <> value Then

                    Me._contCRO = value

                    Me._icFoiAtualizado = True

                End If

            End Set

        End Property

        ''' <summary>
        ''' Nothing for a Date is its minimum value, which is what _consultar stores when the column
        ''' is null.
        ''' </summary>
        Public Property DataHoraProg() As Date 

            Get
                Return Me._dataHoraProg
            End Get

            Set( ByVal value As Date )

                If Me._dataHoraProg <> value Then

                    Me._dataHoraProg = value

                    Me._icFoiAtualizado = True

                End If

            End Set

        End Property

        Public Property HoraInicioLeitMF() As Date 

            Get
                Return Me._horaInicioLeitMF
            End Get

            Set( ByVal value As Date )

                If Me._horaInicioLeitMF <> value Then

                    Me._horaInicioLeitMF = value

                    Me._icFoiAtualizado = True

                End If

            End Set

        End Property

        Public Property HorarioVerao() As Byte 

            Get
                Return Me._horarioVerao
            End Get

            Set( ByVal value As Byte )

                If Me._horarioVerao <> value Then

                    Me._horarioVerao = value

                    Me._icFoiAtualizado = True

                End If

            End Set

        End Property

        ''' <summary>
        ''' _consultar assigns Nothing here for a null column, which a Boolean reads as False.
        ''' </summary>
        Public Property IcSincronizado() As Boolean 

            Get
                Return Me._icSincronizado
            End Get

            Set( ByVal value As Boolean )

                If Me._icSincronizado <> value Then

                    Me._icSincronizado = value

                    Me._icFoiAtualizado = True

                End If

            End Set

        End Property

        Public Property InscEstadual() As String 

            Get
                Return Me._inscEstadual
            End Get

            Set( ByVal value As String )

                If Me._inscEstadual <> value Then

                    Me._inscEstadual = value

                    Me._icFoiAtualizado = True

                End If

            End Set

        End Property

        Public Property InscMunicipal() As String 

            Get
                Return Me._inscMunicipal
            End Get

            Set( ByVal value As String )

                If Me._inscMunicipal <> value Then

                    Me._inscMunicipal = value

                    Me._icFoiAtualizado = True

                End If

            End Set

        End Property

        Public Property Ordem() As Int32 

            Get
                Return Me._ordem
            End Get

            Set( ByVal value As Int32 )

                If Me._ordem <> value Then

                    Me._ordem = value

                    Me._icFoiAtualizado = True

                End If

            End Set

        End Property

        Public Property TipoImpressora() As String 

            Get
                Return Me._tipoImpressora
            End Get

            Set( ByVal value As String )

                If Me._tipoImpressora <> value Then

                    Me._tipoImpressora = value

                    Me._icFoiAtualizado = True

                End If

            End Set

        End Property

        Public Property UF() As String 

            Get
                Return Me._uF
            End Get

            Set( ByVal value As String )

                If Me._uF <> value Then

                    Me._uF = value

                    Me._icFoiAtualizado = True

                End If

            End Set

        End Property

        Public Property ValorGT() As Decimal 

            Get
                Return Me._valorGT
            End Get

            Set( ByVal value As Decimal )

                If Me._valorGT <> value Then

                    Me._valorGT = value

                    Me._icFoiAtualizado = True

                End If

            End Set

        End Property

        ''' <summary>
        ''' This setter has no change check. NoCheckSum is neither copied by _clonarObjeto nor
        ''' compared by _objetoEIgual, so a checksum-only difference never counts as a change.
        ''' </summary>
        Public Property NoCheckSum() As Int32

            Get
                Return Me._noCheckSum
            End Get

            Set(ByVal value As Int32)
                
                    Me._noCheckSum = value
                
            End Set

        End Property

    ''' <summary>
    ''' Set by the caller before saving; Limpar does not reset it.
    ''' </summary>
    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only here; DefinirBDados is the only way to swap the context after construction.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region " Métodos Públicos "

    ''' <summary>
    ''' Writes the fields directly, bypassing the setters, so the change flag, NoEdicaoObjeto and
    ''' IcSincronizando keep their values. Numeric fields become 0, dates their minimum value and
    ''' the Boolean False.
    ''' </summary>
    Public Sub Limpar()
        
            Me._cNPJ = String.Empty
        
            Me._codificacaoGT = String.Empty
        
            Me._contCOOLeitMF = Nothing
        
            Me._contCRO = Nothing
        
            Me._dataHoraProg = Nothing
        
            Me._horaInicioLeitMF = Nothing
        
            Me._horarioVerao = Nothing
        
            Me._icSincronizado = Nothing
        
            Me._inscEstadual = String.Empty
        
            Me._inscMunicipal = String.Empty
        
            Me._ordem = Nothing
        
            Me._tipoImpressora = String.Empty
        
            Me._uF = String.Empty
        
            Me._valorGT = Nothing
        
            Me._noCheckSum = Nothing
        
    End Sub

    ''' <summary>
    ''' True if any column setter changed a value since creation or since the last _consultar, even
    ''' if the value was later set back.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean

        Return Me._icFoiAtualizado

    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region " Métodos de banco "

    ''' <summary>
    ''' Loads the row whose key is the current CNPJ into this object, overwriting every column
    ''' property.
    ''' </summary>
    Friend Sub _consultar()

        ' Because Nothing compares equal to String.Empty in VB, an unset CNPJ also raises this
        ' error before any database access.
        If Me.CNPJ = String.Empty Then
            Throw New Exception("Erro na consulta da MFDContribuintesPorLeitMF, não foi informado o código para pesquisa")
        End If

        Dim dataReader As DbDataReader = Nothing

        Dim DAL As IMFDContribuintesPorLeitMFDAL

        DAL = FabricaDeDados.FabricarMFDContribuintesPorLeitMFDAL()

        Try

            ' The DAL returns a reader on BDados; only its first row is read below.
            dataReader = DAL._consultar(Me.BDados,CNPJ)

            ' If no row matches, the fields keep their previous values, but the change flag is
            ' still cleared.
            If dataReader.Read Then

                If dataReader("CNPJ") IsNot DBNull.Value Then
                    Me.CNPJ = CType(dataReader("CNPJ"), String)
                Else
                    Me.CNPJ = String.Empty
                End If

                If dataReader("CodificacaoGT") IsNot DBNull.Value Then
                    Me.CodificacaoGT = CType(dataReader("CodificacaoGT"), String)
                Else
                    Me.CodificacaoGT = String.Empty
                End If

                If dataReader("contCOOLeitMF") IsNot DBNull.Value Then
                    ' A null column and a stored zero both end up as 0 in memory, since Nothing
                    ' for Int32 is 0.
                    Me.contCOOLeitMF = CType(dataReader("contCOOLeitMF"), Int32)
                Else
                    Me.contCOOLeitMF = Nothing
                End If

                If dataReader("contCRO") IsNot DBNull.Value Then
                    Me.contCRO = CType(dataReader("contCRO"), Int32)
                Else
                    Me.contCRO = Nothing
                End If

                If dataReader("DataHoraProg") IsNot DBNull.Value Then
                    Me.DataHoraProg = CType(dataReader("DataHoraProg"), Date)
                Else
                    Me.DataHoraProg = Nothing
                End If

                If dataReader("HoraInicioLeitMF") IsNot DBNull.Value Then
                    Me.HoraInicioLeitMF = CType(dataReader("HoraInicioLeitMF"), Date)
                Else
                    Me.HoraInicioLeitMF = Nothing
                End If

                If dataReader("HorarioVerao") IsNot DBNull.Value Then
                    Me.HorarioVerao = CType(dataReader("HorarioVerao"), Byte)
                Else
                    Me.HorarioVerao = Nothing
                End If

                If dataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = CType(dataReader("Ic_Sincronizado"), Boolean)
                Else
                    Me.IcSincronizado = Nothing
                End If

                If dataReader("InscEstadual") IsNot DBNull.Value Then
                    Me.InscEstadual = CType(dataReader("InscEstadual"), String)
                Else
                    Me.InscEstadual = String.Empty
                End If

                If dataReader("InscMunicipal") IsNot DBNull.Value Then
                    Me.InscMunicipal = CType(dataReader("InscMunicipal"), String)
                Else
                    Me.InscMunicipal = String.Empty
                End If

                If dataReader("Ordem") IsNot DBNull.Value Then
                    Me.Ordem = CType(dataReader("Ordem"), Int32)
                Else
                    Me.Ordem = Nothing
                End If

                If dataReader("TipoImpressora") IsNot DBNull.Value Then
                    Me.TipoImpressora = CType(dataReader("TipoImpressora"), String)
                Else
                    Me.TipoImpressora = String.Empty
                End If

                If dataReader("UF") IsNot DBNull.Value Then
                    Me.UF = CType(dataReader("UF"), String)
                Else
                    Me.UF = String.Empty
                End If

                If dataReader("ValorGT") IsNot DBNull.Value Then
                    Me.ValorGT = CType(dataReader("ValorGT"), Decimal)
                Else
                    Me.ValorGT = Nothing
                End If

                If dataReader("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = CType(dataReader("No_CheckSum"), Int32)
                Else
                    Me.NoCheckSum = Nothing
                End If

            End If

            ' Required because the property assignments above raise the change flag themselves;
            ' without this reset, a freshly loaded object would report itself as changed.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the reader never stays open on the shared
            ' connection.
            If dataReader IsNot Nothing Then
                dataReader.Close()
            End If
        End Try

    End Sub

#Region " Save "

    ''' <summary>
    ''' Sends the object to insert or update according to NoEdicaoObjeto; exceptions from either
    ''' path are thrown again to the caller.
    ''' </summary>
    Friend Sub _salvar()

        Try
            If NoEdicaoObjeto = TipoEdicao.Incluindo Then
                Me._incluir()
            ElseIf NoEdicaoObjeto = TipoEdicao.Alterando Then
                Me._alterar()
            Else
                ' With no edit mode set, the database decides: an existing CNPJ is updated,
                ' otherwise inserted. On this path _validar skips the checksum check, because the
                ' mode is not Alterando.
                Dim DAL As IMFDContribuintesPorLeitMFDAL
                DAL = FabricaDeDados.FabricarMFDContribuintesPorLeitMFDAL()
                    If DAL._existe(Me.BDados,CNPJ) Then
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
    ''' Validation runs before the insert, so a validation error stops the insert and nothing is
    ''' written.
    ''' </summary>
    Friend Function _incluir() As Int32

        Dim resultado As Int32

        Try

            Dim DAL As IMFDContribuintesPorLeitMFDAL

            DAL = FabricaDeDados.FabricarMFDContribuintesPorLeitMFDAL()

            Me._validar()

                DAL._incluir(Me.BDados,Me)

        Catch ex As Exception
            Throw ex
        End Try

        Return resultado

    End Function

    ''' <summary>
    ''' Validates, then issues the update only when the stored row differs from the in-memory
    ''' values.
    ''' </summary>
    Friend Function _alterar()

        Try
            Me._validar()

            Dim DAL As IMFDContribuintesPorLeitMFDAL

            DAL = FabricaDeDados.FabricarMFDContribuintesPorLeitMFDAL()

            ' Costs one extra read. If every compared column already matches the database, the DAL
            ' update is never called.
            If Me._registroFoiAlterado() Then

                DAL._alterar(Me.BDados,Me)

            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Deletes by CNPJ alone, with no validation or checksum check.
    ''' </summary>
    Friend Sub _excluir()

        Try

            Dim DAL As IMFDContribuintesPorLeitMFDAL

            DAL = FabricaDeDados.FabricarMFDContribuintesPorLeitMFDAL()

                DAL._excluir(Me.BDados,CNPJ)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

    
    ''' <summary>
    '''
    ''' Verifica se algum dado do objeto foi alterado
    '''
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        ' The clone starts as a copy of the current values and _consultar replaces them with the
        ' stored row. If no row exists, the clone keeps the copied values, the comparison reports
        ' no difference and no update follows.
        Dim OBJ As MFDContribuintesPorLeitMFBO = Me._clonarObjeto()
        
        OBJ._consultar()

        Return Not Me._objetoEIgual(OBJ)

    End Function

    ''' <summary>
    '''
    ''' Faz uma copia do objeto atual
    '''
    ''' </summary>
    Friend Function _clonarObjeto() As MFDContribuintesPorLeitMFBO

        ' The clone shares this object's BancoDeDados, so its reload runs on the same context.
        Dim novoObj As MFDContribuintesPorLeitMFBO = New MFDContribuintesPorLeitMFBO(BDados)
        
        ' Only the column properties are copied; NoCheckSum, the edit mode and the flags keep
        ' their defaults in the clone.
        With novoObj
        .CNPJ = Me.CNPJ
        .CodificacaoGT = Me.CodificacaoGT
        .contCOOLeitMF = Me.contCOOLeitMF
        .contCRO = Me.contCRO
        .DataHoraProg = Me.DataHoraProg
        .HoraInicioLeitMF = Me.HoraInicioLeitMF
        .HorarioVerao = Me.HorarioVerao
        .IcSincronizado = Me.IcSincronizado
        .InscEstadual = Me.InscEstadual
        .InscMunicipal = Me.InscMunicipal
        .Ordem = Me.Ordem
        .TipoImpressora = Me.TipoImpressora
        .UF = Me.UF
        .ValorGT = Me.ValorGT
        End With

        Return novoObj

    End Function

    ''' <summary>
    '''
    ''' Verifica se o objeto passado e igual ao objeto atual
    '''
    ''' </summary>
    Friend Function _objetoEIgual(ByVal MFDContribuintesPorLeitMFBO As MFDContribuintesPorLeitMFBO) As Boolean

        ' Compares the column fields in order and returns False at the first difference;
        ' NoCheckSum and the flags are not compared.
        With MFDContribuintesPorLeitMFBO

        If .CNPJ <> CNPJ Then
            return False
        End If

        If .CodificacaoGT <> CodificacaoGT Then
            return False
        End If

        ' For example, a reloaded counter of 0 against 0 in memory passes, while 0 against 7
        ' returns False at once.
        If .contCOOLeitMF <> contCOOLeitMF Then
            return False
        End If

        If .contCRO <> contCRO Then
            return False
        End If

        If .DataHoraProg <> DataHoraProg Then
            return False
        End If

        If .HoraInicioLeitMF <> HoraInicioLeitMF Then
            return False
        End If

        If .HorarioVerao <> HorarioVerao Then
            return False
        End If

        If .IcSincronizado <> IcSincronizado Then
            return False
        End If

        If .InscEstadual <> InscEstadual Then
            return False
        End If

        If .InscMunicipal <> InscMunicipal Then
            return False
        End If

        If .Ordem <> Ordem Then
            return False
        End If

        If .TipoImpressora <> TipoImpressora Then
            return False
        End If

        If .UF <> UF Then
            return False
        End If

        If .ValorGT <> ValorGT Then
            return False
        End If

        End With

        Return True

    End Function

#End Region

#Region " Métodos de DAO "

    ''' <summary>
    ''' Forwards to the given DAL with this object's BancoDeDados and returns its result unchanged.
    ''' </summary>
    Private Function _consultarIdentificadorMFDContribuintesPorLeitMF(ByRef dal As IMFDContribuintesPorLeitMFDAL) As Int32

        Return dal._consultarIdentificador(Me.BDados)

    End Function

#End Region

#Region " Validações "

    ''' <summary>
    ''' Collects validation errors into a list and throws them together at the end, instead of
    ''' failing at the first one.
    ''' </summary>
    Private Sub _validar()

        Dim DAL As IMFDContribuintesPorLeitMFDAL

        DAL = FabricaDeDados.FabricarMFDContribuintesPorLeitMFDAL()

        Dim listaItensComErro As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)

        Dim foiEncontradoErro As Boolean = False

        ' During synchronization no rule is checked, so even a stale checksum passes.
        If Me.IcSincronizando = True Then
            Exit Sub
        End If

            ' Only the explicit Alterando mode triggers the checksum check.
            If Me.NoEdicaoObjeto = TipoEdicao.Alterando Then

                Dim noCheckSumBanco As Int32

                noCheckSumBanco = DAL._obterNoCheckSum(Me.BDados,CNPJ)

                ' Optimistic check. If NoCheckSum was loaded as 5 and the stored value is now 6,
                ' the record changed after loading, so the update is rejected and a new _consultar
                ' is needed.
                If noCheckSumBanco <> Me.NoCheckSum Then
                    listaItensComErro.Add(New ExceptionValidacaoVO("CdMFDContribuintesPorLeitMF", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                    foiEncontradoErro = True
                End If

            End If

        If foiEncontradoErro = True Then
            ' Every collected error is carried in one ErroValidacaoException whose message
            ' includes the CNPJ.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CNPJ.ToString), Nothing, listaItensComErro)
        End If

    End Sub

#End Region

End Class
