' Stands in for the SAPI text-to-speech COM object SAPI.SpVoice, created late-bound by
' CreateObject("SAPI.SpVoice") in frmOptions.vb. Mono's CreateObject finds a loaded class by its
' ProgId. Speak hands the text on to Debian's espeak-ng.
Imports System.Runtime.InteropServices

Namespace Global.SAPI

    <ComVisible(True), ProgId("SAPI.SpVoice")>
    Public Class SpVoice

        ''' <summary>
        ''' Speaks Text through espeak-ng, which reads it from standard input. Flags bit 1
        ''' (asynchronous) returns at once; otherwise this waits until the speech ends.
        ''' </summary>
        Public Sub Speak(ByVal Text As String, Optional ByVal Flags As Integer = 0)
            Dim psi As New ProcessStartInfo("espeak-ng", "--stdin")
            psi.UseShellExecute = False
            psi.RedirectStandardInput = True
            Dim p As Process = Process.Start(psi)
            p.StandardInput.Write(Text)
            p.StandardInput.Close()
            If (Flags And 1) = 0 Then p.WaitForExit()
        End Sub

    End Class

End Namespace
