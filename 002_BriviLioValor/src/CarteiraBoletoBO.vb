''' <summary>
''' Represents one boleto wallet row, keyed by agency, bank, wallet, account and user codes, and
''' carries it between callers and the DAL returned by FabricaDeDados. Property setters mark the
''' object as changed only when a value really differs; _consultar fills it from the database and
''' then clears that mark. _salvar picks insert or update from NoEdicaoObjeto, or from an existence
''' check when neither mode is set. An update is written only after _validar's checksum test passes
''' and a fresh copy read from the database differs from this one.
''' </summary>
Public Class CarteiraBoletoBO

        dim _conexao as System.Data.Common.DbConnection
        
        dim _cdAgencia as Integer 
        
        dim _cdBanco as Integer 
        
        dim _cdCarteiraBoleto as Integer 
        
        dim _cdConta as Integer 
        
        dim _cdPessoaUsuaria as Integer 
        
        dim _dsNumeroConvenio as String
        
        dim _dsPrimeiraInstrucaoBoleto as String
        
        dim _dsSegundaInstrucaoBoleto as String
        
        dim _dsLocalPagamento as String
        
        dim _icAtiva as Boolean 
        
        dim _icSincronizado as Boolean 
        
        dim _icUtilizarNoBdEmNossoNumero as Boolean 
        
        dim _nmCarteiraBoleto as String
        
        ''' <summary>
        ''' Holds -1 after Limpar or when the column is null, so a zero read from the database stays
        ''' distinct from "never loaded".
        ''' </summary>
        dim _noBDFezAtualizacao as Integer 
        
        dim _noMaximoNossoNumero as Integer 
        
        dim _noProximoNossoNumero as Integer 
        
        dim _noTipoArquivoRemessaERetorno as Integer 
        
        dim _dvAgencia as String
        
        dim _dvConta as String
        
        dim _nmCorrentista as String
        
        dim _icGerarMensagemVariavelRemessa as Boolean 
        
        dim _txDeJurosAposVencimento as Decimal
        
        dim _txDeMultaAposVencimento as Decimal

        ''' <summary>
        ''' Checksum read in _consultar and compared again in _validar before an update; its setter
        ''' never marks the object as changed.
        ''' </summary>
        dim _noCheckSum as Integer

        ''' <summary>
        ''' Edit mode chosen by the caller; _salvar and _validar both branch on it, and Limpar
        ''' leaves it untouched.
        ''' </summary>
        dim _noEdicaoObjeto as Comum.Enumerador.TipoEdicao

        ''' <summary>
        ''' When True, _validar returns at once, so neither the checksum test nor any other
        ''' validation runs.
        ''' </summary>
        dim _icSincronizando as Boolean

        ''' <summary>
        ''' Database handle handed to every DAL call; clones made by _clonarObjeto share the same
        ''' instance.
        ''' </summary>
        dim _BDados as BancoDeDados

        ''' <summary>
        ''' Starts False and turns True on the first setter call that changes a value; only the end
        ''' of _consultar clears it again.
        ''' </summary>
        dim _icFoiAtualizado as Boolean = False
        
    ''' <summary>
    ''' Friend, so only code in the same assembly can create the object; BDados is kept for later
    ''' queries and saves.
    ''' </summary>
    Friend Sub New(byref BDados as BancoDeDados) 
        MyBase.New
        _BDados = BDados
    End Sub
    ''' <summary>
    ''' Each data property follows the same pattern: the setter compares before assigning, so
    ''' writing the same value again, e.g. CdAgencia 10 over 10, leaves the change flag as it was.
    ''' </summary>
    Public Property CdAgencia as Integer
        Get
            return _cdAgencia
        End Get
        Set(  value as Integer)
            if _cdAgencia <> value then
                _cdAgencia = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdBanco as Integer
        Get
            return _cdBanco
        End Get
        Set(  value as Integer)
            if _cdBanco <> value then
                _cdBanco = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCarteiraBoleto as Integer
        Get
            return _cdCarteiraBoleto
        End Get
        Set(  value as Integer)
            if _cdCarteiraBoleto <> value then
                _cdCarteiraBoleto = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdConta as Integer
        Get
            return _cdConta
        End Get
        Set(  value as Integer)
            if _cdConta <> value then
                _cdConta = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria as Integer
        Get
            return _cdPessoaUsuaria
        End Get
        Set(  value as Integer)
            if _cdPessoaUsuaria <> value then
                _cdPessoaUsuaria = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' VB string comparison treats Nothing and an empty string as equal, so setting "" on a field
    ''' that is still Nothing does not mark the object as changed.
    ''' </summary>
    Public Property DsNumeroConvenio as String
        Get
            return _dsNumeroConvenio
        End Get
        Set(  value as String)
            if _dsNumeroConvenio <> value then
                _dsNumeroConvenio = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsPrimeiraInstrucaoBoleto as String
        Get
            return _dsPrimeiraInstrucaoBoleto
        End Get
        Set(  value as String)
            if _dsPrimeiraInstrucaoBoleto <> value then
                _dsPrimeiraInstrucaoBoleto = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsSegundaInstrucaoBoleto as String
        Get
            return _dsSegundaInstrucaoBoleto
        End Get
        Set(  value as String)
            if _dsSegundaInstrucaoBoleto <> value then
                _dsSegundaInstrucaoBoleto = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsLocalPagamento as String
        Get
            return _dsLocalPagamento
        End Get
        Set(  value as String)
            if _dsLocalPagamento <> value then
                _dsLocalPagamento = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcAtiva as Boolean
        Get
            return _icAtiva
        End Get
        Set(  value as Boolean)
            if _icAtiva <> value then
                _icAtiva = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado as Boolean
        Get
            return _icSincronizado
        End Get
        Set(  value as Boolean)
            if _icSincronizado <> value then
                _icSincronizado = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcUtilizarNoBdEmNossoNumero as Boolean
        Get
            return _icUtilizarNoBdEmNossoNumero
        End Get
        Set(  value as Boolean)
            if _icUtilizarNoBdEmNossoNumero <> value then
                _icUtilizarNoBdEmNossoNumero = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmCarteiraBoleto as String
        Get
            return _nmCarteiraBoleto
        End Get
        Set(  value as String)
            if _nmCarteiraBoleto <> value then
                _nmCarteiraBoleto = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBDFezAtualizacao as Integer
        Get
            return _noBDFezAtualizacao
        End Get
        Set(  value as Integer)
            if _noBDFezAtualizacao <> value then
                _noBDFezAtualizacao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoMaximoNossoNumero as Integer
        Get
            return _noMaximoNossoNumero
        End Get
        Set(  value as Integer)
            if _noMaximoNossoNumero <> value then
                _noMaximoNossoNumero = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoProximoNossoNumero as Integer
        Get
            return _noProximoNossoNumero
        End Get
        Set(  value as Integer)
            if _noProximoNossoNumero <> value then
                _noProximoNossoNumero = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoArquivoRemessaERetorno as Integer
        Get
            return _noTipoArquivoRemessaERetorno
        End Get
        Set(  value as Integer)
            if _noTipoArquivoRemessaERetorno <> value then
                _noTipoArquivoRemessaERetorno = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DvAgencia as String
        Get
            return _dvAgencia
        End Get
        Set(  value as String)
            if _dvAgencia <> value then
                _dvAgencia = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DvConta as String
        Get
            return _dvConta
        End Get
        Set(  value as String)
            if _dvConta <> value then
                _dvConta = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmCorrentista as String
        Get
            return _nmCorrentista
        End Get
        Set(  value as String)
            if _nmCorrentista <> value then
                _nmCorrentista = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcGerarMensagemVariavelRemessa as Boolean
        Get
            return _icGerarMensagemVariavelRemessa
        End Get
        Set(  value as Boolean)
            if _icGerarMensagemVariavelRemessa <> value then
                _icGerarMensagemVariavelRemessa = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decimal equality ignores trailing zeros, so 2.0 replacing 2.00 does not count as a change.
    ''' </summary>
    Public Property TxDeJurosAposVencimento as Decimal
        Get
            return _txDeJurosAposVencimento
        End Get
        Set(  value as Decimal)
            if _txDeJurosAposVencimento <> value then
                _txDeJurosAposVencimento = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property TxDeMultaAposVencimento as Decimal
        Get
            return _txDeMultaAposVencimento
        End Get
        Set(  value as Decimal)
            if _txDeMultaAposVencimento <> value then
                _txDeMultaAposVencimento = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Plain setter with no comparison, because the checksum is bookkeeping for the concurrency
    ''' test rather than record data.
    ''' </summary>
    Public Property NoCheckSum as Integer
        Get
            return _noCheckSum
        End Get
        Set(  value as Integer)
            _noCheckSum = value
        End Set
    End Property


    ''' <summary>
    ''' Plain setter; the mode steers _salvar and _validar but is never compared or stored.
    ''' </summary>
    Public Property NoEdicaoObjeto as Comum.Enumerador.TipoEdicao
        Get
            return _noEdicaoObjeto
        End Get
        Set(  value as Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property


    Public Property IcSincronizando as Boolean
        Get
            return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value            
        End Set
    End Property

    ''' <summary>
    ''' Read-only; use DefinirBDados to swap the handle after construction.
    ''' </summary>
    Public ReadOnly Property BDados as BancoDeDados
        Get
            return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Writes the backing fields directly, so it changes neither _icFoiAtualizado nor the edit
    ''' mode, sync flag or database handle.
    ''' </summary>
    Public Sub Limpar()
                
        _cdAgencia = 0
         
        _cdBanco = 0
         
        _cdCarteiraBoleto = 0
         
        _cdConta = 0
         
        _cdPessoaUsuaria = 0
         
        _dsNumeroConvenio = String.Empty
        
        _dsPrimeiraInstrucaoBoleto = String.Empty
        
        _dsSegundaInstrucaoBoleto = String.Empty
        
        _dsLocalPagamento = String.Empty
        
        _icAtiva = False
         
        _icSincronizado = False
         
        _icUtilizarNoBdEmNossoNumero = False
         
        _nmCarteiraBoleto = String.Empty
        
        ' -1 here matches the value _consultar uses for a null column, keeping both "empty" states
        ' the same.
        _noBDFezAtualizacao = -1
         
        _noMaximoNossoNumero = 0
         
        _noProximoNossoNumero = 0
         
        _noTipoArquivoRemessaERetorno = 0
         
        _dvAgencia = String.Empty
        
        _dvConta = String.Empty
        
        _nmCorrentista = String.Empty
        
        _icGerarMensagemVariavelRemessa = False
         
        _txDeJurosAposVencimento = 0
         
        _txDeMultaAposVencimento = 0
         
        _noCheckSum = 0
         
    End Sub

    ''' <summary>
    ''' True if any data property changed since construction or since the last _consultar, e.g. a
    ''' load followed by DsLocalPagamento being set to a new text.
    ''' </summary>
    Public Function FoiAtualizado() as Boolean
        return _icFoiAtualizado
    End Function


    ''' <summary>
    ''' ByRef is not needed for reassignment here; the field simply points at the new handle from
    ''' now on.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    
    
    ''' <summary>
    ''' Loads the record matching the five key codes into this object through the setters, then
    ''' clears the change flag so the freshly read state counts as unchanged.
    ''' </summary>
    Friend Sub _consultar()
                ' All five key codes must be nonzero; e.g. CdConta = 0 with the other four set
                ' still throws before any query runs.
                If Not (Me.CdAgencia <> 0 AndAlso Me.CdBanco <> 0 AndAlso Me.CdCarteiraBoleto <> 0 AndAlso Me.CdConta <> 0) OrElse _
        Not (Me.CdPessoaUsuaria <> 0) Then Throw New System.Exception("Erro na consulta da CarteiraBoleto, não foi informado o código para pesquisa")
        
        Dim _CarteiraBoletoDAL As ICarteiraBoletoDAL
        _CarteiraBoletoDAL = FabricaDeDados.FabricarCarteiraBoletoDAL
        Dim dr As System.Data.Common.DbDataReader = Nothing
        
        Try
            ' Only the five key codes come from this object; the remaining arguments are fixed
            ' literals passed on every lookup.
            dr = _CarteiraBoletoDAL._consultar(BDados,CdAgencia,CdBanco,CdCarteiraBoleto,CdConta,CdPessoaUsuaria,"",-1,"",0,0)
            
            ' Only the first row is read; if there is none, every property keeps its current value
            ' and the flag is still cleared below.
            If dr.Read Then
                
                ' Every column follows the same rule: DBNull maps to the type's empty value (0,
                ' False or String.Empty), otherwise the value is cast with CType.
                If Not dr("Cd_Agencia") Is System.DBNull.Value Then
                    Me.CdAgencia = CType(dr("Cd_Agencia"), Integer)
                Else
                    Me.CdAgencia = 0
                End If         
                If Not dr("Cd_Banco") Is System.DBNull.Value Then
                    Me.CdBanco = CType(dr("Cd_Banco"), Integer)
                Else
                    Me.CdBanco = 0
                End If         
                If Not dr("Cd_CarteiraBoleto") Is System.DBNull.Value Then
                    Me.CdCarteiraBoleto = CType(dr("Cd_CarteiraBoleto"), Integer)
                Else
                    Me.CdCarteiraBoleto = 0
                End If         
                If Not dr("Cd_Conta") Is System.DBNull.Value Then
                    Me.CdConta = CType(dr("Cd_Conta"), Integer)
                Else
                    Me.CdConta = 0
                End If         
                If Not dr("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                    Me.CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                Else
                    Me.CdPessoaUsuaria = 0
                End If         
                If Not dr("Ds_NumeroConvenio") Is System.DBNull.Value Then
                    Me.DsNumeroConvenio = CType(dr("Ds_NumeroConvenio"), String)
                Else
                    Me.DsNumeroConvenio = String.Empty
                End If         
                If Not dr("Ds_PrimeiraInstrucaoBoleto") Is System.DBNull.Value Then
                    Me.DsPrimeiraInstrucaoBoleto = CType(dr("Ds_PrimeiraInstrucaoBoleto"), String)
                Else
                    Me.DsPrimeiraInstrucaoBoleto = String.Empty
                End If         
                If Not dr("Ds_SegundaInstrucaoBoleto") Is System.DBNull.Value Then
                    Me.DsSegundaInstrucaoBoleto = CType(dr("Ds_SegundaInstrucaoBoleto"), String)
                Else
                    Me.DsSegundaInstrucaoBoleto = String.Empty
                End If         
                If Not dr("Ds_LocalPagamento") Is System.DBNull.Value Then
                    Me.DsLocalPagamento = CType(dr("Ds_LocalPagamento"), String)
                Else
                    Me.DsLocalPagamento = String.Empty
                End If         
                If Not dr("Ic_Ativa") Is System.DBNull.Value Then
                    Me.IcAtiva = CType(dr("Ic_Ativa"), Boolean)
                Else
                    Me.IcAtiva = False
                End If         
                If Not dr("Ic_Sincronizado") Is System.DBNull.Value Then
                    Me.IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                Else
                    Me.IcSincronizado = False
                End If         
                If Not dr("Ic_UtilizarNoBdEmNossoNumero") Is System.DBNull.Value Then
                    Me.IcUtilizarNoBdEmNossoNumero = CType(dr("Ic_UtilizarNoBdEmNossoNumero"), Boolean)
                Else
                    Me.IcUtilizarNoBdEmNossoNumero = False
                End If         
                If Not dr("Nm_CarteiraBoleto") Is System.DBNull.Value Then
                    Me.NmCarteiraBoleto = CType(dr("Nm_CarteiraBoleto"), String)
                Else
                    Me.NmCarteiraBoleto = String.Empty
                End If         
                ' A null here becomes -1 rather than 0, matching Limpar.
                If Not dr("No_BDFezAtualizacao") Is System.DBNull.Value Then
                    Me.NoBDFezAtualizacao = CType(dr("No_BDFezAtualizacao"), Integer)
                Else
                    Me.NoBDFezAtualizacao = -1
                End If         
                If Not dr("No_MaximoNossoNumero") Is System.DBNull.Value Then
                    Me.NoMaximoNossoNumero = CType(dr("No_MaximoNossoNumero"), Integer)
                Else
                    Me.NoMaximoNossoNumero = 0
                End If         
                If Not dr("No_ProximoNossoNumero") Is System.DBNull.Value Then
                    Me.NoProximoNossoNumero = CType(dr("No_ProximoNossoNumero"), Integer)
                Else
                    Me.NoProximoNossoNumero = 0
                End If         
                If Not dr("No_TipoArquivoRemessaERetorno") Is System.DBNull.Value Then
                    Me.NoTipoArquivoRemessaERetorno = CType(dr("No_TipoArquivoRemessaERetorno"), Integer)
                Else
                    Me.NoTipoArquivoRemessaERetorno = 0
                End If         
                If Not dr("Dv_Agencia") Is System.DBNull.Value Then
                    Me.DvAgencia = CType(dr("Dv_Agencia"), String)
                Else
                    Me.DvAgencia = String.Empty
                End If         
                If Not dr("Dv_Conta") Is System.DBNull.Value Then
                    Me.DvConta = CType(dr("Dv_Conta"), String)
                Else
                    Me.DvConta = String.Empty
                End If         
                If Not dr("Nm_Correntista") Is System.DBNull.Value Then
                    Me.NmCorrentista = CType(dr("Nm_Correntista"), String)
                Else
                    Me.NmCorrentista = String.Empty
                End If         
                If Not dr("Ic_GerarMensagemVariavelRemessa") Is System.DBNull.Value Then
                    Me.IcGerarMensagemVariavelRemessa = CType(dr("Ic_GerarMensagemVariavelRemessa"), Boolean)
                Else
                    Me.IcGerarMensagemVariavelRemessa = False
                End If         
                If Not dr("Tx_DeJurosAposVencimento") Is System.DBNull.Value Then
                    Me.TxDeJurosAposVencimento = CType(dr("Tx_DeJurosAposVencimento"), Decimal)
                Else
                    Me.TxDeJurosAposVencimento = 0
                End If         
                If Not dr("Tx_DeMultaAposVencimento") Is System.DBNull.Value Then
                    Me.TxDeMultaAposVencimento = CType(dr("Tx_DeMultaAposVencimento"), Decimal)
                Else
                    Me.TxDeMultaAposVencimento = 0
                End If            
                ' dr!No_CheckSum is VB's bang syntax for dr("No_CheckSum"); the value goes through
                ' a setter that does not touch the change flag.
                If Not dr!No_CheckSum Is System.DBNull.Value Then
                    Me.NoCheckSum = CType(dr!No_CheckSum, Integer)
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            
            ' Reset after all assignments, because each setter above may have turned the flag on
            ' while values were copied in.
            Me._icFoiAtualizado = False           
            
        Catch ex As Exception            
            Throw ex
        Finally
            ' Runs on success and on error, so the reader is closed even when a cast or the query
            ' throws.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        
    End Sub

    ''' <summary>
    ''' Mode Incluindo always inserts and Alterando always updates; any other mode asks the DAL
    ''' whether the key already exists and updates or inserts based on the answer.
    ''' </summary>
    Friend Sub _salvar()

        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
                _alterar()
            Else
                Dim _CarteiraBoletoDAL As ICarteiraBoletoDAL
                _CarteiraBoletoDAL = FabricaDeDados.FabricarCarteiraBoletoDAL
                
                ' On this path the edit mode is neither Alterando nor Incluindo, so _validar skips
                ' its checksum comparison for the update.
                If _CarteiraBoletoDAL._existe(BDados,Me.CdAgencia,Me.CdBanco,Me.CdCarteiraBoleto,Me.CdConta,Me.CdPessoaUsuaria) Then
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
    ''' Validates first, so a failed validation throws and the DAL insert is never reached; the
    ''' whole object is passed to the DAL.
    ''' </summary>
    Friend Function _incluir() as Integer
        Try
            
            Dim _CarteiraBoletoDAL As ICarteiraBoletoDAL
            _CarteiraBoletoDAL = FabricaDeDados.FabricarCarteiraBoletoDAL
            
            _validar()
                            
            
            _CarteiraBoletoDAL._incluir(BDados,Me)
            
            
            
        Catch ex As Exception
            Throw ex
        End Try
        
    End Function

    ''' <summary>
    ''' Validation runs before the comparison, so a stale checksum throws even when nothing else
    ''' changed.
    ''' </summary>
    Friend Function _alterar()
        
        Try
            _validar()
            Dim _CarteiraBoletoDAL As ICarteiraBoletoDAL
            _CarteiraBoletoDAL = FabricaDeDados.FabricarCarteiraBoletoDAL
                           
            ' Skips the database write when the stored row matches this object field by field,
            ' avoiding needless updates.
            If _registroFoiAlterado() Then
                _CarteiraBoletoDAL._alterar(BDados,Me)
            End If
            
        Catch ex As Exception
            Throw ex
        End Try
        
    End Function

    
    ''' <summary>
    ''' Deletes by the five key codes only; no validation or checksum test runs first.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim _CarteiraBoletoDAL As ICarteiraBoletoDAL
            _CarteiraBoletoDAL = FabricaDeDados.FabricarCarteiraBoletoDAL
            _CarteiraBoletoDAL._excluir(BDados,Me.CdAgencia,Me.CdBanco,Me.CdCarteiraBoleto,Me.CdConta,Me.CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    
    ''' <summary>
    ''' Reads the stored version into a separate copy, so this object's own values and change flag
    ''' are left as they were.
    ''' </summary>
    Friend Function _registroFoiAlterado() as Boolean
        ' The clone starts with this object's key codes, which is what _consultar needs for its
        ' lookup and its nonzero-key guard.
        Dim CarteiraBoleto As CarteiraBoletoBO = _clonarObjeto()
        ' If no stored row is found, the clone keeps the values copied from this object, the
        ' comparison finds them equal, and no update is written.
        CarteiraBoleto._consultar()
        return Not Me._objetoEIgual(CarteiraBoleto)  
    End Function

    
    ''' <summary>
    ''' Copies the database handle and every data property except NoCheckSum; edit mode and the sync
    ''' flag stay at their defaults in the copy.
    ''' </summary>
    Friend Function _clonarObjeto() as CarteiraBoletoBO
        Dim _CarteiraBoleto as New CarteiraBoletoBO(BDados)        
        With _CarteiraBoleto
        .CdAgencia  = Me.CdAgencia
        .CdBanco  = Me.CdBanco
        .CdCarteiraBoleto  = Me.CdCarteiraBoleto
        .CdConta  = Me.CdConta
        .CdPessoaUsuaria  = Me.CdPessoaUsuaria
        .DsNumeroConvenio  = Me.DsNumeroConvenio
        .DsPrimeiraInstrucaoBoleto  = Me.DsPrimeiraInstrucaoBoleto
        .DsSegundaInstrucaoBoleto  = Me.DsSegundaInstrucaoBoleto
        .DsLocalPagamento  = Me.DsLocalPagamento
        .IcAtiva  = Me.IcAtiva
        .IcSincronizado  = Me.IcSincronizado
        .IcUtilizarNoBdEmNossoNumero  = Me.IcUtilizarNoBdEmNossoNumero
        .NmCarteiraBoleto  = Me.NmCarteiraBoleto
        .NoBDFezAtualizacao  = Me.NoBDFezAtualizacao
        .NoMaximoNossoNumero  = Me.NoMaximoNossoNumero
        .NoProximoNossoNumero  = Me.NoProximoNossoNumero
        .NoTipoArquivoRemessaERetorno  = Me.NoTipoArquivoRemessaERetorno
        .DvAgencia  = Me.DvAgencia
        .DvConta  = Me.DvConta
        .NmCorrentista  = Me.NmCorrentista
        .IcGerarMensagemVariavelRemessa  = Me.IcGerarMensagemVariavelRemessa
        .TxDeJurosAposVencimento  = Me.TxDeJurosAposVencimento
        .TxDeMultaAposVencimento  = Me.TxDeMultaAposVencimento
        End With
        return _CarteiraBoleto
    End Function
    ''' <summary>
    ''' Returns False at the first field that differs; NoBDFezAtualizacao and NoCheckSum are not
    ''' compared, so a change only to those never triggers an update.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal CarteiraBoletoBO As CarteiraBoletoBO) As Boolean
        With CarteiraBoletoBO
        If Not .CdAgencia = Me.CdAgencia Then
            Return False
        ElseIf Not .CdBanco = Me.CdBanco Then
            Return False
        ElseIf Not .CdCarteiraBoleto = Me.CdCarteiraBoleto Then
            Return False
        ElseIf Not .CdConta = Me.CdConta Then
            Return False
        ElseIf Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then
            Return False
        ' String fields use <>, which under VB rules also treats Nothing and "" as equal.
        ElseIf .DsNumeroConvenio <> Me.DsNumeroConvenio Then
            Return False
        ElseIf .DsPrimeiraInstrucaoBoleto <> Me.DsPrimeiraInstrucaoBoleto Then
            Return False
        ElseIf .DsSegundaInstrucaoBoleto <> Me.DsSegundaInstrucaoBoleto Then
            Return False
        ElseIf .DsLocalPagamento <> Me.DsLocalPagamento Then
            Return False
        ElseIf Not .IcAtiva = Me.IcAtiva Then
            Return False
        ElseIf Not .IcSincronizado = Me.IcSincronizado Then
            Return False
        ElseIf Not .IcUtilizarNoBdEmNossoNumero = Me.IcUtilizarNoBdEmNossoNumero Then
            Return False
        ElseIf .NmCarteiraBoleto <> Me.NmCarteiraBoleto Then
            Return False
        ElseIf Not .NoMaximoNossoNumero = Me.NoMaximoNossoNumero Then
            Return False
        ElseIf Not .NoProximoNossoNumero = Me.NoProximoNossoNumero Then
            Return False
        ElseIf Not .NoTipoArquivoRemessaERetorno = Me.NoTipoArquivoRemessaERetorno Then
            Return False
        ElseIf .DvAgencia <> Me.DvAgencia Then
            Return False
        ElseIf .DvConta <> Me.DvConta Then
            Return False
        ElseIf .NmCorrentista <> Me.NmCorrentista Then
            Return False
        ElseIf Not .IcGerarMensagemVariavelRemessa = Me.IcGerarMensagemVariavelRemessa Then
            Return False
        ElseIf Not .TxDeJurosAposVencimento = Me.TxDeJurosAposVencimento Then
            Return False
        ElseIf Not .TxDeMultaAposVencimento = Me.TxDeMultaAposVencimento Then
            Return False
        End If
        End With
        Return True
    End Function

    
    Private Overloads Function _consultarIdentificadorCarteiraBoleto(ByRef dal As ICarteiraBoletoDAL) As Integer
        Return dal._consultarIdentificador(BDados,Nothing)
    End Function

    ''' <summary>
    ''' Collects validation failures in a list and throws a single ErroValidacaoException carrying
    ''' all of them, so callers see every problem at once.
    ''' </summary>
    Private Sub _validar()
        
        Dim _CarteiraBoletoDAL As ICarteiraBoletoDAL
        _CarteiraBoletoDAL = FabricaDeDados.FabricarCarteiraBoletoDAL
        Dim _exceptions As New List(Of ExceptionValidacaoVO)
        Dim _icErrosValidacao As Boolean = False
        
        ' Synchronisation writes bypass every check below, including the stale-record test.
        If IcSincronizando Then
            Exit Sub
        End If     
             
        ' The checksum test applies only in Alterando mode; an insert has no stored row to compare
        ' against.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
            ' Compares the checksum now stored for the key with the one captured by the last
            ' _consultar; e.g. loaded 7 while the database now holds 8 means another writer
            ' changed the row in between, so the update is refused.
            If Not _CarteiraBoletoDAL._obterNoCheckSum(BDados,Me.CdAgencia,Me.CdBanco,Me.CdCarteiraBoleto,Me.CdConta,Me.CdPessoaUsuaria) = NoCheckSum Then
                _exceptions.Add(New ExceptionValidacaoVO("CdCarteiraBoleto","Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                _icErrosValidacao = True
            End If

        End If                
        
        If _icErrosValidacao Then
            ' The message includes the wallet code, e.g. CdCarteiraBoleto 12 gives "Erro na
            ' validação da 12"; the inner exception is Nothing.
            Throw New ErroValidacaoException(String.Format( "Erro na validação da {0}", Me.CdCarteiraBoleto.ToString()), Nothing, _exceptions)
        End If
                    
    End Sub
End Class
