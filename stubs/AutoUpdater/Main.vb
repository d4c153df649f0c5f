' Stand-in for the AutoUpdater library: not the real updater. It only reads the version number
' published at the update URL and compares it with the running version.
Imports System.Net

Namespace AutoUpdater

    Public Class Main

        ''' <summary>
        ''' True only when the number published at url is higher than version; an unreachable url
        ''' or text that is not a number gives False.
        ''' </summary>
        Public Shared Function CheckUpdate(url As String, version As Integer) As Boolean
            Try
                Dim published As Integer
                Return Integer.TryParse(PublishedVersion(url), published) AndAlso published > version
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>The text published at url, trimmed.</summary>
        Friend Shared Function PublishedVersion(url As String) As String
            Using client As New WebClient
                Return client.DownloadString(url).Trim
            End Using
        End Function

    End Class

End Namespace
