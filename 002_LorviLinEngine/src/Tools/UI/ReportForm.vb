' Shows one shared report window that lists text entries, each with an optional image, in a
' two-column TableLayoutPanel. GetInstance creates the window on first use and returns it on later
' calls. Terminate closes and disposes it and clears the shared field, so the next GetInstance
' call builds a new one. The form can be dragged by its body, picture or table, and closes through
' the OK button, Escape or Enter.
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace Tools.UI
Public Class ReportForm

#Region "Constructors"

    ''' <summary>
    ''' Sending WM_NCLBUTTONDOWN with HT_CAPTION after releasing mouse capture makes Windows move
    ''' the form as if its title bar were being dragged.
    ''' </summary>
    Private Const WM_NCLBUTTONDOWN As Integer = &HA1
    Private Const HT_CAPTION As Integer = &H2

    Private Shared _currentInstance As ReportForm

    Private Sub New()

        Dim currentCi As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture  ' get the current culture
        Threading.Thread.CurrentThread.CurrentUICulture = Common.Language.LangManager.LorviLinUICulture

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Panel1.BorderColor = Pens.Black

        Threading.Thread.CurrentThread.CurrentUICulture = currentCi
    End Sub

#End Region

    Friend Shared Function GetInstance() As ReportForm
        If _currentInstance Is Nothing Then
            _currentInstance = New ReportForm()
        End If

        Return _currentInstance
    End Function


#Region "Events"

    Private Sub CleanWaitForm_MouseDown(sender As Object, e As MouseEventArgs)
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            NativeAPI.ReleaseCapture()
            NativeAPI.SendMessage(Me.Handle, WM_NCLBUTTONDOWN, HT_CAPTION, "0")
        End If
    End Sub

    Private Sub CleanWaitForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AddHandler Me.MouseDown, AddressOf CleanWaitForm_MouseDown
        AddHandler Me.PictureBox1.MouseDown, AddressOf CleanWaitForm_MouseDown
        AddHandler Me.TableLayoutPanel1.MouseDown, AddressOf CleanWaitForm_MouseDown
    End Sub

#End Region

    Friend Sub AddEntries(values As List(Of Tuple(Of String, Image)))
        Me.SuspendLayout()
        ' Hiding the table and suspending layout while rows are added avoids laying out the table
        ' again after every entry.
        Me.TableLayoutPanel1.Visible = False
        Me.TableLayoutPanel1.SuspendLayout()

        For Each value In values
            AddEntry(value.Item1, value.Item2)
        Next

        Me.TableLayoutPanel1.ResumeLayout()
        Me.TableLayoutPanel1.Visible = True
        Me.ResumeLayout()

    End Sub

    Private Sub AddEntry(txt As String, Optional ByRef img As Image = Nothing)
        If img IsNot Nothing Then
            ' Entries go into the last row, with the image in column 0 and the label in column 1,
            ' then RowCount grows so the next entry starts a new row. For example, with RowCount 1
            ' the first entry fills row 0 and RowCount becomes 2.
            Me.TableLayoutPanel1.Controls.Add(GetPictureBox(img), 0, Me.TableLayoutPanel1.RowCount - 1)
        End If
        Dim label As New Label With
            {
                .Text = txt,
                .MaximumSize = New Size(Me.TableLayoutPanel1.GetColumnWidths()(1), 0),
                .AutoSize = True,
                .Padding = New System.Windows.Forms.Padding(0, 0, 0, 4)
                 }
        Me.TableLayoutPanel1.Controls.Add(label, 1, Me.TableLayoutPanel1.RowCount - 1)

        Me.TableLayoutPanel1.RowCount += 1
    End Sub

    Private Sub Terminate()
        If _currentInstance IsNot Nothing Then
            If Not _currentInstance.IsDisposed Then
                _currentInstance.Close()
                _currentInstance.Dispose()
                _currentInstance = Nothing
            End If
        End If
    End Sub

    Private Function GetPictureBox(image As Image) As PictureBox
        Dim pctBox As New PictureBox

        With pctBox
            .Image = image
            .TabStop = False
            .SizeMode = PictureBoxSizeMode.AutoSize
            .Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        End With

        Return pctBox


    End Function

    Private Sub OkButton_Click(sender As Object, e As EventArgs) Handles OkCancelButton.Click
        Terminate()
    End Sub

    Private Sub Form_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        If AscW(e.KeyChar) = 27 Then
            Terminate()
        ElseIf AscW(e.KeyChar) = 13 Then
            Terminate()
        End If
    End Sub

End Class
End Namespace
