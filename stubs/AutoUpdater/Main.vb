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
                Using client As New WebClient
                    Dim published As Integer
                    Return Integer.TryParse(client.DownloadString(url).Trim, published) AndAlso published > version
                End Using
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
