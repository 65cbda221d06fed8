' Stand-in for one member of the Visual Basic runtime, compiled into the library.
' Under Mono, My.Computer.FileSystem.DeleteFile(file, UIOption, RecycleOption) treats the file as a
' folder and throws DirectoryNotFoundException. Here My.Computer.FileSystem hands out a proxy whose
' DeleteFile removes the file; every other member it offers goes to the runtime's FileSystemProxy.

Namespace My

    Partial Friend Class MyComputer
        Public Shadows ReadOnly Property FileSystem As FileSystemStub
            Get
                Return New FileSystemStub(MyBase.FileSystem)
            End Get
        End Property
    End Class

    Friend Class FileSystemStub
        Private ReadOnly runtime As Microsoft.VisualBasic.MyServices.FileSystemProxy

        Public Sub New(runtime As Microsoft.VisualBasic.MyServices.FileSystemProxy)
            Me.runtime = runtime
        End Sub

        ''' <summary>
        ''' Removes the file. No dialog is shown, and with no recycle bin here the file is deleted.
        ''' </summary>
        Public Sub DeleteFile(file As String, showUI As FileIO.UIOption, recycle As FileIO.RecycleOption)
            System.IO.File.Delete(file)
        End Sub

        Public Function FileExists(file As String) As Boolean
            Return runtime.FileExists(file)
        End Function

        Public Sub WriteAllText(file As String, text As String, append As Boolean)
            runtime.WriteAllText(file, text, append)
        End Sub

        Public Function GetFiles(directory As String, searchType As FileIO.SearchOption, ParamArray wildcards As String()) As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
            Return runtime.GetFiles(directory, searchType, wildcards)
        End Function

        Public Function ReadAllBytes(file As String) As Byte()
            Return runtime.ReadAllBytes(file)
        End Function
    End Class

End Namespace
