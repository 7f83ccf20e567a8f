' Holds a table whose rows are NSMap objects keyed by column name, with ColumnNames fixing the
' column order and count. The list-based constructors treat the first inner list as the header and
' add each later list through AddRow, which pairs values with column names by position. ToString
' hands the table to the nested ToStringSupport, which measures column widths and renders a text
' grid.
Imports System.Text

Namespace zenviTor
''' <summary>
''' key-value形式のデータをリスト（表）の中で格納した値を扱うクラスです。
''' 各行をキーとした辞書型データの値に更に辞書型データを持っていると言えます。
''' </summary>
Public Class NSValueTable

    ''' <summary>
    ''' Sets the order in which AddRow pairs values with names and the order in which
    ''' GetValuesAsList and GetValuesAsListString return them.
    ''' </summary>
    Friend ColumnNames As New List(Of String)

    ''' <summary>
    ''' Friend so ToStringSupport can read the same list.
    ''' </summary>
    Friend Rows As New List(Of NSMap)

    ''' <summary>
    ''' Returns the live list, not a copy.
    ''' </summary>
    Public Function GetColumnNames() As List(Of String)
        Return ColumnNames
    End Function

    Public Function GetRows() As List(Of NSMap)
        Return Rows
    End Function

#Region "コンストラクタ"

    Public Sub New()
    End Sub

    Public Sub New(ByRef list2d As List(Of List(Of Object)))
        createInstance(list2d)
    End Sub

    ''' <summary>
    ''' Copies strings into object lists so both constructors share createInstance.
    ''' </summary>
    Public Sub New(ByRef strList2d As List(Of List(Of String)))
        Dim list2d As New List(Of List(Of Object))
        For Each strList As List(Of String) In strList2d
            Dim list As New List(Of Object)
            For Each s As String In strList
                list.Add(s)
            Next
            list2d.Add(list)
        Next
        createInstance(list2d)
    End Sub

    ''' <summary>
    ''' Object型のリスト（行第1インデックス）のリスト（行第2インデックス）を渡して、
    ''' 自分を初期化します。
    ''' 第1行のリストが列の見出しのリストであるとみなします。
    ''' </summary>
    ''' <param name="list2d"></param>
    Public Sub createInstance(ByVal list2d As List(Of List(Of Object)))
        ' 1行目（社帯のインデックス0）にってくるリストの各項目が見出し項目と解釈する。
        Dim headerList As New List(Of String)
        ' An empty list2d throws here, because row 0 must exist as the header.
        For Each object1 As Object In list2d(0)
            headerList.Add(CType(object1, String))
        Next
        ' The new header list is stored by reference and replaces any earlier column names.
        Me.SetColNames(headerList)

        ' 2行目以降がレコードデータである。
        For i As Integer = 1 To list2d.Count - 1
            Dim values As List(Of Object) = list2d(i)
            ' Rows are checked against the header count before AddRow repeats the same check.
            If headerList.Count <> values.Count Then
                Throw New Exception("データの数が見出しの数と一致しません。")
            End If
            Me.AddRow(values)
        Next
    End Sub
#End Region

#Region "見出しの操作"

    ''' <summary>
    ''' Keeps the caller's list itself, so later changes to it alter the table's columns. Existing
    ''' rows are not re-keyed.
    ''' </summary>
    Public Sub SetColNames(ByVal colNames As List(Of String))
        Me.ColumnNames = colNames
    End Sub

    ''' <summary>
    ''' Copies the array into a fresh list, unlike the List overload.
    ''' </summary>
    Public Sub SetColNames(ByVal colNames() As String)
        Me.ColumnNames = New List(Of String)
        For Each s As String In colNames
            Me.ColumnNames.Add(s)
        Next
    End Sub

#End Region

