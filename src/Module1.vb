' Command-line update checker. It reads a product code and version from the first argument and
' asks the update web service whether a newer release exists. It then tells the user the outcome
' and offers to open the returned link in the default handler before exiting.
Option Strict On
Option Explicit On 

Imports System
Imports System.Windows.Forms

Module Module1
Public XMLCode As String
Public ProductVersion As String
<STAThread()> _
Sub Main()

    ' Any exception lands in the Catch and ends the program with no message shown. This covers a
    ' malformed argument, a non-numeric code, a network or SOAP failure, or too few response
    ' fields.
    Try

        If Environment.GetCommandLineArgs.Length > 1 Then

            Dim CommandLineContents As String
            Dim CommandLineAry() As String
            CommandLineContents = Environment.GetCommandLineArgs(1)
            ' The argument must carry the code and version joined by a pipe, e.g. 42|1.2.0 yields
            ' code 42 and version 1.2.0. Without a pipe, index 1 is out of range and the Catch
            ' exits.
            CommandLineAry = CommandLineContents.Split("|"c)
            XMLCode = CommandLineAry(0)
            ProductVersion = CommandLineAry(1)
                Dim strResult As String
                Dim strResponseAry() As String
                Dim DR As DialogResult
                Dim sUrl As String
                Dim wsUpdate As wsUS.UpdateService

                Cursor.Current = Cursors.WaitCursor
                wsUpdate = New wsUS.UpdateService
                ' CInt throws on a non-numeric code, so the service is only contacted once both
                ' parts parsed.
                strResult = wsUpdate.GetUpdateByInstallerVer(CInt(XMLCode), ProductVersion, "YOUR_SERVICE_PASSWORD")
                wsUpdate.Dispose()
                Cursor.Current = Cursors.Default
                'Make sure we didn't get an empty response
                If Not strResult Is Nothing AndAlso Not strResult = String.Empty AndAlso Not strResult = "empty" Then
                    strResponseAry = strResult.Split("|"c)

                    DR = MessageBox.Show( _
                    "An update is available.  Would you like to learn more?", _
                    "Update Available", MessageBoxButtons.YesNo, _
                    MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

                    If DR = DialogResult.Yes Then
                        ' The link is the fifth pipe-separated field of the reply, so a reply with
                        ' fewer than five fields throws here.
                        sUrl = strResponseAry(4)
                        If Not sUrl = String.Empty Then
                            If Not sUrl Is Nothing Then
                                Dim uriResult As Uri = Nothing
                                ' Only absolute http or https addresses are launched; anything
                                ' else is skipped silently before the program exits.
                                If Uri.TryCreate(sUrl, UriKind.Absolute, uriResult) AndAlso _
                                   (uriResult.Scheme = Uri.UriSchemeHttp OrElse uriResult.Scheme = Uri.UriSchemeHttps) Then
                                    System.Diagnostics.Process.Start(sUrl)
                                End If
                            End If
                        End If
                    End If
                Else
                    MessageBox.Show("Your software is up-to-date.", "No Updates Available", _
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                Application.Exit()
            Else
                Application.Exit()
            End If

        Catch ex As System.Exception
            Application.Exit()
        End Try

End Sub
End Module
