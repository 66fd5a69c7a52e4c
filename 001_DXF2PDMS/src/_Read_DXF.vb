' Parses an ASCII DXF file, read as pairs of lines (a group code, then its value), into arrays of
' lines, circles, polylines, lightweight polylines, 3D faces, inserts and blocks. Read opens the
' file and calls ReadDxf. ReadDxf fills the entity-name list, scans the header for the version and
' units, then hands each "0" pair to an Assign routine. That routine reads group codes until
' EntityEnd or BlockEnd accepts a pair. All routines share the current pair in Codes. A routine
' that stops on the next entity's opening pair sets UsePreCodes, so its caller reuses that pair
' instead of reading a new one.
Option Explicit On

Imports System.IO

Public Class _Read_DXF
    ''' <summary>
    ''' Opened read-only; its Length is also the upper bound that CheckVertexCount allows for a
    ''' vertex count.
    ''' </summary>
    Public FileStream As FileStream
    Public FileStreamReader As StreamReader
    Public LineInput As String
    ''' <summary>
    ''' The pair most recently read: index 0 is the group code and index 1 the value, both trimmed.
    ''' Every routine reads and overwrites this one field, so when an Assign routine returns, it
    ''' holds the pair that stopped that routine.
    ''' </summary>
    Public Codes() As String
    Public PreCodes() As String
    ''' <summary>
    ''' One-pair pushback: when True, the next loop pass takes Codes as it stands and clears the
    ''' flag instead of reading, so the pair that ended one entity can start the next.
    ''' </summary>
    Public UsePreCodes As Boolean = False
    ''' <summary>
    ''' Set True when a POLYLINE vertex loop stops on a pair that EntityEnd accepts.
    ''' </summary>
    Public EndSeq As Boolean = False
    ''' <summary>
    ''' Names that EntityEnd accepts after a "0" group code; InitEntityStr must fill this before
    ''' EntityEnd first runs, which ReadDxf does as its first step.
    ''' </summary>
    Public Entity() As String
    Structure _xyz
        Dim x As Double
        Dim y As Double
        Dim z As Double
    End Structure

    ''' <summary>
    ''' One POLYLINE VERTEX: point from groups 10/20/30, vertex_flag from 70 with its BitsDecode
    ''' strings, and M1 to M4 from groups 71 to 74.
    ''' </summary>
    Public Structure _vertex
        Dim point As _xyz
        Dim vertex_flag As Integer
        Dim VertexTypes() As String
        Dim M1 As Short
        Dim M2 As Short
        Dim M3 As Short
        Dim M4 As Short
    End Structure

    ''' <summary>
    ''' diameter holds twice the group 40 value read for the circle.
    ''' </summary>
    Public Structure _circle
        Dim center As _xyz
        Dim thickness As Double
        Dim diameter As Double
        Dim ori As _xyz
    End Structure

    Public Structure _line
        Dim x1 As _xyz
        Dim x2 As _xyz
        Dim Thickness As Double
        Dim Ori As _xyz
    End Structure

    ''' <summary>
    ''' vertex is sized from group 90 and filled from index 1, with only x and y set; ori starts at
    ''' (0,0,1) until groups 210/220/230 replace it.
    ''' </summary>
    Public Structure _lwpline
        Dim PlineFlag As Integer
        Dim PlineTypes() As String
        Dim vertex() As _xyz
        Dim ori As _xyz
        Dim no_of_vertex As Integer
    End Structure

    ''' <summary>
    ''' Header values come from groups 70 to 75; vertex grows by one entry per VERTEX, and
    ''' no_of_vertex is its highest filled index.
    ''' </summary>
    Public Structure _pline
        Dim PlineFlag As Integer
        Dim m_size As Integer
        Dim n_size As Integer
        Dim SurfMdens As Integer
        Dim SurfNdens As Integer
        Dim SurfType As Integer
        Dim PlineTypes() As String
        Dim vertex() As _vertex
        Dim no_of_vertex As Integer
    End Structure

    Public Structure _insert
        Dim Name As String
        Dim point As _xyz
        Dim ang As Double
        Dim ori As _xyz
    End Structure

    ''' <summary>
    ''' Each no_of_ count is the highest filled index of the matching array, which ReDim Preserve
    ''' grows by one entry per entity read between BLOCK and ENDBLK.
    ''' </summary>
    Public Structure _block
        Dim Name As String
        Dim Base_Point As _xyz
        Dim BlockFlag As Integer
        Dim BlockTypes() As String
        Dim Line() As _line
        Dim circle() As _circle
        Dim Pline() As _pline
        Dim lwpline() As _lwpline
        Dim Dface() As _face
        Dim no_of_plines As Integer
        Dim no_of_lwplines As Integer
        Dim no_of_line As Integer
        Dim no_of_circle As Integer
        Dim no_of_3dface As Integer
    End Structure

    ''' <summary>
    ''' Four corners from groups 10-13, 20-23 and 30-33; a corner whose pairs never appear stays at
    ''' zero.
    ''' </summary>
    Public Structure _face
        Dim P1 As _xyz
        Dim P2 As _xyz
        Dim P3 As _xyz
        Dim P4 As _xyz
    End Structure

    Public vertex() As _vertex
    ''' <summary>
    ''' Each Assign routine raises its counter, then resizes the array to that counter with ReDim
    ''' Preserve, so entries start at 1 and index 0 keeps default values.
    ''' </summary>
    Public pline() As _pline
    Public lwpline() As _lwpline
    Public line() As _line
    Public circle() As _circle
    Public block() As _block
    Public insert() As _insert
    Public Dface() As _face
    ' Open To Read Lines Of File

    Sub open_file(ByRef fname As String)
        ' FileShare.Read lets other readers open the file during parsing but keeps writers out.
        FileStream = New FileStream(fname, FileMode.Open, FileAccess.Read, FileShare.Read)
        FileStreamReader = New StreamReader(FileStream)
    End Sub
    ''' <summary>
    ''' Returns True after a full parse and close. Any error in opening or parsing, including the
    ''' exception from CheckVertexCount, jumps to L0, which returns False. Entities stored before
    ''' the error stay in the arrays.
    ''' </summary>
    Function Read(ByRef Dxf_File_Name As String) As Boolean
        On Error GoTo L0

        open_file(Dxf_File_Name)
        ReadDxf()
        close_file()
        ' Returning here keeps the success path from falling into the handler below.
        Return True
