Imports System
Imports System.IO
Imports ICSharpCode.SharpZipLib.Checksum
Imports ICSharpCode.SharpZipLib.Zip


Public Class ZIPFileCreator

	Private _showProgressBar As Boolean = True

	Public Event CompressionStart(ByVal filename As String, ByVal totalSize As Long)
	Public Event CompressionProgress(ByVal currentSourceFile As String, ByVal size As Long, ByVal totalSize As Long)

	Public Event CompressionCompleted(ByVal filename As String)

	Function CreateZipFile(ByVal SourceFile As String, ByVal ZipFileName As String) As Boolean
		Try
			' A source already ending in ".zip" (any case) counts as success and no archive is
			' written.
			If SourceFile.ToLower.EndsWith(".zip") Then Return True

			Return CreateZipFile(New String() {SourceFile}, ZipFileName)
		Catch ex As Exception
			' ErrorMessage logs and then ends the process with exit code 255, so this function
			' never returns after an exception.
			Errors.ErrorMessage(ex)
		End Try
	End Function

	Function CreateZipFile(ByVal SourceFiles As String(), ByVal ZipFileName As String) As Boolean
		Dim strmOut As FileStream = Nothing
		Dim strmFile As Stream = Nothing
		Try
			strmOut = File.Create(ZipFileName)

			Dim zipOut As New ZipOutputStream(strmOut)
			' Closing zipOut leaves strmOut open, which is why strmOut is closed separately on
			' every path.
			zipOut.IsStreamOwner = False

			'Compute total size of source files
			Dim TotalSize As Long = 0
			For Each SourceFile As String In SourceFiles
				Dim FI As New FileInfo(SourceFile)
				' A missing source file throws here, before any entry is written; the handler
				' below deletes the new archive.
				TotalSize += FI.Length
			Next
			RaiseEvent CompressionStart(ZipFileName, TotalSize)

			Dim crc As New Crc32()
			zipOut.SetLevel(7)
			Dim TotalProcessed As Long = 0
			For Each SourceFile As String In SourceFiles
				'A new Entry for each file
				Dim entry As New ZipEntry(Path.GetFileName(SourceFile))
				zipOut.PutNextEntry(entry)
				strmFile = File.OpenRead(SourceFile)
				Dim Count As Integer = 0

				' Read up to 200000 bytes at a time
				Dim buffer As Byte() = New Byte(200000 - 1) {}
				crc.Reset()
				' TotalProcessed spans all files, so two 300000-byte files report 200000, 300000,
				' 500000, then 600000 of 600000.
				While strmFile.Position < strmFile.Length
					Count = strmFile.Read(buffer, 0, buffer.Length)

					' Write the buffer
					zipOut.Write(buffer, 0, Count)
					crc.Update(New ArraySegment(Of Byte)(buffer, 0, Count))

					TotalProcessed += Count
					RaiseEvent CompressionProgress(SourceFile, TotalProcessed, TotalSize)

					' Cancellation is checked after each buffer, so at most one more 200000-byte
					' block is written once requested.
					If Common.cancelRequested Then
						Exit While
					End If
				End While

				'End of current file
				RaiseEvent CompressionCompleted(ZipFileName)

				If Common.cancelRequested Then
					strmFile.Close()
					Exit For
				End If

				'Finish File
				entry.Crc = crc.Value
				entry.DateTime = File.GetCreationTime(SourceFile)
				entry.Size = strmFile.Length
				strmFile.Close()

			Next


			' On cancel, Finish is never called and the partial archive is removed.
			If Common.cancelRequested Then
				'If we abort the creation of the ZIP file, we must delete the file.
				strmOut.Close()
				zipOut = Nothing
				File.Delete(ZipFileName)

				Return False
			End If


			zipOut.Finish()
			zipOut.Close()

			strmOut.Close()

			Return True
		Catch ex As Exception
			'An exception occured during the zip creation process
			'we must delete the zip file (and stream) if it exists and report the error
			Try
				If strmFile IsNot Nothing Then strmFile.Close()
				' If File.Create failed, strmOut is Nothing; that exception is swallowed and the
				' original error is still reported.
				If strmOut.CanWrite Then strmOut.Close()
				File.Delete(ZipFileName)
			Catch
			End Try

			Errors.ErrorMessage(ex)
			Return False
		End Try
	End Function

End Class
