''' <summary>
''' The pen strokes of a drawing as PenSerializer.SaveStrokes writes them.
''' </summary>
Public Class StrokeTests

    <Fact>
    Public Sub StrokesAreWrittenInTheirBlockLayout()
        Dim picture As New DrawingData.StrokePicture
        With picture
            .PictureX = {0, 7, 9}
            .PictureY = {0, 300, 301}
            .PictureAttributes = {0, 5, 6}
            .StrokeX = {0, 1.5F, 2.5F}
            .StrokeY = {0, 10.0F, 20.0F}
            .StrokeCommand = {0, 1, 2}
            .StrokeFlags = {0, 1 Or 2, 2 Or 4 Or 8}
            .StrokeColor = {0, &H112233, 0}
            .PenDashStyle = {Drawing2D.DashStyle.Solid, Drawing2D.DashStyle.Solid, Drawing2D.DashStyle.Dash}
            .PenColor = {0, &H445566, &H778899}
            .PenWidth = {0, 3, 4}
            .SystemColorIndex = {0, 0, 12}
            .ColorKind = {0, 0, 2}
            .DashColor = {0, 0, &HABCDEF}
            .FillStyle = {0, 0, 9}
            .StartCap = {0, 0, 1}
            .EndCap = {0, 0, 2}
            .HasStartArrow = {0, 0, 1}
            .StartArrowSize = {0, 0, 6.5F}
            .ArrowStyle = {0, 0, 3}
            .HasEndArrow = {0, 0, 0}
            .EndArrowSize = {0, 0, 7.5F}
        End With
        Dim stream As New MemoryStream
        PenSerializer.SaveStrokes(New BinaryWriter(stream), picture)

        stream.Position = 0
        Dim reader As New BinaryReader(stream)
        Assert.Equal(2S, reader.ReadInt16())
        Assert.Equal(2S, reader.ReadInt16())
        Assert.Equal(New Byte() {7, 9}, reader.ReadBytes(2))
        Assert.Equal(300S, reader.ReadInt16())
        Assert.Equal(301S, reader.ReadInt16())
        Assert.Equal(5S, reader.ReadInt16())
        Assert.Equal(6S, reader.ReadInt16())
        ' First stroke: 10 bytes, a colour, a solid pen (style, colour, width).
        ' Second: 10 bytes, a dashed pen (19), a fill (2), caps and arrows (13).
        Assert.Equal(10 + 4 + 12 + 10 + 19 + 2 + 13, reader.ReadInt32())
        Assert.Equal(1.5F, reader.ReadSingle())
        Assert.Equal(10.0F, reader.ReadSingle())
        Assert.Equal(New Byte() {1, 3}, reader.ReadBytes(2))
        Assert.Equal(&H112233, reader.ReadInt32())
        Assert.Equal(CInt(Drawing2D.DashStyle.Solid), reader.ReadInt32())
        Assert.Equal(&H445566, reader.ReadInt32())
        Assert.Equal(3, reader.ReadInt32())
        Assert.Equal(2.5F, reader.ReadSingle())
        Assert.Equal(20.0F, reader.ReadSingle())
        Assert.Equal(New Byte() {2, 14}, reader.ReadBytes(2))
        Assert.Equal(CInt(Drawing2D.DashStyle.Dash), reader.ReadInt32())
        Assert.Equal(12S, reader.ReadInt16())
        Assert.Equal(2, reader.ReadByte())
        Assert.Equal(&H778899, reader.ReadInt32())
        Assert.Equal(&HABCDEF, reader.ReadInt32())
        Assert.Equal(4, reader.ReadInt32())
        Assert.Equal(9S, reader.ReadInt16())
        Assert.Equal(New Byte() {1, 2, 1}, reader.ReadBytes(3))
        Assert.Equal(6.5F, reader.ReadSingle())
        Assert.Equal(New Byte() {3, 0}, reader.ReadBytes(2))
        Assert.Equal(7.5F, reader.ReadSingle())
        Assert.Equal(stream.Length, stream.Position)
    End Sub

End Class
