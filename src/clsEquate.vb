''' <summary>
''' Holds one equate's fields as public strings; IsAddress is true only when Address is non-empty.
''' </summary>
Public Class clsEquate

    'Class to hold equate information

    Public Name As String
    Public Address As String
    Public Text As String
    Public Source As String
    Public Help As String

    Public Function IsAddress() As Boolean

        Return IIf(Address = "", False, True)

    End Function

End Class
