' Shared by the stand-ins for the host's building-file (TBD) and results-file (TSD) libraries, each compiling its own copy: the line reading of their plain text formats.
Imports System.IO

Namespace TextFormat

    ''' <summary>
    ''' What both text formats share: blank lines and lines starting with # are skipped; every
    ''' other line is a keyword, then fields separated by |.
    ''' </summary>
    Friend Module TextLines

        ''' <summary>
        ''' The lines of the file, or Nothing when it cannot be read.
        ''' </summary>
        Friend Function ReadLines(ByVal path As String) As String()
            Try
                Return File.ReadAllLines(path)
            Catch ex As IOException
                Return Nothing
            Catch ex As UnauthorizedAccessException
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Hands each line's index, keyword and the rest of the line to handle. A FormatException
        ''' from handle becomes an InvalidDataException naming the file and the line.
        ''' </summary>
        Friend Sub ForEachLine(ByVal lines() As String, ByVal path As String, ByVal handle As Action(Of Integer, String, String))
            For n As Integer = 0 To lines.Length - 1
                Dim line As String = lines(n).Trim()
                If line = "" OrElse line.StartsWith("#") Then Continue For
                Dim keyword As String = line
                Dim rest As String = ""
                Dim sp As Integer = line.IndexOfAny(New Char() {" "c, ControlChars.Tab})
                If sp > 0 Then
                    keyword = line.Substring(0, sp)
                    rest = line.Substring(sp + 1).Trim()
                End If
                Try
                    handle(n, keyword, rest)
                Catch ex As FormatException
                    Throw New InvalidDataException(path & " line " & (n + 1).ToString & ": " & ex.Message, ex)
                End Try
            Next
        End Sub

        ''' <summary>
        ''' The fields of the rest of a line, trimmed.
        ''' </summary>
        Friend Function Fields(ByVal rest As String) As String()
            Return rest.Split("|"c).Select(Function(x) x.Trim()).ToArray()
        End Function

        Friend Sub Need(ByVal f() As String, ByVal least As Integer, ByVal most As Integer)
            If f.Length < least OrElse f.Length > most Then
                Throw New FormatException("expected " & If(least = most, least.ToString, least.ToString & " to " & most.ToString) & " fields separated by |, found " & f.Length.ToString)
            End If
        End Sub

        ''' <summary>
        ''' A zone's id must not be empty nor used by a zone above.
        ''' </summary>
        Friend Sub CheckZoneId(ByVal id As String, ByVal usedAbove As Boolean)
            If id = "" Then Throw New FormatException("the zone has no id")
            If usedAbove Then Throw New FormatException("zone id " & id & " is used twice")
        End Sub

    End Module

End Namespace
