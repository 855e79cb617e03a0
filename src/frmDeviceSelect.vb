Imports System.Windows.Forms

Public Class frmDeviceSelect
    Private Const RBWIDTH As Integer = 40
    Private Const LMARGIN As Integer = 20
    Private Const RMARGIN As Integer = 10

    Private WithEvents sys As New QD02System

    Private Sub SelectDevice(ByVal logaddr As Integer)
        Dim f As New frmQD02(logaddr)
        f.Show()
        ' Exit this form once the selection has been made, after the click that made it is handled
        Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
    End Sub

    ''' <summary>
    ''' The button text is its address, "0" to "7", converted to Integer here.
    ''' </summary>
    Private Sub rbDeviceSelectHandler(ByVal sender As Object, ByVal e As EventArgs)
        ' Only the selected radio button fires this event when checked
        SelectDevice(CType(sender, RadioButton).Text)
    End Sub

    ' Receive a System Error event from the QD02System object.
    ' Put up a message box with the error message, wait for the OK button, then quit.
    Private Sub ErrorHandler(ByVal ErrCode As Integer, ByVal ErrMsg As String) Handles sys.SystemError
        MsgBox(ErrMsg, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "QD02 Error")
        Application.Exit()
    End Sub

    Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) _
        Handles MyBase.Load
        ' Locate all the QD02 boards.
        ' If there is only one, bypass this form and go directly to it,
        ' otherwise present a selection list.
        ' Radio buttons are used to present the list because they allow the individual
        ' items to be enabled or disabled.

        Dim mask As Integer = sys.EnumerateRinglights()
        ' Holds the last enabled address, used only when exactly one board was found.
        Dim onlydev As Integer
        Dim devcount As Integer = 0

        Dim gb As New GroupBox
        With gb
            .Text = "Select QB02 Device"
            .Location = New Point(RMARGIN, RMARGIN)
            .Size = New System.Drawing.Size(420, 50)
        End With
        For i As Integer = 0 To QD02Api.MAX_NUM_DEVICES - 1
            Dim rb As New RadioButton
            rb.Text = i.ToString
            ' Buttons sit 50 pixels apart, so address 7 starts at x = 370 and ends at 410, inside
            ' the 420-wide group box.
            rb.Location = New Point(LMARGIN + i * 50, LMARGIN)
            rb.Width = RBWIDTH
            ' Bit i of the mask marks a board at address i; e.g. mask 5 (binary 101) enables only
            ' addresses 0 and 2.
            rb.Enabled = (mask And 1 << i) <> 0
            If rb.Enabled Then
                AddHandler rb.CheckedChanged, AddressOf rbDeviceSelectHandler
                devcount += 1
                onlydev = i
            End If
            gb.Controls.Add(rb)
        Next i
        Me.Controls.Add(gb)

        ' With no boards, every button stays disabled and nothing can be chosen.
        If devcount = 1 Then
            SelectDevice(onlydev)
        End If
    End Sub

End Class
