''' <summary>
''' On a Button1 click, asks a PropertyPirate for this form's properties, viewed as a Form, binds
''' the returned names to ListBox1 and shows the returned string in TextBox1.
''' </summary>
Public Class Form1


    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim pirate As PropertyPirate.PropertyPirate = New PropertyPirate.PropertyPirate()
        Dim propertyList As String() = pirate.getAllProperties(Of Form)(Me)

        ListBox1.DataSource = propertyList

        TextBox1.Text = pirate.GeneratePropertyCode(Of Form)(Me)

    End Sub

    Private Sub Panel1_Paint(sender As Object, e As PaintEventArgs) Handles Panel1.Paint

    End Sub
End Class
