''' <summary>
''' Repaints a region on the video box and player canvas, and packs integer arrays into a single
''' byte write.
''' </summary>
Module RegionUtilities

	Friend Sub InvalidateRegion(ByVal region As System.Drawing.Region)
		MainHost.Main.picVideo.Invalidate(region)
		MainHost.Main.picVideo.Update()
		If FormRegistry.PlayerForm IsNot Nothing Then FormRegistry.PlayerForm.BoardCanvas.Invalidate(region)
	End Sub

	''' <summary>
	''' Reads values(1..count) and keeps only the first byteCount bytes of each, in BitConverter's
	''' platform byte order.
	''' </summary>
	Friend Sub WriteIntArray(ByVal writer As System.IO.BinaryWriter, ByVal byteCount As Integer, ByVal count As Integer, ByVal values() As Integer)
		Dim buffer() As Byte
		Dim offset As Integer
		Dim i As Integer
		ReDim buffer(count * byteCount - 1)
		offset = 0
		For i = 1 To count
			Array.Copy(BitConverter.GetBytes(values(i)), 0, buffer, offset, byteCount)
			offset += byteCount
		Next
		writer.Write(buffer)
	End Sub
End Module
