' Keeps one LogSitefPos record in memory and moves it to and from the database through the DAL
' interface. Each tracked property setter raises a shared change flag. _consultar fills those
' properties from a data reader and then clears the flag, so FoiAtualizado means "edited since the
' last load". _salvar picks _incluir or _alterar from NoEdicaoObjeto, falling back to an existence
' query when the mode is neither. An update first runs _validar, which compares the stored
' checksum with the one captured by the last load, then reloads a clone and compares it field by
' field, so an unchanged record is not rewritten and an Alterando save needs a prior _consultar on
' the same key.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

''' <summary>
''' Business object for one LogSitefPos row, keyed by CdPessoaUsuaria and NoLogSitefPos. All
''' database access goes through the ILogSitefPosDAL from FabricaDeDados, using BDados.
''' </summary>
Public Class LogSitefPosBO

    Private _conexao As System.Data.Common.DbConnection

#Region " Atributos "
    ''' <summary>
    ''' Backing fields for the persisted columns. On a new instance the string fields start as
    ''' Nothing and the numeric fields as 0. Only Limpar or _consultar turn the strings into
    ''' String.Empty, which the VB = comparison treats as the same value anyway.
    ''' </summary>
    Private _bANDEIRA As String
    Private _cdPessoaUsuaria As Int32
    Private _cODAUTORIZACAO As String
    Private _cODCLIENTE As String
    Private _cODRESP As String
    Private _cODTRANS As String
    Private _cOMPCUPOMFISCAL As String
    Private _cOMPDATAFISCAL As String
    Private _cOMPHORAFISCAL As String
    Private _dATAHORASITEF As String
    Private _eMPRESA As String
    Private _icSincronizado As Boolean
    Private _mODTRN As Int32
    Private _noBDFezAtualizacao As Int32
    Private _noLogSitefPos As Int32
    Private _noTransacaoTEF As Int32
    Private _nOMEPORTADOR As String
    Private _nSUHOST As String
    Private _nSUHOSTDIGITADO As String
    Private _nSUHOSTRECARGA As String
    Private _nSUSITEF As String
    Private _nSUSITEFRECARGA As String
    Private _nUMPARC As Int32
    Private _pANCARTAOMASCARADO As String
    Private _rEDEAUT As String
    Private _rEENVIO As Int32
    Private _sUBNOMEFANTASIA As String
    Private _tERMINAL As String
    Private _tIPOPARC As String
    Private _tIPOTRN As Int32
    Private _vALOR As Decimal
    Private _vENCIMENTOCARTAO As String
    Private _vLTROCO As Decimal
    Private _noCheckSum As Int32

    ''' <summary>
    ''' Starts as the enum's zero value on a new instance. _salvar reads it to choose insert or
    ''' update, and _validar reads it to decide whether the checksum check runs. Nothing in this
    ''' class ever assigns it, so the caller must set it.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Passed unchanged to every DAL call and handed on to clones, so the reload used for
    ''' comparison reads through the same database context as the save that follows it.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by the tracked setters and lowered only at the end of _consultar. Limpar leaves it as
    ''' it is, and _incluir can even raise it when it assigns a newly generated key.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
#End Region

    ''' <summary>
    ''' Instances are created only inside this assembly, and each needs a database context from the
    ''' start.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        ' Only stores the context. The other fields keep their type defaults, so call Limpar or
        ' _consultar before relying on String.Empty in the strings or on -1 in NoBDFezAtualizacao,
        ' which is 0 until then.
        _BDados = BDados
    End Sub

    Public Property BANDEIRA() As String
        Get
            Return _bANDEIRA
        End Get
        Set(ByVal value As String)
            ' The change flag is raised only when the new value differs. With VB string =, Nothing
            ' and String.Empty compare equal, so assigning String.Empty to a field holding Nothing
            ' keeps it Nothing and leaves the flag unchanged. The other tracked setters follow the
            ' same rule.
            If Not _bANDEIRA = value Then
                _bANDEIRA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' First half of the key. Reassigning it points later loads, saves and deletes at another row.
    ''' Setting it to 0 makes _consultar throw before any database access.
    ''' </summary>
    Public Property CdPessoaUsuaria() As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Int32)
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CODAUTORIZACAO() As String
        Get
            Return _cODAUTORIZACAO
        End Get
        Set(ByVal value As String)
            If Not _cODAUTORIZACAO = value Then
                _cODAUTORIZACAO = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CODCLIENTE() As String
        Get
            Return _cODCLIENTE
        End Get
        Set(ByVal value As String)
            If Not _cODCLIENTE = value Then
                _cODCLIENTE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CODRESP() As String
        Get
            Return _cODRESP
        End Get
        Set(ByVal value As String)
            If Not _cODRESP = value Then
                _cODRESP = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CODTRANS() As String
        Get
            Return _cODTRANS
        End Get
        Set(ByVal value As String)
            If Not _cODTRANS = value Then
                _cODTRANS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property COMPCUPOMFISCAL() As String
        Get
            Return _cOMPCUPOMFISCAL
        End Get
        Set(ByVal value As String)
            If Not _cOMPCUPOMFISCAL = value Then
                _cOMPCUPOMFISCAL = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property COMPDATAFISCAL() As String
        Get
            Return _cOMPDATAFISCAL
        End Get
        Set(ByVal value As String)
            If Not _cOMPDATAFISCAL = value Then
                _cOMPDATAFISCAL = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property COMPHORAFISCAL() As String
        Get
            Return _cOMPHORAFISCAL
        End Get
        Set(ByVal value As String)
            If Not _cOMPHORAFISCAL = value Then
                _cOMPHORAFISCAL = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DATAHORASITEF() As String
        Get
            Return _dATAHORASITEF
        End Get
        Set(ByVal value As String)
            If Not _dATAHORASITEF = value Then
                _dATAHORASITEF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property EMPRESA() As String
        Get
            Return _eMPRESA
        End Get
        Set(ByVal value As String)
            If Not _eMPRESA = value Then
                _eMPRESA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' A stored column, tracked and compared like the other fields. Not to be confused with
    ''' IcSincronizando, which lives only in memory and switches validation off.
    ''' </summary>
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property MODTRN() As Int32
        Get
            Return _mODTRN
        End Get
        Set(ByVal value As Int32)
            If Not _mODTRN = value Then
                _mODTRN = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBDFezAtualizacao() As Int32
        Get
            Return _noBDFezAtualizacao
        End Get
        Set(ByVal value As Int32)
            If Not _noBDFezAtualizacao = value Then
                _noBDFezAtualizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Second half of the key. A value of 0 means two different things here: _consultar rejects it
    ''' as missing, while _incluir takes it as a request for a new identifier from the DAL.
    ''' </summary>
    Public Property NoLogSitefPos() As Int32
        Get
            Return _noLogSitefPos
        End Get
        Set(ByVal value As Int32)
            If Not _noLogSitefPos = value Then
                _noLogSitefPos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTransacaoTEF() As Int32
        Get
            Return _noTransacaoTEF
        End Get
        Set(ByVal value As Int32)
            If Not _noTransacaoTEF = value Then
                _noTransacaoTEF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NOMEPORTADOR() As String
        Get
            Return _nOMEPORTADOR
        End Get
        Set(ByVal value As String)
            If Not _nOMEPORTADOR = value Then
                _nOMEPORTADOR = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NSUHOST() As String
        Get
            Return _nSUHOST
        End Get
        Set(ByVal value As String)
            If Not _nSUHOST = value Then
                _nSUHOST = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NSUHOSTDIGITADO() As String
        Get
            Return _nSUHOSTDIGITADO
        End Get
        Set(ByVal value As String)
            If Not _nSUHOSTDIGITADO = value Then
                _nSUHOSTDIGITADO = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NSUHOSTRECARGA() As String
        Get
            Return _nSUHOSTRECARGA
        End Get
        Set(ByVal value As String)
            If Not _nSUHOSTRECARGA = value Then
                _nSUHOSTRECARGA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NSUSITEF() As String
        Get
            Return _nSUSITEF
        End Get
        Set(ByVal value As String)
            If Not _nSUSITEF = value Then
                _nSUSITEF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NSUSITEFRECARGA() As String
        Get
            Return _nSUSITEFRECARGA
        End Get
        Set(ByVal value As String)
            If Not _nSUSITEFRECARGA = value Then
                _nSUSITEFRECARGA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NUMPARC() As Int32
        Get
            Return _nUMPARC
        End Get
        Set(ByVal value As Int32)
            If Not _nUMPARC = value Then
                _nUMPARC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property PANCARTAOMASCARADO() As String
        Get
            Return _pANCARTAOMASCARADO
        End Get
        Set(ByVal value As String)
            If Not _pANCARTAOMASCARADO = value Then
                _pANCARTAOMASCARADO = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property REDEAUT() As String
        Get
            Return _rEDEAUT
        End Get
        Set(ByVal value As String)
            If Not _rEDEAUT = value Then
                _rEDEAUT = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property REENVIO() As Int32
        Get
            Return _rEENVIO
        End Get
        Set(ByVal value As Int32)
            If Not _rEENVIO = value Then
                _rEENVIO = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property SUBNOMEFANTASIA() As String
        Get
            Return _sUBNOMEFANTASIA
        End Get
        Set(ByVal value As String)
            If Not _sUBNOMEFANTASIA = value Then
                _sUBNOMEFANTASIA = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property TERMINAL() As String
        Get
            Return _tERMINAL
        End Get
        Set(ByVal value As String)
            If Not _tERMINAL = value Then
                _tERMINAL = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property TIPOPARC() As String
        Get
            Return _tIPOPARC
        End Get
        Set(ByVal value As String)
            If Not _tIPOPARC = value Then
                _tIPOPARC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property TIPOTRN() As Int32
        Get
            Return _tIPOTRN
        End Get
        Set(ByVal value As Int32)
            If Not _tIPOTRN = value Then
                _tIPOTRN = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decimal equality ignores scale. Assigning 10.50 when the field holds 10.5 therefore does not
    ''' raise the change flag, and the same pair also counts as equal in _objetoEIgual.
    ''' </summary>
    Public Property VALOR() As Decimal
        Get
            Return _vALOR
        End Get
        Set(ByVal value As Decimal)
            If Not _vALOR = value Then
                _vALOR = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VENCIMENTOCARTAO() As String
        Get
            Return _vENCIMENTOCARTAO
        End Get
        Set(ByVal value As String)
            If Not _vENCIMENTOCARTAO = value Then
                _vENCIMENTOCARTAO = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VLTROCO() As Decimal
        Get
            Return _vLTROCO
        End Get
        Set(ByVal value As Decimal)
            If Not _vLTROCO = value Then
                _vLTROCO = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Outside change tracking: NoCheckSum, NoEdicaoObjeto and IcSincronizando can be set without
    ''' raising FoiAtualizado.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' Not persisted and not copied by _clonarObjeto. While it is True, _validar returns at once,
    ''' so even an Alterando save skips the stale-copy check and cannot throw
    ''' ErroValidacaoException.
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
    ''' Read by every method that calls the DAL. It changes only through DefinirBDados, never
    ''' through a load or a save.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets the fields directly, bypassing the setters, so FoiAtualizado keeps its current value.
    ''' NoEdicaoObjeto, IcSincronizando and BDados are not reset.
    ''' </summary>
    Public Sub Limpar()
        ' Example: after Limpar, NoBDFezAtualizacao reads -1 and VALOR reads 0. NoEdicaoObjeto
        ' keeps whatever mode was set before, so a following _salvar still takes the path that
        ' mode selects.
        _bANDEIRA = String.Empty
        _cdPessoaUsuaria = 0
        _cODAUTORIZACAO = String.Empty
        _cODCLIENTE = String.Empty
        _cODRESP = String.Empty
        _cODTRANS = String.Empty
        _cOMPCUPOMFISCAL = String.Empty
        _cOMPDATAFISCAL = String.Empty
        _cOMPHORAFISCAL = String.Empty
        _dATAHORASITEF = String.Empty
        _eMPRESA = String.Empty
        _icSincronizado = False
        _mODTRN = 0
        _noBDFezAtualizacao = -1
        _noLogSitefPos = 0
        _noTransacaoTEF = 0
        _nOMEPORTADOR = String.Empty
        _nSUHOST = String.Empty
        _nSUHOSTDIGITADO = String.Empty
        _nSUHOSTRECARGA = String.Empty
        _nSUSITEF = String.Empty
        _nSUSITEFRECARGA = String.Empty
        _nUMPARC = 0
        _pANCARTAOMASCARADO = String.Empty
        _rEDEAUT = String.Empty
        _rEENVIO = 0
        _sUBNOMEFANTASIA = String.Empty
        _tERMINAL = String.Empty
        _tIPOPARC = String.Empty
        _tIPOTRN = 0
        _vALOR = 0
        _vENCIMENTOCARTAO = String.Empty
        _vLTROCO = 0
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' True once any tracked setter changed a value since the last _consultar. Saving does not
    ''' clear it.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        ' Example: after _consultar, assigning BANDEIRA the value it already holds leaves this
        ' False. Assigning a different value makes it True, and setting the old value back does
        ' not turn it False again.
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the database context used by every later load, save and delete.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' A clone made after this call also gets the new context, because _clonarObjeto passes
        ' BDados on to the copy.
        _BDados = BDados
    End Sub

