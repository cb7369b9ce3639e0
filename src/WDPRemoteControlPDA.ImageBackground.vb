' Builds a composite image for a PictureBox by tiling a horizontal strip of the form's background
' image across a new bitmap, then drawing a source bitmap over it with one colour keyed out so the
' background shows through.
Option Strict On
Option Explicit On

Imports Microsoft.WindowsCE.Forms
Imports Microsoft.WindowsCE

Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class WDPRemoteControlPDA
    Inherits System.Windows.Forms.Form

    Private Sub SetImageBackGround(ByVal picBox As PictureBox, ByVal Col As Color, ByVal PicPos As PictureBox, ByRef Source As Bitmap)
        Dim bmp As New Bitmap(picBox.Width, picBox.Height, System.Drawing.Imaging.PixelFormat.Format32bppRgb)
        ' The strip is taken at PicPos.Top, so the tiles match the background at that height.
        Dim r2 As New Rectangle(0, PicPos.Top, Me.picBackGround.Image.Width, picBox.Height)
        Using graphicssource As Graphics = Graphics.FromImage(bmp)
            ' With a 240-pixel box and a 100-pixel background, i runs 0, 1, 2, so three tiles
            ' cover the 40-pixel remainder.
            For i As Double = 0 To picBox.Width / picBackGround.Image.Width
                'Create the grid by redrawing the backGround 
                graphicssource.DrawImage(picBackGround.Image, CInt(0 + i * picBackGround.Image.Width), 0, r2, GraphicsUnit.Pixel)
            Next
            Dim im As New System.Drawing.Imaging.ImageAttributes
            ' Equal low and high keys make only that exact colour transparent.
            im.SetColorKey(Col, Col)
            ' Source is stretched to the full box size.
            graphicssource.DrawImage(Source, New Rectangle(0, 0, picBox.Width, picBox.Height), 0, 0, Source.Width, Source.Height, GraphicsUnit.Pixel, im)
        End Using
        picBox.Image = bmp
    End Sub

End Class
