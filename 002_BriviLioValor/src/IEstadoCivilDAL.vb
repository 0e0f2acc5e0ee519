' Declares the data-access contract for the marital-status table, where one row is identified by a
' single Byte code, so keys can only run from 0 to 255. Every member receives the BancoDeDados
' connection ByRef, so an implementation is allowed to replace the caller's connection variable.
' The two read members hand back a DbDataReader, which the caller then owns and must read and
' close. The write members take the whole business object. The PAF region pairs checksum update
' members with checksum validation members, at both record level and table level.
Imports System
Imports System.Data.Common

Public Interface IEstadoCivilDAL

#Region " IdentificadorIdentificador "

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

#End Region

#Region " Métodos do CRUD "

    ''' <summary>
    ''' The filter defaults to 0, so an omitted argument and an explicit code 0 reach the
    ''' implementation as the same value.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdEstadoCivil As Byte = 0) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, _
                    ByRef CdEstadoCivil As Byte) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef EstadoCivilBO As EstadoCivilBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef EstadoCivilBO As EstadoCivilBO)

    Sub _excluir(ByRef BDados As BancoDeDados, _
                 ByRef CdEstadoCivil As Byte)

#End Region

#Region " Métodos de verificação de existência de um registro "

    ''' <summary>
    ''' Retorna true ou false indicando se o Registro existe ou não no Banco de Dados
    ''' </summary>
    ''' <param name="BDados">Conexão com o Banco que será consultado/alterado/excluido</param>
    ''' <param name="CdEstadoCivil">Id do Registro</param>
    ''' <returns>Boolean</returns>
    Function _existe(ByRef BDados As BancoDeDados, _
                     ByRef CdEstadoCivil As Byte) As Boolean

#End Region

#Region " PAF "

    ''' <summary>
    ''' Uses the same single Byte key as _obter, _excluir and _existe, and returns an Integer
    ''' instead of a reader.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                     ByRef CdEstadoCivil As Byte) As Integer

    ''' <summary>
    ''' Takes the business object ByRef rather than a key, so an implementation can write back into
    ''' the caller's instance.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                        ByRef EstadoCivilBO As EstadoCivilBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    ''' <summary>
    ''' The table-level check needs only the connection, while the record-level check below needs
    ''' the business object.
    ''' </summary>
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                           ByRef EstadoCivilBO As EstadoCivilBO) As Boolean

#End Region

End Interface
