' Stands in for the SAPI text-to-speech COM object SAPI.SpVoice, created late-bound by
' CreateObject("SAPI.SpVoice") in frmOptions.vb. Mono's CreateObject finds a loaded class by its
' ProgId. The program calls no member of the voice, so it has none.
Imports System.Runtime.InteropServices

Namespace Global.SAPI

    <ComVisible(True), ProgId("SAPI.SpVoice")>
    Public Class SpVoice
    End Class

End Namespace
