''' <summary>
''' Connection types named by ConexaoBP. 1 and 2 are Enumerador.NoTipoConexao's Dispositivo and
''' UsuarioExterno; a desktop connection is the next type, one that ConexaoBO._validar asks neither
''' a device nor an external user for.
''' </summary>
Public Enum TiposDeConexao
    Desktop = 3
End Enum
