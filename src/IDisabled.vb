''' <summary>
''' Contract for the colors a control uses when painted while disabled.
''' </summary>
Public Interface IDisabled
    Property BackColorDisabled() As System.Drawing.Color
    Property ForeColorDisabled() As System.Drawing.Color
End Interface
