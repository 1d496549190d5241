' Stand-in for the Sentinel HASP runtime and its keys, which need a Windows DLL and a USB key.
' The attached keys are read from the XML file that the environment variable HASP_KEYS names:
' <keys><hasp id="..." type="..." memory="hex bytes"><feature id="..."/></hasp></keys>.
' The vendor code is passed through and not checked; this unlocks nothing.

Public Enum HaspStatus
    StatusOk
    KeysFileUnreadable
    InvalidScope
    InvalidFormat
    KeyNotFound
    NotLoggedIn
    BeyondMemoryEnd
End Enum

Public Enum HaspFileId
    ReadWrite
End Enum

Public Class HaspFeature
    Public Shared ReadOnly Property [Default] As New HaspFeature()
End Class

Public Class Hasp
    ' The read-write memory of the key this session is open on; Nothing while closed.
    Friend memory() As Byte

    Public Sub New(feature As HaspFeature)
    End Sub

    ' Lists the keys that the scope names, in the layout that the format asks for.
    Public Shared Function GetInfo(scope As String, format As String, vendorCode As String, ByRef info As String) As HaspStatus
        Dim keys As List(Of XmlElement) = Nothing
        Dim status = FindKeys(scope, keys)
        If status <> HaspStatus.StatusOk Then Return status

        Dim wanted As New XmlDocument()
        Dim reply As New XmlDocument()
        Try
            wanted.LoadXml(format)
            reply.AppendChild(reply.CreateElement(wanted.SelectSingleNode("/haspformat/@root").Value))
        Catch ex As Exception
            Return HaspStatus.InvalidFormat
        End Try
        Dim keyAttributes = wanted.SelectNodes("/haspformat/hasp/attribute/@name")
        Dim featureAttributes = wanted.SelectNodes("/haspformat/hasp/feature/attribute/@name")
        Dim listsFeatures = wanted.SelectSingleNode("/haspformat/hasp/feature") IsNot Nothing
        For Each key In keys
            Dim hasp = Copy(reply, key, keyAttributes)
            reply.DocumentElement.AppendChild(hasp)
            If Not listsFeatures Then Continue For
            For Each feature As XmlElement In key.SelectNodes("feature")
                hasp.AppendChild(Copy(reply, feature, featureAttributes))
            Next
        Next
        info = reply.OuterXml
        Return HaspStatus.StatusOk
    End Function

    Public Function Login(vendorCode As String, scope As String) As HaspStatus
        Dim keys As List(Of XmlElement) = Nothing
        Dim status = FindKeys(scope, keys)
        If status <> HaspStatus.StatusOk Then Return status
        Dim hex = keys(0).GetAttribute("memory").Replace(" ", "")
        memory = New Byte(hex.Length \ 2 - 1) {}
        For i = 0 To memory.Length - 1
            memory(i) = Convert.ToByte(hex.Substring(i * 2, 2), 16)
        Next
        Return HaspStatus.StatusOk
    End Function

    Public Function GetFile(fileId As HaspFileId) As HaspFile
        Return New HaspFile(Me)
    End Function

    Public Sub Logout()
        memory = Nothing
    End Sub

    ' Reads the keys file and picks the keys that the scope names: every key for a
    ' license_manager element, the one with that id for a hasp element.
    Private Shared Function FindKeys(scope As String, ByRef keys As List(Of XmlElement)) As HaspStatus
        Dim file As New XmlDocument()
        Dim wanted As New XmlDocument()
        Try
            file.Load(Environment.GetEnvironmentVariable("HASP_KEYS"))
        Catch ex As Exception
            Return HaspStatus.KeysFileUnreadable
        End Try
        Try
            wanted.LoadXml(scope)
        Catch ex As XmlException
            Return HaspStatus.InvalidScope
        End Try
        Dim id = TryCast(wanted.SelectSingleNode("/haspscope/hasp/@id"), XmlAttribute)
        If id Is Nothing AndAlso wanted.SelectSingleNode("/haspscope/license_manager") Is Nothing Then Return HaspStatus.InvalidScope
        keys = New List(Of XmlElement)
        For Each key As XmlElement In file.SelectNodes("/keys/hasp")
            If id Is Nothing OrElse key.GetAttribute("id") = id.Value Then keys.Add(key)
        Next
        Return If(keys.Count = 0, HaspStatus.KeyNotFound, HaspStatus.StatusOk)
    End Function

    ' An element named as the source, holding those of its attributes that the format names.
    Private Shared Function Copy(reply As XmlDocument, source As XmlElement, names As XmlNodeList) As XmlElement
        Dim element = reply.CreateElement(source.Name)
        For Each name As XmlNode In names
            If source.HasAttribute(name.Value) Then element.SetAttribute(name.Value, source.GetAttribute(name.Value))
        Next
        Return element
    End Function
End Class

Public Class HaspFile
    Private ReadOnly session As Hasp

    Friend Sub New(session As Hasp)
        Me.session = session
    End Sub

    Public Property FilePos As Integer

    ' Copies count bytes of the key's memory, from FilePos on, into buffer at offset.
    Public Function Read(buffer() As Byte, offset As Integer, count As Integer) As HaspStatus
        If session.memory Is Nothing Then Return HaspStatus.NotLoggedIn
        If FilePos + count > session.memory.Length Then Return HaspStatus.BeyondMemoryEnd
        Array.Copy(session.memory, FilePos, buffer, offset, count)
        Return HaspStatus.StatusOk
    End Function
End Class
