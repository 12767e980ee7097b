''' <summary>
''' Holds a mnemonic, help text and one Addess entry for each addressing mode. A mode counts as
''' usable when its OpCode string is non-empty, which IsAllowed checks.
''' </summary>
Public Class clsOpCode

    Public Mnemonic As String

    Public Immediate As Addess
    Public Zero_Page As Addess
    Public Zero_Page_X As Addess
    Public Zero_Page_Y As Addess
    Public Absolute As Addess
    Public Absolute_X As Addess
    Public Absolute_Y As Addess
    Public Indirect_X As Addess
    Public Indirect_Y As Addess
    Public Accumulator As Addess
    Public Relative As Addess
    Public Implied As Addess
    Public Indirect As Addess
    Public Help As String

    Structure Addess
        Public OpCode As String
        Public Function IsAllowed() As Boolean
            ' Because VB compares Nothing as equal to "", an unset OpCode is also reported as not
            ' allowed.
            Return IIf(OpCode = "", False, True)
        End Function
    End Structure

End Class