#Region "行の追加"

    ''' <summary>
    ''' 行の数を返します。
    ''' </summary>
    ''' <returns></returns>
    Public Function Count() As Integer
        Return Me.Rows.Count
    End Function

    ''' <summary>
    ''' 行を追加します。 引数に渡されたListオブジェクトに直接追加する場合もありますので
    ''' 注意してください。
    ''' </summary>
    ''' <param name="values"></param>
    ''' <returns>追加した行のインデックス</returns>
    Public Function AddRow(ByRef values As List(Of Object)) As Integer
        ' 見出し行の数とデータの数があっていなければ例外.
        If Me.ColumnNames.Count <> values.Count Then
            Throw New Exception("データの数が見出しの数と一致しません。")
        End If

        ' Pairs by position. Columns [id, name] with values [1, "x"] give id→1 and name→"x"; the
        ' return value is the new row's index, 0 for the first row.
        Dim map As New NSMap
        Dim index As Integer = 0
        For Each colName As String In Me.ColumnNames
            map.Put(colName, values(index))
            index += 1
        Next
        Me.Rows.Add(map)
        Return Me.Rows.Count - 1
    End Function

    ''' <summary>
    ''' Converts and delegates, so the count check happens in the object overload.
    ''' </summary>
    Public Function AddRow(ByRef strValues As List(Of String)) As Integer
        Dim list As New List(Of Object)
        For Each s As String In strValues
            list.Add(s)
        Next
        Return AddRow(list)
    End Function

    ''' <summary>
    ''' Same delegation for arrays.
    ''' </summary>
    Public Function AddRow(ByRef values() As Object) As Integer
        Dim objList As New List(Of Object)
        For Each o As Object In values
            objList.Add(o)
        Next
        Return AddRow(objList)
    End Function

    ''' <summary>
    ''' Adds a row with Nothing in every column; no count check is needed.
    ''' </summary>
    Public Function AddRow() As Integer
        Dim map As New NSMap
        For Each colName As String In Me.ColumnNames
            map.Put(colName, Nothing)
        Next
        Me.Rows.Add(map)
        Return Me.Rows.Count - 1
    End Function

#End Region

#Region "行の値の設定と取得"

    Public Sub SetValue(ByVal rowIndex As Integer, ByVal colName As String, ByVal value As Object)
        ' A rowIndex outside 0 to Count-1 makes the List indexer throw.
        Me.Rows(rowIndex).Put(colName, value)
    End Sub

    Public Function GetValue(ByVal index As Integer, ByVal colName As String) As Object
        Return Me.Rows(index).GetObject(colName)
    End Function
    Public Function GetValueAsString(ByVal index As Integer, ByVal colName As String) As String
        ' Type conversion is left to NSMap.
        Return Me.Rows(index).GetString(colName)
    End Function
    Public Function GetValueAsInteger(ByVal index As Integer, ByVal colName As String) As Integer
        Return Me.Rows(index).GetInteger(colName)
    End Function

    Public Function GetValuesAsList(ByVal index As Integer) As List(Of Object)
        Dim list As New List(Of Object)
        For Each colName As String In Me.ColumnNames
            list.Add(Me.Rows(index).GetObject(colName))
        Next
        Return list
    End Function

    Public Function GetValuesAsListString(ByVal index As Integer) As List(Of String)
        Dim list As New List(Of String)
        For Each colName As String In Me.ColumnNames
            list.Add(Me.Rows(index).GetString(colName))
        Next
        Return list
    End Function

    ''' <summary>
    ''' The header entry is the ColumnNames list itself, not a copy. The result has the shape the
    ''' List(Of List(Of String)) constructor accepts.
    ''' </summary>
    Public Function GetValuesAsListStringListWithHeader() As List(Of List(Of String))
        Dim list As New List(Of List(Of String))
        list.Add(Me.ColumnNames)
        For i As Integer = 0 To Me.Count() - 1
            list.Add(Me.GetValuesAsListString(i))
        Next
        Return list
    End Function


#End Region

#Region "表示"
    Public Overrides Function ToString() As String
        Return New ToStringSupport(Me).GetDebugString()
    End Function

    ''' <summary>
    ''' おそらく、専用のクラスにしないと機能が拡張されていくほど大変になると思われる。
    ''' </summary>
    Private Class ToStringSupport

        Private _colNames As List(Of String)

        Private _rows As List(Of NSMap)

        Private _vt As NSValueTable

        ''' <summary>
        ''' Keeps references to the table's own lists, so it reflects the table's current contents.
        ''' </summary>
        Public Sub New(ByRef vt As NSValueTable)
            Me._colNames = vt.ColumnNames
            Me._rows = vt.Rows
            Me._vt = vt
        End Sub

        ''' <summary>
        ''' relConnectorシートへの出力結果のみを意識していない、汎用的なデバッグ用出力。
        ''' まだ不完全。
        ''' </summary>
        ''' <returns></returns>
        Public Function GetDebugString() As String
            ' Makes two passes: first it computes each column's width, then it renders the rows
            ' using those widths.
            Dim sbR As New StringBuilder

            ' まず、各桁が何桁であるかを決定する。
            Dim colWidths As New NSMap
            ' Each width starts as the byte width of the column name.
            For Each colName As String In Me._colNames
                colWidths.Put(colName, Me.GetWidthForDebug(colName))
            Next

            Dim i As Integer
            Dim colName2 As String
            Dim width1 As Integer
            Dim width2 As Integer
            Dim value As Object
            ' Widens each column to its widest value. Header "id" (2) with values "7" and "1234"
            ' gives 4.
            For i = 0 To Me._rows.Count - 1
                For Each colName2 In Me._colNames
                    value = Me._vt.GetValue(i, colName2)
                    width1 = Me.GetWidthForDebug(value)
                    width2 = colWidths.GetInteger(colName2)
                    colWidths.Put(colName2, Math.Max(width1, width2))
                Next
            Next

            ' With zero rows, the output is only the closing rule, with no header.
            For i = 0 To Me._rows.Count - 1
                ' The header block is repeated before rows 0, 10, 20 and so on.
                If (i Mod 10 = 0) Then
                    Me.AppendHeaderForDebug(sbR, colWidths)
                End If
                sbR.Append("|")
                ' The row number is padded to 3 to fit the "No." column and "+---+"; numbers of
                ' four or more digits get no padding and push the row out of line.
                Me.AppendPadForDebug(sbR, "" & i, 3)
                Dim colWidth As Integer
                For Each colName2 In Me._colNames
                    colWidth = colWidths.GetInteger(colName2)
                    sbR.Append("|")
                    Me.AppendPadForDebug(sbR, Me._vt.GetValue(i, colName2), colWidth)
                Next
                sbR.Append("|")
                sbR.Append(ControlChars.NewLine)
            Next
            Me.AppendHrForDebug(sbR, colWidths)
            sbR.Append(ControlChars.NewLine)
            Return sbR.ToString()
        End Function

        Private Function GetWidthForDebug(ByVal value As Object) As Integer
            Dim s As String = Me.ConvertStringForDebug(value)
            ' Shift_JIS byte count serves as display width, so full-width Japanese characters
            ' count as 2 and line up in monospaced output.
            Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(s)
        End Function


        Private Sub AppendHeaderForDebug(ByRef sbR As StringBuilder, ByVal colWidths As NSMap)
            Me.AppendHrForDebug(sbR, colWidths)
            sbR.Append(ControlChars.NewLine)
            sbR.Append("|No.|")
            Dim s As String
            Dim width As Integer
            For i As Integer = 0 To Me._colNames.Count - 1
                s = Me._colNames.Item(i)
                width = colWidths.GetInteger(s)
                Me.AppendPadForDebug(sbR, s, width)
                sbR.Append("|")
            Next
            sbR.Append(ControlChars.NewLine)
            Me.AppendHrForDebug(sbR, colWidths)
            sbR.Append(ControlChars.NewLine)
        End Sub

        Private Sub AppendPadForDebug(ByRef sbR As StringBuilder, ByVal value As Object, ByVal width As Integer)
            sbR.Append(Me.ConvertStringForDebug(value))
            Dim fw As Integer = Me.GetWidthForDebug(value)
            ' Appends width minus the value's width in spaces, for example 3 spaces for "7" in a
            ' width-4 column; a wider value gets none.
            For i As Integer = 0 To width - 1 - fw
                sbR.Append(" ")
            Next
        End Sub

        Private Sub AppendHrForDebug(ByRef sbR As StringBuilder, ByVal colWidths As NSMap)
            ' Matches the 3-character row-number column.
            sbR.Append("+---+")
            Dim colWidth As Integer
            For i As Integer = 0 To Me._colNames.Count - 1
                colWidth = colWidths.GetInteger(Me._colNames.Item(i))
                For j As Integer = 0 To colWidth - 1
                    sbR.Append("-")
                Next
                sbR.Append("+")
            Next
        End Sub

        ''' <summary>
        ''' Turns Nothing and empty strings into visible markers so blank cells are distinguishable;
        ''' both markers are counted in the width calculations.
        ''' </summary>
        Private Function ConvertStringForDebug(ByVal value As Object) As Object
            If (value Is Nothing) Then
                Return "<Nothing>"
            Else
                Dim s As String = value.ToString()
                If (s.Length = 0) Then
                    Return "<empty>"
                Else
                    Return s
                End If
            End If
        End Function
    End Class
#End Region

End Class
End Namespace
