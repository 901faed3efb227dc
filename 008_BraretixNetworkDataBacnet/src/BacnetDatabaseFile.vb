' Represents one file in the server's database and loads, saves and deletes it through
' BacnetObjectServer transactions. Each operation builds a request with the path from
' GetFullFilePath, creates a transaction on the owner server's communication manager and executes
' it.
Imports Braretix.Network.Data.BcpProtocol.v3.Database

Public Class BacnetDatabaseFile
    Inherits DatabaseFile

    Private m_Name As String
    Public Overrides Property Name As String
        Get
            Return Me.m_Name
        End Get
        Set(value As String)
            Me.m_Name = value
        End Set
    End Property

    Public Sub New(owner As IBacnetDatabaseFileContainer, path As String)
        MyBase.New(owner)
        ' Only the file-name part of the path is kept, so cfg\a.db leaves Name as a.db.
        Me.m_Name = System.IO.Path.GetFileName(path)
    End Sub


    Protected Overrides Function InternalLoadFile() As Byte()
        Dim req = New ReadFileRequest()
        req.FileName = GetFullFilePath()

        Dim fileResponse As ReadFileSuccessResponse
        Dim trans = CType(MyBase.ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(req)
        trans.Execute()
        ' The response object must be a ReadFileSuccessResponse, or this cast throws.
        fileResponse = CType(trans.ResponseObject, ReadFileSuccessResponse)
        Return fileResponse.Data
    End Function

    Protected Overrides Sub InternalSaveFile(data As Byte())
        Dim req = New WriteFileRequest()
        req.FileName = GetFullFilePath()
        req.Data = data

        Dim trans = CType(MyBase.ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(req)
        trans.Execute()
    End Sub

    Public Overrides Sub Delete()
        ' The base Delete runs before the delete request is sent to the server.
        MyBase.Delete()
        Dim req = New DeleteFileAndFolderRequest()
        req.FileName = GetFullFilePath()

        Dim trans = CType(MyBase.ObjectServer, BacnetObjectServer).CommunicationManager.CreateTransaction(req)
        trans.Execute()
    End Sub

    Private Function GetFullFilePath() As String
        Dim filePath As String = Me.m_Name

        If TypeOf (MyBase.Owner) Is IBacnetDatabaseFileContainer Then
            ' The owner's Directory is joined to the name with a backslash, so Directory Data and
            ' Name a.db give Data\a.db. An owner that is not a container leaves the bare name.
            filePath = CType(MyBase.Owner, IBacnetDatabaseFileContainer).Directory + "\" + filePath
        End If
        Return filePath
    End Function
End Class
