Imports System.IO
Public Class ProdName

    ''' <summary>
    ''' Folder of the running executable, without a trailing backslash; every path below appends a
    ''' name that starts with one.
    ''' </summary>
    Public app As String = Application.StartupPath
    ''' <summary>
    ''' Set by Load from the ini's ninth line; stays Nothing if Load fails before reaching it.
    ''' </summary>
    Public ReadMe As String

    Private Sub FExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FExit.Click
        End
    End Sub

    Private Sub ProdName_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Starts with one empty slot; ReDim Preserve at index cntr then grows the array by one per
        ' line read, keeping earlier lines.
        Dim data() As String = New String() {""}
        Dim cntr As Integer
        Dim words() As String
        Dim Separator() As Char = "="
        Try
            If System.IO.File.Exists(app & "\splash.jpg") Then
                Me.BackgroundImage = Bitmap.FromStream(System.IO.File.OpenRead(app & "\splash.jpg"))
            End If
            FileOpen(1, app & "\product.ini", OpenMode.Input)
            Do While Not EOF(1)                           ' Loop until end of file.
                ReDim Preserve data(cntr)
                data(cntr) = LineInput(1)                 ' Read line into variable.
                cntr = cntr + 1
            Loop
            ' Lines are picked by fixed position: index 7 is the name, 3 the version and 8 the
            ' readme, and a shorter file raises an index error caught below. Splitting on "="
            ' keeps only the text before any second "=", so "Name = Foo" gives "Foo" after Trim.
            words = data(7).Split(Separator)
            PrdName.Text = words(1).Trim
            words = data(3).Split(Separator)
            PrVersion.Text = " Version " & Trim(words(1))
            IClient.Text = "2. Install " & PrdName.Text

            words = data(8).Split(Separator)
            ReadMe = Trim(words(1))

            FileClose(1)
        Catch exp As Exception
            MsgBox(exp.Message)
            ' An error skips the close above, so file number 1 is closed here as well.
            FileClose(1)
        End Try

    End Sub

    Private Sub ReadMeFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReadMeFirst.Click

        ' StartupPath has no trailing backslash, so the ini value must start with one, e.g.
        ' "\Readme.pdf".
        Try
            System.Diagnostics.Process.Start(app & ReadMe)
        Catch exp As Exception
            MsgBox(exp.Message)
        End Try
    End Sub

    Private Sub ISSTLM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ISSTLM.Click
        Try
            ' A missing setup program raises an exception whose message is shown.
            System.Diagnostics.Process.Start(app & "\SSTLM\Setup.exe")
        Catch exp As Exception
            MsgBox(exp.Message)
        End Try

    End Sub

    Private Sub IClient_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IClient.Click

        Try
            System.Diagnostics.Process.Start(app & "\Client\Setup.exe")
        Catch exp As Exception
            MsgBox(exp.Message)
        End Try


    End Sub
End Class
