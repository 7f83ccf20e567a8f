' Parses #IF lines. ParseIf tries the three patterns and keeps the Match in an ATScript_IF whose
' flag names the form that matched; Idx, Len and Str then read groups from it by key. Group
' numbers differ by form: PATTERN_IF_OP has the value in group 4 and the script in group 6,
' PATTERN_IF has them in 3 and 5, and PATTERN_IF_HEAD has no script group.
Imports System.Text.RegularExpressions

''' <summary>
''' スクリプト1行の正規表現一致を保持し、グループ(キー "1","2",...)ごとの位置・長さ・文字列を返す。
''' キーが Nothing (その形式にない部分) なら -1, 0, Nothing。
''' </summary>
Public Class ATScript
    ''' <summary>
    ''' ParseIf sets this only to a successful match.
    ''' </summary>
    Protected _match As Match

    '   #IF val1=val2 THEN #inc x
    Friend Const PATTERN_IF As String = "^\s*(#IF)\s+([^\s=!]+)\s*=\s*(.*?)\s+(THEN)\s+(\S.*?)\s*$"
    '   #IF val1 == val2 THEN #inc x
    Friend Const PATTERN_IF_OP As String = "^\s*(#IF)\s+([^\s=!]+)\s*(==|!=)\s*(.*?)\s+(THEN)\s+(\S.*?)\s*$"
    '   #IF val1=val2 THEN
    Friend Const PATTERN_IF_HEAD As String = "^\s*(#IF)\s+([^\s=!]+)\s*=\s*(.*?)\s+(THEN)\s*$"

    Friend Function Idx(key As String) As Integer
        If key Is Nothing Then Return -1
        Return _match.Groups(key).Index
    End Function

    Friend Function Len(key As String) As Integer
        If key Is Nothing Then Return 0
        Return _match.Groups(key).Length
    End Function

    Friend Function Str(key As String) As String
        If key Is Nothing Then Return Nothing
        Return _match.Groups(key).Value
    End Function

    ''' <summary>#IF の3形式を順に試し、一致した形式のフラグを立てた ATScript_IF を返す。どれでもなければ Nothing。</summary>
    Friend Shared Function ParseIf(line As String) As ATScript_IF
        ' The operator form is tried first because PATTERN_IF also accepts '#IF a == b THEN x',
        ' reading the value as '= b'.
        Dim m As Match = Regex.Match(line, PATTERN_IF_OP, RegexOptions.IgnoreCase)
        Dim r As New ATScript_IF()
        If m.Success Then
            r.patternIfOp = True
        Else
            m = Regex.Match(line, PATTERN_IF, RegexOptions.IgnoreCase)
            If m.Success Then
                r.patternIf = True
            Else
                ' The head form comes last. It ends right after THEN, while both one-line forms
                ' need text after THEN, so the forms never overlap.
                m = Regex.Match(line, PATTERN_IF_HEAD, RegexOptions.IgnoreCase)
                If Not m.Success Then Return Nothing
                r.patternIfHead = True
            End If
        End If
        r._match = m
        Return r
    End Function
End Class
