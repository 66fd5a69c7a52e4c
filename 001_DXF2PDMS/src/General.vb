Imports System.Globalization

''' <summary>
''' What the form, the DXF reader and the macro writer share: the product's title, the user's
''' choices, the header values and entity counts of the DXF being read, and the licence.
''' </summary>
Module General
    Public ProductDesc As String = "3D DXF to PDMS/E3D"
    ' "Equi" or "Stru": the element type that WriteTrans creates.
    Public TransferType As String = "Equi"
    ' Millimetres per drawing unit (IN 25.4, MM 1) and the user's scale; encode_double applies both.
    Public UnitsFactor As Double = 25.4
    Public ScaleFactor As Double = 1
    Public DxfVersion As String = ""
    Public DxfUnits As String = ""

    ' Each count is the top index of its 1-based array in read_dxf.
    Public no_of_line, no_of_circle, no_of_plines, no_of_lwplines, no_of_3dface, no_of_inserts, no_of_blocks As Integer

    Public read_dxf As New _Read_DXF
    Public write_mac As New _Write_Mac

    ' The licence that start_license got, until stop_license gives it back.
    Private License As SSTLM.LicenseClient

    ''' <summary>
    ''' Starts a transfer from a clean state. The form's choices are left as they are.
    ''' </summary>
    Public Sub initialize()
        no_of_line = 0 : no_of_circle = 0 : no_of_plines = 0 : no_of_lwplines = 0
        no_of_3dface = 0 : no_of_inserts = 0 : no_of_blocks = 0
        DxfVersion = ""
        DxfUnits = ""
        read_dxf = New _Read_DXF
        write_mac = New _Write_Mac
    End Sub

    ''' <summary>
    ''' A DXF coordinate or size as written to the macro, e.g. "2" in inches at scale 1 gives 50.8.
    ''' </summary>
    Public Function encode_double(ByVal text As String) As Double
        Return EncodeDouble(text) * UnitsFactor * ScaleFactor
    End Function

    ''' <summary>
    ''' The plain number of a DXF group value; DXF always writes "." as decimal point.
    ''' </summary>
    Public Function EncodeDouble(ByVal text As String) As Double
        Return Double.Parse(text, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The set bits of a DXF flag as texts in ascending order: 9 gives "1", "8"; 0 gives "0".
    ''' </summary>
    Public Function BitsDecode(ByVal flag As Integer) As String()
        If flag = 0 Then Return New String() {"0"}
        Dim bits As New List(Of String)
        For i As Integer = 0 To 30
            If (flag And (1 << i)) <> 0 Then bits.Add((1 << i).ToString())
        Next
        Return bits.ToArray()
    End Function

    ''' <summary>
    ''' The VERTEX flag bit that marks the vertices of a POLYLINE flag bit: curve-fit 2 - 1,
    ''' spline-fit 4 - 8, 3D polyline 8 - 32.
    ''' </summary>
    Public Function PlineToVerMatchBit(ByVal bit As Integer) As String
        Select Case bit
            Case 2
                Return "1"
            Case 4
                Return "8"
            Case 8
                Return "32"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Whether a vertex's decoded types hold the bit; a VERTEX without a 70 group has none.
    ''' </summary>
    Public Function BitcodePresent(ByVal types() As String, ByVal bit As String) As Boolean
        If types Is Nothing Then Return False
        Return Array.IndexOf(types, bit) >= 0
    End Function

    ''' <summary>
    ''' Asks the licence manager named by the machine's SSTLM variable for a licence for this
    ''' product. A refusal is shown to the user.
    ''' </summary>
    Public Function start_license() As Boolean
        Dim client As New SSTLM.LicenseClient
        If client.Request(Environment.GetEnvironmentVariable("SSTLM"), ProductDesc) Then
            License = client
            Return True
        End If
        MsgBox("The licence manager granted no licence for " & ProductDesc & ".", MsgBoxStyle.Critical, ProductDesc)
        Return False
    End Function

    Public Sub stop_license()
        If License Is Nothing Then Exit Sub
        License.Release()
        License = Nothing
    End Sub
End Module
