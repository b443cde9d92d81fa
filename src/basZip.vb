Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Checksum
Imports System.IO
Imports ICSharpCode.SharpZipLib.Core

Module basZip

    Public Sub ZipFiles(ByVal FilesToZip As Collection, ByVal strZippedFile As String)
        Dim FilesToZipItem As clsFilesToZip
        Dim strZipEntryName As String
        Dim crcCalculator As New Crc32
        Dim fsInFile As FileStream = Nothing
        Dim bytBuffer() As Byte
        Dim entry As ZipEntry
        Dim s As New ZipOutputStream(File.Create(strZippedFile)) 'Write to zip file

        ' Level range is 0 (store) to 9 (best).
        s.SetLevel(6)

        Try
        'Loop through files to zip
        For Each FilesToZipItem In FilesToZip

            'Read the file
            fsInFile = System.IO.File.OpenRead(FilesToZipItem.FileName)
            ' Upper bound is Length - 1, so the buffer holds exactly Length bytes, e.g. 1000 bytes
            ' for indices 0 to 999; an empty file gives a zero-length buffer.
            ReDim bytBuffer(fsInFile.Length - 1)
            fsInFile.Read(bytBuffer, 0, bytBuffer.Length)

            'The file name, not the whole path
            strZipEntryName = System.IO.Path.GetFileName(FilesToZipItem.FileName)

            ' Only the file name is stored, so folder structure is not kept.
            entry = New ZipEntry(strZipEntryName)

            'Set the file time and file size
            entry.DateTime = FilesToZipItem.FileDateTime
            entry.Size = fsInFile.Length

            'Close the stream
            fsInFile.Close()

            'Update the Cyclic Redundancy Check
            crcCalculator.Reset()
            ' Reset first so each checksum covers only this file's bytes.
            crcCalculator.Update(bytBuffer)
            'set the crc value
            entry.Crc = crcCalculator.Value
            'Write the info to the file
            s.PutNextEntry(entry)
            'Write the binary data
            s.Write(bytBuffer, 0, bytBuffer.Length)
        Next

        ' Finish writes the zip central directory; Close also closes the underlying file.
        s.Finish()
        Finally
            If fsInFile IsNot Nothing Then fsInFile.Close()
            s.Close()
        End Try

    End Sub

    Public Sub UnzipFile(ByVal ZipFileName As String, ByVal UseZipDirectory As Boolean, Optional ByVal ZipPath As String = Nothing)
        Dim s As ZipInputStream = New ZipInputStream(File.OpenRead(ZipFileName))
        Dim strDir As String
        Dim strFileName As String
        Dim fsOutFile As FileStream
        Dim size As Integer
        ' The VB upper bound makes this 2049 bytes.
        Dim buffer As Byte() = New Byte(2048) {}
        Dim e As ZipEntry
        ' With no ZipPath (Nothing or empty), the folder is worked out again for every entry.
        Dim blnEntryFolder As Boolean = (ZipPath = Nothing)

        Try
            'Get the first entry in the zip file
            e = s.GetNextEntry

            'Loop through all entries in the zip file
            Do While Not e Is Nothing

                strDir = System.IO.Path.GetDirectoryName(e.Name)
                strFileName = System.IO.Path.GetFileName(e.Name)

                ' When UseZipDirectory is set, each entry is written to its own folder, which must lie
                ' inside the current directory; a file at the archive's root stays in that directory.
                If blnEntryFolder Then
                    If Not IsInsideCurrentDirectory(strDir) Then
                        Throw New InvalidDataException("Zip entry '" & e.Name & "' points outside the extraction folder.")
                    End If

                    If UseZipDirectory = True Then
                        'Make directory
                        If strDir <> String.Empty Then System.IO.Directory.CreateDirectory(strDir)
                        ZipPath = strDir
                    Else
                        ZipPath = String.Empty
                    End If
                End If

                'If the Entry is a file (not a directory) then write the contents to disk
                If strFileName <> String.Empty Then
                    'Open the output file
                    fsOutFile = File.Create(System.IO.Path.Combine(ZipPath, strFileName))
                    Try

                    'Write the contents
                    size = 2048

                    Do
                        ' Read returns 0 at the end of the current entry, not the end of the
                        ' archive.
                        size = s.Read(buffer, 0, buffer.Length)
                        If size > 0 Then
                            fsOutFile.Write(buffer, 0, size)
                        Else
                            Exit Do
                        End If
                    Loop
                    Finally
                        fsOutFile.Close()
                    End Try
                End If

                'Get the next entry on in the zip file
                e = s.GetNextEntry
            Loop

            s.Close()

        Catch ex As Exception
            Throw
        Finally
            s.Close()
        End Try
    End Sub

    Private Function IsInsideCurrentDirectory(ByVal strDir As String) As Boolean
        Dim strBase As String = System.IO.Path.GetFullPath(System.IO.Directory.GetCurrentDirectory())
        Dim strFull As String = System.IO.Path.GetFullPath(System.IO.Path.Combine(strBase, strDir))

        ' The trailing separator stops a sibling like C:\app2 from matching base C:\app by plain
        ' prefix.
        If Not strBase.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
            strBase &= System.IO.Path.DirectorySeparatorChar
        End If
        If Not strFull.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
            strFull &= System.IO.Path.DirectorySeparatorChar
        End If

        Return strFull.StartsWith(strBase, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Sub UnzipFile(ByVal ZipFileName As String, ByVal ZipPath As String)
        If System.IO.Directory.Exists(ZipPath) = False Then
            System.IO.Directory.CreateDirectory(ZipPath)
        End If
        UnzipFile(ZipFileName, False, ZipPath)
    End Sub

End Module
