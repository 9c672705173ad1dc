Imports System.Drawing

''' <summary>
''' The verify-code image: a random four-digit code drawn as a PNG, kept in Session("_verifycode")
''' for the login form, or in Session("_regverifycode") for the register form (t=reg).
''' </summary>
Public Class VerifyCode
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim code As String = New Random().Next(10000).ToString("0000")
        Session(IIf(Request("t") = "reg", "_regverifycode", "_verifycode")) = code
        Using bmp As New Bitmap(60, 20), g As Graphics = Graphics.FromImage(bmp), f As New Font(FontFamily.GenericSansSerif, 11, FontStyle.Bold)
            g.Clear(Color.White)
            For i As Integer = 0 To code.Length - 1
                g.DrawString(code.Substring(i, 1), f, Brushes.Black, i * 14 + 2, 1)
            Next
            Using ms As New IO.MemoryStream
                bmp.Save(ms, Imaging.ImageFormat.Png)
                Response.ContentType = "image/png"
                Response.BinaryWrite(ms.ToArray())
            End Using
        End Using
    End Sub
End Class
