''' <summary>
''' Maps the parts of a parsed IF line to regular-expression group keys, and tracks one active loop
''' or IF block at a time. ATScript_IF takes each part of the line, chooses its group key by
''' whichever of its three pattern flags is set, and reads the text, index or length through the
''' base class's Str, Idx and Len. The parts are keyword, left value, operator, right value, THEN
''' and trailing script. ATScriptCstMngr keeps the block's start line and whether lines are being
''' skipped. For loops it also keeps the variable name, position and list of values.
''' </summary>
Public Class ATScript_IF
    Inherits ATScript

    Friend patternIf = False, patternIfOp = False, patternIfHead = False

    '   #IF val1 == val2 THEN #inc x
    '      1   2  3   4  5  6 
    '#REPEAT
    '   ..
    Friend Function GetIfPrIndex() As Integer
        Return Idx(choiceKey({"1", "1", "1"}))
    End Function
    Friend Function GetIfPrLen() As Integer
        Return Len(choiceKey({"1", "1", "1"}))
    End Function
    '   #IF val1 == val2 THEN #inc x
    '          1  2  3  4  5  6 
    '#REPEAT
    '   ..
    Friend Function GetIfVar() As String
        Return Str(choiceKey({"2", "2", "2"}))
    End Function
    Friend Function GetIfVarIndex() As Integer
        Return Idx(choiceKey({"2", "2", "2"}))
    End Function
    Friend Function GetIfVarLen() As Integer
        Return Len(choiceKey({"2", "2", "2"}))
    End Function
    '   #IF val1 == val2 THEN #inc x
    '              3       4  5  6 
    '#REPEAT
    '   ..
    Friend Function GetIfVarOp() As String
        Return Str(choiceKey({Nothing, "3", Nothing}))
    End Function
    Friend Function GetIfVarOpIndex() As Integer
        Return Idx(choiceKey({Nothing, "3", Nothing}))
    End Function
    Friend Function GetIfVarOpLen() As Integer
        Return Len(choiceKey({Nothing, "3", Nothing}))
    End Function
    '   #IF val1 == val2 THEN #inc x
    '                 3  4  5  6 
    '#REPEAT
    '   ..
    Friend Function GetIfVal() As String
        Return Str(choiceKey({"3", "4", "3"}))
    End Function
    Friend Function GetIfValIndex() As Integer
        Return Idx(choiceKey({"3", "4", "3"}))
    End Function
    Friend Function GetIfValLen() As Integer
        Return Len(choiceKey({"3", "4", "3"}))
    End Function
    Friend Function GetThenIndex() As Integer
        Return Idx(choiceKey({"4", "5", "4"}))
    End Function
    Friend Function GetThenLen() As Integer
        Return Len(choiceKey({"4", "5", "4"}))
    End Function
    '   #IF val1 == val2 THEN #inc x
    '                        5 6 
    '#REPEAT
    '   ..
    Friend Function GetIfSc() As String
        Return Str(choiceKey({"5", "6", Nothing}))
    End Function
    Friend Function GetIfScIndex() As Integer
        Return Idx(choiceKey({"5", "6", Nothing}))
    End Function
    Friend Function GetIfScLen() As Integer
        Return Len(choiceKey({"5", "6", Nothing}))
    End Function


    ''' <summary>
    ''' Flags are checked in the order patternIf, patternIfOp, patternIfHead, and the first true one
    ''' picks the element. patternIfOp shifts keys after the operator up by one, so GetIfVal reads
    ''' group 4 there and 3 otherwise. A Nothing element means that pattern lacks the part, and with
    ''' no flag set this throws.
    ''' </summary>
    Private Function choiceKey(ByRef choices() As String) As String
        If patternIf Then
            Return choices(0)
        ElseIf patternIfOp Then
            Return choices(1)
        ElseIf patternIfHead Then
            Return choices(2)
        End If
        Throw New Exception()
    End Function


End Class

Public Class ATScriptCstMngr
    ''' <summary>
    ''' -1 means no block is active; IsRunningLoop and IsRunningIf both test this one field.
    ''' </summary>
    Friend startLineIndex As Integer = -1
    Private _valNameOfLoop As String
    Private _indexOfLoop As Integer = -1
    Private _collectionOfLoop As List(Of String)
    Friend modeOfSkip As Boolean = False
    Friend endOfLoop As Boolean = False

    Friend Function IsRunningLoop() As Boolean
        Return Not startLineIndex = -1
    End Function

    Public Function IsRunningIf() As Boolean
        Return Not startLineIndex = -1
    End Function

    ''' <summary>
    ''' The position starts at -1, and the NextLoop call below moves it to the first item at once.
    ''' The list is held by reference, so later changes to it are seen by NextLoop.
    ''' </summary>
    Friend Sub StartLoop(lineIndex As Integer, valName As String, ByRef collection As List(Of String))
        startLineIndex = lineIndex
        _valNameOfLoop = valName
        _indexOfLoop = -1
        _collectionOfLoop = collection
        modeOfSkip = False
        endOfLoop = False

        NextLoop(lineIndex)
    End Sub

    ''' <summary>
    ''' A false condition turns skip mode on.
    ''' </summary>
    Public Sub StartIf(lineIndex As Integer, condition As Boolean)
        startLineIndex = lineIndex
        If condition Then
            modeOfSkip = False
        Else
            modeOfSkip = True
        End If
    End Sub

    ''' <summary>
    ''' Must be called with the loop's own start line, otherwise it throws. For {"a","b"} the
    ''' variable is "a" after StartLoop and "b" after one NextLoop; the next call removes it and
    ''' starts skipping. An empty list skips from the start.
    ''' </summary>
    Friend Sub NextLoop(lineIndex As Integer)
        If Not startLineIndex = lineIndex Then
            Throw New Exception()
        End If
        _indexOfLoop += 1

        If _indexOfLoop < _collectionOfLoop.Count Then
            ATVars.PutLocalVars(_valNameOfLoop, _collectionOfLoop(_indexOfLoop))
        Else
            ATVars.RemoveLocalVar(_valNameOfLoop)
            modeOfSkip = True
        End If

    End Sub

    Public Sub FinishLoop()
        startLineIndex = -1
        _valNameOfLoop = Nothing
        _indexOfLoop = -1
        _collectionOfLoop = Nothing
        modeOfSkip = False
        endOfLoop = False
    End Sub

    ''' <summary>
    ''' Loop fields are left as they are; only the start line and skip mode are reset.
    ''' </summary>
    Public Sub FinishIf()
        startLineIndex = -1
        modeOfSkip = False
    End Sub

End Class
