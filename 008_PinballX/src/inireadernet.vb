#Region " Imports "

Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Text
Imports System.IO


#End Region

''' <summary>
''' InIReaderNET - A class for reading and writing data from/to a INI file (.ini, .ini2 files)
''' </summary>
Public Class inireadernet

#Region "variables"

    Public Locked As Boolean

    Private LowMemory As Boolean
    Public INI(-1) As String
    Public INI2(-1) As String

    Public Structure StructINI
        Dim Section As String
        Dim Key As String
        Dim Value As String
    End Structure

    Public Sections As ArrayList
    Public SectionsSeek As ArrayList

    Public Modified As Boolean = False

#End Region

#Region " INIFile Constructors "


    ''' <summary>
    ''' Constructor - filename is the path to the INI file to read/write.  If it does not exist it will be created.
    ''' </summary>
    ''' <param name="file"></param>
    Public Sub New(ByVal file As String)
        Filename = file
        LowMemory = False
        Sections = New ArrayList
        SectionsSeek = New ArrayList

        ' No file is created here. When the file is missing, Reload leaves INI empty and adds no
        ' sentinel, and the file is first written by Flush after a Write.
        Reload()
    End Sub

    ''' <summary>
    ''' Constructor - filename is the path to the INI file to read/write.  If it does not exist it will be created.
    ''' Additional option DontStoreInMemory allows to specify weither the INI data will be keept in the memory or loaded whenever is needed.
    ''' In this case bigger files will be read/parsed a few times but the memory usage should be low.
    ''' </summary>
    ''' <param name="file"></param>
    Public Sub New(ByVal file As String, ByVal DontStoreInMemory As Boolean)
        Filename = file
        LowMemory = DontStoreInMemory
        Sections = New ArrayList
        SectionsSeek = New ArrayList

        ' With DontStoreInMemory set, nothing is loaded now; each typed read loads and clears the
        ' data itself, and Write loads it when nothing is loaded.
        If LowMemory = False Then
            Reload()
        End If
    End Sub

#End Region

#Region " Properties "

    Private m_Filename As String
    Private m_Section As String
    Private Const MAX_ENTRY As Integer = 22768
    Private Const MAX_ENTRY_LONG As Integer = 67768

    Public Property Filename() As String
        Get
            Return m_Filename
        End Get
        Set(ByVal value As String)
            m_Filename = value
        End Set
    End Property

#End Region

#Region " Read Integer / String / Long Functions "

    ''' <summary>
    ''' read int from ini file
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="key"></param>
    ''' <param name="defVal"></param>
    ''' <returns></returns>
    Public Function ReadInteger(ByVal section As String, _
                                ByVal key As String, _
                                ByVal defVal As Integer) As Integer

        ' In low-memory mode every typed read loads the file, reads, and clears the buffers again,
        ' so nothing stays cached between calls. ReadString also reloads and disposes on its own.
        If LowMemory = True Then
            Reload()
            Dim s As String = ReadString(section, key, defVal.ToString)
            Dim ret As Integer
            ' IsNumeric accepts text such as "1.5" that Integer.Parse rejects. That case, and
            ' overflow such as "3000000000", lands in the Catch and gives defVal.
            If IsNumeric(s) = False Then
                ret = defVal
                Dispose()
                Return ret
            End If

            Try
                ret = Integer.Parse(s)
            Catch
                ret = defVal
            End Try

            Dispose()
            Return ret

        Else
            Dim s As String = ReadString(section, key, defVal.ToString)
            If IsNumeric(s) = False Then
                Return defVal
            End If

            Try
                Return Integer.Parse(s)
            Catch
                Return defVal
            End Try

        End If


    End Function

    ''' <summary>
    ''' read int from ini file with 0 as default
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="key"></param>
    ''' <returns></returns>
    Public Function ReadInteger(ByVal section As String, ByVal key As String) As Integer
        Return ReadInteger(section, key, 0)
    End Function

    ''' <summary>
    ''' Read string from [general] INI section.
    ''' </summary>
    ''' <param name="key"></param>
    ''' <returns></returns>
    Public Function ReadStringGeneral(ByVal key As String, ByVal defVal As String) As String
        Return Me.ReadString("General", key, defVal)
    End Function

    ''' <summary>
    ''' Read string from [internal] INI section.
    ''' Should not be used for user configuration data.
    ''' </summary>
    ''' <param name="key"></param>
    ''' <returns></returns>
    Public Function ReadStringInternal(ByVal key As String, ByVal defVal As String) As String
        Return Me.ReadString("Internal", key, defVal)
    End Function

    ''' <summary>
    ''' Read a string value from the .INI file with a default value
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="key"></param>
    ''' <param name="defVal"></param>
    ''' <returns></returns>
    Public Function ReadString(ByVal section As String, _
                                ByVal key As String, _
                                ByVal defVal As String) As String


        If LowMemory = True Then
            Reload()

            If UBound(INI) < 0 Then Return defVal

            Dim header As String
            Dim pos As Integer = -1
            Dim value As String
            Dim keyPrefix As String

            Dim i As Integer
            Dim j As Integer

            section = section.Trim.ToLower
            header = "[" & section & "]"
            For i = 0 To Sections.Count - 1
                If header = Sections.Item(i).ToString Then
                    pos = SectionsSeek(i)
                    Exit For
                End If
            Next

            If pos = -1 Then
                Dispose()
                Return defVal
            End If

            key = key.Trim.ToLower
            keyPrefix = key & "="

            ' i still indexes the matched section here. Because the sentinel is always the last
            ' entry, i + 1 is in range whenever pos was set. The scan stops before the next header.
            For j = pos To SectionsSeek(i + 1) - 2
                ' The key is only trimmed and lowercased, while INI2 has inner spaces removed, so
                ' a key passed with inner spaces never matches.
                If INI2(j).IndexOf(keyPrefix) = 0 Then

                    ' The value comes from the original line, taking everything after the first
                    ' "=". Later "=" characters stay in the value, so "Path = a=b" gives "a=b".
                    value = Me.RemoveDoubleQuotes(Mid$(INI(j), InStr(INI(j), "=") + 1).Trim)
                    Me.Dispose()
                    Return value
                End If
            Next

            Dispose()
            Return defVal

        Else

            If UBound(INI) < 0 Then Return defVal

            Dim header As String
            Dim keyPrefix As String
            Dim pos As Integer = -1

            Dim i As Integer
            Dim j As Integer

            section = (" " & section).Trim.ToLower
            header = "[" & section & "]"
            For i = 0 To Sections.Count - 1
                If header = Sections.Item(i).ToString Then
                    pos = SectionsSeek(i)
                    Exit For
                End If
            Next

            If pos = -1 Then Return defVal

            key = key.Trim.ToLower
            keyPrefix = key & "="
            For j = pos To SectionsSeek(i + 1) - 2
                If INI2(j).IndexOf(keyPrefix) = 0 Then
                    Return Me.RemoveDoubleQuotes(Mid$(INI(j), InStr(INI(j), "=") + 1).Trim)
                End If
            Next

            Return defVal
        End If
    End Function

    ''' <summary>
    ''' Remove " " characters from the string.
    ''' If "" + String + "" is given the first and the last " will be removed.
    ''' """" can be treated as essape sequence
    ''' </summary>
    Public Function RemoveDoubleQuotes(ByVal s As String) As String
        ' Shorter strings come back unchanged. The shortest string that gets changed has five
        ' characters: two quotes, one character, two quotes.
        If Len(s) < 5 Then Return s

        ' """""" is a literal of two quote characters. Only one quote is taken from each end, so
        ' ""abc"" (7 characters) becomes "abc".
        If Left(s, 2) = """""" AndAlso Right(s, 2) = """""" Then
            Return Mid(s, 2, Len(s) - 2)
        End If

        Return s
    End Function

    ''' <summary>
    ''' Write string. Returns false on fail.
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="key"></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    Public Function WriteString(ByVal section As String, _
                                ByVal key As String, _
                                ByVal value As String) As Boolean
        ' Nothing in this class sets Locked. These loops only poll every 5 ms while a caller holds
        ' it True.
        Do While Me.Locked = True
            Threading.Thread.Sleep(5)
        Loop

        If UBound(INI) < 0 Then Return False

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim line As Integer
        Dim keyLine As Integer

        line = -1

        section = section.ToLower.Trim

        For i = 0 To Sections.Count - 1
            If "[" & section & "]" = Sections.Item(i).ToString Then
                line = SectionsSeek(i)
                Exit For
            End If
        Next

        If line = -1 Then Return False


        ' Keys are matched against INI2, so key must already be lowercase with no spaces, which
        ' Write prepares. A matching line is replaced whole as "key=value", losing its original
        ' case and spacing. INI2 stays valid because the key part does not change.
        For keyLine = line To SectionsSeek(i + 1) - 2
            If InStr(INI2(keyLine), key & "=") = 1 Then
                INI(keyLine) = key & "=" & value
                Me.Modified = True
                Return True
            End If
        Next

        ' This array is one slot larger than INI, to hold the inserted line.
        Dim str(UBound(INI, 1) + 1) As String

        Dim isSection As Boolean = False
        Dim added As Boolean = False
        For i = 0 To UBound(INI, 1)
            If i = line Then
                isSection = True
            End If
            If added = False And isSection = True Then
                ' The new line goes just before the next section header. When this is the last
                ' section, it goes before the file's last line instead. A file ending in CRLF has
                ' an empty last element, so the key lands before that empty element.
                If i = UBound(INI, 1) Or (Left(INI2(i), 1) = "[" And Right(INI2(i), 1) = "]") Then
                    added = True
                    str(j) = key & "=" & value
                    j += 1
                    str(j) = INI(i)
                Else
                    str(j) = INI(i)
                End If
            Else
                str(j) = INI(i)
            End If
            j += 1
        Next


        ReDim INI(UBound(str, 1))
        ReDim INI2(UBound(str, 1))

        For k = 0 To UBound(str, 1)
            INI(k) = str(k)
        Next


        For j = 0 To UBound(INI, 1)
            If InStr(INI(j), "=") > 1 Then
                INI2(j) = Split(Replace(Replace(INI(j).ToString.ToLower, ControlChars.Tab, ""), " ", ""), "=")(0) & "="
            Else
                INI2(j) = LCase(Trim(Replace(INI(j), ControlChars.Tab, "")))
            End If
        Next

        'fix seek table
        For i = 0 To SectionsSeek.Count - 1
            ' Every seek after the insertion point moves down by one. This includes the sentinel,
            ' which stays equal to UBound(INI) + 2.
            If CInt(SectionsSeek(i)) > line Then SectionsSeek(i) = CInt(SectionsSeek(i)) + 1
        Next

        Me.Modified = True

        Return True
    End Function

    ''' <summary>
    ''' Read string from .ini file by parsing the file directly.
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="key"></param>
    ''' <param name="defVal"></param>
    ''' <returns></returns>
    Public Function ReadStringFromFile(ByVal section As String, _
                                      ByVal key As String, _
                                      ByVal defVal As String) As String
        Dim fileContent As String
        Dim linesInFile() As String

        Try
            If System.IO.File.Exists(Me.Filename) = False Then Return defVal
        Catch ex As Exception
            Return defVal
        End Try

        Dim sr As StreamReader

        sr = File.OpenText(Me.Filename)
        fileContent = sr.ReadToEnd
        sr.Close()

        ' This reads the file on every call instead of using the cached arrays. Lines split on
        ' CRLF only, and the value is returned without quote stripping.
        linesInFile = Split(fileContent, vbCrLf)

        Dim theLine As Integer
        For theLine = 0 To UBound(linesInFile)
            ' Is it the beginning of a Section ?
            If LCase(Replace(Replace(linesInFile(theLine), " ", ""), vbTab, "")) = "[" & LCase(section) & "]" Then Exit For
        Next theLine

        ' Has the Section been found ?
        If theLine <> UBound(linesInFile) Then
            Dim i As Integer
            Dim theEnd As Integer

            ' Yes : then search for the end of the section or the end of the file
            For i = (theLine + 1) To UBound(linesInFile)
                If Mid(LCase(Replace(Replace(linesInFile(i), " ", ""), vbTab, "")), 1, 1) = "[" Then
                    Exit For
                End If
            Next i

            If i = UBound(linesInFile) Then
                theEnd = UBound(linesInFile)
            Else
                theEnd = (i - 1)
            End If

            Dim j As Integer
            Dim searchedKey As String

            ' Search the key to retrieve
            For j = (theLine + 1) To theEnd
                searchedKey = LCase(Replace(Replace(key, " ", ""), vbTab, ""))

                Dim theLineContent As String
                theLineContent = linesInFile(j).Trim

                Dim index As Integer
                index = InStr(theLineContent, "=")

                ' If the key has been found it can either match the searched item or not,
                ' and being the right one or just a value of a previous parameter having
                ' the name of the searched one.
                If index > 1 Then

                    Dim lineKey As String
                    Dim lineValue As String

                    lineKey = Mid(theLineContent, 1, index - 1).Trim
                    lineValue = Mid(theLineContent, index + 1).Trim

                    ' Is it the searched key ?
                    If LCase(lineKey) = searchedKey Then
                        Return lineValue
                    End If

                End If

            Next j
        End If

        ' Return default value
        Return defVal
    End Function

    ''' <summary>
    ''' Read the string from .ini file with default empty string value
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="key"></param>
    ''' <returns></returns>
    Public Function ReadString(ByVal section As String, _
                                ByVal key As String) As String

        Return Me.ReadString(section, key, "")
    End Function

    ''' <summary>
    ''' Read a long value from the .INI file with a default value
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="key"></param>
    ''' <param name="defVal"></param>
    ''' <returns></returns>
    Public Function ReadLong(ByVal section As String, _
                                ByVal key As String, _
                                ByVal defVal As Long) As Long

        If LowMemory = True Then
            Reload()
            Dim ret As Long
            Try
                ret = Long.Parse(ReadString(section, key, defVal.ToString))
            Catch
                ret = defVal
            End Try

            Dispose()
            Return ret

        Else

            Try
                Return Long.Parse(ReadString(section, key, defVal.ToString))
            Catch
                Return defVal
            End Try
        End If
    End Function

    ''' <summary>
    ''' Read a bool value from the .INI file with a default value
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="key"></param>
    ''' <param name="defVal"></param>
    ''' <returns></returns>
    Public Function ReadBoolean(ByVal section As String, _
                                ByVal key As String, _
                                ByVal defVal As Boolean) As Boolean

        ' A missing key parses defVal.ToString and so returns defVal. A present value that
        ' Boolean.Parse rejects, such as "1" or "yes", returns defVal too.
        If LowMemory = True Then
            Reload()

            Dim val As Boolean
            Try
                val = Boolean.Parse(ReadString(section, key, defVal.ToString))
            Catch ex As Exception
                val = defVal
            End Try

            Dispose()

            Return val

        Else
            Try
                Return Boolean.Parse(ReadString(section, key, defVal.ToString))
            Catch
                Return defVal
            End Try
        End If
    End Function

    ''' <summary>
    ''' Returns a boolean value with False as default if it can't be parsed
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="key"></param>
    ''' <returns></returns>
    Public Function ReadBoolean(ByVal section As String, _
                                 ByVal key As String) As Boolean
        Return Me.ReadBoolean(section, key, False)
    End Function

