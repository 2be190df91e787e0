' Stand-in for the installed program that the installer carries as its payload: it opens one
' small window that says so, and nothing else.
Module Program
    Sub Main()
        Dim window As New Windows.Forms.Form
        window.Text = "Installed program"
        window.Controls.Add(New Windows.Forms.Label With {.Text = "This window stands in for the installed program.", .Dock = Windows.Forms.DockStyle.Fill})
        Windows.Forms.Application.Run(window)
    End Sub
End Module
