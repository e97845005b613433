' Stand-in for the central TALVITRA web service, which commands many sites and can't be had here.
' It serves SOAP 1.1 document/literal (namespace http://JalviNix/TALVITRAWebService/) over
' HttpListener, for the methods of FenmeRel's proxy. Its files, in the folder that it is given:
'   commands.txt  the site's open commands, one id?CODE?params a line
'   received.txt  a record of each upload: method, site id, command and data, tab-separated
'   browse/       the central server's folders that Browse serves, named after the path asked for
'                 (C:\a\b is browse/C/a/b)
'   downloads/    the files that a site sends with DownloadFile
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports System.Xml.Linq

Public Class CentralStandIn

    Private Shared ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Shared ReadOnly Ns As XNamespace = "http://JalviNix/TALVITRAWebService/"
    Private Shared ReadOnly Uploads As String() = {"SetSiteSettings", "SetNodeSettings5", "SetNodeSettings6", "SetServiceStatus", _
        "SetNodeStatus2", "SetNodeStatus3", "SetNodeData1", "SetNodeData3", "SetWTRNodeData", "SetSMSRecipients1", _
        "SetDiagnosticData1", "SetDiagnosticData3"}
    Private Shared ReadOnly ByteUploads As String() = {"SetNodeStatus2", "SetNodeData1", "SetDiagnosticData1"}

    Private ReadOnly m_Listener As New HttpListener
    Private ReadOnly m_Folder As String

    ' Usage: Central.exe <service URL, as FenmeRel.exe.config names it> <folder>
    Public Shared Sub Main(ByVal args() As String)
        Dim server As New CentralStandIn(args(0), args(1))
        server.Start()
        Console.WriteLine("Central TALVITRA web service stand-in at " & args(0) & ", files in " & args(1))
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Public Sub New(ByVal Url As String, ByVal Folder As String)
        m_Folder = Folder
        Directory.CreateDirectory(Path.Combine(Folder, "browse"))
        Directory.CreateDirectory(Path.Combine(Folder, "downloads"))
        If Not File.Exists(CommandsFile) Then File.WriteAllText(CommandsFile, "")
        m_Listener.Prefixes.Add(New Uri(Url).GetLeftPart(UriPartial.Authority) & "/")
    End Sub

    Public ReadOnly Property CommandsFile As String
        Get
            Return Path.Combine(m_Folder, "commands.txt")
        End Get
    End Property

    Public ReadOnly Property ReceivedFile As String
        Get
            Return Path.Combine(m_Folder, "received.txt")
        End Get
    End Property

    Public Sub Start()
        m_Listener.Start()
        Dim t As New Thread(AddressOf Serve)
        t.IsBackground = True
        t.Start()
    End Sub

    Public Sub [Stop]()
        m_Listener.Close()
    End Sub

    Private Sub Serve()
        Try
            Do
                Dim context As HttpListenerContext = m_Listener.GetContext()
                Dim status As Integer = 200
                Dim body As XElement
                Try
                    Dim request As XElement = XDocument.Load(context.Request.InputStream).Root.Element(Soap + "Body").Elements().First()
                    body = Answer(request.Name.LocalName, request)
                Catch ex As Exception
                    status = 500
                    body = New XElement(Soap + "Fault", New XElement("faultcode", "soap:Client"), New XElement("faultstring", ex.Message))
                End Try
                Dim envelope As New XElement(Soap + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", Soap), New XElement(Soap + "Body", body))
                Dim bytes As Byte() = Encoding.UTF8.GetBytes(envelope.ToString(SaveOptions.DisableFormatting))
                context.Response.StatusCode = status
                context.Response.ContentType = "text/xml; charset=utf-8"
                context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                context.Response.Close()
            Loop
        Catch ex As HttpListenerException
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Private Function Answer(ByVal Method As String, ByVal Request As XElement) As XElement
        Dim result As Object = 1
        If Array.IndexOf(Uploads, Method) >= 0 Then
            Dim data As String = Arg(Request, "Data")
            If Array.IndexOf(ByteUploads, Method) >= 0 Then data = Encoding.UTF8.GetString(Convert.FromBase64String(data))
            Record(Method, Arg(Request, "SiteID"), Arg(Request, "ServerCmd"), data)
            CloseCommand(Arg(Request, "ServerCmd"))
        Else
            Select Case Method
                Case "GetCommand"
                    result = String.Join(";", OpenCommands())
                Case "UpdateCommand"
                    CloseCommand(Arg(Request, "ServerCmd"))
                Case "Browse"
                    result = Browse(Arg(Request, "FilePath"), Arg(Request, "FileExtension"))
                Case "DownloadFile"
                    DownloadFile(Request.Element(Ns + "Files"), Arg(Request, "SiteID"))
                    Return New XElement(Ns + "DownloadFileResponse")
                Case Else
                    Throw New InvalidOperationException("Method " & Method & " is not served by the central stand-in")
            End Select
        End If
        Return New XElement(Ns + (Method & "Response"), New XElement(Ns + (Method & "Result"), result))
    End Function

    Private Shared Function Arg(ByVal Request As XElement, ByVal Name As String) As String
        Dim e As XElement = Request.Element(Ns + Name)
        Return If(e Is Nothing, "", e.Value)
    End Function

    Private Function OpenCommands() As String()
        Return File.ReadAllLines(CommandsFile).Select(Function(l) l.Trim()).Where(Function(l) l <> "").ToArray()
    End Function

    Private Sub CloseCommand(ByVal Command As String)
        If Command = "" Then Exit Sub
        File.WriteAllLines(CommandsFile, OpenCommands().Where(Function(l) l <> Command.Trim()).ToArray())
    End Sub

    Private Sub Record(ByVal Method As String, ByVal SiteID As String, ByVal Command As String, ByVal Data As String)
        File.AppendAllText(ReceivedFile, String.Join(vbTab, Method, SiteID, Command, Data.Replace(vbCrLf, "\n").Replace(vbLf, "\n")) & vbLf)
    End Sub

    Private Function Browse(ByVal FilePath As String, ByVal Extension As String) As XElement()
        Dim folder As String = Path.Combine(m_Folder, "browse", FilePath.Replace(":", "").Replace("\", "/"))
        If Not Directory.Exists(folder) Then Return New XElement() {}
        Dim pattern As String = If(Extension = "all", "*", "*." & Extension)
        Return New DirectoryInfo(folder).GetFiles(pattern).Select(Function(f) New XElement(Ns + "FileInformation", _
            New XElement(Ns + "Name", f.Name), _
            New XElement(Ns + "Size", f.Length), _
            New XElement(Ns + "CreadedDate", f.CreationTime), _
            New XElement(Ns + "LastModified", f.LastWriteTime), _
            New XElement(Ns + "LastAccess", f.LastAccessTime), _
            New XElement(Ns + "FileType", f.Extension), _
            New XElement(Ns + "FileLocation", FilePath), _
            New XElement(Ns + "FileContent", Convert.ToBase64String(File.ReadAllBytes(f.FullName))))).ToArray()
    End Function

    Private Sub DownloadFile(ByVal Files As XElement, ByVal SiteID As String)
        Dim saved As New List(Of String)
        For Each info As XElement In Files.Elements(Ns + "FileInformation")
            Dim name As String = Arg(info, "Name")
            If name = "" Then Continue For
            File.WriteAllBytes(Path.Combine(m_Folder, "downloads", Path.GetFileName(name)), Convert.FromBase64String(Arg(info, "FileContent")))
            saved.Add(name & " (" & Arg(info, "Size") & " bytes)")
        Next
        Record("DownloadFile", SiteID, "", String.Join(", ", saved))
    End Sub

End Class
