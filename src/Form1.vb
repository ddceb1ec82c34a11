' Writes a rewritten copy of a dropped .cvf text file, with _rv added to its name. DragEnter
' accepts file drops on Panel1. DragDrop checks the first file, asks before overwriting, then
' copies the source line by line into the new file. Until a line containing EngineData appears,
' Position lines have their first and third values negated and Direction lines have their second
' value moved 180 away from zero. Label1 flashes red for two seconds to report a rejected file or
' a finished copy.
Imports System.IO
Imports System.Text
Imports System.Globalization

Public Class Form1

    Private Sub Panel1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Panel1.DragDrop

        Dim FileList() As String
        Dim SrcFile As String
        Dim DestFile As String

        Dim Result As DialogResult
        Dim x As Integer
        Dim Ans As String
        Dim LineA() As String
        Dim i, j, Start1, Start2, Pos As Integer
        Dim ResLine As String
        Dim oldsize As Single
        Dim OldText As String
        Dim EngineFlag As Integer
        Dim x1, x2, x3 As Single
        ' Setting the culture to en-US makes Convert.ToSingle read, and Convert.ToString write, a
        ' period as the decimal separator whatever the regional settings.
        System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US", False)
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then

            ' Assign the files to an array.
            FileList = e.Data.GetData(DataFormats.FileDrop)

            ' Only the first dropped file is processed.
            SrcFile = FileList(0)
            ' Mid is 1-based, so starting at Length - 3 takes the last four characters: for
            ' C:\a.cvf (length 8) that is characters 5 to 8. The comparison is case-sensitive.
            Start1 = SrcFile.Length - 3
            If Mid(SrcFile, Start1, 4) <> ".cvf" Then
                OldText = Label1.Text
                oldsize = Label1.Font.Size
                Label1.Text = "Must be a .cvf file!"
                Label1.Font = New Font(Label1.Font.Name, 20, Label1.Font.Style, Label1.Font.Unit)
                Label1.BackColor = Color.Red
                Beep()
                ' DoEvents lets the label repaint before Sleep blocks the UI thread for two
                ' seconds; afterwards the size and text are restored and the colour is set to
                ' yellow.
                My.Application.DoEvents()
                System.Threading.Thread.Sleep(2000)
                Label1.Font = New Font(Label1.Font.Name, oldsize, Label1.Font.Style, Label1.Font.Unit)
                Label1.Text = OldText
                Label1.BackColor = Color.Yellow
                Exit Sub
            End If

            Start1 = 1
            ' Drops the four-character extension, so C:\a.cvf becomes C:\a_rv.cvf.
            Start2 = SrcFile.Length - 4
            DestFile = Mid(SrcFile, Start1, Start2) & "_rv.cvf"
            If File.Exists(DestFile) Then
                Ans = "The file " & DestFile & " already exists." & vbCrLf & "Overwrite this file?"

                Result = MessageBox.Show(Ans, "Warning", _
                     MessageBoxButtons.OKCancel)

                If Result = DialogResult.Cancel Then
                    Exit Sub

                    End If
            End If

            ' The copy is written as UTF-16 and replaces any existing file the user agreed to
            ' overwrite.
            Using SrcReader As StreamReader = New StreamReader(SrcFile), DestWriter As StreamWriter = New StreamWriter(DestFile, False, Encoding.Unicode)
                EngineFlag = 0
                Do
                    Ans = SrcReader.ReadLine
                    ResLine = Ans
                    x = -1
                    If Not Ans Is Nothing Then x = Ans.IndexOf("EngineData")
                    ' EngineFlag is never reset, so the EngineData line and every line after it
                    ' are copied unchanged.
                    If x <> -1 Then EngineFlag = 1
                    If EngineFlag = 0 Then

                        x = -1
                        If Not Ans Is Nothing Then x = Ans.IndexOf("Position")
                        If x <> -1 Then
                            Pos = Ans.IndexOf("(")
                            ' Pos is the 0-based index of the parenthesis, so Mid from Pos + 2
                            ' starts just after it; empty tokens from repeated spaces are skipped
                            ' and tokens past the third, such as the closing parenthesis, are
                            ' ignored.
                            LineA = Split(Mid(Ans, Pos + 2), " ")
                            j = 1
                            For i = 0 To LineA.Length - 1
                                If LineA(i) <> "" Then
                                    If j = 1 Then x1 = Convert.ToSingle(LineA(i)) * -1
                                    If j = 2 Then x2 = Convert.ToSingle(LineA(i))
                                    If j = 3 Then x3 = Convert.ToSingle(LineA(i)) * -1
                                    j += 1
                                End If
                            Next
                            ' Rebuilds from the text before the parenthesis, e.g. Position ( 1.5 2
                            ' -3 ) becomes Position ( -1.5 2 3 ).
                            ResLine = Mid(Ans, 1, Pos) & "( " & Convert.ToString(x1) & " " & Convert.ToString(x2) & " " & Convert.ToString(x3) & " )"
                        End If
                        x = -1
                        If Not Ans Is Nothing Then x = Ans.IndexOf("Direction")
                        If x <> -1 Then
                            Pos = Ans.IndexOf("(")
                            LineA = Split(Mid(Ans, Pos + 2), " ")
                            j = 1
                            For i = 0 To LineA.Length - 1
                                If LineA(i) <> "" Then
                                    If j = 1 Then x1 = Convert.ToSingle(LineA(i))
                                    If j = 2 Then
                                        x2 = Convert.ToSingle(LineA(i))
                                        ' Moves the value 180 away from zero: 90 becomes 270, -30
                                        ' becomes -210, 0 becomes 180.
                                        If x2 < 0.0F Then
                                            x2 = x2 - 180.0F
                                        Else
                                            x2 = x2 + 180.0F
                                        End If
                                    End If
                                    If j = 3 Then x3 = Convert.ToSingle(LineA(i))
                                    j += 1
                                End If
                            Next

                            ' If a line contains both Position and Direction, this result replaces
                            ' the Position rewrite.
                            ResLine = Mid(Ans, 1, Pos) & "( " & Convert.ToString(x1) & " " & Convert.ToString(x2) & " " & Convert.ToString(x3) & " )"
                        End If

                    End If
                    ' ReadLine returns Nothing at end of file; that last pass writes nothing and
                    ' ends the loop.
                    If Not Ans Is Nothing Then
                        DestWriter.WriteLine(ResLine)
                    End If
                Loop While Not Ans Is Nothing
                SrcReader.Close()
                DestWriter.Close()
            End Using

            OldText = Label1.Text
            oldsize = Label1.Font.Size
            Label1.Text = "Created _rv file"
            Label1.Font = New Font(Label1.Font.Name, 22, Label1.Font.Style, Label1.Font.Unit)
            Label1.BackColor = Color.Red
            Beep()
            My.Application.DoEvents()
            System.Threading.Thread.Sleep(2000)
            Label1.Font = New Font(Label1.Font.Name, oldsize, Label1.Font.Style, Label1.Font.Unit)
            Label1.Text = OldText
            Label1.BackColor = Color.Yellow
        End If
    End Sub

    Private Sub Panel1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Panel1.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' Without this the effect stays None and the drop is refused, so DragDrop does not
            ' fire.
            e.Effect = DragDropEffects.All
        End If
    End Sub
End Class
