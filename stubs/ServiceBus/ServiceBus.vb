' Stand-in for the Azure Service Bus client (Microsoft.ServiceBus / Microsoft.ServiceBus.Messaging), with only the
' members that 033_UCServer's OnlineServices calls. A namespace (the Endpoint's sb:// host) is a folder under the
' temporary folder, a queue is a folder in it and a message is a file, so the queues carry messages between the
' programs on this machine.
Imports System.IO
Imports System.Runtime.Serialization

Namespace Microsoft.ServiceBus

  Public Class NamespaceManager
    Friend Root As String

    Public Shared Function CreateFromConnectionString(sConnection As String) As NamespaceManager
      Return New NamespaceManager With {.Root = Messaging.QueueClient.NamespaceFolder(sConnection)}
    End Function

    Public Function QueueExists(sPath As String) As Boolean
      Return Directory.Exists(Path.Combine(Root, sPath))
    End Function

    Public Function CreateQueue(oDescription As Messaging.QueueDescription) As Messaging.QueueDescription
      Directory.CreateDirectory(Path.Combine(Root, oDescription.Path))
      Return oDescription
    End Function

    Public Sub DeleteQueue(sPath As String)
      If QueueExists(sPath) Then Directory.Delete(Path.Combine(Root, sPath), True)
    End Sub
  End Class

End Namespace

Namespace Microsoft.ServiceBus.Messaging

  Public Class QueueDescription
    Public Sub New(sPath As String)
      Path = sPath
    End Sub
    Public ReadOnly Property Path As String
    Public Property MaxSizeInMegabytes As Long
    Public Property DefaultMessageTimeToLive As TimeSpan
  End Class

  ''' <summary>One message: its body as written by the serializer, and the session the sender answers on.</summary>
  Public Class BrokeredMessage
    Friend Body As Byte()
    Friend File As String
    Public Property ReplyToSessionId As String = ""

    Public Sub New(oBody As Object, oSerializer As XmlObjectSerializer)
      Using ms As New MemoryStream
        oSerializer.WriteObject(ms, oBody)
        Body = ms.ToArray
      End Using
    End Sub

    Friend Sub New()
    End Sub

    Public Function GetBody(Of T)(oSerializer As XmlObjectSerializer) As T
      Using ms As New MemoryStream(Body)
        Return CType(oSerializer.ReadObject(ms), T)
      End Using
    End Function

    ''' <summary>The message was read: it leaves the queue.</summary>
    Public Sub Complete()
      If File IsNot Nothing AndAlso IO.File.Exists(File) Then IO.File.Delete(File)
    End Sub

    ''' <summary>The message could not be handled: it goes back to the queue.</summary>
    Public Sub Abandon()
      If File IsNot Nothing AndAlso IO.File.Exists(File) Then IO.File.Move(File, File.Substring(0, File.Length - 6))
    End Sub
  End Class

  Public Class QueueClient
    Private m_Folder As String
    Private m_Timer As Threading.Timer
    Private m_Handler As Action(Of BrokeredMessage)
    Public ReadOnly Property Path As String

    ''' <summary>The folder of the namespace that an "Endpoint=sb://host/;..." connection string names.</summary>
    Friend Shared Function NamespaceFolder(sConnection As String) As String
      Dim sHost As String = sConnection
      If sHost.Contains("sb://") Then sHost = sHost.Substring(sHost.IndexOf("sb://") + 5)
      sHost = sHost.Split("/"c, ";"c)(0)
      Return IO.Path.Combine(IO.Path.GetTempPath(), "servicebus", sHost)
    End Function

    Public Shared Function CreateFromConnectionString(sConnection As String, sPath As String) As QueueClient
      Dim q As New QueueClient(sPath)
      q.m_Folder = IO.Path.Combine(NamespaceFolder(sConnection), sPath)
      Directory.CreateDirectory(q.m_Folder)
      Return q
    End Function

    Private Sub New(sPath As String)
      Path = sPath
    End Sub

    ''' <summary>Writes the message as one file: a line with ReplyToSessionId, then the body.</summary>
    Public Function SendAsync(oMessage As BrokeredMessage) As Threading.Tasks.Task
      Return Threading.Tasks.Task.Run(
        Sub()
          Dim sName As String = IO.Path.Combine(m_Folder, DateTime.UtcNow.Ticks.ToString("D20") & "-" & Guid.NewGuid.ToString("N"))
          Using w As New BinaryWriter(IO.File.Create(sName & ".tmp"))
            w.Write(oMessage.ReplyToSessionId)
            w.Write(oMessage.Body.Length)
            w.Write(oMessage.Body)
          End Using
          IO.File.Move(sName & ".tmp", sName & ".msg")
        End Sub)
    End Function

    ''' <summary>Hands each message that arrives in the queue to the handler, oldest first.</summary>
    Public Sub OnMessage(oHandler As Action(Of BrokeredMessage))
      m_Handler = oHandler
      m_Timer = New Threading.Timer(AddressOf Receive, Nothing, 0, 200)
    End Sub

    Private Sub Receive(state As Object)
      If m_Handler Is Nothing OrElse Not Directory.Exists(m_Folder) Then Exit Sub
      Dim aFiles As String() = Directory.GetFiles(m_Folder, "*.msg")
      Array.Sort(aFiles)
      For Each sFile As String In aFiles
        Dim m As New BrokeredMessage
        Try
          IO.File.Move(sFile, sFile & ".taken")
        Catch ex As IOException
          Continue For
        End Try
        Using r As New BinaryReader(IO.File.OpenRead(sFile & ".taken"))
          m.ReplyToSessionId = r.ReadString
          m.Body = r.ReadBytes(r.ReadInt32)
        End Using
        m.File = sFile & ".taken"
        m_Handler(m)
      Next
    End Sub

    Public Sub Close()
      m_Handler = Nothing
      If m_Timer IsNot Nothing Then m_Timer.Dispose()
    End Sub
  End Class

End Namespace
