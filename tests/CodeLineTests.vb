''' <summary>
''' One CodeLine after an origin, compiled again and again with new text, as frmMain does when a
''' line is edited.
''' </summary>
Public Class CodeLineTests

    Private ReadOnly Program As New CodeLineCollection
    Private ReadOnly Line As New CodeLine

    Public Sub New()
        Program.Add(New CodeLine With {.CodeLine = "      *= $0600"})
        Program(0).CompileLine()
        Program.Add(Line)
    End Sub

    Private Sub Compile(Code As String)
        Line.CodeLine = Code
        Line.CompileLine()
    End Sub

    <Fact>
    Public Sub RecompileKeepsNothingFromThePreviousText()
        Compile("      LDA #$300 ; c1")
        Assert.True(Line.HasError)
        Compile("      NOP")
        Assert.Equal({"", "EA"}, {Line.CompileError, Line.HexCode})
        Compile("      LDA #$31")
        Assert.Equal("A9 31", Line.HexCode)
        Assert.DoesNotContain("; c1", Line.CodeLine)
        Compile("LBL")
        Assert.Equal({"", ""}, {Line.CompileError, Line.HexCode})
    End Sub

    <Fact>
    Public Sub IndirectXIsOpcodeAndPointer()
        Compile("      LDA ($80,X)")
        Assert.Equal("A1 80", Line.HexCode)
        Compile("      STA ($80,X)")
        Assert.Equal("81 80", Line.HexCode)
    End Sub

End Class