#End Region

#Region " Write Functions "

    ''' <summary>
    ''' Write an integer value to the .INI file
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="key"></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    Public Function Write(ByVal section As String, _
                                ByVal key As String, _
                                ByVal value As Integer) As Boolean
        Return Me.Write(section, key, value.ToString)
    End Function

    ''' <summary>
    ''' Write a string value to the .INI file
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="key"></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    Public Function Write(ByVal section As String, _
                                    ByVal key As String, _
                                    ByVal value As String) As Boolean
        While Locked = True
            Threading.Thread.Sleep(5)
        End While

        key = key.Trim.ToLower
        ' The new header keeps the section's original case, but Sections stores it lowercased, so
        ' lookups stay case-insensitive.
        section = section.Trim

        ' Nothing is loaded in low-memory mode or after Dispose (a file read leaves at least the
        ' sentinel in Sections), so the file is read first and the key joins what it holds.
        If Sections.Count = 0 Then Reload()

        ' WriteString returns False only when nothing is loaded or the section is missing, so
        ' everything below appends a new section.
        If Me.WriteString(section, key, value) = True Then Return True

        Modified = True

        Dim cnt, i As Integer

        ' After the copy loop, i is UBound(INI) + 1, so str(i) and str(i + 3) stay unset, one
        ' before the new header and one after the key line. With an empty INI the loop leaves i at
        ' 0, and the header lands at index 1.
        Dim str(UBound(INI) + 4) As String

        For i = 0 To UBound(INI)
            str(i) = INI(i)
        Next

        str(i + 1) = "[" & section & "]"
        str(i + 2) = key & "=" & value

        ReDim INI(UBound(str))
        ReDim INI2(UBound(str))

        For cnt = 0 To UBound(str)
            INI(cnt) = str(cnt)
        Next

        For i = 0 To UBound(INI, 1)
            If InStr(INI(i), "=") > 1 Then
                INI2(i) = Split(Replace(Replace(INI(i).ToString.ToLower, ControlChars.Tab, ""), " ", ""), "=")(0) & "="
            Else
                INI2(i) = LCase(Trim(Replace(INI(i), ControlChars.Tab, "")))
            End If
        Next

        ' Appending a section rebuilds the whole index rather than patching it, which puts the
        ' sentinel back at the last index.
        Sections.Clear()
        SectionsSeek.Clear()
        cnt = 0
        For Each tmpS As String In INI
            cnt += 1
            If Left(Trim(tmpS), 1) = "[" And Right(Trim(tmpS), 1) = "]" Then
                Sections.Add(tmpS.Trim.ToLower)
                SectionsSeek.Add(cnt)
            End If
        Next

        Sections.Add("ZZZZZZZZZ")
        SectionsSeek.Add(cnt + 1)

        Return True

    End Function

    ''' <summary>
    ''' Flush data from memory to the .INI file
    ''' </summary>
    ''' <returns></returns>
    Public Function Flush() As Boolean

        If Modified = False Then Return True
        Modified = False

        If UBound(INI) < 0 Then Return True

        ' File.Create truncates an existing file. The text is written as UTF-16 with a byte order
        ' mark, one INI element per line, and File.OpenText detects that mark when reloading.
        Dim t As New StreamWriter(System.IO.File.Create(Filename), System.Text.Encoding.Unicode)
        ' Reload splits on CRLF, also where the platform's new line is LF.
        t.NewLine = vbCrLf
        Dim i As Integer
        For i = 0 To UBound(INI)
            t.WriteLine(INI(i))
        Next
        t.Flush()
        t.Close()
        Return True
    End Function

    ''' <summary>
    ''' Clears data from memory and disposes INI file
    ''' </summary>
    Public Sub Dispose()
        While Locked = True
            Threading.Thread.Sleep(5)
        End While
        If Not (Sections Is Nothing) Then
            Sections.Clear()
            SectionsSeek.Clear()
            Sections = Nothing
            SectionsSeek = Nothing
        End If

        Sections = New ArrayList
        SectionsSeek = New ArrayList

        ' Dispose leaves one-element arrays, so UBound(INI) is 0, not -1. The "UBound(INI) < 0"
        ' checks therefore stop firing until Reload runs.
        ReDim INI(0)
        ReDim INI2(0)
    End Sub

    ''' <summary>
    ''' Clears data from memory and reloads the INI file
    ''' </summary>
    Public Function Reload() As Boolean
        While Locked = True
            Threading.Thread.Sleep(5)
        End While

        ReDim INI(-1)
        ReDim INI2(-1)
        Sections.Clear()
        SectionsSeek.Clear()

        If System.IO.File.Exists(Filename) = True Then
            Dim sr As StreamReader
            sr = File.OpenText(Filename)
            ' Each pass merges pairs of CRLFs, so the two passes together remove up to three blank
            ' lines in a row. For example, four CRLFs become two and then one, and five become
            ' three and then two. Lines are split on CRLF only, so a lone LF stays inside a line.
            INI = Split(Replace(Replace(sr.ReadToEnd, vbCrLf & vbCrLf, vbCrLf), vbCrLf & vbCrLf, vbCrLf), vbCrLf)
            ReDim INI2(UBound(INI, 1))
            For i As Integer = 0 To UBound(INI, 1)
                If InStr(INI(i), "=") > 1 Then
                    ' INI2 is the lookup copy of INI and must keep the same length and order. For
                    ' "Max Width = 800" it holds "maxwidth=": lowercase, with spaces and tabs
                    ' removed. Other lines are only lowercased and trimmed.
                    INI2(i) = Split(Replace(Replace(INI(i).ToString.ToLower, ControlChars.Tab, ""), " ", ""), "=")(0) & "="
                Else
                    INI2(i) = LCase(Trim(Replace(INI(i), ControlChars.Tab, "")))
                End If
            Next

            ' Cache line numbers of all sections
            Dim count As Integer
            count = 0

            For Each tmpS As String In INI
                count += 1
                If Left(Trim(tmpS), 1) = "[" And Right(Trim(tmpS), 1) = "]" Then
                    Sections.Add(tmpS.Trim.ToLower)
                    ' This stores the 1-based position, which is the index of the first line after
                    ' the header. A header at index 5 stores 6.
                    SectionsSeek.Add(count)
                End If
            Next
            sr.Close()

            ' The sentinel is uppercase and has no brackets, so no "[name]" lookup can match it.
            ' Its seek value is UBound(INI) + 2, as for a header just past the end, which lets
            ' SectionsSeek(i + 1) - 2 bound the scan of the last real section as it does for the
            ' others. Every lookup that reads i + 1 depends on this entry being last.
            Sections.Add("ZZZZZZZZZ")
            SectionsSeek.Add(count + 1)
        End If

    End Function

    ''' <summary>
    ''' Will extract all sections from ini file (except plugin, internal, list, setup wizard and cache sections) and return as an ini formated string
    ''' </summary>
    ''' <returns></returns>
    Public Function GetIniAsString() As String
        Dim fromLine As Integer
        Dim toLine As Integer
        Dim sectionHeader As String
        Dim lowerHeader As String

        Dim str As New StringBuilder

        ' Count - 2 skips the sentinel. Names are matched by substring, so any section whose name
        ' merely contains one of these words, such as "[mycache]", is also left out. Headers come
        ' out lowercase because Sections stores them that way.
        For i As Integer = 0 To Sections.Count - 2
            sectionHeader = Me.Sections.Item(i)
            lowerHeader = sectionHeader.ToLower
            If lowerHeader.Contains("plugin_") Then Continue For
            If lowerHeader.Contains("internal") Then Continue For
            If lowerHeader.Contains("listtype_") Then Continue For
            If lowerHeader.Contains("list_type") Then Continue For
            If lowerHeader.Contains("setupwizard") Then Continue For
            If lowerHeader.Contains("setup_wizard") Then Continue For
            If lowerHeader.Contains("list_") Then Continue For
            If lowerHeader.Contains("cache") Then Continue For

            fromLine = SectionsSeek(i)
            If i < Sections.Count - 2 Then
                ' The next seek minus 2 is the line just before the next header.
                toLine = SectionsSeek(i + 1) - 2
            Else
                toLine = UBound(INI2)
            End If

            str.Append(sectionHeader & vbCrLf)
            For j As Integer = fromLine To toLine
                ' Only key lines are copied; comments and any line without "=" after its first
                ' character are dropped.
                If InStr(INI2(j), "=") > 1 Then
                    str.Append(INI(j) & vbCrLf)
                End If
            Next
        Next

        Return str.ToString
    End Function

