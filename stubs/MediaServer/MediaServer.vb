' Stand-in for the online media service that the game-list editor (001_GameManager) searches and
' downloads from: a loopback HTTP server for Media_Search_PinballX.aspx, working on a folder of
' media files laid out as the service's folders (Visual Pinball\Wheel Images, INSTRUCTION CARDS,
' FLYER IMAGES\FRONT, ...; names compared without case).
'   MediaServer.exe <port> <media folder> <user> <password> [bandwidth-exceeded]
' POST user, password, folder, extensions, search: a "RESULT:<file>" line for each file in the
'   folder (and in its "Videos" twin when it is an "Images" folder) whose extension is listed and
'   whose name starts like the search (letters and digits before any "(", without case).
' GET ?user&password&folder&file&download=1: the file's bytes; 404 when it is not there.
' A wrong user or password gets "ERROR: Login failed" (403 for a download); with
' bandwidth-exceeded every request gets "ERROR: Bandwidth exceeded" and no file.
Public Module MediaService
    Sub Main(ByVal Args() As String)
        Serve(CInt(Args(0)), Args(1), Args(2), Args(3), Args.Length > 4 AndAlso Args(4) = "bandwidth-exceeded")
        Console.WriteLine("Media service stand-in on http://127.0.0.1:" & Args(0) & "/")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>Starts answering on a background thread.</summary>
    Public Function Serve(ByVal Port As Integer, ByVal MediaFolder As String, ByVal User As String, ByVal Password As String, ByVal BandwidthExceeded As Boolean) As HttpListener
        Dim Listener As New HttpListener
        Listener.Prefixes.Add("http://127.0.0.1:" & Port & "/")
        Listener.Start()
        Dim Loop_ As New Threading.Thread(Sub()
                                              While Listener.IsListening
                                                  Dim Context As HttpListenerContext
                                                  Try
                                                      Context = Listener.GetContext()
                                                  Catch
                                                      Exit While
                                                  End Try
                                                  Try
                                                      Answer(Context, MediaFolder, User, Password, BandwidthExceeded)
                                                  Catch ex As Exception
                                                      Context.Response.StatusCode = 500
                                                  End Try
                                                  Context.Response.Close()
                                              End While
                                          End Sub)
        Loop_.IsBackground = True
        Loop_.Start()
        Return Listener
    End Function

    Private Sub Answer(ByVal Context As HttpListenerContext, ByVal MediaFolder As String, ByVal User As String, ByVal Password As String, ByVal BandwidthExceeded As Boolean)
        Dim Form As Specialized.NameValueCollection
        If Context.Request.HttpMethod = "POST" Then
            Using Reader As New StreamReader(Context.Request.InputStream)
                Form = Web.HttpUtility.ParseQueryString(Reader.ReadToEnd())
            End Using
        Else
            Form = Web.HttpUtility.ParseQueryString(Context.Request.Url.Query)
        End If
        Dim Download As Boolean = Form("download") = "1"
        If BandwidthExceeded Then
            Write(Context, "ERROR: Bandwidth exceeded")
        ElseIf Form("user") <> User OrElse Form("password") <> Password Then
            If Download Then Context.Response.StatusCode = 403 Else Write(Context, "ERROR: Login failed")
        ElseIf Download Then
            Dim Found As String = Find(MediaFolder, Form("folder") & "\" & Form("file"))
            If Found Is Nothing OrElse File.Exists(Found) = False Then
                Context.Response.StatusCode = 404
            Else
                Dim Bytes() As Byte = File.ReadAllBytes(Found)
                Context.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
            End If
        Else
            Dim Key As String = Normalized(Form("search"))
            Dim Extensions() As String = Split(LCase(Form("extensions")), ";")
            Dim Results As New List(Of String)
            For Each Folder In {Form("folder"), Replace(Form("folder"), "Images", "Videos", Compare:=CompareMethod.Text)}.Distinct()
                Dim Found As String = Find(MediaFolder, Folder)
                If Key = "" OrElse Found Is Nothing OrElse Directory.Exists(Found) = False Then Continue For
                For Each F As String In Directory.GetFiles(Found).OrderBy(Function(N) N, StringComparer.Ordinal)
                    If Extensions.Contains(LCase(Mid(Path.GetExtension(F), 2))) AndAlso Normalized(Path.GetFileNameWithoutExtension(F)).StartsWith(Key) Then
                        Results.Add("RESULT:" & Path.GetFileName(F))
                    End If
                Next
            Next
            Write(Context, String.Join(vbCrLf, Results))
        End If
    End Sub

    Private Sub Write(ByVal Context As HttpListenerContext, ByVal Text As String)
        Dim Bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(Text)
        Context.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
    End Sub

    Private Function Normalized(ByVal Name As String) As String
        Return New String(Split(LCase(Name), "(")(0).Where(Function(C) Char.IsLetterOrDigit(C)).ToArray())
    End Function

    ''' <summary>The entry under Root at this backslash path, each name compared without case; Nothing when one is missing.</summary>
    Private Function Find(ByVal Root As String, ByVal RelativePath As String) As String
        Dim Current As String = Root
        For Each Name As String In Split(RelativePath, "\").Where(Function(N) N <> "")
            If Directory.Exists(Current) = False Then Return Nothing
            Current = Directory.GetFileSystemEntries(Current).FirstOrDefault(Function(E) String.Equals(Path.GetFileName(E), Name, StringComparison.OrdinalIgnoreCase))
            If Current Is Nothing Then Return Nothing
        Next
        Return Current
    End Function
End Module
