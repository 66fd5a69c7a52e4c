Imports DXF2PDMS

''' <summary>
''' The transfer as _Apply_Click joins it, behind the licence check: General.initialize, then
''' read_dxf.Read and write_mac.write. Units MM, scale 1 and Equipment unless a test says otherwise.
''' </summary>
Public Class DxfTransferTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from MM, scale 1 and
    ''' Equipment, whatever module state an earlier test left in General.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory("out")
        UnitsFactor = 1
        ScaleFactor = 1
        TransferType = "Equi"
    End Sub

    ''' <summary>
    ''' A DXF file of the given groups, "code value code value ...", one item a line.
    ''' </summary>
    Private Shared Function Drawing(ByVal groups As String) As String
        ' Every test overwrites the same file, which works because xUnit runs the tests of one
        ' class one after another.
        Dim name As String = Path.Combine("out", "drawing.dxf")
        ' Splitting on spaces puts each group code and each value on its own line, as DXF lays
        ' them out; a value therefore can't hold a space.
        File.WriteAllLines(name, groups.Split({" "c}, StringSplitOptions.RemoveEmptyEntries))
        Return name
    End Function

    Private Shared Function Transfer(ByVal dxf As String, Optional ByVal mac As String = "plant.mac") As String()
        ' initialize comes first, as in _Apply_Click, so counts and the reader and writer from an
        ' earlier transfer don't carry over.
        General.initialize()
        ' A failed Read stops the test here, before any macro is written.
        Assert.True(read_dxf.Read(dxf))
        mac = Path.Combine("out", mac)
        write_mac.write(mac)
        Return File.ReadAllLines(mac)
    End Function

    ''' <summary>
    ''' What a drawing of these entities writes into its one element, between the element's
    ''' creation and the footer.
    ''' </summary>
    Private Shared Function Body(ByVal entities As String) As String
        Dim lines As String() = Transfer(Drawing("0 SECTION 2 ENTITIES " & entities & " 0 ENDSEC 0 EOF"))
        ' The body starts after the line that appends the element to !Reference and ends before
        ' the footer's test on !Reference.size().
        Dim first As Integer = Array.IndexOf(lines, "!Reference.append(!!ce)") + 1
        Return String.Join("|", lines, first, Array.IndexOf(lines, "if(!Reference.size() eq 0)then ") - first)
    End Function

    Private Shared Function Named(ByVal lines As String()) As String()
        ' Element names are the lines that start with four spaces and "Name ", one per element.
        Return lines.Where(Function(l) l.StartsWith("    Name ")).ToArray()
    End Function

    <Fact>
    Public Sub Transfer_WritesAnElementPerInsert_WithTheDrawingInMillimetres()
        ' Inches: every coordinate is multiplied by 25.4, so 10 drawing units give 254 and 2 give
        ' 50.8.
        UnitsFactor = 25.4
        Dim lines As String() = Transfer(Path.Combine("data", "plant.dxf"))
        Assert.Equal("!Reference = object Array()", lines.First())
        ' Two inserts of PUMP give /PUMP and /PUMP_1: a repeated name gets a numeric suffix.
        Assert.Equal({"    Name /PUMP", "    Name /PUMP_1"}, Named(lines))
        Assert.Equal(2, lines.Count(Function(l) l = "    New Equi"))
        Assert.Contains("pos E 254 N 0 U 0 wrt /*", lines)
        Assert.Contains("pos E 508 N 0 U 0 wrt /*", lines)
        Assert.Contains("new Point pos E 25.4 N 0 U 0", lines)
        Assert.Contains("new Point pos E 25.4 N 50.8 U 76.2 wrt /*", lines)
        Assert.Contains("diameter 76.2", lines)
        Assert.Contains("new point pos E 25.4 N 0 U 25.4", lines)
        Assert.Contains("new point pos E 50.8 N 50.8 U 0", lines)
        Assert.Equal("Enddo", lines.Last())
    End Sub

    <Fact>
    Public Sub UnitsAndScale_MultiplyTheCoordinates()
        ' encode_double multiplies by both factors, so with units 1 and scale 1000 the point 1,2,3
        ' becomes 1000,2000,3000.
        ScaleFactor = 1000
        Assert.Contains("new Point pos E 1000 N 2000 U 3000 wrt /*", Transfer(Path.Combine("data", "plant.dxf")))
    End Sub

    <Fact>
    Public Sub Structure_CreatesStruElements()
        TransferType = "Stru"
        Dim lines As String() = Transfer(Path.Combine("data", "plant.dxf"))
        Assert.Equal(2, lines.Count(Function(l) l = "    New Stru"))
        Assert.DoesNotContain(lines, Function(l) l.Contains("Equi"))
    End Sub

    <Fact>
    Public Sub SecondTransfer_StartsFromACleanState()
        ' initialize builds a new reader and writer, so the second macro equals the first and none
        ' of the first run's entities are written twice.
        Dim first As String() = Transfer(Path.Combine("data", "plant.dxf"))
        Assert.Equal(first, Transfer(Path.Combine("data", "plant.dxf")))
    End Sub

    ''' <summary>
    ''' $INSUNITS 1 is inches; $LUNITS 1 is only the scientific display format.
    ''' </summary>
    <Theory>
    <InlineData("$INSUNITS", "IN", 25.4)>
    <InlineData("$LUNITS", "", 1)>
    Public Sub Header_InchUnitsSetTheFactorBeforeTheEntities(ByVal variable As String, ByVal units As String, ByVal factor As Double)
        ' $ACADVER AC1014 is reported as R14. $INSUNITS 70 1 sets IN and 25.4 before the LINE is
        ' read, so its start point 1 is written as 25.4. $LUNITS 1 leaves the units empty and the
        ' factor at the constructor's 1.
        Dim lines As String() = Transfer(Drawing("0 SECTION 2 HEADER 9 $ACADVER 1 AC1014 9 " & variable & " 70 1 0 ENDSEC " &
                                                 "0 SECTION 2 ENTITIES 0 LINE 10 1 20 0 30 0 11 2 21 0 31 0 0 ENDSEC 0 EOF"))
        Assert.Equal("R14", DxfVersion)
        Assert.Equal(units, DxfUnits)
        Assert.Equal(factor, UnitsFactor)
        Assert.Contains("new Point pos E " & factor & " N 0 U 0 wrt /*", lines)
    End Sub

    <Fact>
    Public Sub Numbers_AreWrittenWithAPoint_WhateverTheUsersCulture()
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' German uses a comma as its decimal separator, so "1.5" read and written unchanged shows
        ' both directions use the invariant format. The second assert shows the transfer leaves
        ' the thread's culture as it found it.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.Contains("new Point pos E 1.5 N 0 U 0 wrt /*", Transfer(Drawing("0 SECTION 2 ENTITIES 0 LINE 10 1.5 20 0 30 0 11 2 21 0 31 0 0 ENDSEC 0 EOF")))
            Assert.Equal("de-DE", Threading.Thread.CurrentThread.CurrentCulture.Name)
        Finally
            ' Restored in Finally so later tests on this thread keep their culture even if an
            ' assert fails.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Theory>
    <InlineData("TOLERANCE")>
    <InlineData("SPLINE")>
    Public Sub AnEntityThatIsNotTransferred_EndsTheOneBefore(ByVal name As String)
        ' The unknown entity's groups end the LINE: its own coordinates, all 9, neither appear nor
        ' overwrite the line's end point.
        Assert.Equal("New Pohe|obst 0|New pogo|new Point pos E 1 N 2 U 3 wrt /*|new Point pos E 4 N 5 U 6 wrt /*",
                     Body("0 LINE 10 1 20 2 30 3 11 4 21 5 31 6 0 " & name & " 10 9 20 9 30 9 11 9 21 9 31 9"))
    End Sub

    <Fact>
    Public Sub Line_WithNoInsert_GoesIntoAnElementNamedAfterTheMacFile()
        ' With no INSERT the one element takes the macro file's name without its extension, so
        ' line.mac gives /line.
        Dim lines As String() = Transfer(Drawing("0 SECTION 2 ENTITIES 0 LINE 10 1 20 2 30 3 11 4 21 5 31 6 0 ENDSEC 0 EOF"), "line.mac")
        Assert.Equal({"    Name /line"}, Named(lines))
        Assert.Equal("New Pohe|obst 0|New pogo|new Point pos E 1 N 2 U 3 wrt /*|new Point pos E 4 N 5 U 6 wrt /*",
                     String.Join("|", lines.SkipWhile(Function(l) l <> "New Pohe").Take(5)))
    End Sub

    <Fact>
    Public Sub Insert_TurnsItsElementByItsAngle_AboutItsZ()
        UnitsFactor = 25.4
        ' An angle of 90 gives cos 0 and sin 1. X is turned toward Y = Z × X by X·cos + Y·sin,
        ' which is why !EAc = 0 and !EAs = 1 appear.
        Dim lines As String() = Transfer(Drawing("0 SECTION 2 BLOCKS 0 BLOCK 2 PUMP 70 0 10 0 20 0 30 0 0 ENDBLK 0 ENDSEC " &
                                                 "0 SECTION 2 ENTITIES 0 INSERT 2 PUMP 10 1 20 0 30 0 50 90 0 ENDSEC 0 EOF"))
        Assert.Equal("!EAy = !EAz.cross(!EAx)|!EAc = 0|!EAs = 1|!EAx.east = !EAx.east * !EAc + !EAy.east * !EAs|" &
                     "!EAx.north = !EAx.north * !EAc + !EAy.north * !EAs|!EAx.up = !EAx.up * !EAc + !EAy.up * !EAs|ori X is $!EAx and Z is $!EAz",
                     String.Join("|", lines.SkipWhile(Function(l) Not l.StartsWith("!EAy")).Take(7)))
    End Sub

    <Fact>
    Public Sub Inserts_RepeatedNamesAreNumbered_AndAMissingBlockWritesNothing()
        ' The NONE insert names no block and adds no element, and the numbering continues past it
        ' to PUMP_2. Each PUMP element writes the block's one 3DFACE, giving three "new pogo".
        Dim lines As String() = Transfer(Drawing("0 SECTION 2 BLOCKS 0 BLOCK 2 PUMP 70 0 10 0 20 0 30 0 " &
            "0 3DFACE 10 0 20 0 30 0 11 1 21 0 31 0 12 1 22 1 32 0 13 1 23 1 33 0 0 ENDBLK 0 ENDSEC 0 SECTION 2 ENTITIES " &
            "0 INSERT 2 PUMP 0 INSERT 2 PUMP 0 INSERT 2 NONE 0 INSERT 2 PUMP 0 ENDSEC 0 EOF"))
        Assert.Equal({"    Name /PUMP", "    Name /PUMP_1", "    Name /PUMP_2"}, Named(lines))
        Assert.Equal(3, lines.Count(Function(l) l = "new pogo"))
    End Sub

    ''' <summary>
    ''' Flag 2 is curve-fit with vertices 70 1. Flag 4 is spline-fit: the frame vertex (70 16, at
    ''' 9,9,9) is skipped and the 70 8 vertices are written. Flag 9 is a closed 3D polyline, so it
    ''' adds a segment back to the first vertex. Flag 16 is a 2×2 mesh (71 2, 72 2), written along
    ''' rows and then columns. Flag 64 is a polyface: vertices 192 are positions, and the 128 record
    ''' indexes them by 71 to 73.
    ''' </summary>
    <Theory>
    <InlineData("2 0 VERTEX 10 1 20 0 30 0 70 1 0 VERTEX 10 2 20 0 30 0 70 1",
                "new Pohe|obst 0|new pogo|new point pos E 1 N 0 U 0 wrt /*|new point pos E 1 N 0 U 0 wrt /*|new pogo|new point pos E 1 N 0 U 0 wrt /*|new point pos E 2 N 0 U 0 wrt /*")>
    <InlineData("4 73 1 74 2 0 VERTEX 10 9 20 9 30 9 70 16 0 VERTEX 10 1 20 0 30 0 70 8 0 VERTEX 10 2 20 0 30 0 70 8",
                "new Pohe|obst 0|new pogo|new point pos E 1 N 0 U 0 wrt /*|new point pos E 2 N 0 U 0 wrt /*|new Pohe|obst 0|new pogo|new point pos E 1 N 0 U 0 wrt /*|new Pohe|obst 0|new pogo|new point pos E 2 N 0 U 0 wrt /*")>
    <InlineData("9 0 VERTEX 10 0 20 0 30 0 70 32 0 VERTEX 10 1 20 0 30 1 70 32 0 VERTEX 10 1 20 1 30 2 70 32",
                "new Pohe|obst 0|new Pohe|obst 0|new pogo|new point pos E 0 N 0 U 0|new point pos E 0 N 0 U 0|new pogo|new point pos E 0 N 0 U 0|new point pos E 1 N 0 U 1|new pogo|new point pos E 1 N 0 U 1|new point pos E 1 N 1 U 2|new pogo|new point pos E 1 N 1 U 2|new point pos E 0 N 0 U 0")>
    <InlineData("16 71 2 72 2 0 VERTEX 10 0 20 0 30 0 70 64 0 VERTEX 10 1 20 0 30 0 70 64 0 VERTEX 10 0 20 1 30 0 70 64 0 VERTEX 10 1 20 1 30 0 70 64",
                "new Pohe|obst 0|new pogo|new point pos E 0 N 0 U 0 wrt /*|new point pos E 1 N 0 U 0 wrt /*|new pogo|new point pos E 0 N 1 U 0 wrt /*|new point pos E 1 N 1 U 0 wrt /*|new Pohe|obst 0|new pogo|new point pos E 0 N 0 U 0 wrt /*|new point pos E 0 N 1 U 0 wrt /*|new Pohe|obst 0|new pogo|new point pos E 1 N 0 U 0 wrt /*|new point pos E 1 N 1 U 0 wrt /*")>
    <InlineData("64 71 3 72 1 0 VERTEX 10 0 20 0 30 0 70 192 0 VERTEX 10 1 20 0 30 0 70 192 0 VERTEX 10 1 20 1 30 0 70 192 0 VERTEX 10 0 20 0 30 0 70 128 71 1 72 2 73 -3",
                "new Pohe|obst 0|new pogo|New point pos E 0 N 0 U 0|New point pos E 1 N 0 U 0|New Ipoint pos E 1 N 1 U 0")>
    Public Sub Polyline_EachKindWritesItsVertices(ByVal flagAndVertices As String, ByVal written As String)
        ' In the polyface case the face's third index is negative, DXF's mark for a hidden edge,
        ' and that corner is written as New Ipoint.
        Assert.Equal(written, Body("0 POLYLINE 66 1 70 " & flagAndVertices & " 0 SEQEND"))
    End Sub

    <Theory>
    <InlineData(0, "new Pohe|obst 0|new Pohe|obst 0|new pogo|new point pos E 0 N 0 U 0|new point pos E 0 N 0 U 0|new pogo|new point pos E 0 N 0 U 0|new point pos E 2 N 0 U 0")>
    <InlineData(1, "new Pohe|obst 0|new Pohe|obst 0|new pogo|new point pos E 0 N 0 U 0|new point pos E 0 N 0 U 0|new pogo|new point pos E 0 N 0 U 0|new point pos E 2 N 0 U 0|new pogo|new point pos E 2 N 0 U 0|new point pos E 0 N 0 U 0")>
    <InlineData(128, "new Pohe|obst 0|new Pohe|obst 0|new pogo|new point pos E 0 N 0 U 0|new point pos E 0 N 0 U 0|new pogo|new point pos E 0 N 0 U 0|new point pos E 2 N 0 U 0")>
    Public Sub LwPolyline_OpenOrClosed(ByVal flag As Integer, ByVal written As String)
        ' 90 2 is the vertex count. Flag 1 closes the shape with a segment from 2,0 back to 0,0.
        ' Flag 128 decodes to "128" alone, so it stays open like 0.
        Assert.Equal(written, Body("0 LWPOLYLINE 90 2 70 " & flag & " 10 0 20 0 10 2 20 0"))
    End Sub

    ''' <summary>
    ''' Widths (40, 41) and bulges (42) between the vertices, and the extrusion after them, at top
    ''' level and in a block; the LINE after them is still read.
    ''' </summary>
    <Fact>
    Public Sub LwPolyline_WithWidthsAndBulges_KeepsItsVerticesAndExtrusion()
        ' Widths 40 and 41 and bulge 42 sit between the vertices, and the 210 to 230 extrusion
        ' after the last vertex becomes ori, with z -1.
        Const lw As String = "0 LWPOLYLINE 90 2 70 0 10 0 20 0 40 1 41 1 42 1 10 2 20 3 42 0 210 0 220 0 230 -1"
        Dim lines As String() = Transfer(Drawing("0 SECTION 2 BLOCKS 0 BLOCK 2 B 70 0 10 0 20 0 30 0 " & lw & " 0 ENDBLK 0 ENDSEC " &
                                                 "0 SECTION 2 ENTITIES 0 INSERT 2 B " & lw & " 0 LINE 10 0 20 0 30 0 11 1 21 0 31 0 0 ENDSEC 0 EOF"))
        ' One copy of the point 2,3,0 comes through the INSERT of block B and one from the
        ' top-level LWPOLYLINE.
        Assert.Equal(2, lines.Count(Function(l) l = "new point pos E 2 N 3 U 0"))
        Assert.Equal(-1, read_dxf.block(1).lwpline(1).ori.z)
        Assert.Equal(-1, read_dxf.lwpline(1).ori.z)
        ' A count of 1 shows the LINE after the LWPOLYLINE was read and not taken as part of it.
        Assert.Equal(1, no_of_line)
    End Sub

    <Fact>
    Public Sub Face_WritesItsFourCorners()
        ' The 10 to 13 groups are the four corners. Here the fourth repeats the third, and both
        ' are written.
        Assert.Equal("new Pohe|obst 0|new pogo|New point pos E 0 N 0 U 0|New point pos E 1 N 0 U 0|New point pos E 1 N 1 U 0|New point pos E 1 N 1 U 0",
                     Body("0 3DFACE 10 0 20 0 30 0 11 1 21 0 31 0 12 1 22 1 32 0 13 1 23 1 33 0"))
    End Sub

    ''' <summary>
    ''' Radius 1.5 gives diameter 3. With thickness 2 the macro writes Height 2 and an offset of 6
    ''' along the normal. With no thickness it writes Height 0.1 and an offset of 5, the centre's z.
    ''' A normal near Z takes its X axis from world Y × N, and any other normal from world Z × N, as
    ''' in DXF's arbitrary axis rule.
    ''' </summary>
    <Theory>
    <InlineData("39 2", "!Ax = !ydir.cross(!nv)|!pos = !pos.offset(!nv,6)|!pos = !pos.offset(!Ax,3)|!pos = !pos.offset(!Ay,4)|Height 2|diameter 3")>
    <InlineData("210 1 220 0 230 0", "!nv.east = 1|!Ax = !zdir.cross(!nv)|!pos = !pos.offset(!nv,5)|Height 0.1|diameter 3")>
    Public Sub Circle_IsACylinderOfItsDiameterAndThickness(ByVal groups As String, ByVal written As String)
        ' Checks that each expected line is present anywhere in the body.
        Dim lines As String() = Body("0 CIRCLE 10 3 20 4 30 5 40 1.5 " & groups).Split("|"c)
        For Each line As String In written.Split("|"c)
            Assert.Contains(line, lines)
        Next
    End Sub

    <Fact>
    Public Sub LwPolylineWithoutAVertexCount_IsReported_AndReadFails()
        General.initialize()
        Using boxes As New MessageBoxes
            ' With no 90 group the count stays 0. Read reports this and returns False instead of
            ' throwing.
            Assert.False(read_dxf.Read(Drawing("0 SECTION 2 ENTITIES 0 LWPOLYLINE 70 1 10 0 20 0 0 ENDSEC 0 EOF")))
            Assert.Equal({ProductDesc & ": 5 Invalid vertex count 0.."}, boxes.Shown)
        End Using
    End Sub

    <Fact>
    Public Sub MissingFile_IsReported_AndReadFails()
        General.initialize()
        Using boxes As New MessageBoxes
            Assert.False(read_dxf.Read(Path.Combine("out", "missing.dxf")))
            ' 53 is the Visual Basic error number for a missing file; only the start is checked,
            ' because the rest of the text comes from the runtime.
            Assert.StartsWith(ProductDesc & ": 53 ", boxes.Shown.Single())
        End Using
    End Sub
End Class