#Region " Métodos "
    ''' <summary>
    ''' Selecionar
    ''' </summary>
    Friend Sub _consultar()
        ' For Int32, comparing with Nothing is comparing with 0, so a key of 0 is rejected as not
        ' informed. Both keys are required before the read.
        If CdPessoaUsuaria = Nothing Then
            ' Both checks throw a plain Exception whose message names the missing key. No DAL
            ' object is created on this path.
            Throw New Exception("Erro na consulta da LogSitefPos, não foi informado o código CdPessoaUsuaria para pesquisa")
        ElseIf NoLogSitefPos = Nothing Then
            Throw New Exception("Erro na consulta da LogSitefPos, não foi informado o código NoLogSitefPos para pesquisa")
        End If

        ' The DAL is requested from the factory on each call rather than held in a field of the
        ' object.
        Dim DAL As ILogSitefPosDAL = FabricaDeDados.FabricarLogSitefPosDAL
        ' Set to Nothing before the Try so that the Finally block can tell whether the DAL call
        ' got far enough to return a reader.
        Dim DR As DbDataReader = Nothing

        Try
            With DAL
                ' The read uses the key values currently held in the properties. Loading the row
                ' may then overwrite them with the stored key columns.
                DR = ._consultar(BDados, CdPessoaUsuaria, NoLogSitefPos)
                ' When no row matches, every field keeps its current value and no error is raised.
                If DR.Read Then

                    ' Each DBNull falls back to String.Empty, 0 or False. Values go through the
                    ' setters, which raise the change flag, so it is cleared again below.
                    If Not DR("BANDEIRA") Is DBNull.Value Then
                        ' DR(...) returns Object, so each assignment relies on implicit conversion
                        ' to the property's type. A stored value that cannot be converted throws
                        ' here, and the rest of the row is not loaded.
                        Me.BANDEIRA = DR("BANDEIRA")
                    Else
                        Me.BANDEIRA = String.Empty
                    End If

                    If Not DR("Cd_PessoaUsuaria") Is DBNull.Value Then
                        Me.CdPessoaUsuaria = DR("Cd_PessoaUsuaria")
                    Else
                        Me.CdPessoaUsuaria = 0
                    End If

                    If Not DR("COD_AUTORIZACAO") Is DBNull.Value Then
                        Me.CODAUTORIZACAO = DR("COD_AUTORIZACAO")
                    Else
                        Me.CODAUTORIZACAO = String.Empty
                    End If

                    If Not DR("COD_CLIENTE") Is DBNull.Value Then
                        Me.CODCLIENTE = DR("COD_CLIENTE")
                    Else
                        Me.CODCLIENTE = String.Empty
                    End If

                    If Not DR("CODRESP") Is DBNull.Value Then
                        Me.CODRESP = DR("CODRESP")
                    Else
                        Me.CODRESP = String.Empty
                    End If

                    If Not DR("CODTRANS") Is DBNull.Value Then
                        Me.CODTRANS = DR("CODTRANS")
                    Else
                        Me.CODTRANS = String.Empty
                    End If

                    If Not DR("COMP_CUPOM_FISCAL") Is DBNull.Value Then
                        Me.COMPCUPOMFISCAL = DR("COMP_CUPOM_FISCAL")
                    Else
                        Me.COMPCUPOMFISCAL = String.Empty
                    End If

                    If Not DR("COMP_DATA_FISCAL") Is DBNull.Value Then
                        Me.COMPDATAFISCAL = DR("COMP_DATA_FISCAL")
                    Else
                        Me.COMPDATAFISCAL = String.Empty
                    End If

                    If Not DR("COMP_HORA_FISCAL") Is DBNull.Value Then
                        Me.COMPHORAFISCAL = DR("COMP_HORA_FISCAL")
                    Else
                        Me.COMPHORAFISCAL = String.Empty
                    End If

                    If Not DR("DATAHORA_SITEF") Is DBNull.Value Then
                        Me.DATAHORASITEF = DR("DATAHORA_SITEF")
                    Else
                        Me.DATAHORASITEF = String.Empty
                    End If

                    If Not DR("EMPRESA") Is DBNull.Value Then
                        Me.EMPRESA = DR("EMPRESA")
                    Else
                        Me.EMPRESA = String.Empty
                    End If

                    If Not DR("Ic_Sincronizado") Is DBNull.Value Then
                        Me.IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        Me.IcSincronizado = False
                    End If

                    ' Integer columns such as MOD_TRN are converted to Int32. A stored value
                    ' outside the Int32 range throws OverflowException during that conversion,
                    ' leaving the earlier fields loaded and the later ones untouched.
                    If Not DR("MOD_TRN") Is DBNull.Value Then
                        Me.MODTRN = DR("MOD_TRN")
                    Else
                        Me.MODTRN = 0
                    End If

                    If Not DR("No_BDFezAtualizacao") Is DBNull.Value Then
                        Me.NoBDFezAtualizacao = DR("No_BDFezAtualizacao")
                    Else
                        ' -1, not 0, is the empty value for NoBDFezAtualizacao, the same as in
                        ' Limpar.
                        Me.NoBDFezAtualizacao = -1
                    End If

                    If Not DR("No_LogSitefPos") Is DBNull.Value Then
                        Me.NoLogSitefPos = DR("No_LogSitefPos")
                    Else
                        Me.NoLogSitefPos = 0
                    End If

                    If Not DR("No_TransacaoTEF") Is DBNull.Value Then
                        Me.NoTransacaoTEF = DR("No_TransacaoTEF")
                    Else
                        Me.NoTransacaoTEF = 0
                    End If

                    If Not DR("NOME_PORTADOR") Is DBNull.Value Then
                        Me.NOMEPORTADOR = DR("NOME_PORTADOR")
                    Else
                        Me.NOMEPORTADOR = String.Empty
                    End If

                    If Not DR("NSU_HOST") Is DBNull.Value Then
                        Me.NSUHOST = DR("NSU_HOST")
                    Else
                        Me.NSUHOST = String.Empty
                    End If

                    If Not DR("NSU_HOST_DIGITADO") Is DBNull.Value Then
                        Me.NSUHOSTDIGITADO = DR("NSU_HOST_DIGITADO")
                    Else
                        Me.NSUHOSTDIGITADO = String.Empty
                    End If

                    If Not DR("NSU_HOST_RECARGA") Is DBNull.Value Then
                        Me.NSUHOSTRECARGA = DR("NSU_HOST_RECARGA")
                    Else
                        Me.NSUHOSTRECARGA = String.Empty
                    End If

                    If Not DR("NSU_SITEF") Is DBNull.Value Then
                        Me.NSUSITEF = DR("NSU_SITEF")
                    Else
                        Me.NSUSITEF = String.Empty
                    End If

                    If Not DR("NSU_SITEF_RECARGA") Is DBNull.Value Then
                        Me.NSUSITEFRECARGA = DR("NSU_SITEF_RECARGA")
                    Else
                        Me.NSUSITEFRECARGA = String.Empty
                    End If

                    If Not DR("NUM_PARC") Is DBNull.Value Then
                        Me.NUMPARC = DR("NUM_PARC")
                    Else
                        Me.NUMPARC = 0
                    End If

                    If Not DR("PAN_CARTAO_MASCARADO") Is DBNull.Value Then
                        Me.PANCARTAOMASCARADO = DR("PAN_CARTAO_MASCARADO")
                    Else
                        Me.PANCARTAOMASCARADO = String.Empty
                    End If

                    If Not DR("REDE_AUT") Is DBNull.Value Then
                        Me.REDEAUT = DR("REDE_AUT")
                    Else
                        Me.REDEAUT = String.Empty
                    End If

                    If Not DR("REENVIO") Is DBNull.Value Then
                        Me.REENVIO = DR("REENVIO")
                    Else
                        Me.REENVIO = 0
                    End If

                    If Not DR("SUB_NOME_FANTASIA") Is DBNull.Value Then
                        Me.SUBNOMEFANTASIA = DR("SUB_NOME_FANTASIA")
                    Else
                        Me.SUBNOMEFANTASIA = String.Empty
                    End If

                    If Not DR("TERMINAL") Is DBNull.Value Then
                        Me.TERMINAL = DR("TERMINAL")
                    Else
                        Me.TERMINAL = String.Empty
                    End If

                    If Not DR("TIPO_PARC") Is DBNull.Value Then
                        Me.TIPOPARC = DR("TIPO_PARC")
                    Else
                        Me.TIPOPARC = String.Empty
                    End If

                    If Not DR("TIPO_TRN") Is DBNull.Value Then
                        Me.TIPOTRN = DR("TIPO_TRN")
                    Else
                        Me.TIPOTRN = 0
                    End If

                    If Not DR("VALOR") Is DBNull.Value Then
                        Me.VALOR = DR("VALOR")
                    Else
                        Me.VALOR = 0
                    End If

                    If Not DR("VENCIMENTO_CARTAO") Is DBNull.Value Then
                        Me.VENCIMENTOCARTAO = DR("VENCIMENTO_CARTAO")
                    Else
                        Me.VENCIMENTOCARTAO = String.Empty
                    End If

                    If Not DR("VLTROCO") Is DBNull.Value Then
                        Me.VLTROCO = DR("VLTROCO")
                    Else
                        Me.VLTROCO = 0
                    End If

                    ' NoCheckSum is read here so _validar can later detect a stale copy. Its
                    ' setter does not touch the change flag.
                    If Not DR("No_CheckSum") Is DBNull.Value Then
                        Me.NoCheckSum = DR("No_CheckSum")
                    Else
                        Me.NoCheckSum = 0
                    End If
                End If

                ' Cleared even when no row was found, so FoiAtualizado then reports False for
                ' values that were never loaded.
                _icFoiAtualizado = False

            End With
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on every path, including when a conversion above throws.
            If Not DR Is Nothing Then
                DR.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The edit mode chooses insert or update. With any other mode, whether the key already exists
    ''' in the database decides. On that path NoEdicaoObjeto is not Alterando, so _validar skips the
    ''' checksum check.
    ''' </summary>
    Friend Sub _salvar()
        Try
            ' An explicit mode wins over the database state. Incluindo always inserts, even when a
            ' row with this key already exists, and Alterando always takes the update path.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
                ' The return value of _alterar is discarded here, so a save that was skipped
                ' because nothing changed looks the same to the caller of _salvar as one that
                ' wrote.
                _alterar()
            Else
                Dim DAL As ILogSitefPosDAL = FabricaDeDados.FabricarLogSitefPosDAL
                ' One extra query decides the path. Example: with a mode other than Incluindo or
                ' Alterando and no stored row for the key, _incluir runs, and if NoLogSitefPos is
                ' 0 it first receives a new identifier.
                If DAL._existe(BDados, CdPessoaUsuaria, NoLogSitefPos) Then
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
    ''' Returns the key that was inserted.
    ''' </summary>
    Friend Function _incluir() As Int32
        Try

            ' The DAL is created before the key check because the identifier query needs it, and
            ' the same instance then performs the insert.
            Dim DAL As ILogSitefPosDAL = FabricaDeDados.FabricarLogSitefPosDAL

            ' For Int32, Nothing means 0, so a key of 0 counts as unset. It is replaced by a new
            ' identifier from the DAL before validation, so the validation message and the return
            ' value carry the final key.
            If Me.NoLogSitefPos = Nothing Then
                ' The new identifier goes through the setter, so FoiAtualizado becomes True after
                ' an insert that generated its own key.
                Me.NoLogSitefPos = _consultarIdentificadorLogSitefPos(DAL)
            End If


            _validar()

            With DAL
                ' The DAL receives the whole object rather than separate values, so what is
                ' written depends on the properties as they stand at this moment.
                ._incluir(BDados, Me)
            End With
        Catch ex As Exception
            Throw ex
        End Try

        ' Because NoLogSitefPos may have been filled above, this returns the generated key for a
        ' new record, or otherwise the key the caller supplied.
        Return Me.NoLogSitefPos

    End Function

    ''' <summary>
    ''' Validates before comparing, so an outdated checksum throws even when no field changed.
    ''' </summary>
    Friend Function _alterar()
        ' Declared without a return type, so it returns Object. After a write that is the key
        ' boxed as Int32.
        Try

            _validar()
            Dim DAL As ILogSitefPosDAL = FabricaDeDados.FabricarLogSitefPosDAL

            ' Writes only when the stored row differs from memory. Otherwise it exits without a
            ' return value, so the caller gets Nothing instead of the key.
            If _registroFoiAlterado() Then
                With DAL
                    ._alterar(BDados, Me)
                End With
            Else
                Exit Function
            End If
        Catch ex As Exception
            Throw ex
        End Try

        Return Me.NoLogSitefPos
    End Function

    ''' <summary>
    ''' Deletes by key only. No checksum or change check runs first.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim DAL As ILogSitefPosDAL = FabricaDeDados.FabricarLogSitefPosDAL
            With DAL
                ' Only the two key properties are used. The object's fields, mode and flags are
                ' left as they were after the delete.
                ._excluir(BDados, Me.CdPessoaUsuaria, Me.NoLogSitefPos)
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the stored row into a copy so this object's own values are not overwritten by the
    ''' read. Returns True when the stored row differs from the values in memory. If no row matches
    ''' the key, the copy keeps the copied values, so this returns False and _alterar writes
    ''' nothing.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim LogSitefPosBONovo As LogSitefPosBO = _clonarObjeto()

        ' The clone's _consultar throws when either key is 0. An update of an object with a zero
        ' key therefore fails here, after _validar has already passed.
        LogSitefPosBONovo._consultar()

        ' Example: memory holds TERMINAL A and the stored row holds B. The reloaded clone then
        ' holds B, _objetoEIgual returns False at that field, and this returns True, so _alterar
        ' writes.
        Return Not _objetoEIgual(LogSitefPosBONovo)
    End Function

    ''' <summary>
    ''' Copies every persisted field and the same BDados. NoCheckSum, NoEdicaoObjeto and
    ''' IcSincronizando are not copied, so the copy is only fit for reloading and comparing.
    ''' </summary>
    Friend Function _clonarObjeto() As LogSitefPosBO
        Dim LogSitefPosBONovo As LogSitefPosBO

        ' The copy shares this object's BDados reference, so its reload reads through the same
        ' context as the save that follows.
        LogSitefPosBONovo = New LogSitefPosBO(BDados)
        With LogSitefPosBONovo
            ' These assignments go through the clone's setters and raise the clone's own flag,
            ' which its _consultar clears afterwards. This object's flag is not touched.
            .BANDEIRA = Me.BANDEIRA
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CODAUTORIZACAO = Me.CODAUTORIZACAO
            .CODCLIENTE = Me.CODCLIENTE
            .CODRESP = Me.CODRESP
            .CODTRANS = Me.CODTRANS
            .COMPCUPOMFISCAL = Me.COMPCUPOMFISCAL
            .COMPDATAFISCAL = Me.COMPDATAFISCAL
            .COMPHORAFISCAL = Me.COMPHORAFISCAL
            .DATAHORASITEF = Me.DATAHORASITEF
            .EMPRESA = Me.EMPRESA
            .IcSincronizado = Me.IcSincronizado
            .MODTRN = Me.MODTRN
            .NoBDFezAtualizacao = Me.NoBDFezAtualizacao
            .NoLogSitefPos = Me.NoLogSitefPos
            .NoTransacaoTEF = Me.NoTransacaoTEF
            .NOMEPORTADOR = Me.NOMEPORTADOR
            .NSUHOST = Me.NSUHOST
            .NSUHOSTDIGITADO = Me.NSUHOSTDIGITADO
            .NSUHOSTRECARGA = Me.NSUHOSTRECARGA
            .NSUSITEF = Me.NSUSITEF
            .NSUSITEFRECARGA = Me.NSUSITEFRECARGA
            .NUMPARC = Me.NUMPARC
            .PANCARTAOMASCARADO = Me.PANCARTAOMASCARADO
            .REDEAUT = Me.REDEAUT
            .REENVIO = Me.REENVIO
            .SUBNOMEFANTASIA = Me.SUBNOMEFANTASIA
            .TERMINAL = Me.TERMINAL
            .TIPOPARC = Me.TIPOPARC
            .TIPOTRN = Me.TIPOTRN
            .VALOR = Me.VALOR
            .VENCIMENTOCARTAO = Me.VENCIMENTOCARTAO
            .VLTROCO = Me.VLTROCO
        End With

        Return LogSitefPosBONovo
    End Function

    ''' <summary>
    ''' Compares field by field. NoBDFezAtualizacao and NoCheckSum are left out, so a change only to
    ''' NoBDFezAtualizacao is not seen as a difference and _alterar will not write it. VB string =
    ''' treats Nothing and String.Empty as equal.
    ''' </summary>
    Friend Function _objetoEIgual(LogSitefPosBO As LogSitefPosBO) As Boolean
        ' The parameter shares the class name. Inside the With block, dotted names read the other
        ' object and bare names read Me.
        With LogSitefPosBO
            ' The first differing field returns False at once, so the order of the checks changes
            ' only how many run, not the result.
            If Not .BANDEIRA = BANDEIRA Then Return False
            If Not .CdPessoaUsuaria = CdPessoaUsuaria Then Return False
            If Not .CODAUTORIZACAO = CODAUTORIZACAO Then Return False
            If Not .CODCLIENTE = CODCLIENTE Then Return False
            If Not .CODRESP = CODRESP Then Return False
            If Not .CODTRANS = CODTRANS Then Return False
            If Not .COMPCUPOMFISCAL = COMPCUPOMFISCAL Then Return False
            If Not .COMPDATAFISCAL = COMPDATAFISCAL Then Return False
            If Not .COMPHORAFISCAL = COMPHORAFISCAL Then Return False
            If Not .DATAHORASITEF = DATAHORASITEF Then Return False
            If Not .EMPRESA = EMPRESA Then Return False
            If Not .IcSincronizado = IcSincronizado Then Return False
            If Not .MODTRN = MODTRN Then Return False
            If Not .NoLogSitefPos = NoLogSitefPos Then Return False
            If Not .NoTransacaoTEF = NoTransacaoTEF Then Return False
            If Not .NOMEPORTADOR = NOMEPORTADOR Then Return False
            If Not .NSUHOST = NSUHOST Then Return False
            If Not .NSUHOSTDIGITADO = NSUHOSTDIGITADO Then Return False
            If Not .NSUHOSTRECARGA = NSUHOSTRECARGA Then Return False
            If Not .NSUSITEF = NSUSITEF Then Return False
            If Not .NSUSITEFRECARGA = NSUSITEFRECARGA Then Return False
            If Not .NUMPARC = NUMPARC Then Return False
            If Not .PANCARTAOMASCARADO = PANCARTAOMASCARADO Then Return False
            If Not .REDEAUT = REDEAUT Then Return False
            If Not .REENVIO = REENVIO Then Return False
            If Not .SUBNOMEFANTASIA = SUBNOMEFANTASIA Then Return False
            If Not .TERMINAL = TERMINAL Then Return False
            If Not .TIPOPARC = TIPOPARC Then Return False
            If Not .TIPOTRN = TIPOTRN Then Return False
            If Not .VALOR = VALOR Then Return False
            If Not .VENCIMENTOCARTAO = VENCIMENTOCARTAO Then Return False
            If Not .VLTROCO = VLTROCO Then Return False

        End With
        Return True
    End Function

    Private Function _consultarIdentificadorLogSitefPos(ByRef dal As ILogSitefPosDAL) As Int32
        With dal
            ' Only wraps the DAL call. Whatever the DAL returns, including 0, becomes the new
            ' NoLogSitefPos without any further check.
            Return ._consultarIdentificador(BDados)
        End With
    End Function

    ''' <summary>
    ''' Does nothing while IcSincronizando is True. Otherwise the only rule is the stale-copy check
    ''' in Alterando mode. Incluindo and any other mode pass without checks. Failures are collected
    ''' and thrown together as ErroValidacaoException.
    ''' </summary>
    Private Sub _validar()

        ' The DAL is created even when the early return below skips every check.
        Dim DAL As ILogSitefPosDAL = FabricaDeDados.FabricarLogSitefPosDAL
        ' Collects the failures so one exception can report them all. With the single rule below,
        ' at most one entry is ever added.
        Dim EVOs As New List(Of ExceptionValidacaoVO)
        Dim icExceptionValidacao As Boolean = False

        ' Returning here also skips the throw at the end, so no ErroValidacaoException can arise
        ' while IcSincronizando is True.
        If IcSincronizando Then
            Return
        End If

        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
            ' The checksum stored now must equal the NoCheckSum read by the last _consultar; a
            ' mismatch means the stored copy changed after this one was loaded. NoCheckSum is only
            ' filled by _consultar, so an object never loaded compares against 0.
            If Not DAL._obterNoCheckSum(BDados, CdPessoaUsuaria, NoLogSitefPos) = Me.NoCheckSum Then
                ' The entry is filed under the name CdLogSitefPos, not under either key property,
                ' so code that reads the entries must look for that name.
                EVOs.Add(New ExceptionValidacaoVO("CdLogSitefPos", _
                                                      "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icExceptionValidacao = True
            End If
        End If

        If icExceptionValidacao Then
            ' Example: with NoLogSitefPos 42 the message reads "Erro na validação da 42". The
            ' second argument is passed as Nothing, and the collected entries go with the
            ' exception.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.NoLogSitefPos.ToString), _
                                             Nothing, _
                                             EVOs)
        End If

    End Sub
#End Region

End Class
