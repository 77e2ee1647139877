' Stand-in for the update and template download server (http://updates.example/update/ and the
' template download link), which can't be had here. It listens on 127.0.0.1 and serves one folder:
' dependencies.xml and content.xml are computed from the folder's files at each request, and any
' other plain name is the folder's file of that name.
Imports System.Net

''' <summary>The program's DependencyInfo (SurveySaveDB.vb), so that XmlSerializer writes the same elements.</summary>
Public Class DependencyInfo
    Public Property FileName As String
    Public Property AliasName As String
    Public Property Version As String
End Class

Public Module UpdateServerStub

    Private Const DependenciesName As String = "dependencies.xml"
    Private Const ContentName As String = "content.xml"

    Sub Main(ByVal args As String())
        If args.Length <> 2 Then
            Console.Error.WriteLine("Usage: UpdateServer.exe <port> <folder>")
            Environment.Exit(1)
        End If
        Dim folder = IO.Path.GetFullPath(args(1))
        Start(CInt(args(0)), folder)
        Console.WriteLine("Update server stand-in on http://127.0.0.1:" & args(0) & "/ serving " & folder)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>Starts answering on the port in the background and returns the listener.</summary>
    Public Function Start(ByVal port As Integer, ByVal folder As String) As HttpListener
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Dim worker As New Threading.Thread(Sub() Serve(listener, folder)) With {.IsBackground = True}
        worker.Start()
        Return listener
    End Function

    Private Sub Serve(ByVal listener As HttpListener, ByVal folder As String)
        While listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = listener.GetContext()
            Catch ex As HttpListenerException
                Return
            End Try
            Try
                Dim name = Uri.UnescapeDataString(context.Request.Url.AbsolutePath.Substring(1))
                Dim body As Byte() = Nothing
                If context.Request.HttpMethod = "GET" Then
                    context.Response.ContentType = "text/xml; charset=utf-8"
                    If name = DependenciesName Then
                        body = Dependencies(folder)
                    ElseIf name = ContentName Then
                        body = Text.Encoding.UTF8.GetBytes(Content(folder))
                    ElseIf IO.File.Exists(IO.Path.Combine(folder, IO.Path.GetFileName(name))) Then
                        context.Response.ContentType = "application/octet-stream"
                        body = IO.File.ReadAllBytes(IO.Path.Combine(folder, IO.Path.GetFileName(name)))
                    End If
                End If
                If body Is Nothing Then
                    context.Response.StatusCode = 404
                    context.Response.ContentType = "text/plain"
                    body = Text.Encoding.UTF8.GetBytes("Not found")
                End If
                context.Response.OutputStream.Write(body, 0, body.Length)
                context.Response.Close()
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
                context.Response.Abort()
            End Try
        End While
    End Sub

    ''' <summary>The folder's files, without the two computed names, in name order.</summary>
    Private Function Served(ByVal folder As String) As IEnumerable(Of String)
        Return From path In IO.Directory.GetFiles(folder) Let name = IO.Path.GetFileName(path)
               Where name <> DependenciesName AndAlso name <> ContentName Order By name Select path
    End Function

    ''' <summary>List(Of DependencyInfo) as the program deserializes it: each file under its own name.</summary>
    Private Function Dependencies(ByVal folder As String) As Byte()
        Dim list = (From path In Served(folder) Let name = IO.Path.GetFileName(path)
                    Select New DependencyInfo With {.FileName = name, .AliasName = name,
                                                    .Version = Diagnostics.FileVersionInfo.GetVersionInfo(path).FileVersion}).ToList
        Using stream As New IO.MemoryStream, writer As New IO.StreamWriter(stream, New Text.UTF8Encoding(False))
            Dim serializer As New Xml.Serialization.XmlSerializer(GetType(List(Of DependencyInfo)))
            serializer.Serialize(writer, list)
            writer.Flush()
            Return stream.ToArray
        End Using
    End Function

    ''' <summary>The template list: a &lt;file&gt; element for each .qq file.</summary>
    Private Function Content(ByVal folder As String) As String
        Return New XElement("content", From path In Served(folder) Where IO.Path.GetExtension(path).ToLowerInvariant = ".qq"
                                       Select New XElement("file", IO.Path.GetFileName(path))).ToString
    End Function

End Module
