Imports System.Windows.Forms

''' <summary>
''' Example: shows a new xcProperty in a PropertyGrid.
''' </summary>
Module Program
    Sub Main()
        Dim form As New Form With {.Text = "xcProperty", .Width = 420, .Height = 520}
        form.Controls.Add(New PropertyGrid With {.Dock = DockStyle.Fill, .SelectedObject = New Global.xcProperty.xcProperty()})
        Application.Run(form)
    End Sub
End Module
