' Stand-in for the maker's control library (EDSL.Controls): file checks on this machine's files and the release of COM wrappers.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace EDSL.Controls

    Public Class FileAccess

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Releases a COM object's wrapper at once. Objects that are not COM objects (and Nothing)
        ''' are left to the garbage collector.
        ''' </summary>
        Public Shared Sub ClearCOMObject(ByVal obj As Object)
            If obj Is Nothing Then Return
            If Marshal.IsComObject(obj) Then
                Marshal.FinalReleaseComObject(obj)
            End If
        End Sub

        ''' <summary>
        ''' True when the file exists and can be opened for reading and writing.
        ''' </summary>
        Public Shared Function TryOpenFile(ByVal path As String) As Boolean
            Return TryOpen(path, System.IO.FileAccess.ReadWrite, FileShare.ReadWrite)
        End Function

        ''' <summary>
        ''' True when the file exists and can be opened for reading.
        ''' </summary>
        Public Shared Function TryOpenFileReadOnly(ByVal path As String) As Boolean
            Return TryOpen(path, System.IO.FileAccess.Read, FileShare.ReadWrite)
        End Function

        ''' <summary>
        ''' True when the file exists but cannot be had for exclusive use, because something else
        ''' holds it open. A missing file is not open.
        ''' </summary>
        Public Shared Function IsFileOpen(ByVal path As String) As Boolean
            If String.IsNullOrEmpty(path) OrElse Not File.Exists(path) Then Return False
            Try
                Using fs As New FileStream(path, FileMode.Open, System.IO.FileAccess.Read, FileShare.None)
                End Using
                Return False
            Catch ex As IOException
                Return True
            Catch ex As UnauthorizedAccessException
                Return True
            End Try
        End Function

        Private Shared Function TryOpen(ByVal path As String, ByVal access As System.IO.FileAccess, ByVal share As FileShare) As Boolean
            If String.IsNullOrEmpty(path) Then Return False
            Try
                Using fs As New FileStream(path, FileMode.Open, access, share)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