L0:
        ' Every error shows its message and closes the file.
        Select Case Err.Number
            Case 57
                MsgBox(Err.Number & " " & Err.Description & ".", vbCritical + vbOKOnly, ProductDesc)
                close_file()
            Case Else
                MsgBox(Err.Number & " " & Err.Description & ".", vbCritical + vbOKOnly, ProductDesc)
                close_file()
        End Select
        Return False
    End Function

    Sub close_file()
        ' file close; nothing is open yet when opening it failed
        If FileStreamReader IsNot Nothing Then FileStreamReader.Close()
        If FileStream IsNot Nothing Then FileStream.Close()
    End Sub
    ''' <summary>
    ''' Order matters: both later steps call EntityEnd, which needs the Entity list, and the header
    ''' scan leaves its ending pair pushed back for ReadDxfCodes.
    ''' </summary>
    Sub ReadDxf()
        InitEntityStr()
        ReadDxfHeaders()
        ReadDxfCodes()
    End Sub
    ''' <summary>
    ''' Scans from the first pair to the first pair EntityEnd accepts, normally "0 ENDSEC" closing
    ''' the header, since SECTION and HEADER are not listed. Variables other than $ACADVER and
    ''' $INSUNITS are passed over.
    ''' </summary>
    Sub ReadDxfHeaders()
        '     9
        '$ACADVER
        '     1
        'AC1012
        '  9
        '$EXTMAX
        '   10
        '5000.0000000000000
        '   20
        '1000.0000000000000
        Codes = ReadCodes()
        ' The pair read before the loop is only tested as an end, never as a variable. After that,
        ' each pass reads a fresh pair unless UsePreCodes is set.
        Do Until (EntityEnd())
            If UsePreCodes = True Then
                UsePreCodes = False
            Else
                Codes = ReadCodes()
            End If
            ' Each handler consumes the pair after the variable name, so that value pair is never
            ' tested as a name itself.
            If Codes(0) = "9" And Codes(1) = "$ACADVER" Then Assignversion()
            If Codes(0) = "9" And Codes(1) = "$INSUNITS" Then AssignUnits()

        Loop
        ' The ending pair, for example "0 ENDSEC", stays in Codes for the first pass of
        ' ReadDxfCodes.
        UsePreCodes = True
    End Sub
    ''' <summary>
    ''' Reads the pair after $ACADVER. If its group code is 1, the value maps to a release name, for
    ''' example "AC1015" gives "2000", and any string not listed gives "2004". With another group
    ''' code, DxfVersion keeps its previous value.
    ''' </summary>
    Sub Assignversion()
        Codes = ReadCodes()
        If Codes(0) = "1" Then
            Select Case Codes(1)
                Case "AC1006"
                    DxfVersion = "R10"
                Case "AC1009"
                    DxfVersion = "R12"
                Case "AC1012"
                    DxfVersion = "R13"
                Case "AC1014"
                    DxfVersion = "R14"
                Case "AC1015"
                    DxfVersion = "2000"
                Case "AC1018"
                    DxfVersion = "2004"
                Case Else
                    DxfVersion = "2004"
            End Select
        End If
    End Sub
    Sub AssignUnits()
        ' This consumes the value pair after $INSUNITS, and it is used only if its group code is 70.
        Codes = ReadCodes()
        If Codes(0) = "70" Then
            Select Case Codes(1)
                ' Only value "1" changes anything: it sets a factor of 25.4 and the units "IN".
                ' Any other value leaves UnitsFactor and DxfUnits as they were.
                Case "1"
                    UnitsFactor = 25.4
                    DxfUnits = "IN"
                Case "2"
                Case "3"
                Case "4"
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Runs until Peek returns -1 at the end of the stream. Only "0" pairs with one of the seven
    ''' names below start a routine; every other pair is read and passed over.
    ''' </summary>
    Sub ReadDxfCodes()
        Do Until (FileStreamReader.Peek() = -1)
            If UsePreCodes = True Then
                UsePreCodes = False
            Else
                Codes = ReadCodes()
            End If

            ' Each test checks the current Codes. An Assign call earlier in the same pass may
            ' already have replaced it with the pair that opens the next entity, so a LINE
            ' followed by a CIRCLE is handled in one pass. UsePreCodes keeps whatever pair is left
            ' for the next pass.
            If Codes(0) = "0" And Codes(1) = "LINE" Then AssignLine()
            If Codes(0) = "0" And Codes(1) = "CIRCLE" Then AssignCircle()
            If Codes(0) = "0" And Codes(1) = "POLYLINE" Then AssignPolyline()
            If Codes(0) = "0" And Codes(1) = "LWPOLYLINE" Then AssignLwPolyline()
            If Codes(0) = "0" And Codes(1) = "3DFACE" Then Assign3Dface()
            If Codes(0) = "0" And Codes(1) = "INSERT" Then AssignInsert()
            If Codes(0) = "0" And Codes(1) = "BLOCK" Then AssignBlock()
        Loop
    End Sub
    ''' <summary>
    ''' Example: after three lines, the counter becomes 4 and the array is resized to 0..4 with
    ''' entries 1 to 3 kept. The extrusion is set to (0,0,1) first because groups 210/220/230 may be
    ''' absent. The ending pair has group code 0, so none of the field tests match it.
    ''' </summary>
    Sub AssignLine()
        no_of_line = no_of_line + 1
        ReDim Preserve line(no_of_line)
        line(no_of_line).Ori.x = 0
        line(no_of_line).Ori.y = 0
        line(no_of_line).Ori.z = 1
        Do
            Codes = ReadCodes()
            If Codes(0) = "39" Then line(no_of_line).Thickness = encode_double(Codes(1))
            If Codes(0) = "10" Then line(no_of_line).x1.x = encode_double(Codes(1))
            If Codes(0) = "20" Then line(no_of_line).x1.y = encode_double(Codes(1))
            If Codes(0) = "30" Then line(no_of_line).x1.z = encode_double(Codes(1))
            If Codes(0) = "11" Then line(no_of_line).x2.x = encode_double(Codes(1))
            If Codes(0) = "21" Then line(no_of_line).x2.y = encode_double(Codes(1))
            If Codes(0) = "31" Then line(no_of_line).x2.z = encode_double(Codes(1))
            If Codes(0) = "210" Then line(no_of_line).Ori.x = encode_double(Codes(1))
            If Codes(0) = "220" Then line(no_of_line).Ori.y = encode_double(Codes(1))
            If Codes(0) = "230" Then line(no_of_line).Ori.z = encode_double(Codes(1))
            If EntityEnd() Then
                ' Pushes back the next entity's pair so ReadDxfCodes handles it without reading
                ' again.
                UsePreCodes = True
                Exit Sub
            End If
        Loop
    End Sub
    Sub AssignCircle()
        no_of_circle = no_of_circle + 1
        ReDim Preserve circle(no_of_circle)
        circle(no_of_circle).ori.x = 0
        circle(no_of_circle).ori.y = 0
        circle(no_of_circle).ori.z = 1
        Do
            Codes = ReadCodes()
            If Codes(0) = "10" Then circle(no_of_circle).center.x = encode_double(Codes(1))
            If Codes(0) = "20" Then circle(no_of_circle).center.y = encode_double(Codes(1))
            If Codes(0) = "30" Then circle(no_of_circle).center.z = encode_double(Codes(1))
            If Codes(0) = "39" Then circle(no_of_circle).thickness = encode_double(Codes(1))
            ' Group 40 is stored doubled: if encode_double gives 12.5, diameter becomes 25.
            If Codes(0) = "40" Then circle(no_of_circle).diameter = encode_double(Codes(1)) * 2
            If Codes(0) = "210" Then circle(no_of_circle).ori.x = encode_double(Codes(1))
            If Codes(0) = "220" Then circle(no_of_circle).ori.y = encode_double(Codes(1))
            If Codes(0) = "230" Then circle(no_of_circle).ori.z = encode_double(Codes(1))
            If EntityEnd() Then
                UsePreCodes = True
                Exit Sub
            End If
        Loop
    End Sub
    ''' <summary>
    ''' Reads the header groups until the first VERTEX pair, lets ReadVertex collect the vertices,
    ''' and ends on the pair that closes the sequence.
    ''' </summary>
    Sub AssignPolyline()
        no_of_plines = no_of_plines + 1
        ReDim Preserve pline(no_of_plines)
        Do
            Codes = ReadCodes()
            With pline(no_of_plines)
                If Codes(0) = "70" Then .PlineFlag = EncodeDouble(Codes(1)) : .PlineTypes = BitsDecode(.PlineFlag)
                If Codes(0) = "71" Then .m_size = EncodeDouble(Codes(1))
                If Codes(0) = "72" Then .n_size = EncodeDouble(Codes(1))
                If Codes(0) = "73" Then .SurfMdens = EncodeDouble(Codes(1))
                If Codes(0) = "74" Then .SurfNdens = EncodeDouble(Codes(1))
                If Codes(0) = "75" Then .SurfType = EncodeDouble(Codes(1))
                ' ReadVertex returns only when Codes holds the pair that ended the last vertex,
                ' normally "0 SEQEND", which the EntityEnd test below then accepts.
                If Codes(0) = "0" And Codes(1) = "VERTEX" Then UsePreCodes = True : ReadVertex()
                If (EntityEnd()) Then
                    UsePreCodes = True
                    Exit Sub
                End If
            End With
        Loop
    End Sub
    Sub ReadVertex()
        ' Repeats while AssignPlVertex leaves a "0 VERTEX" pair in Codes. AssignPlVertex always
        ' reads a fresh pair first, so the pushback flag plays no part here.
        Do While (Codes(0) = "0" And Codes(1) = "VERTEX")
            AssignPlVertex()
        Loop
    End Sub
    ''' <summary>
    ''' Example: for two vertices, the first call fills vertex(1) and stops at "0 VERTEX"; the
    ''' second fills vertex(2), stops at "0 SEQEND" and sets EndSeq.
    ''' </summary>
    Sub AssignPlVertex()
        pline(no_of_plines).no_of_vertex += 1
        ReDim Preserve pline(no_of_plines).vertex(pline(no_of_plines).no_of_vertex)
        Do
            ' when seqend or others entities repeate
            Codes = ReadCodes()
            With pline(no_of_plines)
                If Codes(0) = "10" Then .vertex(.no_of_vertex).point.x = encode_double(Codes(1))
                If Codes(0) = "20" Then .vertex(.no_of_vertex).point.y = encode_double(Codes(1))
                If Codes(0) = "30" Then .vertex(.no_of_vertex).point.z = encode_double(Codes(1))
                If Codes(0) = "70" Then .vertex(.no_of_vertex).vertex_flag = EncodeDouble(Codes(1)) : _
                                                 .vertex(.no_of_vertex).VertexTypes = BitsDecode(.vertex(.no_of_vertex).vertex_flag)
                If Codes(0) = "71" Then .vertex(.no_of_vertex).M1 = EncodeDouble(Codes(1))
                If Codes(0) = "72" Then .vertex(.no_of_vertex).M2 = EncodeDouble(Codes(1))
                If Codes(0) = "73" Then .vertex(.no_of_vertex).M3 = EncodeDouble(Codes(1))
                If Codes(0) = "74" Then .vertex(.no_of_vertex).M4 = EncodeDouble(Codes(1))
                ' VERTEX is not in the Entity list, so without this test the next vertex's pairs
                ' would overwrite this vertex.
                If Codes(0) = "0" And Codes(1) = "VERTEX" Then Exit Do
                If (EntityEnd()) Then
                    EndSeq = True
                    Exit Sub
                End If
            End With
        Loop
        Exit Sub

    End Sub
    ''' <summary>
    ''' Recursive form: each VERTEX pair makes a nested call that adds the next vertex one level
    ''' deeper, so the depth equals the vertex count. When a nested call returns, Codes still holds
    ''' the ending pair, so EntityEnd is true at each level and the levels unwind in turn. A call
    ''' made on an ending pair adds nothing.
    ''' </summary>
    Sub AssignPlVerRe()
        If EntityEnd() = True Then UsePreCodes = True : Exit Sub
        pline(no_of_plines).no_of_vertex += 1
        ReDim Preserve pline(no_of_plines).vertex(pline(no_of_plines).no_of_vertex)
        Do
            ' when seqend or others entities repeate
            Codes = ReadCodes()
            With pline(no_of_plines)
                If Codes(0) = "10" Then .vertex(.no_of_vertex).point.x = encode_double(Codes(1))
                If Codes(0) = "20" Then .vertex(.no_of_vertex).point.y = encode_double(Codes(1))
                If Codes(0) = "30" Then .vertex(.no_of_vertex).point.z = encode_double(Codes(1))
                If Codes(0) = "70" Then .vertex(.no_of_vertex).vertex_flag = EncodeDouble(Codes(1)) : _
                                                 .vertex(.no_of_vertex).VertexTypes = BitsDecode(.vertex(.no_of_vertex).vertex_flag)
                If Codes(0) = "71" Then .vertex(.no_of_vertex).M1 = EncodeDouble(Codes(1))
                If Codes(0) = "72" Then .vertex(.no_of_vertex).M2 = EncodeDouble(Codes(1))
                If Codes(0) = "73" Then .vertex(.no_of_vertex).M3 = EncodeDouble(Codes(1))
                If Codes(0) = "74" Then .vertex(.no_of_vertex).M4 = EncodeDouble(Codes(1))
                If Codes(0) = "0" And Codes(1) = "VERTEX" Then UsePreCodes = True : AssignPlVerRe()
                If EntityEnd() Then
                    UsePreCodes = True
                    Exit Sub
                End If
            End With
        Loop
    End Sub
    ''' <summary>
    ''' The extrusion is set to (0,0,1) first. Groups 70, 90 and 210-230 are read pair by pair,
    ''' while all vertices are read in one step when the first group 10 appears.
    ''' </summary>
    Sub AssignLwPolyline()
        Dim i As Integer
        no_of_lwplines = no_of_lwplines + 1
        ReDim Preserve lwpline(no_of_lwplines)
        lwpline(no_of_lwplines).ori.x = 0
        lwpline(no_of_lwplines).ori.y = 0
        lwpline(no_of_lwplines).ori.z = 1
        Do
            Codes = ReadCodes()
            With lwpline(no_of_lwplines)
                If Codes(0) = "70" Then .PlineFlag = EncodeDouble(Codes(1)) : .PlineTypes = BitsDecode(.PlineFlag)
                If Codes(0) = "90" Then .no_of_vertex = EncodeDouble(Codes(1))
                If Codes(0) = "210" Then .ori.x = encode_double(Codes(1))
                If Codes(0) = "220" Then .ori.y = encode_double(Codes(1))
                If Codes(0) = "230" Then .ori.z = encode_double(Codes(1))
                ' Group 90 must come before the first 10; if the count is missing or zero,
                ' CheckVertexCount throws. Each vertex is a 10 pair and its 20 pair; the widths
                ' (40, 41) and bulge (42) that may follow a vertex are passed over. The first 20
                ' is taken without checking its group code.
                If Codes(0) = "10" Then
                    CheckVertexCount(.no_of_vertex)
                    ReDim .vertex(.no_of_vertex)
                    .vertex(1).x = encode_double(Codes(1))
                    Codes = ReadCodes()
                    .vertex(1).y = encode_double(Codes(1))
                    ' Example: with group 90 = 3, vertex is sized 0..3. Vertex 1 comes from the
                    ' pairs just read, and this loop fetches vertices 2 and 3, each time skipping
                    ' pairs until a 10. A count of 1 skips the loop.
                    For i = 2 To .no_of_vertex
                        Do
                            Codes = ReadCodes()
                        Loop Until Codes(0) = "10"
                        .vertex(i).x = encode_double(Codes(1))
                        Codes = ReadCodes()
                        ' If the pair after a 10 is not a 20, y stays 0 and that pair is dropped
                        ' by the next read.
                        If Codes(0) = "20" Then .vertex(i).y = encode_double(Codes(1))
                    Next i
                End If

                ' The extrusion pairs follow the vertices, so reading goes on until the next
                ' entity.
                If EntityEnd() = True Then
                    UsePreCodes = True
                    Exit Sub
                End If
            End With
        Loop
    End Sub
    ''' <summary>
    ''' Corners map by the last digit of the group code: 0 to P1, 1 to P2, 2 to P3 and 3 to P4.
    ''' </summary>
    Sub Assign3Dface()
        no_of_3dface = no_of_3dface + 1
        ReDim Preserve Dface(no_of_3dface)
        Do
            Codes = ReadCodes()
            With Dface(no_of_3dface)
                If Codes(0) = "10" Then .P1.x = encode_double(Codes(1))
                If Codes(0) = "20" Then .P1.y = encode_double(Codes(1))
                If Codes(0) = "30" Then .P1.z = encode_double(Codes(1))
                If Codes(0) = "11" Then .P2.x = encode_double(Codes(1))
                If Codes(0) = "21" Then .P2.y = encode_double(Codes(1))
                If Codes(0) = "31" Then .P2.z = encode_double(Codes(1))
                If Codes(0) = "12" Then .P3.x = encode_double(Codes(1))
                If Codes(0) = "22" Then .P3.y = encode_double(Codes(1))
                If Codes(0) = "32" Then .P3.z = encode_double(Codes(1))
                If Codes(0) = "13" Then .P4.x = encode_double(Codes(1))
                If Codes(0) = "23" Then .P4.y = encode_double(Codes(1))
                If Codes(0) = "33" Then .P4.z = encode_double(Codes(1))
                If EntityEnd() Then
                    UsePreCodes = True
                    Exit Sub
                End If
            End With
        Loop
    End Sub
    ''' <summary>
    ''' The block name from group 2 is the key GetBlockIndex looks up. The angle from group 50 goes
    ''' through EncodeDouble, and the extrusion starts at (0,0,1).
    ''' </summary>
    Sub AssignInsert()
        no_of_inserts = no_of_inserts + 1
        ReDim Preserve insert(no_of_inserts)
        insert(no_of_inserts).ori.x = 0
        insert(no_of_inserts).ori.y = 0
        insert(no_of_inserts).ori.z = 1
        Do
            Codes = ReadCodes()
            With insert(no_of_inserts)
                If Codes(0) = "2" Then .Name = Codes(1)
                If Codes(0) = "10" Then .point.x = encode_double(Codes(1))
                If Codes(0) = "20" Then .point.y = encode_double(Codes(1))
                If Codes(0) = "30" Then .point.z = encode_double(Codes(1))
                If Codes(0) = "50" Then .ang = EncodeDouble(Codes(1))
                If Codes(0) = "210" Then .ori.x = encode_double(Codes(1))
                If Codes(0) = "220" Then .ori.y = encode_double(Codes(1))
                If Codes(0) = "230" Then .ori.z = encode_double(Codes(1))
                If EntityEnd() Then
                    UsePreCodes = True
                    Exit Sub
                End If
            End With
        Loop
    End Sub
    ''' <summary>
    ''' Reads the block header (name, flag, base point). When the first listed entity name arrives,
    ''' it hands reading to ReadDxfCodes for this block's index. It returns once Codes holds "0
    ''' ENDBLK", leaving that pair pushed back for the top-level loop.
    ''' </summary>
    Sub AssignBlock()
        no_of_blocks = no_of_blocks + 1
        ReDim Preserve block(no_of_blocks)
        Do
            If UsePreCodes = True Then
                UsePreCodes = False
            Else
                Codes = ReadCodes()
            End If
            With block(no_of_blocks)
                If Codes(0) = "2" Then .Name = Codes(1)
                If Codes(0) = "70" Then .BlockFlag = EncodeDouble(Codes(1)) : .BlockTypes = BitsDecode(.BlockFlag)
                If Codes(0) = "10" Then .Base_Point.x = encode_double(Codes(1))
                If Codes(0) = "20" Then .Base_Point.y = encode_double(Codes(1))
                If Codes(0) = "30" Then .Base_Point.z = encode_double(Codes(1))
                ' ReadDxfCodes returns with "0 ENDBLK" in Codes, so the BlockEnd test on the next
                ' line ends the block in the same pass.
                If EntityEnd() = True Then UsePreCodes = True : ReadDxfCodes(no_of_blocks)
                ' For a block with no entities, ENDBLK arrives among the header pairs, which
                ' EntityEnd does not accept, so only this test ends it.
                If BlockEnd() = True Then UsePreCodes = True : Exit Sub
            End With
        Loop
    End Sub
    ''' <summary>
    ''' Block-content overload: only these five kinds are stored in the block, and the pairs of any
    ''' other entity are passed over. It has no end-of-stream test and leaves on ENDBLK with the
    ''' pair pushed back.
    ''' </summary>
    Sub ReadDxfCodes(ByVal NoOfBlock As Integer)
        Do
            If UsePreCodes = True Then
                UsePreCodes = False
            Else
                Codes = ReadCodes()
            End If
            ' As at top level, an earlier call in this pass may have replaced Codes, so several
            ' entities can be handled in one pass.
            If Codes(0) = "0" And Codes(1) = "LINE" Then AssignLine(NoOfBlock)
            If Codes(0) = "0" And Codes(1) = "CIRCLE" Then AssignCircle(NoOfBlock)
            If Codes(0) = "0" And Codes(1) = "POLYLINE" Then AssignPolyline(NoOfBlock)
            If Codes(0) = "0" And Codes(1) = "LWPOLYLINE" Then AssignLwPolyline(NoOfBlock)
            If Codes(0) = "0" And Codes(1) = "3DFACE" Then Assign3Dface(NoOfBlock)
            If BlockEnd() Then UsePreCodes = True : Exit Sub
        Loop
    End Sub
    ''' <summary>
    ''' i fixes the new entry's index. Reading also stops on ENDBLK because that name is not in the
    ''' Entity list.
    ''' </summary>
    Sub AssignLine(ByVal NoOfBlock As Integer)
        Dim i As Integer
        block(NoOfBlock).no_of_line += 1
        i = block(NoOfBlock).no_of_line
        ReDim Preserve block(NoOfBlock).Line(i)
        block(NoOfBlock).Line(i).Ori.x = 0
        block(NoOfBlock).Line(i).Ori.y = 0
        block(NoOfBlock).Line(i).Ori.z = 1
        Do
            Codes = ReadCodes()
            With block(NoOfBlock).Line(i)
                If Codes(0) = "39" Then .Thickness = encode_double(Codes(1))
                If Codes(0) = "10" Then .x1.x = encode_double(Codes(1))
                If Codes(0) = "20" Then .x1.y = encode_double(Codes(1))
                If Codes(0) = "30" Then .x1.z = encode_double(Codes(1))
                If Codes(0) = "11" Then .x2.x = encode_double(Codes(1))
                If Codes(0) = "21" Then .x2.y = encode_double(Codes(1))
                If Codes(0) = "31" Then .x2.z = encode_double(Codes(1))
                If Codes(0) = "210" Then .Ori.x = encode_double(Codes(1))
                If Codes(0) = "220" Then .Ori.y = encode_double(Codes(1))
                If Codes(0) = "230" Then .Ori.z = encode_double(Codes(1))
                If EntityEnd() Or BlockEnd() Then UsePreCodes = True : Exit Sub
            End With
        Loop
    End Sub
    ''' <summary>
    ''' Same reading as the top-level circle, diameter included, but stored in the block's array and
    ''' also stopped by ENDBLK.
    ''' </summary>
    Sub AssignCircle(ByVal NoOfBlock As Integer)
        Dim i As Integer
        block(NoOfBlock).no_of_circle += 1
        i = block(NoOfBlock).no_of_circle
        ReDim Preserve block(NoOfBlock).circle(i)
        block(NoOfBlock).circle(i).ori.x = 0
        block(NoOfBlock).circle(i).ori.y = 0
        block(NoOfBlock).circle(i).ori.z = 1
        Do
            Codes = ReadCodes()
            With block(NoOfBlock).circle(i)
                If Codes(0) = "10" Then .center.x = encode_double(Codes(1))
                If Codes(0) = "20" Then .center.y = encode_double(Codes(1))
                If Codes(0) = "30" Then .center.z = encode_double(Codes(1))
                If Codes(0) = "39" Then .thickness = encode_double(Codes(1))
                If Codes(0) = "40" Then .diameter = encode_double(Codes(1)) * 2
                If Codes(0) = "210" Then .ori.x = encode_double(Codes(1))
                If Codes(0) = "220" Then .ori.y = encode_double(Codes(1))
                If Codes(0) = "230" Then .ori.z = encode_double(Codes(1))
                If EntityEnd() Or BlockEnd() Then UsePreCodes = True : Exit Sub
            End With
        Loop
    End Sub
    ''' <summary>
    ''' Corners map as in the top-level 3DFACE reader; reading stops on a listed name or ENDBLK.
    ''' </summary>
    Sub Assign3Dface(ByVal NoOfBlock As Integer)
        Dim i As Integer
        block(NoOfBlock).no_of_3dface += 1
        i = block(NoOfBlock).no_of_3dface
        ReDim Preserve block(NoOfBlock).Dface(i)
        Do
            Codes = ReadCodes()
            With block(NoOfBlock).Dface(i)
                If Codes(0) = "10" Then .P1.x = encode_double(Codes(1))
                If Codes(0) = "20" Then .P1.y = encode_double(Codes(1))
                If Codes(0) = "30" Then .P1.z = encode_double(Codes(1))
                If Codes(0) = "11" Then .P2.x = encode_double(Codes(1))
                If Codes(0) = "21" Then .P2.y = encode_double(Codes(1))
                If Codes(0) = "31" Then .P2.z = encode_double(Codes(1))
                If Codes(0) = "12" Then .P3.x = encode_double(Codes(1))
                If Codes(0) = "22" Then .P3.y = encode_double(Codes(1))
                If Codes(0) = "32" Then .P3.z = encode_double(Codes(1))
                If Codes(0) = "13" Then .P4.x = encode_double(Codes(1))
                If Codes(0) = "23" Then .P4.y = encode_double(Codes(1))
                If Codes(0) = "33" Then .P4.z = encode_double(Codes(1))
                If EntityEnd() Or BlockEnd() Then UsePreCodes = True : Exit Sub
            End With
        Loop
    End Sub
    ''' <summary>
    ''' Reads the header groups into the block's newest polyline; on a VERTEX pair, the block form
    ''' of ReadVertex fills its vertices.
    ''' </summary>
    Sub AssignPolyline(ByVal NoOfBlock As Integer)
        Dim i As Integer
        block(NoOfBlock).no_of_plines += 1
        i = block(NoOfBlock).no_of_plines
        ReDim Preserve block(NoOfBlock).Pline(i)
        Do
            Codes = ReadCodes()
            With block(NoOfBlock).Pline(i)
                If Codes(0) = "70" Then .PlineFlag = EncodeDouble(Codes(1)) : .PlineTypes = BitsDecode(.PlineFlag)
                If Codes(0) = "71" Then .m_size = EncodeDouble(Codes(1))
                If Codes(0) = "72" Then .n_size = EncodeDouble(Codes(1))
                If Codes(0) = "73" Then .SurfMdens = EncodeDouble(Codes(1))
                If Codes(0) = "74" Then .SurfNdens = EncodeDouble(Codes(1))
                If Codes(0) = "75" Then .SurfType = EncodeDouble(Codes(1))
                If Codes(0) = "0" And Codes(1) = "VERTEX" Then UsePreCodes = True : ReadVertex(NoOfBlock)
                If EntityEnd() Or BlockEnd() Then
                    UsePreCodes = True
                    Exit Sub
                End If
            End With
        Loop
    End Sub
    Sub ReadVertex(ByVal NoOfBlock As Integer)
        Do While (Codes(0) = "0" And Codes(1) = "VERTEX")
            AssignPlVertex(NoOfBlock)
        Loop

    End Sub
    ''' <summary>
    ''' i is the block's newest polyline, the one AssignPolyline just added. Reading stops only on
    ''' the next VERTEX pair or on a pair EntityEnd accepts.
    ''' </summary>
    Sub AssignPlVertex(ByVal NoOfBlock As Integer)
        Dim i, Vi As Integer
        i = block(NoOfBlock).no_of_plines
        block(NoOfBlock).Pline(i).no_of_vertex += 1
        Vi = block(NoOfBlock).Pline(i).no_of_vertex
        ReDim Preserve block(NoOfBlock).Pline(i).vertex(Vi)

        Do
            Codes = ReadCodes()
            With block(NoOfBlock).Pline(i)
                If Codes(0) = "10" Then .vertex(.no_of_vertex).point.x = encode_double(Codes(1))
                If Codes(0) = "20" Then .vertex(.no_of_vertex).point.y = encode_double(Codes(1))
                If Codes(0) = "30" Then .vertex(.no_of_vertex).point.z = encode_double(Codes(1))
                If Codes(0) = "70" Then .vertex(.no_of_vertex).vertex_flag = EncodeDouble(Codes(1)) : _
                                                 .vertex(.no_of_vertex).VertexTypes = BitsDecode(.vertex(.no_of_vertex).vertex_flag)
                If Codes(0) = "71" Then .vertex(.no_of_vertex).M1 = EncodeDouble(Codes(1))
                If Codes(0) = "72" Then .vertex(.no_of_vertex).M2 = EncodeDouble(Codes(1))
                If Codes(0) = "73" Then .vertex(.no_of_vertex).M3 = EncodeDouble(Codes(1))
                If Codes(0) = "74" Then .vertex(.no_of_vertex).M4 = EncodeDouble(Codes(1))
                If Codes(0) = "0" And Codes(1) = "VERTEX" Then Exit Do
                If (EntityEnd()) Then
                    EndSeq = True
                    Exit Sub
                End If
            End With
        Loop
        Exit Sub

    End Sub
    ''' <summary>
    ''' Same recursion as the top-level form, adding each vertex to the block's newest polyline;
    ''' each level also stops on ENDBLK.
    ''' </summary>
    Sub AssignPlVerRe(ByVal NoOfBlock As Integer)
        If EntityEnd() = True Then UsePreCodes = True : Exit Sub
        Dim i, Vi As Integer
        i = block(NoOfBlock).no_of_plines
        block(NoOfBlock).Pline(i).no_of_vertex += 1
        Vi = block(NoOfBlock).Pline(i).no_of_vertex
        ReDim Preserve block(NoOfBlock).Pline(i).vertex(Vi)
        Do
            Codes = ReadCodes()
            With block(NoOfBlock).Pline(i)
                If Codes(0) = "10" Then .vertex(.no_of_vertex).point.x = encode_double(Codes(1))
                If Codes(0) = "20" Then .vertex(.no_of_vertex).point.y = encode_double(Codes(1))
                If Codes(0) = "30" Then .vertex(.no_of_vertex).point.z = encode_double(Codes(1))
                If Codes(0) = "70" Then .vertex(.no_of_vertex).vertex_flag = EncodeDouble(Codes(1)) : _
                                                 .vertex(.no_of_vertex).VertexTypes = BitsDecode(.vertex(.no_of_vertex).vertex_flag)
                If Codes(0) = "71" Then .vertex(.no_of_vertex).M1 = EncodeDouble(Codes(1))
                If Codes(0) = "72" Then .vertex(.no_of_vertex).M2 = EncodeDouble(Codes(1))
                If Codes(0) = "73" Then .vertex(.no_of_vertex).M3 = EncodeDouble(Codes(1))
                If Codes(0) = "74" Then .vertex(.no_of_vertex).M4 = EncodeDouble(Codes(1))
                If Codes(0) = "0" And Codes(1) = "VERTEX" Then UsePreCodes = True : AssignPlVerRe(NoOfBlock)
                If EntityEnd() Or BlockEnd() Then UsePreCodes = True : Exit Sub
            End With
        Loop
    End Sub
    ''' <summary>
    ''' The 40, 41 and 42 tests have empty bodies, so those pairs are passed over just as at top
    ''' level.
    ''' </summary>
    Sub AssignLwPolyline(ByVal NoOfBlock As Integer)
        Dim i, Vi As Integer
        block(NoOfBlock).no_of_lwplines += 1
        Vi = block(NoOfBlock).no_of_lwplines
        ReDim Preserve block(NoOfBlock).lwpline(Vi)
        block(NoOfBlock).lwpline(Vi).ori.x = 0
        block(NoOfBlock).lwpline(Vi).ori.y = 0
        block(NoOfBlock).lwpline(Vi).ori.z = 1
        Do
            Codes = ReadCodes()
            With block(NoOfBlock).lwpline(Vi)
                If Codes(0) = "70" Then .PlineFlag = EncodeDouble(Codes(1)) : .PlineTypes = BitsDecode(.PlineFlag)
                If Codes(0) = "90" Then .no_of_vertex = EncodeDouble(Codes(1))
                If Codes(0) = "40" Then
                End If
                If Codes(0) = "41" Then
                End If
                If Codes(0) = "42" Then
                End If
                If Codes(0) = "210" Then .ori.x = encode_double(Codes(1))
                If Codes(0) = "220" Then .ori.y = encode_double(Codes(1))
                If Codes(0) = "230" Then .ori.z = encode_double(Codes(1))
                If Codes(0) = "10" Then
                    CheckVertexCount(.no_of_vertex)
                    ReDim .vertex(.no_of_vertex)
                    .vertex(1).x = encode_double(Codes(1))
                    Codes = ReadCodes()
                    .vertex(1).y = encode_double(Codes(1))
                    For i = 2 To .no_of_vertex
                        Do
                            Codes = ReadCodes()
                        Loop Until Codes(0) = "10"
                        .vertex(i).x = encode_double(Codes(1))
                        Codes = ReadCodes()
                        If Codes(0) = "20" Then .vertex(i).y = encode_double(Codes(1))
                    Next i
                End If

                ' As at top level, reading goes on past the vertices to the extrusion pairs.
                If EntityEnd() = True Or BlockEnd() = True Then
                    UsePreCodes = True
                    Exit Sub
                End If
            End With
        Loop
    End Sub
    ''' <summary>
    ''' True only for a group code of "0" with a listed name: "0 SEQEND" and "0 BLOCK" match, while
    ''' "0 VERTEX", "0 ENDBLK" and "8 LINE" do not.
    ''' </summary>
    Function EntityEnd() As Boolean
        If Codes(0) <> "0" Then Return False
        For i As Integer = 0 To Entity.Length - 1
            Select Case Codes(1)
                Case Entity(i)
                    Return True
            End Select
        Next i
        Return False
    End Function
    ''' <summary>
    ''' ENDBLK is kept out of the Entity list, so code inside a block must test this as well as
    ''' EntityEnd.
    ''' </summary>
    Function BlockEnd() As Boolean
        If Codes(0) = "0" And Codes(1) = "ENDBLK" Then Return True
        Return False
    End Function
    ''' <summary>
    ''' A count below 1 or above the file's byte length is rejected before it sizes the vertex
    ''' array; the exception reaches the handler in Read.
    ''' </summary>
    Private Sub CheckVertexCount(ByVal Count As Integer)
        If Count < 1 OrElse Count > FileStream.Length Then
            Throw New InvalidDataException("Invalid vertex count " & Count & ".")
        End If
    End Sub
    ''' <summary>
    ''' Each call consumes two lines, the group code and then its value. X is declared with three
    ''' slots, but only 0 and 1 are filled.
    ''' </summary>
    Function ReadCodes() As Array
        Dim X(2) As String
        X(0) = ReadLine()
        X(1) = ReadLine()
        Return X
    End Function
    Function ReadLine() As String
        ' Trimming makes padded codes compare as written: "   10" becomes "10".
        LineInput = FileStreamReader.ReadLine().Trim()
        Return LineInput
    End Function
    Sub InitEntityStr()
        ' There are 37 names at indices 0 to 36, and a new name needs the bound raised. Any listed
        ' name ends the entity being read, so adding one changes where every Assign routine stops.
        ReDim Entity(36)
        Entity(0) = "LINE"
        Entity(1) = "CIRCLE"
        Entity(2) = "POLYLINE"
        Entity(3) = "LWPOLYLINE"
        Entity(4) = "SEQEND"
        Entity(5) = "ENDSEC"
        Entity(6) = "INSERT"
        Entity(7) = "3DFACE"
        Entity(8) = "ARC"
        Entity(9) = "MLINE"
        Entity(10) = "MTEXT"
        Entity(11) = "3DSOLID"
        Entity(12) = "ACAD_PROXY_ENTITY"
        Entity(13) = "ATTDEF"
        Entity(14) = "ATTRIB"
        Entity(15) = "BODY"
        Entity(16) = "DIMENSION"
        Entity(17) = "ELLIPSE"
        Entity(18) = "HATCH"
        Entity(19) = "IMAGE"
        Entity(20) = "LEADER"
        Entity(21) = "OLEFRAME"
        Entity(22) = "OLE2FRAME"
        Entity(23) = "POINT"
        Entity(24) = "RAY"
        Entity(25) = "BLOCK"
        Entity(26) = "REGION"
        Entity(27) = "SHAPE"
        Entity(28) = "SOLID"
        Entity(29) = "TABLE"
        Entity(30) = "TEXT"
        Entity(31) = "TOLERANCE"
        Entity(32) = "TRACE"
        Entity(33) = "VIEWPORT"
        Entity(34) = "WIPEOUT"
        Entity(35) = "XLINE"
        Entity(36) = "SPLINE"
    End Sub
    ''' <summary>
    ''' Linear search over blocks 1 to no_of_blocks; the first block with that name wins, and -1
    ''' means no match or no blocks.
    ''' </summary>
    Function GetBlockIndex(ByVal Name As String) As Integer
        For i As Integer = 1 To no_of_blocks
            If block(i).Name = Name Then Return i
        Next
        Return -1
    End Function
End Class
