''' <summary>
''' Assembles one line of assembly source text into space-separated hex bytes, validating it and
''' rewriting it into an aligned listing line. The text is set through CodeLine, and CompileLine
''' then strips the comment and label, checks the label against the parent's equates and labels, and
''' dispatches on the first character of the rest: '=' for an equate, '*' for an origin, '.' for a
''' directive, or a letter for a mnemonic looked up in Parent.OpCodes. Operands go through
''' ParseAddressFormula, which resolves each token with IsLegalAddress (hex, binary, decimal, equate
''' or label) and evaluates the expression with the VBScript engine. The helpers and CompileLine
''' share mErrorMessage, which the helpers clear and overwrite, and ReferencedEquates, which
''' collects the equate names resolved during the last compile. Parent must be set before
''' CompileLine or IsLegalAddress runs, because both read line addresses, equates, labels and
''' opcodes from it.
''' </summary>
Public Class CodeLine

    ''' <summary>
    ''' Holds the uppercased label, or an empty string when the line has none; HasLable tests for
    ''' the empty string.
    ''' </summary>
    Private mLabelName As String = ""
    ''' <summary>
    ''' Holds the comment text with its leading ';', which is appended after the aligned code when a
    ''' compile succeeds.
    ''' </summary>
    Private mComment As String = ""
    ''' <summary>
    ''' Holds the operand text after the mnemonic or directive. Some branches rewrite it: an implied
    ''' opcode turns it into a trailing comment, and an immediate operand is padded to 16
    ''' characters.
    ''' </summary>
    Private mAddress As String = ""
    ''' <summary>
    ''' A value of -1 means no address is known yet. Equates store their value here, and origins
    ''' store the new address.
    ''' </summary>
    Private mIntLineAddress As Integer = -1
    Private mOpCode As String = ""
    ''' <summary>
    ''' Holds the raw source until a successful CompileLine replaces it with the listing form.
    ''' </summary>
    Private mCodeLine As String = ""
    ''' <summary>
    ''' Any non-empty text means the line failed. ParseAddressFormula, IsLegalAddress and
    ''' IsLegalImmediateValue each clear it on entry, so calling one of them wipes an earlier
    ''' message.
    ''' </summary>
    Private mErrorMessage As String = ""
    ''' <summary>
    ''' Space-separated two-digit hex bytes, for example "A9 10"; HexByteCount counts these words.
    ''' </summary>
    Private mHexCode As String = ""
    Private mIsEquate As Boolean = False
    Private mIsOrigin As Boolean = False
    Private mIsImplied As Boolean = False
    Private mIsComment As Boolean = False

    Private Const LABLE_LEN_MIN As Integer = 2
    ''' <summary>
    ''' Also serves as the column width that immediate operands are padded to in the listing.
    ''' </summary>
    Private Const LABLE_LEN_MAX As Integer = 16
    Private Const CODELINE_MAX_LEN As Integer = 300

    ''' <summary>
    ''' Supplies line addresses, equate and label lookups and the opcode table, and is used without
    ''' a Nothing check.
    ''' </summary>
    Public Parent As CodeLineCollection

    ''' <summary>
    ''' Uppercase names of the equates resolved while compiling, cleared at the start of each
    ''' CompileLine. A name is added each time it is resolved, so duplicates can occur.
    ''' </summary>
    Private ReferencedEquates As New List(Of String)

    Public ReadOnly Property HasError() As Boolean
        Get
            Return mErrorMessage <> ""
        End Get
    End Property

    Public ReadOnly Property IsImplied() As Boolean
        Get
            Return mIsImplied
        End Get
    End Property
    Public ReadOnly Property IsComment() As Boolean
        Get
            Return mIsComment
        End Get
    End Property

    Public ReadOnly Property HasLable() As Boolean
        Get
            Return mLabelName <> ""
        End Get
    End Property

    Public ReadOnly Property IsEquate() As Boolean
        Get
            Return mIsEquate
        End Get
    End Property

    Public ReadOnly Property IsOrigin() As Boolean
        Get
            Return mIsOrigin
        End Get
    End Property

    ''' <summary>
    ''' Counts the hex words, so "A9 10" gives 2 and an empty HexCode gives 0.
    ''' </summary>
    Public ReadOnly Property HexByteCount As Integer
        Get
            Return WordCount(HexCode)
        End Get
    End Property

    Public Property LineAddress() As Integer
        Get
            Return mIntLineAddress
        End Get
        Set(ByVal Value As Integer)
            mIntLineAddress = Value
        End Set
    End Property

    Public Property Address() As String
        Get
            Return mAddress
        End Get
        Set(ByVal Value As String)
            mAddress = Value
        End Set
    End Property

    Public ReadOnly Property HexCode() As String
        Get
            Return mHexCode
        End Get
    End Property

    Public ReadOnly Property CompileError As String
        Get
            Return mErrorMessage
        End Get
    End Property

    ''' <summary>
    ''' Compares names exactly and case-sensitively against the stored uppercase names, so callers
    ''' must pass the name in uppercase to get a match.
    ''' </summary>
    Public Function ReferencesEquate(EquateName As String) As Boolean
        If ReferencedEquates.Count = 0 Then Return False
        For Each Referenced In ReferencedEquates
            If Referenced = EquateName Then Return True
        Next
        Return False
    End Function
    Public ReadOnly Property Lable() As String
        Get
            Return Me.mLabelName
        End Get
    End Property

    Public Property CodeLine() As String
        Get
            Return mCodeLine
        End Get
        Set(ByVal Value As String)
            mCodeLine = Value
            ' Text longer than 300 characters is cut to 300 and its trailing spaces are trimmed.
            If Len(mCodeLine) > CODELINE_MAX_LEN Then mCodeLine = mCodeLine.Substring(0, CODELINE_MAX_LEN).TrimEnd
        End Set
    End Property


    ''' <summary>
    ''' Collapses runs of spaces before splitting, so "A9  10" becomes "A9 10" and counts as 2. An
    ''' empty string returns 0 instead of the 1 that Split would give.
    ''' </summary>
    Private Function WordCount(ByVal TEXT) As Integer
        Do While InStr(1, TEXT, "  ") > 0
            TEXT = Replace(TEXT, "  ", " ")
        Loop
        If TEXT = "" Then Return 0
        Return UBound(Split(TEXT, " ")) + 1
    End Function

    ''' <summary>
    ''' Resets the kind flags, the label, the error, hex code, comment and the referenced equates so a
    ''' recompile keeps no state from the previous text. On success mCodeLine is rewritten into the
    ''' aligned listing form.
    ''' </summary>
    Public Function CompileLine() As Boolean

        Dim p As Integer
        ReferencedEquates.Clear()
        ' The parsing below works on this local copy, so mCodeLine keeps the raw text until the
        ' listing form is built at the end.
        Dim CodeLine As String = mCodeLine
        Dim Address As Integer
        mIsEquate = False
        mIsOrigin = False
        mIsImplied = False
        mIsComment = False
        mLabelName = ""
        mErrorMessage = ""
        mHexCode = ""
        mComment = ""
        Dim OPcode As String

        If Address <> -1 Then mIntLineAddress = Parent.RequestLineAddress(Me)
        ' Blank lines and lines with ';' in the first column count as comments and succeed at
        ' once, with no label, hex code or address checks.
        If CodeLine.Trim = "" Then
            Address = Parent.RequestLineAddress(Me)
            mIsComment = True
            Return True
        ElseIf CodeLine.Substring(0, 1) = ";" Then
            Address = Parent.RequestLineAddress(Me)
            mIsComment = True
            Return True
        End If
        '
        ' Parse off the comment
        '
        If InStr(CodeLine, ";") > 1 Then
            mComment = CodeLine.Substring(InStr(Me.CodeLine, ";") - 1).Trim
            CodeLine = CodeLine.Substring(0, InStr(Me.CodeLine, ";") - 1)
        End If

        '
        ' Is there a lable 
        If CodeLine.Substring(0, 1) <> " " Then
            mLabelName = CodeLine.Trim
            ' p is the 1-based position of the first space. For "LOOP LDA #1" p is 5, so the label
            ' is "LOOP " (trimmed below) and the remaining code is "LDA #1".
            p = InStr(mLabelName, " ")
            ' A line holding only a label is cleared in both the local copy and mCodeLine, so the
            ' listing shows just the padded label and the comment.
            If p = 0 Then
                ' Single line with a lable
                CodeLine = ""
                mCodeLine = ""
            Else
                ' Parse off the Label
                mLabelName = mLabelName.Substring(0, p)
                CodeLine = CodeLine.Substring(p).Trim
            End If
            mLabelName = mLabelName.Trim.ToUpper


            '
            ' Is the lable a valid length
            If mLabelName.Length < LABLE_LEN_MIN Or mLabelName.Length > LABLE_LEN_MAX Then
                mErrorMessage = "Labels must be 2 to 16 characters in length"
                Return False                    ' Error: Invalid lable length
            End If

            '
            ' Is the lable start with a letter or underscore
            If Not mLabelName.Substring(0, 1).ToUpper Like "[A-Z_]" Then
                mErrorMessage = "Labels must start with a letter or an underscore"
                Return False                    ' Error: Lable must start with a letter or underscore
            End If

            '
            ' Is the lable in the list of reserved words
            Select Case mLabelName
                Case "MSB", "LSB", "AND", "OR", "NOT"
                    mErrorMessage = "'" & mLabelName & "' is a reserved word and cannot be used as a label"
                    Return False                    ' Error: Reserved name
            End Select
            Dim CheckName, CheckAddress As String

            '
            ' Is the lable already in the Equates list
            CheckName = mLabelName : CheckAddress = "-1"
            Parent.RequestEquateAddress(CheckName, CheckAddress)
            If CheckName <> mLabelName Then
                mErrorMessage = "'" & mLabelName & "' Already exists: " & CheckName
                Return False                    ' Error: Already in Equates
            End If

            '
            ' Is the lable already in the Lables list (proceding the current line))
            CheckName = mLabelName : CheckAddress = "-1"
            ' A True result means the name is already taken; the text left in CheckName goes into
            ' the message.
            If Parent.RequestLabelAddress(CheckName, CheckAddress, Me) Then
                mErrorMessage = "'" & mLabelName & "' Already exists: " & CheckName
                Return False                    ' Error: Already in Labels List
            End If

            ' A label-only line asks the parent for its line address so that the label gets the
            ' position of this line.
            If CodeLine = "" Then
                '
                ' If its a single line submission, add this label to its line number
                '
                Address = Parent.RequestLineAddress(Me)
                If Address <> -1 Then mIntLineAddress = Address
            End If

        Else
            mLabelName = ""
        End If

        CodeLine = CodeLine.Trim
        OPcode = ""
        If CodeLine.Length > 0 Then

            '
            ' Is the line a DIRECTIVE,EQUATE,ORIGIN or OPcode
            '

            Select Case CodeLine.Substring(0, 1).ToUpper
                Case "="
                    '
                    ' Its an assignment operator
                    '
                    mAddress = CodeLine.Substring(1).Trim

                    ' An equate without a name would have nothing to define, so a label is
                    ' required.
                    If mLabelName = "" Then
                        mErrorMessage = "The = assignment must include a label"
                        Return False
                    End If

                    If Not ParseAddressFormula(mAddress, Address) Then
                        mErrorMessage = "'" & mAddress & " is not a legal mAddress"
                        Return False
                    End If

                    ' Me.Address reads mAddress, so the listing shows "= " followed by the operand
                    ' as written.
                    mCodeLine = "= " & Me.Address
                    ' The equate's value is stored as its line address. IsEquate exempts it from
                    ' the origin check at the end.
                    mIntLineAddress = Address
                    mIsEquate = True
                Case "*"
                    '
                    ' Its an origin operator
                    '
                    If CodeLine Like "*=*" Then

                        ' Puts spaces around '=' and collapses repeats, so "*=$0600" becomes "* =
                        ' $0600".
                        CodeLine = RemoveExtraSpaces(Replace(CodeLine, "=", " = ")).Trim
                        ' InStr is 1-based, so when '=' is the last character, its position + 1
                        ' exceeds the length and no address follows.
                        If InStr(CodeLine, "=") + 1 > CodeLine.Length Then
                            mErrorMessage = "Address is missing"
                            Return False
                        End If
                        ' Substring(InStr + 1) skips both the '=' and the space after it. In "* =
                        ' $0600" the '=' is at 3, so Substring(4) gives "$0600".
                        mAddress = CodeLine.Substring(InStr(CodeLine, "=") + 1).Trim
                        If ParseAddressFormula(mAddress, Address) Then
                            mIntLineAddress = Address
                        Else
                            mErrorMessage = "Error in Address definition"
                            Return False
                        End If
                    Else
                        mErrorMessage = "The * operator must include a '=' and an Address"
                        Return False
                    End If

                    mCodeLine = "* = " & Me.Address
                    mIsOrigin = True
                Case "."
                    '
                    ' Is a directive
                    '
                    Dim HexCode As String = ""
                    Dim AddressList() As String
                    Dim SpacePos As Integer
                    Dim CharIndex As Integer
                    Dim ItemLength As Integer
                    '
                    ' Isolate the directive OPCode
                    '
                    CodeLine = CodeLine & " "
                    SpacePos = InStr(CodeLine, " ")
                    OPcode = CodeLine.Substring(0, SpacePos).Trim.ToUpper
                    mAddress = CodeLine.Substring(SpacePos).Trim

                    Select Case OPcode.ToUpper
                        Case ".BYTE", ".SBYTE"

                            ' .SBYTE subtracts 32 from each byte and masks the result to 8 bits. A
                            ' quoted 'A' (65) gives 33, emitted as "21"; the value 10 gives -22,
                            ' which masks to 234, emitted as "EA".
                            Dim ValueOffset As Integer = IIf(OPcode.ToUpper = ".SBYTE", 32, 0)

                            ' When a quote is present, the operand is walked character by
                            ' character rather than split on commas, so commas inside a string
                            ' stay part of the string.
                            If InStr(mAddress, """") > 0 Then
                                ' If there is a quoted string, process that first
                                For p1 = 0 To mAddress.Length - 1
                                    ' Spaces and commas between items are skipped; changing p1
                                    ' inside the loop moves the For counter directly.
                                    If mAddress.Substring(p1, 1) = " " Or mAddress.Substring(p1, 1) = "," Then Continue For

                                    If mAddress.Substring(p1, 1) = """" Then
                                        ItemLength = 1
                                        ' Grows ItemLength until the character at p1 + ItemLength
                                        ' is the closing quote. For "AB" in quotes starting at p1
                                        ' = 0, the loop stops at ItemLength 3, and characters 1
                                        ' and 2 are emitted.
                                        Do While p1 + ItemLength >= mAddress.Length OrElse mAddress.Substring(p1 + ItemLength, 1) <> """"
                                            ItemLength = ItemLength + 1
                                            If p1 + ItemLength >= mAddress.Length Then
                                                mErrorMessage = "Cannot find the end of a quote enclosed string"
                                                Return False
                                            End If
                                        Loop

                                        '
                                        ' Process the string
                                        '
                                        For CharIndex = p1 + 1 To p1 + ItemLength - 1
                                            HexCode += Hex2((Asc(mAddress.Substring(CharIndex, 1)) - ValueOffset) And &HFF) & " "
                                        Next
                                        ' Moves p1 onto the closing quote; the Next then steps
                                        ' past it.
                                        p1 += (ItemLength + 1)
                                    Else
                                        ItemLength = 1
                                        ' Finds where an unquoted item ends, at the next comma or
                                        ' at the end of the operand; ItemLength is its length,
                                        ' without the comma.
                                        Do While mAddress.Substring(p1 + ItemLength - 1, 1) <> ","
                                            ItemLength += 1
                                            If p1 + ItemLength > mAddress.Length Then
                                                ItemLength -= 1
                                                Exit Do
                                            End If
                                        Loop
                                        ' For "10,20" starting at the '1', the loop stops with
                                        ' ItemLength 3 on the comma, and this line reduces it to
                                        ' 2, so "10" is parsed.
                                        If mAddress.Substring(p1 + ItemLength - 1, 1) = "," Then ItemLength -= 1
                                        '
                                        ' Process the string/value
                                        '
                                        If ParseAddressFormula(mAddress.Substring(p1, ItemLength), Address) Then
                                            ' Values above 255 are rejected, while negative
                                            ' results still pass and are masked to 8 bits.
                                            If Address <= 255 Then
                                                HexCode += Hex2((Address - ValueOffset) And &HFF) & " "
                                            Else
                                                mErrorMessage = mAddress.Substring(p1, ItemLength) & " is not a legal BYTE value:" & vbCrLf & "The byte value must be beween 0 and 255)"
                                                Return False
                                            End If
                                        Else
                                            mErrorMessage = mAddress.Substring(p1, ItemLength) & " is not a legal BYTE definition"
                                            Return False
                                        End If
                                        p1 += ItemLength                 ' on to the comma, which Next passes
                                    End If
                                Next
                            Else

                                '
                                ' If no quoted string
                                '
                                AddressList = Split(mAddress, ",")
                                For p1 = LBound(AddressList) To UBound(AddressList)

                                    If ParseAddressFormula(AddressList(p1), Address) Then
                                        If Address <= 255 Then
                                            HexCode += Hex2((Address - ValueOffset) And &HFF) & " "
                                        Else
                                            mErrorMessage = AddressList(p1) & " is not a legal BYTE definition"
                                            Return False
                                        End If
                                    Else
                                        mErrorMessage = AddressList(p1) & " is not a legal BYTE definition"
                                        Return False
                                    End If

                                Next
                            End If
                            '
                            ' Trim the end space off the hex code
                            '
                            mHexCode = HexCode.Trim

                            '
                            CodeLine = OPcode.ToUpper & " " & mAddress.ToUpper


                        Case ".WORD"
                            ' Each item is emitted low byte first, so $1234 gives "34 12". Items
                            ' go through IsLegalAddress, so each must be a single value or name
                            ' rather than a formula.
                            AddressList = Split(mAddress, ",")

                            For p1 = LBound(AddressList) To UBound(AddressList)
                                If IsLegalAddress(AddressList(p1), Address) Then
                                    HexCode += Hex2(Address And &HFF) & " " & Hex2(Address \ 256) & " "
                                Else
                                    mErrorMessage = AddressList(p1) & " is not a legal WORD definition"
                                    Return False
                                End If
                            Next
                            mHexCode = HexCode.Trim
                            CodeLine = OPcode.ToUpper & " " & mAddress.ToUpper

                        Case ".STRING"
                            ' The operand must start and end with a quote and hold at least one
                            ' character between them.
                            If mAddress.Length < 3 Or Not (mAddress Like """*""") Then
                                mErrorMessage = "The .STRING directive must include a quote enclosed string."
                                Return False
                            End If
                            For p1 = 1 To mAddress.Length - 2
                                HexCode += Hex2(Asc(mAddress.Substring(p1, 1))) & " "
                            Next
                            mHexCode = HexCode.Trim

                            CodeLine = OPcode.ToUpper & " " & mAddress.ToUpper
                        Case ".XBYTE"

                            ' Exactly eight '.' and 'X' characters are required. Only an uppercase
                            ' 'X' is counted, because the operand is not uppercased here.
                            If Not CharacterCount(mAddress, "."c) + CharacterCount(mAddress, "X"c) = 8 Then
                                mErrorMessage = "The .XBYTE directive must include an 8 bit string (X=1 & .=0)"
                                Return False
                            End If
                            ' Turns the pattern into a binary literal for IsLegalAddress, so
                            ' "X...X..X" becomes "~10001001", which is 137 and is emitted as "89".
                            HexCode = "~" & Replace(Replace(mAddress, ".", "0"), "X", "1")
                            If IsLegalAddress(HexCode, Address) Then
                                HexCode += Hex2(Address) & " "
                                mHexCode = Hex2(Address)
                                CodeLine = OPcode.ToUpper & " " & mAddress.ToUpper
                            Else
                                mErrorMessage = "The .XBYTE directive must include an 8 bit string (X=1 & .=0)"
                                Return False
                            End If


                        ' The count must lie between 1 and 10000. The emitted "00" words make
                        ' HexByteCount equal the number of reserved bytes, so ".DSPACE 3" gives
                        ' "00 00 00".
                        Case ".DSPACE"
                            If ParseAddressFormula(mAddress, Address) Then
                                '
                                ' Add an address to increment the Line Address
                                '
                                If Address < 1 Then
                                    mErrorMessage = "The amount of bytes to reserve must be greater than 0"
                                    Return False
                                End If
                                If Address > 10000 Then
                                    mErrorMessage = "The amount of bytes to reserve must be less than 10000"
                                    Return False
                                End If
                                For p1 = 1 To Address
                                    HexCode += "00 "
                                Next

                                mHexCode = HexCode.Trim
                                CodeLine = OPcode.ToUpper & " " & mAddress.ToUpper
                            Else
                                mErrorMessage = "The .DSPACE directive must include the amount of bytes to reserve"
                                Return False
                            End If

                        Case ".ORG"
                            ' An optional leading '=' is dropped, so ".ORG $0600" and ".ORG =
                            ' $0600" are handled the same way.
                            If (mAddress & " ").Substring(0, 1) = "=" Then mAddress = mAddress.Substring(1).Trim

                            '
                            ' Set the actual address
                            '
                            If ParseAddressFormula(mAddress, Address) Then
                                mIntLineAddress = Address
                            Else
                                mErrorMessage = "Error in Address definition" & mErrorMessage
                                Return False
                            End If
                            ' Puts the '=' back so the listing shows ".ORG = value" whichever form
                            ' was written.
                            mAddress = "= " & mAddress

                            CodeLine = ".ORG " & mAddress
                            mIsOrigin = True
                    End Select
                ' Only lines whose mnemonic starts with one of these letters reach the opcode
                ' table.
                Case "A", "B", "C", "D", "E", "I", "J", "L", "N", "O", "P", "R", "S", "T"
                    '
                    ' Is an iplied COMMAND
                    '
                    If (InStr(CodeLine & " ", " ") - 1) <> 3 Then
                        If CodeLine.Length < 3 Then
                            mErrorMessage = "Op codes must be three characters in length"
                            Return False                    ' Error: Incorrect opcode charachter length
                        End If
                        If CodeLine.Substring(3, 1) <> " " Then
                            mErrorMessage = "Op codes must be three characters in length"
                            Return False                    ' Error: Incorrect opcode charachter length
                        End If
                    End If
                    Dim objOPC As clsOpCode = Nothing
                    OPcode = CodeLine.Substring(0, 3).Trim.ToUpper
                    mAddress = (CodeLine & " ").Substring(3).Trim.ToUpper
                    ' The opcode table is searched in order. The first entry whose mnemonic
                    ' matches decides the mode, in this order: implied, relative, accumulator,
                    ' indirect forms, indexed, immediate, then zero page or absolute.
                    For Each objOPC In Parent.OpCodes
                        If OPcode = objOPC.Mnemonic Then
                            If objOPC.Implied.IsAllowed Then
                                ' Any operand given to an implied opcode is kept only as listing
                                ' text after a ';', so "CLC x" lists as "CLC ;X " and emits only
                                ' the opcode.
                                If mAddress <> "" Then mAddress = ";" & mAddress & " "
                                mHexCode = objOPC.Implied.OpCode
                                mIsImplied = True
                                Exit For
                            End If
                            If mAddress = "" Then
                                mErrorMessage = "mAddress is required with OPcode: " & objOPC.Mnemonic
                                Return False
                            End If
                            If objOPC.Relative.IsAllowed Then
                                ' Branch offsets count from the byte after the two-byte
                                ' instruction and must lie in -128..127. A line at $0600 branching
                                ' to $0610 gives 16 - 2 = 14 ($0E). A line at $0610 branching back
                                ' to $0600 gives -16 - 2 = -18 ($EE).
                                If ParseAddressFormula(mAddress, Address) Then
                                    ' A relative branch needs this line's own address, so it is
                                    ' requested from the parent here instead of using a value set
                                    ' earlier.
                                    mIntLineAddress = Parent.RequestLineAddress(Me)
                                    If mIntLineAddress <> -1 Then
                                        '
                                        ' Take the difference between the current address and the objective address
                                        '
                                        Address = Address - mIntLineAddress - 2
                                        '
                                        ' We now have a negative or a positive relative number
                                        ' translate it into HEX. 
                                        If Address >= -128 And Address <= 127 Then
                                            mHexCode = objOPC.Relative.OpCode & " " & Hex2(Address And &HFF)
                                        Else
                                            mErrorMessage = "Relative mAddress outside +/-127 range"
                                            Return False
                                        End If

                                    Else
                                        mErrorMessage = "Cannot determine current address"
                                        Return False
                                    End If
                                Else
                                    mErrorMessage = "Not a legal relative mAddress" & mErrorMessage
                                    Return False
                                End If
                                Exit For
                            End If
                            ' The bare operand "A" selects accumulator mode, with no operand
                            ' bytes.
                            If mAddress = "A" Then
                                If objOPC.Accumulator.IsAllowed Then
                                    mHexCode = objOPC.Accumulator.OpCode
                                    Exit Select
                                End If
                                mErrorMessage = objOPC.Mnemonic & " does not allow accumulator (A) processing"
                                Return False
                            End If
                            mAddress = RemoveExtraSpaces(mAddress)
                            ' Parenthesised operands are matched against the three indirect shapes
                            ' in turn: (...),Y then (...,X) then (...).
                            If mAddress Like "(*)*" Then
                                If mAddress Like "(*),Y" And objOPC.Indirect_Y.IsAllowed Then
                                    ' Removes "(" and "),Y", so "($80),Y" (length 7) gives
                                    ' Substring(1, 3) = "$80".
                                    If ParseAddressFormula(mAddress.Substring(1, mAddress.Length - 4), Address) Then
                                        If Address <= 255 Then
                                            ' The pointer must lie in the first 256 bytes, so a
                                            ' single operand byte follows the opcode.
                                            mHexCode = objOPC.Indirect_Y.OpCode & " " & Hex2(Address)
                                            Exit For
                                        Else
                                            mErrorMessage = "Indirect Y mAddress must be zero page (<255)"
                                            Return False
                                        End If
                                    Else
                                        mErrorMessage = "Invalid indirect Y mAddress"
                                        Return False
                                    End If
                                ElseIf mAddress Like "(*,X)" And objOPC.Indirect_X.IsAllowed Then
                                    ' Removes "(" and ",X)" the same way, so "($80,X)" gives
                                    ' "$80".
                                    If ParseAddressFormula(mAddress.Substring(1, mAddress.Length - 4), Address) Then
                                        If Address <= 255 Then
                                            mHexCode = objOPC.Indirect_X.OpCode & " " & Hex2(Address)
                                            Exit For
                                        Else
                                            mErrorMessage = "Indirect X mAddress must be zero page (<255)"
                                            Return False
                                        End If
                                    Else
                                        mErrorMessage = "Invalid indirect X mAddress"
                                        Return False
                                    End If
                                ElseIf mAddress Like "(*)" And objOPC.Indirect.IsAllowed Then
                                    ' The pointer is always two bytes, so "($80)" gives "6C 80 00".
                                    If ParseAddressFormula(mAddress.Substring(1, mAddress.Length - 2), Address) Then
                                        If Address <= 255 Then
                                            mHexCode = objOPC.Indirect.OpCode & " " & Hex2(Address) & " 00"
                                        Else
                                            mHexCode = objOPC.Indirect.OpCode & " " & Hex2(Address And &HFF) & " " & Hex2(Address \ 256)
                                        End If
                                    Else
                                        mErrorMessage = "Invalid indirect mAddress"
                                        Return False
                                    End If
                                    Exit For
                                End If

                            Else
                                ' A trailing ",X" is removed and a two-byte address is emitted low
                                ' byte first. "$1234,X" gives the opcode followed by "34 12", with
                                ' no short form chosen.
                                If mAddress Like "*,X" Then
                                    If objOPC.Absolute_X.IsAllowed Then
                                        If ParseAddressFormula(mAddress.Substring(0, mAddress.Length - 2), Address) Then
                                            mHexCode = objOPC.Absolute_X.OpCode & " " & Hex2(Address And &HFF) & " " & Hex2(Address \ 256)
                                            Exit For
                                        Else
                                            mErrorMessage = "Illegal mAddress"
                                            Return False
                                        End If
                                    Else
                                        mErrorMessage = "Indirect X mAddress not allowed with " & objOPC.Mnemonic
                                        Return False
                                    End If
                                ElseIf mAddress Like "*,Y" Then
                                    If objOPC.Absolute_Y.IsAllowed Then
                                        ' Same as the X form: the ",Y" suffix is removed, and the
                                        ' address is emitted as two bytes, low byte first.
                                        If ParseAddressFormula(mAddress.Substring(0, mAddress.Length - 2), Address) Then
                                            mHexCode = objOPC.Absolute_Y.OpCode & " " & Hex2(Address And &HFF) & " " & Hex2(Address \ 256)
                                            Exit For
                                        Else
                                            mErrorMessage = "Illegal mAddress"
                                            Return False
                                        End If

                                    Else
                                        mErrorMessage = "Indirect X mAddress not allowed with " & objOPC.Mnemonic
                                        Return False
                                    End If
                                ElseIf (mAddress & " ").Substring(0, 1) = "#" Then
                                    ' IsLegalImmediateValue strips the '#', evaluates the rest and
                                    ' limits the result to 0..255. For "#LSB $1234" it yields 52,
                                    ' emitted as "34".
                                    If IsLegalImmediateValue(mAddress, Address) Then
                                        If objOPC.Immediate.IsAllowed Then
                                            If Address > 255 Then
                                                mErrorMessage = "Immediate value must be between 0 to 256 ($00 - $FF)"
                                            Else
                                                mHexCode = objOPC.Immediate.OpCode & " " & Hex2(Address)
                                                ' Pads the operand to 16 characters so that comments
                                                ' in the listing line up after immediate operands.
                                                If mAddress.Length < LABLE_LEN_MAX Then mAddress = mAddress & Space(LABLE_LEN_MAX - mAddress.Length)
                                            End If
                                            Exit For
                                        Else
                                            mErrorMessage = "Immediate mAddress not allowed with " & objOPC.Mnemonic
                                            Return False
                                        End If
                                    Else
                                        mErrorMessage = "Addess error"
                                        Return False
                                    End If
                                Else
                                    If ParseAddressFormula(mAddress, Address) Then
                                        ' Values from 0 to 255 use the one-byte zero-page form
                                        ' when the opcode allows it; otherwise two bytes are
                                        ' emitted low byte first. "$80" gives opcode + "80", and
                                        ' "$0300" gives opcode + "00 03".
                                        If Address <= 255 And Address >= 0 And objOPC.Zero_Page.IsAllowed Then
                                            mHexCode = objOPC.Zero_Page.OpCode & " " & Hex2(Address)
                                        Else
                                            mHexCode = objOPC.Absolute.OpCode & " " & Hex2(Address And &HFF) & " " & Hex2(Address \ 256)
                                        End If
                                        Exit For
                                    Else
                                        mErrorMessage = "mAddress error"
                                        Return False
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' If the loop ends without Exit For, objOPC holds the last table entry
                    ' visited, whose mnemonic differs from an unknown mnemonic, so the line is
                    ' rejected here.
                    If objOPC.Mnemonic <> OPcode Then
                        mErrorMessage = OPcode & " is an unrecognised command."
                        Return False
                    End If
                Case Else
                    mErrorMessage = OPcode & " is an unrecognised command."
                    Return False
            End Select
        End If

        '
        ' Has the CODELINE reached maximum length
        '
        If mCodeLine.Length > CODELINE_MAX_LEN Then mCodeLine = mCodeLine.Substring(0, CODELINE_MAX_LEN)

        If mErrorMessage = "" Then
            If OPcode = "" Then
                ' Equate and origin lines have no OPcode set, so only their first word is
                ' uppercased, for example "= $10".
                mCodeLine = UCaseFirstWord(mCodeLine).Trim
            Else
                ' Operands containing a quote keep their case, so string contents survive; all
                ' other operands are uppercased.
                mCodeLine = OPcode.ToUpper & " " & IIf(InStr(mAddress, """") = 0, mAddress.ToUpper, mAddress)
            End If
            ' The label is padded or cut to 20 columns, and the code is followed by spaces up to
            ' 25 columns (at least one) before the comment. For label "LOOP" and code "LDA #$10"
            ' (8 characters), that gives 16 spaces after LOOP and 17 before the comment.
            mCodeLine = (mLabelName.ToUpper & Space(20)).Substring(0, 20) & mCodeLine & Space(IIf(Me.CodeLine.Length < 25, 25 - Me.CodeLine.Length, 1)) & mComment
            If mIntLineAddress = -1 Then mIntLineAddress = Parent.RequestLineAddress(Me)
            ' Every non-equate line must land at an address above 0, which requires an earlier
            ' origin; an address of 0 also fails.
            If Not IsEquate And mIntLineAddress <= 0 Then
                mErrorMessage = "Origin is undefined." & vbCrLf & "An '.ORG =' statement must be defined before adding Compiled code"
                mIntLineAddress = -1
                Return False
            Else
                Return True
            End If
        Else
            mErrorMessage = "Undefined aerror"
            Return False
        End If
    End Function

    ''' <summary>
    ''' Uppercases text up to and including the first space and leaves the rest as written; text
    ''' without a space is uppercased whole.
    ''' </summary>
    Private Function UCaseFirstWord(Text As String) As String
        Dim p As Integer = InStr(Text, " ")
        If p > 0 Then
            Return Text.Substring(0, p).ToUpper & Text.Substring(p)
        Else
            Return Text.ToUpper
        End If
    End Function


    ''' <summary>
    ''' Pads each operator character with spaces, collapses repeats and splits the formula into
    ''' tokens. Operators pass through, and LSB becomes "255 AND" while MSB becomes "0.00390625 *"
    ''' (one 256th). Every other token is replaced by its decimal value from IsLegalAddress, and the
    ''' joined text is evaluated by VBScript. "MSB $1234" becomes "0.00390625 * 4660", which is
    ''' 18.2, floored to 18 ($12); "LSB $1234" becomes "255 AND 4660", which is 52 ($34).
    ''' </summary>
    Private Function ParseAddressFormula(Formula As String, ByRef intValue As Integer) As Boolean
        Dim Token As String

        Dim sc As New MSScriptControl.ScriptControl()
        ' Runs once per operator character, so "$10-1" becomes "$10 - 1" before splitting.
        For p = 1 To ("+-(*/)\").Length
            Formula = Replace(Formula, "+-(*/)\".Substring(p - 1, 1), " " & "+-(*/)\".Substring(p - 1, 1) & " ")
        Next

        Formula = RemoveExtraSpaces(Formula)
        mErrorMessage = ""
        If Formula IsNot Nothing Then
            Dim flist() As String = Split(Formula.Trim, " ")
            ' With only one token there is nothing to evaluate, so the value comes straight from
            ' IsLegalAddress and the script engine is not used.
            If UBound(flist) > 0 Then
                For p = LBound(flist) To UBound(flist)
                    Token = flist(p).Trim
                    Select Case Token
                        Case "AND", "OR", "NOT", "+", "-", "(", "*", "/", ")", "\"
                        Case "LSB"
                            ' LSB and MSB need an operand token after them; as the last token they
                            ' fail.
                            If p >= UBound(flist) Then
                                mErrorMessage = " - Cannot find determine formula after LSB"
                                Return False
                            Else
                                flist(p) = "255 AND"
                            End If
                        Case "MSB"
                            If p >= UBound(flist) Then
                                mErrorMessage = " - Cannot find determine formula after MSB"
                                Return False
                            Else
                                flist(p) = "0.00390625 *"
                            End If
                        Case Else
                            ' IsLegalAddress clears mErrorMessage itself, so its message is
                            ' appended after this formula's own text.
                            If IsLegalAddress(flist(p), intValue) Then
                                flist(p) = intValue.ToString
                            Else
                                mErrorMessage = " - Cannot parse " & flist(p) & " in formula." & mErrorMessage
                                Return False
                            End If

                    End Select
                Next
            Else
                '
                ' Single value
                '
                Return IsLegalAddress(Formula, intValue)
            End If

            sc.Language = "VBSCRIPT"
            Formula = Join(flist)
            Try
                ' Errors raised by the script engine, such as a syntax error, become the error
                ' message instead of propagating.
                Dim dblValue As Double = Convert.ToDouble(sc.Eval(Formula))
                ParseAddressFormula = True
                ' Int floors the result, which drops the fraction left by the MSB multiplication.
                intValue = Int(dblValue)
            Catch Ex As Exception
                mErrorMessage = " - " & Ex.Message
                ParseAddressFormula = False
            End Try
        Else
            mErrorMessage = " - No address found."
            ParseAddressFormula = False
        End If
    End Function

    ''' <summary>
    ''' The first character selects the format: '#' is rejected, '$' is hex, '~' is binary, a plain
    ''' number is decimal, and anything else is looked up as an equate and then as a label. Results
    ''' must lie in 0..65535. On Error sends any conversion failure, such as "$ZZ", to
    ''' Exit_Function, which returns False with IntValue 0.
    ''' </summary>
    Public Function IsLegalAddress(Value As String, ByRef IntValue As Integer) As Boolean

        On Error GoTo Exit_Function

        Dim p As Integer

        IsLegalAddress = False
        mErrorMessage = ""
        Value = Trim(Value)
        If Value = "" Then
            IsLegalAddress = False
            mErrorMessage = " - No address defined."
            GoTo Exit_Function
        End If

        Select Case Value.Substring(0, 1)
            Case "#"
                IsLegalAddress = False
                mErrorMessage = " - Imediate address not allowed."
                GoTo Exit_Function
            Case "$"
                ' Drops the '$' and converts the hex text, storing the result back into Value as
                ' decimal text, so "$1F" becomes "31".
                Value = Trim(Mid(UCase(Value) & " ", 2))
                Value = CLng("&H" & Value)
                If Value < 0 Or Value > 65535 Then
                    mErrorMessage = " - Address must be between 0 and 65535 ($FFFF)"
                    IsLegalAddress = False
                    GoTo Exit_Function
                Else
                    IsLegalAddress = True
                End If
            Case "~"
                Dim Total As Integer
                ' Binary Format
                Value = Trim(Mid(UCase(Value) & " ", 2))
                ' Reads the digits from right to left, weighting each by 2^(p-1), so "~101" gives
                ' 1 + 0 + 4 = 5. A non-digit character raises a conversion error and lands at
                ' Exit_Function.
                For p = 1 To Len(Value)
                    Total = Total + (Mid$(Value, Len(Value) - p + 1, 1) * 2 ^ (p - 1))
                Next
                Value = Total
                If Value < 0 Or Value > 65535 Then
                    mErrorMessage = " - Address must be between 0 and 65535 ($FFFF)"
                    IsLegalAddress = False
                    GoTo Exit_Function
                Else
                    IsLegalAddress = True
                End If
            Case Else
                '
                ' Is an EQUATE;
                '
                If IsNumeric(Value) Then

                    If Value < 0 Or Value > 65535 Then
                        mErrorMessage = " - Address must be between 0 and 65535 ($FFFF)"
                        IsLegalAddress = False
                        GoTo Exit_Function
                    Else
                        IsLegalAddress = True
                    End If
                Else
                    ' Equate names match case-insensitively. The stored equate address is read as
                    ' hex text, and a match returns at once with IntValue set, skipping the
                    ' conversion at the end.
                    For Each Equate In Parent.Equates
                        If Equate.Name.ToUpper = Value.ToUpper Then
                            ReferencedEquates.Add(Value.ToUpper)
                            Value = "&H" & Equate.Address
                            If CLng(Value) < 0 Or CLng(Value) > 65535 Then
                                mErrorMessage = " - Address must be between 0 and 65535 ($FFFF)"
                                IsLegalAddress = False
                                GoTo Exit_Function
                            Else
                                IsLegalAddress = True
                                IntValue = CLng(Value)
                                Exit Function
                            End If
                        End If
                    Next
                    Dim LabelName As String = Value
                    ' Labels are looked up with Nothing as the requesting line. IntValue is passed
                    ' by reference to the parent, and an unknown name falls through with a False
                    ' result.
                    If Parent.RequestLabelAddress(LabelName, IntValue, Nothing) Then Return True
                End If
        End Select
        '
        ' End of standard check; Any number is OK so let it go
        '
        If IsLegalAddress Then
            IntValue = CLng(Value)
        Else
            IntValue = 0
        End If
        Exit Function

' Reached both through an explicit GoTo and through On Error.
Exit_Function:
        IntValue = 0
        IsLegalAddress = False
        Exit Function

    End Function

    ''' <summary>
    ''' Halves runs of spaces repeatedly until no double space is left, so any run shrinks to a
    ''' single space.
    ''' </summary>
    Private Function RemoveExtraSpaces(Text As String) As String
        ' Remove extra spaces
        Do While InStr(1, Text, "  ") > 0
            Text = Replace(Text, "  ", " ")
        Loop
        Return Text
    End Function

    ''' <summary>
    ''' Values above 255 give four digits, so callers split words with And &amp;HFF and \ 256 to get
    ''' single bytes; 300 gives "012C". Values of 255 or less are masked, so a negative branch
    ''' offset of -18 gives "EE".
    ''' </summary>
    Private Function Hex2(Value As Integer) As String
        If Value > 255 Then
            Return Hex(Value).PadLeft(4, "0"c).ToUpper
        Else
            Return Hex(Value And &HFF).PadLeft(2, "0"c).ToUpper
        End If
    End Function

    Private Function CharacterCount(Text As String, Character As Char) As Integer
        ' A string split on a character has one more piece than it has occurrences, so ".X.X" has
        ' 2 dots.
        Return Text.Split(Character).Length - 1
    End Function

    ''' <summary>
    ''' Requires a leading '#', evaluates the rest as a formula and accepts only 0..255. An
    ''' out-of-range value returns False without setting a message.
    ''' </summary>
    Public Function IsLegalImmediateValue(Value As String, ByRef IntValue As Integer) As Boolean
        Value = Value.Trim()
        mErrorMessage = ""

        If Value.Substring(0, 1) = "#" Then
            ' The appended space keeps Substring(1) valid for a bare "#". The remaining blank then
            ' fails in IsLegalAddress with "No address defined".
            Value = Value & " "
            If Me.ParseAddressFormula(Value.Substring(1), IntValue) Then
                If IntValue < 0 Or IntValue > 255 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        Else
            mErrorMessage = " - An immediate address must be proceeded by '#'."
            Return False
        End If
    End Function
End Class
