''' <summary>
''' Plain record of fields kept for one undo step, with no behaviour of its own.
''' </summary>
Public Class clsUndo
    Public Address As String
    Public Code As String
    Public HexCode As String
    Public ErrorMessage As String
    Public LineNumber As Integer
    Public TopLine As Integer
End Class
