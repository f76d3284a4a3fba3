' Builds a vertical column of rounded green buttons inside Panel1, adding one each time Button1 is
' clicked. The numButton counter sets each new button's position, text, name and tag. Every added
' button shares DynamicButton_Click, which shows its name and tag, disposes it, then calls
' RearrangeButtons.
Imports System.Drawing.Drawing2D

Public Class FrmImage
    Private yPoint As Integer
    Private numButton As Integer = 1
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        yPoint = 10
        If (numButton > 1) Then
            ' Buttons sit 45 pixels apart (40 high plus a 5 gap); for numButton = 3, yPoint = 10 +
            ' 45 * 2 = 100.
            yPoint += 45 * (numButton - 1)
        End If

        Dim myButton As New Button With {
        .Location = New Point(20, yPoint),
        .Height = 40,
        .Width = 150,
        .Text = "orden " & numButton,
        .Name = "orden" & numButton,
        .Tag = numButton
        }

        AddHandler myButton.Click, AddressOf DynamicButton_Click
        ' Runs after Width and Height are set because the rounded outline is built from them.
        RoundButton(myButton)
        Panel1.Controls.Add(myButton)
        ' The counter only grows, so numbers are not reused after a button is disposed.
        numButton += 1
    End Sub
    Private Sub DynamicButton_Click(sender As Object, e As EventArgs)
        Dim btn As Button = CType(sender, Button)
        MessageBox.Show("Button Name: " & btn.Name & vbCrLf & "Button Tag: " & btn.Tag)
        btn.Dispose()
        RearrangeButtons()
    End Sub
    Private Sub RoundButton(ByVal btn As Button)
        btn.FlatStyle = FlatStyle.Flat
        btn.FlatAppearance.BorderSize = 0
        btn.BackColor = Color.Green
        btn.ForeColor = Color.Black
        btn.Cursor = Cursors.Hand
        btn.Font = New Font("Century Gothic", 14)

        Dim p As New GraphicsPath
        p.StartFigure()
        'round corners
        p.AddArc(New Rectangle(0, 0, 20, 20), 180, 90)
        p.AddLine(10, 0, btn.Width - 20, 0)
        'top right corner
        p.AddArc(New Rectangle(btn.Width - 20, 0, 20, 20), -90, 90)
        p.AddLine(btn.Width, 20, btn.Width, btn.Height - 10)
        p.AddArc(New Rectangle(btn.Width - 25, btn.Height - 25, 25, 25), 0, 90)
        p.AddLine(btn.Width - 10, btn.Height, 20, btn.Height)
        p.AddArc(New Rectangle(0, btn.Height - 20, 20, 20), 90, 90)
        p.CloseFigure()
        ' The region clips both drawing and clicks to the rounded outline.
        btn.Region = New Region(p)
        p.Dispose()
    End Sub
    Public Sub RearrangeButtons()

    End Sub
End Class
