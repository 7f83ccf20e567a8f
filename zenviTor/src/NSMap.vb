' Wraps a non-generic Hashtable whose keys are strings, adding typed getters, key and key/value
' listings, and a brace-delimited string form. A missing key reads as Nothing from the table.
Imports System.Text

Namespace zenviTor
Public Class NSMap
    ' フィールドなどのメンバ

    Public MapData As Hashtable = New Hashtable()

    Public Function Put(ByVal key As String, ByRef value As Object) As Object
        ' Returns the previous value for the key, or Nothing if the key was absent. Storing a
        ' value replaces any existing entry.
        Dim ret As Object = MapData(key)
        MapData(key) = value
        Return ret
    End Function

    Public Function GetObject(ByVal key As String) As Object
        Return MapData(key)
    End Function

    Public Function GetString(ByVal key As String) As String
        Dim obj As Object = GetObject(key)
        If IsNothing(obj) Then
            Return Nothing
        End If
        Return obj.ToString()
    End Function

    Public Function GetStringList(ByVal key As String) As List(Of String)
        Return MapData(key)
    End Function

    ''' <summary>
    ''' Relies on implicit conversion of the stored object. A missing key converts Nothing to 0, and
    ''' a value that cannot be converted fails at run time.
    ''' </summary>
    Public Function GetInteger(ByVal key As String) As Integer
        Return MapData(key)
    End Function

    ''' <summary>
    ''' A missing key converts to False.
    ''' </summary>
    Public Function GetBoolean(ByVal key As String) As Boolean
        Return MapData(key)
    End Function

    Public Function KeySet() As ArrayList

        Dim keyList As New ArrayList

        For Each Key As Object In MapData.Keys
            keyList.Add(Key)
        Next

        Return keyList
    End Function

    Public Function KeySetAsStringList() As List(Of String)

        Dim keyList As New List(Of String)

        For Each key As Object In KeySet()
            keyList.Add(key)
        Next

        Return keyList
    End Function

    ''' <summary>
    ''' Scans the keys one by one with Equals instead of using a Hashtable lookup. A key of a
    ''' different type never matches, for example an Integer checked against String keys.
    ''' </summary>
    Public Function ContainsKey(ByVal key As Object) As Boolean
        For Each k As Object In MapData.Keys
            If k.Equals(key) Then
                Return True
            End If
        Next
        Return False
    End Function


    Public Function ContainsKeySafe(ByVal key As String) As Boolean
        For Each k As Object In MapData.Keys
            If k.Equals(key) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The pairs come out in the table's enumeration order, which Hashtable does not fix. Values
    ''' pass through GetString, so a stored Nothing stays Nothing.
    ''' </summary>
    Public Function KeyValueSet() As List(Of NSKeyValue)

        Dim kvList As New List(Of NSKeyValue)

        For Each key As Object In MapData.Keys
            Dim kv As New NSKeyValue()
            kv.key = key
            kv.value = GetString(key)
            kvList.Add(kv)
        Next

        Return kvList
    End Function

    Public Overrides Function ToString() As String
        Dim sb As New StringBuilder()
        ' Every key is cast to String. For example, keys a=1 and b=2 give {a=1,b=2}, possibly in
        ' the other order.
        For Each key As String In MapData.Keys
            If sb.Length <> 0 Then
                sb.Append(",")
            End If
            sb.Append(key).Append("=").Append(MapData(key))
        Next
        ' The opening brace is inserted only after the loop, because the loop treats a non-empty
        ' buffer as the signal to add a comma.
        sb.Insert(0, "{")
        sb.Append("}")
        Return sb.ToString()
    End Function

End Class
End Namespace
