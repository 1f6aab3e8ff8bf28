Public Class clsUniloc
    Private Declare Ansi Function InitSA Lib "icloud.dll" (flags As Integer) As Integer

    Private Declare Ansi Function IsOkay Lib "icloud.dll" () As Integer

    Private Declare Ansi Function TimeRemaining Lib "icloud.dll" () As Integer

    ''' <summary>
    ''' Each wrapper passes its call straight through to the native export declared above.
    ''' </summary>
    Public Shared Function saInitSA(Optional ByVal flags As Integer = 0) As Integer
        Return InitSA(flags)
    End Function

    Public Shared Function saIsOkay() As Integer
        Return IsOkay()
    End Function

    Public Shared Function saTimeRemaining() As UInteger
        ' CUInt checks for overflow, so a negative native result raises OverflowException instead
        ' of wrapping around.
        Return CUInt(TimeRemaining())
    End Function
End Class
