Public Class AboutBox1

    Private Sub AboutBox1_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Product and Description are set once, in the .vbproj.
        Dim info As Assembly = Assembly.GetExecutingAssembly()
        lblProduct.Text = info.GetCustomAttribute(Of AssemblyProductAttribute)().Product
        lblVersion.Text = "Version " & info.GetName().Version.ToString()
        lblDescription.Text = info.GetCustomAttribute(Of AssemblyDescriptionAttribute)().Description
        Me.Title = "About " & lblProduct.Text
    End Sub

    ' OK is the Cancel button of this modal box, so a click or Esc closes it.

End Class
