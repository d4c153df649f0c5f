' Stand-in for the AutoUpdater program that Cards! starts to update itself: not the real updater.
' It reads the version number published at the update URL, says so, installs nothing and exits.
Imports System.Windows.Forms

Namespace AutoUpdater

    Module Updater

        Sub Main(args As String())
            Dim url = If(args.Length > 0, args(0), "")
            Try
                MessageBox.Show("Version " & Global.AutoUpdater.Main.PublishedVersion(url) & " of Cards! is published at " & url & "." &
                                vbCrLf & "This stand-in updater installs nothing.", "AutoUpdater")
            Catch ex As Exception
                MessageBox.Show("The version at " & url & " could not be read: " & ex.Message, "AutoUpdater")
            End Try
        End Sub

    End Module

End Namespace
