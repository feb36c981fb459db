''' <summary>
''' Appearance modes applied by CbTipoTexto and OnValidating.
''' </summary>
Public Enum TipTexto
    CbSoloLectura
    CbVisible
    CbNormal
End Enum
