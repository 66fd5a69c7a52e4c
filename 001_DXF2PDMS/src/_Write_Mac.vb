' Turns the geometry held in read_dxf into a macro text file, writing one macro line per Print
' call. write switches to the invariant culture, then calls OpenFile, WriteHeader, WriteEntities,
' WriteFooter and CloseFile in that order over the shared FileStreamWriter. WriteEntities makes
' each block insert its own named element through WriteTrans, or makes one element named after the
' file when no insert was written, and then writes the top-level entities. Each element WriteTrans
' creates is appended to the macro's !Reference array. The footer walks that array and adds one
' box per element, sized from the element's Wvol.
Imports System.IO
Public Class _Write_Mac
    Public FileStream As FileStream
    ''' <summary>
    ''' Both streams stay open from OpenFile to CloseFile, and every Print writes through
    ''' FileStreamWriter.
    ''' </summary>
    Public FileStreamWriter As StreamWriter
    ''' <summary>
    ''' Holds the cleaned name of the last block written by WriteTypeName. WriteEntities resets it
    ''' and takes an empty value to mean no insert was written.
    ''' </summary>
    Public TransferedTypeName As String = ""
    ''' <summary>
    ''' Holds the suffix for the next duplicate. One counter serves all names, and nothing here
    ''' resets it.
    ''' </summary>
    Public TypeNameDupCount As Integer = 1
    ''' <summary>
    ''' Holds the names passed to WriteTrans at indexes 1 to NoOfNames; index 0 is never filled.
    ''' </summary>
    Public CreatedNames() As String
    Public NoOfNames As Integer = 0
    Public Sub OpenFile(ByRef fname As String)
        ' CreateNew fails on an existing file, so any old file of that name is deleted first.
        If (File.Exists(fname)) Then
            File.Delete(fname)
        End If
        FileStream = New FileStream(fname, FileMode.CreateNew, FileAccess.Write, FileShare.Write)
        FileStreamWriter = New StreamWriter(FileStream)

    End Sub

    Public Sub CloseFile()
        ' The writer is closed before the stream so that its buffered lines are flushed into the
        ' file.
        FileStreamWriter.Close()
        FileStream.Close()
    End Sub

    Public Sub WriteHeader()

        ' !Reference collects each created element for WriteFooter. The macro returns at once
        ' unless the current element is a ZONE.
        Print("!Reference = object Array()")
        Print("!ZoneRef = !!ce")
        Print("if(!ZoneRef.type NEQ 'ZONE')then")
        Print("    !!alert.message('Please navigate to Zone Level and Proceed...')")
        Print("    Return ")
        Print("EndIf ")
        Print("!ZoneRef = !!ce")
    End Sub
    ''' <summary>
    ''' The name as WriteTrans stores it, so that NameExists compares like with like.
    ''' </summary>
    Function RemoveSpecialChars(ByVal Name As String) As String

        ' Names over 50 characters are cut to 48, while a name of exactly 50 is kept whole.
        If (Name.Length > 50) Then Name = Name.Substring(0, 48)
        Dim i As Short
        Dim k As Short
        Dim c As Char
        For i = 0 To Name.Length - 1
            c = Name.Substring(i, 1)
            k = Asc(c)
            ' Digits, A-Z, a-z, '-', '_' and codes 123 to 154 are kept, and every other character
            ' becomes '_'. Replace swaps every copy of the character at once, so "A B#C.d" becomes
            ' "A_B_C_d".
            If (k < 48 And k <> 45) Or (k > 57 And k < 65) Or (k > 90 And (k < 97 And k <> 95)) Or (k > 154) Then
                Name = Name.Replace(c, "_")
            End If
        Next i
        Return Name
    End Function
    Public Sub WriteTrans(ByVal Name As String)
        Name = RemoveSpecialChars(Name)
        ' NoOfNames is raised before ReDim Preserve, so the first name lands at index 1.
        NoOfNames += 1
        ReDim Preserve CreatedNames(NoOfNames)
        CreatedNames(NoOfNames) = Name
        Name = "/" & Name
        Print(Name)
        ' The emitted macro tries to create the element under this name. If that raises the
        ' handled error, the user may stop, or the macro returns to the zone and creates the
        ' element unnamed.
        Print("Handle(2,109)")
        Print("    New " & TransferType)
        Print("    Name " & Name)
        Print("elsehandle NONE")
        Print("    if(!!alert.confirm('Name { " & Name & " } already exists. Do you want to create without name?') eq 'NO')then")
        Print("         Return")
        Print("     EndIf")
        Print("!ZoneRef")
        Print("New " & TransferType)
        Print("Endhandle")
        ' However the element was created, it is now the current element and is appended for the
        ' footer's boxes.
        Print("!Reference.append(!!ce)")

    End Sub
    Public Sub WriteFooter()

        ' The macro ends here if no element was created.
        Print("if(!Reference.size() eq 0)then ")
        Print("     Return")
        Print("EndIf")
        Print("do !Inx from 1 to !Reference.size() ")
        Print("     !Reference[$!Inx] ")
        ' Wvol gives six numbers: the lower east, north and up values, then the upper east, north
        ' and up values.
        Print("     !Coord = !Reference[!Inx].Wvol ")
        Print("     handle(2,201)")
        Print("         skip ")
        Print("     endhandle")
        Print("     !Pos = Object Position()")
        Print("     !Lc = Object Position()")
        Print("     !Uc = Object Position()")
        Print("     !Lc.origin = world")
        Print("     !Uc.origin = world")
        Print("     !Lc.east = !Coord[1]")
        Print("     !Lc.north = !Coord[2]")
        Print("     !Lc.up = !Coord[3]")
        Print("     !Uc.east = !Coord[4]")
        Print("     !Uc.north = !Coord[5]")
        Print("     !Uc.up = !Coord[6]")
        ' For example, Coord 0,0,0,10,4,2 gives a box at E 5 N 2 U 1 with xlen 10, ylen 4 and zlen
        ' 2.
        Print("     !pos = !Lc.midpoint(!Uc)")
        Print("     new Box ")
        Print("     pos $!Pos")
        Print("     !Xl = !Uc.east - !Lc.east")
        Print("     !Yl = !Uc.north - !Lc.north")
        Print("     !Zl = !Uc.up - !Lc.up")
        Print("     xlen $!Xl")
        Print("     ylen $!Yl")
        Print("     zlen $!Zl")
        Print("     level 0 4 ")
        Print("     obst 2 ")
        Print("Enddo")

    End Sub
    Public Function NameExists(ByVal name As String) As Boolean

        Dim i As Integer
        ' The loop starts at 1 because WriteTrans fills from 1. With no names the loop is skipped
        ' and False is returned.
        For i = 1 To NoOfNames
            If (CreatedNames(i) = name) Then Return True
        Next

        Return False
    End Function
    Public Sub WriteUnits()
        Print("var !PdmsPreUnits units")
        Print(DxfUnits & "  BORE")
        Print(DxfUnits & "  DISTANCE")

    End Sub
    Public Sub Print(ByVal LineOutput As String)
        FileStreamWriter.WriteLine(LineOutput)
    End Sub
    Function Position(ByRef pos As _Read_DXF._xyz) As String
        Position = "E " & pos.x & " N " & pos.y & " U " & pos.z & " wrt /*"
    End Function
    Function LocalPosition(ByRef pos As _Read_DXF._xyz) As String
        LocalPosition = "E " & pos.x & " N " & pos.y & " U " & pos.z
    End Function

    Function CreatePogo(ByVal vertex As _Read_DXF._vertex) As Boolean
        ' A face with M1, M2 and M3 all at zero writes nothing, and the False result tells
        ' PlotFaces to skip that vertex.
        If vertex.M1 = 0 And vertex.M2 = 0 And vertex.M3 = 0 Then
            Return False
        End If
        Print("new pogo")
        Return True
    End Function
    Sub PlotPoint(ByVal vertex() As _Read_DXF._vertex, ByVal inx As Integer)
        ' The sign of the index picks the kind of point and its size picks the vertex: -3 writes
        ' vertex 3 as an Ipoint, and 3 writes it as a point.
        Dim pos As _Read_DXF._xyz = vertex(Math.Abs(inx)).point
        If inx < 0 Then
            Print("New Ipoint pos " & LocalPosition(pos))
        Else
            Print("New point pos " & LocalPosition(pos))
        End If
    End Sub
    Sub PlotFaces(ByVal Pline As _Read_DXF._pline)

        Print("new Pohe")
        Print("obst 0")
        For i = 1 To Pline.no_of_vertex
            ' Every 8188th vertex opens a further Pohe, so vertices 1 to 8187 share the first one.
            If i Mod 8188 = 0 Then
                Print("new Pohe")
            End If
            If CreatePogo(Pline.vertex(i)) Then
                PlotPoint(Pline.vertex, Pline.vertex(i).M1)
                PlotPoint(Pline.vertex, Pline.vertex(i).M2)
                PlotPoint(Pline.vertex, Pline.vertex(i).M3)
                ' An M4 of zero means the face has three points.
                If Pline.vertex(i).M4 <> 0 Then PlotPoint(Pline.vertex, Pline.vertex(i).M4)
            End If
        Next
    End Sub
    Sub Plot3DFace(ByVal Face As _Read_DXF._face)

        Print("new pogo")
        Print("New point pos " & LocalPosition(Face.P1))
        Print("New point pos " & LocalPosition(Face.P2))
        Print("New point pos " & LocalPosition(Face.P3))
        Print("New point pos " & LocalPosition(Face.P4))

    End Sub

    Sub PolyLine(ByVal Vertex() As _Read_DXF._xyz, ByVal Closed As Boolean)

        Print("new Pohe")
        Print("obst 0")
        Dim i As Integer
        ' Vertices sit at 1 to Length-1, and index 0 is unused. Each pogo is a two-point segment:
        ' the first joins vertex 1 to itself and later ones join i-1 to i, so three vertices give
        ' (1,1), (1,2), (2,3).
        For i = 1 To Vertex.Length - 1
            Print("new pogo")
            If i = 1 Then
                Print("new point pos " & LocalPosition(Vertex(i)))
            Else
                Print("new point pos " & LocalPosition(Vertex(i - 1)))
            End If
            Print("new point pos " & LocalPosition(Vertex(i)))
        Next
        If Closed Then 'close the polyline
            Print("new pogo")
            ' After the loop i equals Length, so i-1 is the last vertex. Closing adds the segment
            ' from it back to vertex 1.
            Print("new point pos " & LocalPosition(Vertex(i - 1)))
            Print("new point pos " & LocalPosition(Vertex(1)))
        End If
    End Sub
    Sub WritePlineVertex(ByVal Pline As _Read_DXF._pline)

        Dim PolygonBoxClosure As Boolean = False
        Dim NonCurveVerticesWritten As Boolean = False
        ' Flags are handled in list order, so a 1 only closes a type-8 polyline if it comes
        ' earlier in PlineTypes. Each string is converted for comparison with the numeric cases.
        For Each pline_type As String In Pline.PlineTypes
            Select Case pline_type
                Case 1 'closed
                    PolygonBoxClosure = True
                Case 2 'curve
                    CurveFitVertices(Pline, PlineToVerMatchBit(2))

                Case 4
                    If SplineFitVertices(Pline, PlineToVerMatchBit(4)) Then NonCurveVerticesWritten = True
                Case 8
                    PolyLineVertices(Pline, PlineToVerMatchBit(8), PolygonBoxClosure)

                Case 16
                    ' If a spline grid was already written, the polygon grid is not written for
                    ' the same polyline.
                    If Not NonCurveVerticesWritten Then
                        PolygonVertices(Pline)
                    End If
                Case 64
                    PolyFaceMeshVertices(Pline)

            End Select
        Next

    End Sub
    Sub CurveFitVertices(ByVal Pline As _Read_DXF._pline, ByVal Matchbit As String)
        Print("new Pohe")
        Print("obst 0")
        ' Segments are written in world positions through Position, with the same degenerate first
        ' segment as PolyLine.
        For i = 1 To Pline.no_of_vertex
            Print("new pogo")
            If i = 1 Then
                Print("new point pos " & Position(Pline.vertex(i).point))
            Else
                Print("new point pos " & Position(Pline.vertex(i - 1).point))
            End If
            Print("new point pos " & Position(Pline.vertex(i).point))
        Next i

    End Sub
    Function SplineFitVertices(ByVal Pline As _Read_DXF._pline, ByVal PlineVerMatchBit As String) As Boolean
        ' Spline fit vertices is stored in a two dimensional array
        'of size m_size x n_size
        Dim m_size As Integer = Pline.SurfMdens
        Dim n_size As Integer = Pline.SurfNdens
        Dim n As Integer = 1
        ' With no surface densities there is no grid, and returning False lets the caller still
        ' write the polygon grid.
        If m_size = 0 And n_size = 0 Then Return False
        Dim spline_vertex(m_size, n_size) As _Read_DXF._vertex
        Dim i, j As Integer
        Dim count As Integer = Pline.no_of_vertex
        i = 1 : j = 1
        ' Matching vertices fill the grid row by row. With m_size 2 and n_size 3 they go to (1,1),
        ' (1,2), (1,3), (2,1), (2,2), (2,3), and the loop stops after the sixth.
        For n = 1 To count
            With Pline.vertex(n)
                ' Vertices with flag 0 or without the match bit are skipped and take no cell.
                If .vertex_flag = 0 Then Continue For
                If Not BitcodePresent(.VertexTypes, PlineVerMatchBit) Then Continue For
                spline_vertex(i, j).point = .point
                j = j + 1
                If j > n_size Then
                    i = i + 1
                    j = 1
                    If i > m_size Then Exit For
                End If
            End With
        Next n


        WritePlineVertex(spline_vertex, m_size, n_size)
        Return True
    End Function
    Sub PolyLineVertices(ByVal Pline As _Read_DXF._pline, ByVal PlineVerMatchBit As String, ByVal Closed As Boolean)

        Dim i As Integer
        Dim vertices() As _Read_DXF._xyz
        Dim no_of_vertex As Integer = 0
        Print("new Pohe")
        Print("obst 0")
        For i = 1 To Pline.no_of_vertex
            ' Only vertices carrying the match bit are gathered, into a 1-based array as PolyLine
            ' expects.
            If BitcodePresent(Pline.vertex(i).VertexTypes, PlineVerMatchBit) Then
                no_of_vertex = no_of_vertex + 1
                ReDim Preserve vertices(no_of_vertex)
                vertices(no_of_vertex) = Pline.vertex(i).point
            End If
        Next
        ' If no vertex matches, the Pohe is left with no segments.
        If no_of_vertex <> 0 Then PolyLine(vertices, Closed)

    End Sub
    Sub PolygonVertices(ByVal Pline As _Read_DXF._pline)

        Dim m_size As Integer = Pline.m_size
        Dim n_size As Integer = Pline.n_size

        Dim i As Integer
        Dim j As Integer
        Dim line_count As Integer = 1


        Dim polygon_vertex(m_size, n_size) As _Read_DXF._vertex

        ' Vertices are read in order, one per cell. line_count moves on even when a vertex is not
        ' stored, so cell (i,j) takes vertex (i-1)*n_size+j when that vertex qualifies. The
        ' polyline must hold at least m_size*n_size vertices.
        For i = 1 To m_size
            For j = 1 To n_size
                With Pline.vertex(line_count)
                    If .vertex_flag <> 0 Then
                        If BitcodePresent(.VertexTypes, "64") Then
                            polygon_vertex(i, j).point = .point
                        End If
                    End If
                End With
                line_count = line_count + 1
            Next j
        Next i
        WritePlineVertex(polygon_vertex, m_size, n_size)
    End Sub
    Sub PolyFaceMeshVertices(ByVal Pline As _Read_DXF._pline)

        PlotFaces(Pline)
    End Sub
    Function WritePlineVertex(ByRef pline_vertex(,) As _Read_DXF._vertex, ByVal row As Integer, ByVal col As Integer)

        ' One Pohe holds a pogo for each row, then each column gets its own Pohe. A 2 by 3 grid
        ' gives two 3-point pogos, then three Pohe of 2 points each.
        Print("new Pohe")
        Print("obst 0")
        Dim i, j As Integer
        For i = 1 To row
            Print("new pogo")
            For j = 1 To col
                Print("new point pos " & Position(pline_vertex(i, j).point))
            Next j
        Next i
        For i = 1 To col
            Print("new Pohe")
            Print("obst 0")
            Print("new pogo")
            For j = 1 To row
                Print("new point pos " & Position(pline_vertex(j, i).point))
            Next j
        Next i

    End Function
    Public Sub WriteCylinder(ByVal circle As _Read_DXF._circle)

        WriteCylinderPosition(circle)
        CreateDirection(circle.ori, "!dir")
        Print("ori z is $!dir")
        ' A zero thickness still gets a height of 0.1.
        If circle.thickness = 0 Then
            Print("Height 0.1")
        Else
            Print("Height " & circle.thickness)
        End If

        Print("diameter " & circle.diameter)
    End Sub
    Public Sub WriteCylinderPosition(ByVal circle As _Read_DXF._circle)

        Print("!pos = object position()")
        Print("!pos.origin = !!CE")
        Print("!pos.east = 0")
        Print("!pos.north = 0")
        Print("!pos.up = 0")
        Print("!nv = object direction()")
        Print("!nv.origin = world")
        Print("!nv.east = " & circle.ori.x)
        Print("!nv.north = " & circle.ori.y)
        Print("!nv.up = " & circle.ori.z)

        Print("!y = 'N wrt /*'")
        Print("!ydir = !y.direction()")
        Print("!Z = 'Z wrt /*'")
        Print("!zdir = !Z.direction()")
        ' When the normal is within 1/64 of the Z axis in both x and y, north is used for the
        ' cross product, because crossing Z with a nearly parallel normal gives almost no length.
        ' Otherwise Z is used. !Ax and !Ay then span the circle's plane.
        If Math.Abs(circle.ori.x) < 0.015625 And Math.Abs(circle.ori.y) < 0.015625 Then
            Print("!Ax = !ydir.cross(!nv)")
        Else
            Print("!Ax = !zdir.cross(!nv)")
        End If
        Print("!Ay = !nv.cross(!Ax)")

        ' The offsets start from the element's own origin. The first runs along the normal by the
        ' elevation plus half the thickness, so center.z 5 and thickness 2 give 6. The next two
        ' run along !Ax and !Ay by the center's x and y.
        Print("!pos = !pos.offset(!nv," & circle.center.z + (circle.thickness / 2) & ")")
        Print("!pos = !pos.offset(!Ax," & circle.center.x & ")")
        Print("!pos = !pos.offset(!Ay," & circle.center.y & ")")

        Print("pos $!pos")
    End Sub
    Sub CreateDirection(ByVal dir As _Read_DXF._xyz, ByVal vname As String)
        ' Writes the macro lines that build a direction variable called vname in world axes.
        Print(vname & " = object direction()")
        Print(vname & ".origin = world")
        Print(vname & ".east = " & dir.x)
        Print(vname & ".north = " & dir.y)
        Print(vname & ".up = " & dir.z)
    End Sub
    Sub WriteLwPlineVertex(ByVal LwPline As _Read_DXF._lwpline)

        For Each pline_type As String In LwPline.PlineTypes
            Select Case pline_type
                ' Each listed flag writes its own copy of the polyline: 0 writes it open and 1
                ' writes it closed.
                Case 0 'open
                    LwPolyline(LwPline, False)

                Case 1 'closed
                    LwPolyline(LwPline, True)

                ' Flag 128 alone is an open polyline; with 1 it is already written as closed.
                Case 128
                    If LwPline.PlineFlag = 128 Then LwPolyline(LwPline, False)

            End Select
        Next

    End Sub
    Sub LwPolyline(ByVal LwPline As _Read_DXF._lwpline, ByVal Closed As Boolean)

        Dim i As Integer
        Dim vertices() As _Read_DXF._xyz
        Dim no_of_vertex As Integer = 0
        Print("new Pohe")
        Print("obst 0")
        ' Every vertex is copied into a 1-based array for PolyLine.
        For i = 1 To LwPline.no_of_vertex
            no_of_vertex = no_of_vertex + 1
            ReDim Preserve vertices(no_of_vertex)
            vertices(no_of_vertex) = LwPline.vertex(i)
        Next
        If no_of_vertex <> 0 Then PolyLine(vertices, Closed)

    End Sub

    Sub WritePolyline()
        ' The counts here are 1-based entity totals, and a count of zero writes nothing.
        If no_of_plines = 0 Then Exit Sub
        Dim i As Integer


        For i = 1 To no_of_plines

            WritePlineVertex(read_dxf.pline(i))

        Next i

    End Sub
    Sub WriteLwPolyline()
        If no_of_lwplines = 0 Then Exit Sub
        Dim i As Integer


        For i = 1 To no_of_lwplines

            WriteLwPlineVertex(read_dxf.lwpline(i))

        Next i

    End Sub
    Sub Write3Dface()
        If no_of_3dface = 0 Then Exit Sub
        Dim i As Integer

        ' The first Pohe opens before the loop and every 8188th face opens another, so faces 1 to
        ' 8187 share the first one.
        Print("new Pohe")
        Print("obst 0")

        For i = 1 To no_of_3dface

            If i Mod 8188 = 0 Then
                Print("new Pohe")
                Print("obst 0")
            End If
            Plot3DFace(read_dxf.Dface(i))

        Next i

    End Sub
    Sub WriteCircle()
        If no_of_circle = 0 Then Exit Sub

        Dim i As Integer
        For i = 1 To no_of_circle

            Print("New Cylinder")
            Print("obst 0")
            WriteCylinder(read_dxf.circle(i))

        Next i

    End Sub
    Sub WriteLines()
        If no_of_line = 0 Then Exit Sub
        Dim i As Integer
        For i = 1 To no_of_line

            Print("New Pohe")
            Print("obst 0")
            Print("New pogo")
            Print("new Point pos " & Position(read_dxf.line(i).x1))
            Print("new Point pos " & Position(read_dxf.line(i).x2))
        Next

    End Sub
    Sub InsertBlocks()
        If no_of_inserts = 0 Then Exit Sub
        Dim i As Integer, index As Integer
        For i = 1 To no_of_inserts
            With read_dxf.insert(i)
                ' An insert naming no known block, shown by index -1, is skipped and creates no
                ' element.
                index = read_dxf.GetBlockIndex(.Name)
                If index = -1 Then Continue For
                With read_dxf.block(index)
                    ' Each insert becomes its own named element. It is placed at the insert point
                    ' and oriented by WriteEquiOri before the block's entities are written.
                    WriteTypeName(.Name)
                    Print("!ce = !!CE")
                    Print("pos " & Position(read_dxf.insert(i).point))
                    WriteEquiOri(read_dxf.insert(i).ori, read_dxf.insert(i).ang)
                    WritePolyline(index)
                    WriteLwPolyline(index)
                    Write3Dface(index)
                    WriteCircle(index)
                    WriteLines(index)
                End With
            End With
        Next

    End Sub
    ''' <summary>
    ''' A duplicate is renamed from its own name plus a shared counter. A second "PUMP" becomes
    ''' "PUMP_1", and the next duplicate of any name gets "_2".
    ''' </summary>
    Function WriteTypeName(ByVal Name As String) As String
        ' The check uses the cleaned name, so "PUMP A" and "PUMP#A" count as the same name.
        Dim TypeName As String = RemoveSpecialChars(Name)
        If NameExists(TypeName) Then
            TypeName = TypeName & "_" & TypeNameDupCount
            TypeNameDupCount += 1
        End If
        WriteTrans(TypeName)

        ' Stores the cleaned name without the duplicate suffix, and a non-empty value tells
        ' WriteEntities that an insert was written.
        TransferedTypeName = RemoveSpecialChars(Name)


    End Function
    Sub WriteEquiOri(ByVal ori As _Read_DXF._xyz, ByVal ang As Double)
        Print("!EAz = object direction()")
        Print("!EAz.origin = world")
        Print("!EAz.east = " & ori.x)
        Print("!EAz.north = " & ori.y)
        Print("!EAz.up = " & ori.z)

        Print("!y = 'N wrt /*'")
        Print("!ydir = !y.direction()")
        Print("!Z = 'Z wrt /*'")
        Print("!zdir = !Z.direction()")
        If Math.Abs(ori.x) < 0.015625 And Math.Abs(ori.y) < 0.015625 Then
            Print("!EAx = !ydir.cross(!EAz)")
        Else
            Print("!EAx = !zdir.cross(!EAz)")
        End If
        Print("!EAy = !EAz.cross(!EAx)")
        ' The insert's angle, in degrees, turns X about Z towards Y.
        Print("!EAc = " & Math.Round(Math.Cos(ang * Math.PI / 180), 9))
        Print("!EAs = " & Math.Round(Math.Sin(ang * Math.PI / 180), 9))
        ' The new X is X cos + Y sin. Rounding to 9 places makes an angle of 90 give cos 0 and sin
        ' 1, so X turns onto the former Y.
        Print("!EAx.east = !EAx.east * !EAc + !EAy.east * !EAs")
        Print("!EAx.north = !EAx.north * !EAc + !EAy.north * !EAs")
        Print("!EAx.up = !EAx.up * !EAc + !EAy.up * !EAs")
        Print("ori X is $!EAx and Z is $!EAz")

    End Sub
    Sub WritePolyline(ByVal NoOfBlock As Integer)

        ' Works like the parameterless writers but reads the lists of block NoOfBlock.
        If read_dxf.block(NoOfBlock).no_of_plines = 0 Then Exit Sub
        Dim i As Integer


        For i = 1 To read_dxf.block(NoOfBlock).no_of_plines

            WritePlineVertex(read_dxf.block(NoOfBlock).Pline(i))

        Next i


    End Sub
    Sub WriteLwPolyline(ByVal NoOfBlock As Integer)

        If read_dxf.block(NoOfBlock).no_of_lwplines = 0 Then Exit Sub
        Dim i As Integer


        For i = 1 To read_dxf.block(NoOfBlock).no_of_lwplines

            WriteLwPlineVertex(read_dxf.block(NoOfBlock).lwpline(i))

        Next i


    End Sub
    Sub Write3Dface(ByVal NoOfBlock As Integer)

        Dim i As Integer
        With read_dxf.block(NoOfBlock)
            ' Uses the same 8188 split as the top-level Write3Dface.
            If .no_of_3dface = 0 Then Exit Sub
            Print("new Pohe")
            Print("obst 0")

            For i = 1 To .no_of_3dface
                If i Mod 8188 = 0 Then
                    Print("new Pohe")
                    Print("obst 0")
                End If

                Plot3DFace(.Dface(i))

            Next i
        End With


    End Sub
    Sub WriteCircle(ByVal NoOfBlock As Integer)

        Dim i As Integer
        With read_dxf.block(NoOfBlock)
            If .no_of_circle = 0 Then Exit Sub

            For i = 1 To .no_of_circle

                Print("New cylinder")
                Print("obst 0")
                WriteCylinder(.circle(i))

            Next i

        End With
    End Sub
    Sub WriteLines(ByVal NoOfBlock As Integer)

        Dim i As Integer
        With read_dxf.block(NoOfBlock)
            If .no_of_line = 0 Then Exit Sub
            For i = 1 To .no_of_line

                Print("New Pohe")
                Print("obst 0")
                Print("New pogo")
                Print("new Point pos " & LocalPosition(.Line(i).x1))
                Print("new Point pos " & LocalPosition(.Line(i).x2))
            Next
        End With
    End Sub
    Public Sub WriteEntities(ByRef MacFileName As String)
        TransferedTypeName = ""

        InsertBlocks()
        ' With no inserts written, one element named after the file is created. "C:\out\plant.mac" or
        ' "/out/plant.mac" gives "plant". Every ".mac" is removed, matching case.
        If TransferedTypeName = "" Then
            Dim Name As String = MacFileName.Substring(MacFileName.LastIndexOfAny("\/".ToCharArray()) + 1)
            Name = Name.Replace(".mac", "")
            WriteTrans(Name)
        End If
        ' The top-level entities come after the insert elements, so they are written after the
        ' last element created.
        WritePolyline()
        WriteLwPolyline()
        Write3Dface()
        WriteCircle()
        WriteLines()

    End Sub
    Sub write(ByRef MacFileName As String)

        ' The macro's numbers take "." as decimal point whatever the user's culture.
        Dim Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        Try
            OpenFile(MacFileName)
            WriteHeader()
            WriteEntities(MacFileName)
            WriteFooter()
            ' The sections run in this fixed order. The header's !Reference must exist before
            ' WriteTrans appends to it, and the footer reads it last.
            CloseFile()
        Finally
            ' The caller's culture is restored even when writing throws.
            Threading.Thread.CurrentThread.CurrentCulture = Culture
        End Try

    End Sub


End Class