#End Region


    Public Function Write(ByVal section As String, ByVal key As String, ByVal value As Long) As Boolean
        Return Write(section, key, value.ToString)
    End Function

    Public Function Write(ByVal section As String, ByVal key As String, ByVal value() As Byte) As Boolean
        ' A null array writes "key=", with an empty value.
        If value Is Nothing Then
            Return Write(section, key, DirectCast(Nothing, String))
        End If

        Return Write(section, key, value, 0, value.Length)
    End Function

    Public Function Write(ByVal section As String, ByVal key As String, ByVal value() As Byte, ByVal offset As Integer, ByVal length As Integer) As Boolean
        If value Is Nothing Then
            Return Write(section, key, DirectCast(Nothing, String))
        End If

        ' offset and length select which bytes are encoded as Base64, and reading the key back
        ' gives that Base64 text, not the bytes.
        Return Write(section, key, System.Convert.ToBase64String(value, offset, length))


    End Function

    Public Function Write(ByVal section As String, ByVal key As String, ByVal value As Boolean) As Boolean
        Return Write(section, key, value.ToString)
    End Function


End Class

''' <summary>
''' The same reader under the name and calls that the CydaLor plug-ins (009, 013) use.
''' </summary>
Public Class IniFile
    Inherits inireadernet

    Public Sub New()
        MyBase.New(Nothing)
    End Sub

    ''' <summary>
    ''' Reads the file into memory, replacing what was loaded before (the callers pass Merge False).
    ''' </summary>
    Public Sub Load(ByVal File As String, ByVal Merge As Boolean)
        Filename = File
        Reload()
    End Sub

    ''' <summary>
    ''' The key's value, or an empty string when the section or key is missing.
    ''' </summary>
    Public Function GetKeyValue(ByVal Section As String, ByVal Key As String) As String
        Return ReadString(Section, Key, String.Empty)
    End Function

End Class
