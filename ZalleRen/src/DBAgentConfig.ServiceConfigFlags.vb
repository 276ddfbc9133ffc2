Option Strict On
Option Explicit On

Partial Public Class DBAgentConfig

    ''' <summary>
    ''' Bits of the Integer column ServiceConfigs.Flags that the dataset itself defines.
    ''' Callers test them as <c>(row.Flags And ServiceConfigFlags.UserConfigEnabled) &lt;&gt; 0</c>.
    ''' </summary>
    <Flags>
    Public Enum ServiceConfigFlags As Integer
        None = 0
        UserConfigEnabled = 268435456
    End Enum

End Class
