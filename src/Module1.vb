' Keeps INI-style settings in memory as sections of key/value pairs and moves them to and from
' text files. INIFileClass holds an array of KeyINIFileClass sections, and each section holds
' parallel key and value arrays. Addvalue sends a pair to the section whose header matches,
' creating that section when none does. LoadFromFile turns lines into Addvalue calls, Find looks
' pairs up, and SaveToFile and ToDebug walk the same arrays back out. Headers and keys are matched
' ignoring case.
Option Strict Off
Option Explicit On

Imports System
Imports System.IO

Module Module1
    ''' <summary>
    ''' One section: p_Key(i) pairs with p_Value(i), and the highest index is always an empty spare
    ''' slot that the next new key fills.
    ''' </summary>
    Private Class KeyINIFileClass
        Public p_Key(), p_Value() As String
        Public Header As String
        Public Sub New()
            ReDim p_Key(0)
            ReDim p_Value(0)
        End Sub


        ''' <summary>
        ''' Replaces the value of a key that already exists. Otherwise it fills the spare slot and
        ''' grows both arrays by one, so after New and one add, UBound goes from 0 to 1.
        ''' </summary>
        Public Function Addvalue(ByVal Key As String, ByVal Value As String)
            Dim Cnt As Integer = -1
            Cnt = FindKey(Key)
            If Cnt = -1 Then
                p_Key(UBound(p_Key)) = Key
                p_Value(UBound(p_Value)) = Value
                ReDim Preserve p_Key(UBound(p_Key) + 1)
                ReDim Preserve p_Value(UBound(p_Value) + 1)
            Else
                p_Key(Cnt) = Key
                p_Value(Cnt) = Value
            End If
        End Function

        ''' <summary>
        ''' Scans every entry without stopping early, so the last match wins; returns an empty
        ''' string when no key matches.
        ''' </summary>
        Public Function FindValue(ByVal Key As String) As String
            Dim i As Integer
            Dim p_FindValue As String = ""
            For i = 0 To UBound(p_Key)
                If UCase(p_Key(i)) = UCase(Key) Then
                    p_FindValue = p_Value(i)
                End If
            Next
            Return p_FindValue
        End Function

        ''' <summary>
        ''' Returns the index of the last matching key, or -1 when none matches, which tells
        ''' Addvalue to append.
        ''' </summary>
        Private Function FindKey(ByVal Key As String) As Integer
            Dim i As Integer
            Dim curKey As Integer = -1
            For i = 0 To UBound(p_Key)
                If UCase(p_Key(i)) = UCase(Key) Then curKey = i
            Next
            Return curKey
        End Function

        Public Sub ToDebug()
            Dim i As Integer
            For i = 0 To UBound(p_Key)
                ' Skips the spare slot and any entry whose key is empty.
                If p_Key(i) > "" Then
                    Console.WriteLine("--->" & p_Key(i))
                    Console.WriteLine("------>" & p_Value(i))
                End If
            Next
        End Sub
    End Class

    Public Class INIFileClass
        ''' <summary>
        ''' New creates Keys(0) without a header, so the header tests in ToDebug and SaveToFile pass
        ''' over it.
        ''' </summary>
        Private Keys() As KeyINIFileClass

        Public Sub New()
            ReDim Keys(0)
            Keys(0) = New KeyINIFileClass
        End Sub

        ''' <summary>
        ''' A header not seen before gets a new section appended at the end, so sections are saved
        ''' in order of first appearance.
        ''' </summary>
        Public Function Addvalue(ByVal Header As String, ByVal Key As String, ByVal Value As String)
            Dim i As Integer = -1
            i = CheckHeader(Header)
            If i = -1 Then
                ReDim Preserve Keys(UBound(Keys) + 1)
                Keys(UBound(Keys)) = New KeyINIFileClass
                Keys(UBound(Keys)).Header = Header
                Keys(UBound(Keys)).Addvalue(Key, Value)
            Else
                Keys(i).Addvalue(Key, Value)
            End If
        End Function

        Private Function CheckHeader(ByVal Header As String) As Integer
            Dim i As Integer
            Dim p_CheckHeader As Integer = -1
            For i = 0 To UBound(Keys)
                If UCase(Keys(i).Header) = UCase(Header) Then
                    p_CheckHeader = i
                End If
            Next
            Return p_CheckHeader
        End Function

        Public Sub ToDebug()
            Dim i As Integer
            For i = 0 To UBound(Keys)
                If Keys(i).Header > "" Then
                    Console.WriteLine(Keys(i).Header)
                    Keys(i).ToDebug()
                End If
            Next
        End Sub

        ''' <summary>
        ''' Does the same lookup as KeyINIFileClass.FindValue but reads the section's arrays
        ''' directly; returns an empty string when the header or key is not found.
        ''' </summary>
        Public Function Find(ByVal Header As String, ByVal Key As String) As String
            Dim i As Integer
            Dim x As Integer
            Dim p_Find As String = ""
            For i = 0 To UBound(Keys)
                If UCase(Keys(i).Header) = UCase(Header) Then
                    For x = 0 To UBound(Keys(i).p_Key)
                        If UCase(Keys(i).p_Key(x)) = UCase(Key) Then
                            p_Find = Keys(i).p_Value(x)
                        End If
                    Next x
                End If
            Next i
            Return p_Find
        End Function

        Public Sub SaveToFile(ByVal Filename As String)
            Dim fs As StreamWriter
            Dim i As Integer
            Dim x As Integer
            Try
                ' False overwrites any existing file. Write errors are swallowed, and Finally
                ' still closes the writer if it was opened.
                fs = New StreamWriter(Filename, False)
                For i = 0 To UBound(Keys)
                    If Keys(i).Header > "" Then
                        fs.WriteLine("[" & Keys(i).Header & "]")
                        For x = 0 To UBound(Keys(i).p_Key)
                            If Keys(i).p_Key(x) > "" Then
                                fs.WriteLine(Keys(i).p_Key(x) & "=" & Keys(i).p_Value(x))
                            End If
                        Next x
                        ' A blank line separates each section from the next.
                        fs.WriteLine("")
                    End If
                Next i
            Catch ex As Exception

            Finally
                If Not (fs Is Nothing) Then
                    fs.Close()
                End If
            End Try
        End Sub

        Public Sub LoadFromFile(ByVal Filename As String)
            Dim fs As StreamReader
            Dim CurHeader As String = ""
            Dim CurString As String = ""
            Try
                fs = New StreamReader(Filename)
                ' Peek returns -1 at the end of the stream.
                While fs.Peek > -1
                    CurString = fs.ReadLine
                    ' A line containing # anywhere is skipped whole, not just the text after it;
                    ' any other line containing [ starts a new section.
                    If InStr(CurString, "#") = 0 Then
                        If InStr(CurString, "[") > 0 Then
                            CurHeader = GetHeader(CurString)
                        Else
                            ' Each pair is stored under the most recent header; a line without =
                            ' gives an empty key and value.
                            Addvalue(CurHeader, GetKey(CurString), GetValue(CurString))
                        End If
                    End If
                End While
            Catch ex As Exception
                Console.WriteLine("ERROR LOADING .ini " & ex.Message)
            Finally
                If Not (fs Is Nothing) Then
                    fs.Close()
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Removes every bracket, not only the outer ones, so "[ main ]" becomes "main".
        ''' </summary>
        Private Function GetHeader(ByVal Header As String) As String
            Dim tmp As String = Header
            tmp = Replace(tmp, "[", "")
            tmp = Replace(tmp, "]", "")
            Return Trim(tmp)
        End Function

        Private Function GetKey(ByVal Key As String) As String
            Dim cPos As Integer
            cPos = InStr(Key, "=")
            If cPos > 0 Then
                Return Trim(Mid(Key, 1, cPos - 1))
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' For "name = Bob", = is at position 6, so Mid takes the 4 characters from position 7, "
        ''' Bob", and Trim leaves "Bob"; GetKey takes the 5 characters before it and trims them to
        ''' "name".
        ''' </summary>
        Private Function GetValue(ByVal Key As String) As String
            Dim cPos As Integer
            cPos = InStr(Key, "=")
            If cPos > 0 Then
                Return Trim(Mid(Key, cPos + 1, Len(Key) - cPos))
            Else
                Return ""
            End If
        End Function
    End Class
 End Module
