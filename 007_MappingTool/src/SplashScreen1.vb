''' <summary>
''' Splash form that shows the product version, then stretches itself and its picture box by the
''' primary screen's width and height ratios to the form's design size and centers on the screen.
''' The picture box serves as a dismiss button: it swaps hover and normal images as the mouse enters
''' and leaves, and a click closes the form.
''' </summary>
Public NotInheritable Class SplashScreen1

#Region "Methods"
    Private Sub SplashScreen1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        _version.Text = Application.ProductVersion

        Dim screenHeight, screenWidth, formHeight As Integer

        Dim formWidth As Integer = Me.Width
        formHeight = Me.Height

        screenWidth = Screen.PrimaryScreen.Bounds.Width
        screenHeight = Screen.PrimaryScreen.Bounds.Height

        ' Screen-to-form ratios, e.g. a 1920-pixel screen over a 640-pixel form gives 3, tripling
        ' the button width; products round back to Integer.
        Dim WS As Double = screenWidth / formWidth
        Dim hs As Double = screenHeight / formHeight
        With Me.PictureBox1
            ' Shifting by the old size before scaling keeps the box's right and bottom edges in
            ' place, e.g. Width 100 and WS 3 moves Left back 200 while Width becomes 300.
            .Left -= .Width * (WS - 1)
            .Top -= .Height * (hs - 1)
            .Width *= WS
            .Height *= hs
        End With
        Me.Width *= WS
        Me.Height *= hs
        ' Centering has to come after the resize, because it uses the form's final size.
        Me.CenterToScreen()
    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub PictureBox1_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.MouseEnter
        Me.PictureBox1.Image = My.Resources.Got_it_Hover
    End Sub

    Private Sub PictureBox1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.MouseLeave
        Me.PictureBox1.Image = My.Resources.Got_it_Normal
    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        Me.Close()
    End Sub

#End Region

End Class
