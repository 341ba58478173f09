Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Web

''' <summary>
''' Builds verification-code images and returns the encoded bytes, so a handler can write them
''' straight to the response.
''' </summary>
Public Class VerificationCodeImage

    ''' <summary>
    ''' Draws checkCode on a noisy background and returns the image encoded as JPEG or GIF. The
    ''' height is always 22 px and the width grows by 12.5 px per character.
    ''' </summary>
    Public Shared Function CreateVerificationCodeImage(ByVal checkCode As String, _
                                                       ByVal format As String) As Byte()
        Dim Ms As MemoryStream
        Dim myimage As Bitmap
        ' Width is rounded up. For example, 4 characters give 50 px and 5 characters give
        ' 62.5, so 63 px. An empty code gives width 0, which the Bitmap constructor rejects
        ' with an ArgumentException.
        myimage = New Bitmap(CInt(Math.Ceiling(checkCode.Length * 12.5)), 22)

        Dim g As Graphics = Graphics.FromImage(myimage)

        ' The Finally block disposes the Graphics and the Bitmap on every path, including when
        ' Save or a bad format argument throws.
        Try
            Dim random As Random = New Random()

            'Clear background of pic
            g.Clear(Color.White)

            'Fill disturbing line at random.
            Dim i As Integer = 0
            Dim x1, x2, y1, y2 As Integer

            ' The 25 noise lines are drawn before the text, so the characters sit on top of
            ' them.
            For i = 0 To 24
                x1 = random.Next(myimage.Width)
                x2 = random.Next(myimage.Width)
                y1 = random.Next(myimage.Height)
                y2 = random.Next(myimage.Height)

                Using pen As New Pen(Color.Silver)
                    g.DrawLine(pen, x1, y1, x2, y2)
                End Using
            Next

            Dim font As Font = New Font("Arial", 12, FontStyle.Bold Or FontStyle.Italic)
            Dim rect As Rectangle = New Rectangle(0, 0, myimage.Width, myimage.Height)
            ' The gradient runs from blue to dark red across the whole image, tilted 1.2
            ' degrees.
            Dim brush As LinearGradientBrush = New LinearGradientBrush(rect, Color.Blue, Color.DarkRed, 1.2F, True)
            ' A 2 px offset keeps the first character clear of the border drawn later.
            g.DrawString(checkCode, font, brush, 2, 2)
            font.Dispose()
            brush.Dispose()

            'Draw dots at random.
            For i = 0 To 99
                Dim x, y As Integer
                x = random.Next(myimage.Width)
                y = random.Next(myimage.Height)

                ' The dots are set after the text, so they can land on the characters.
                ' random.Next is never negative, so the alpha byte FromArgb takes from the
                ' high bits stays between 0 and 127.
                myimage.SetPixel(x, y, Color.FromArgb(random.Next))
            Next

            'Draw borderline
            Using pen As New Pen(Color.Silver)
                g.DrawRectangle(pen, 0, 0, myimage.Width - 1, myimage.Height - 1)
            End Using

            'save image
            Ms = New MemoryStream

            ' Only "jpg" or "jpeg" gives JPEG, in any letter case. Any other value, such as
            ' "png", gives GIF. A Nothing format throws here, and the Finally block still
            ' runs.
            If format.ToLower = "jpg" Or format.ToLower = "jpeg" Then
                myimage.Save(Ms, Imaging.ImageFormat.Jpeg)
            Else
                myimage.Save(Ms, Imaging.ImageFormat.Gif)
            End If

            ' ToArray copies the bytes before the Finally block disposes the bitmap.
            Return Ms.ToArray
        Finally
            g.Dispose()
            myimage.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns one of ten fixed GIF byte arrays, picked by i in the order they are added (0 to
    ''' 9). Any other i makes ArrayList.Item throw ArgumentOutOfRangeException. The list is
    ''' rebuilt on every call.
    ''' </summary>
    Public Shared Function GifImage(ByVal i As Integer) As Byte()
        ' These three values are spliced into the same position of every array, so changing
        ' one changes all ten images.
        Dim GifMagicNum As Byte = 51
        Dim byte1, byte2 As Byte
        byte1 = 0
        byte2 = 255
        Dim gifImages As New ArrayList

        gifImages.Add(New Byte() { _
                 &H47, &H49, &H46, &H38, &H39, &H61, &H5, _
                 &H0, &H7, &H0, &H80, &H1, &H0, _
                 GifMagicNum, byte1, byte2, _
                 &HFF, &HFF, &HFF, &H21, &HF9, _
                 &H4, &H1, &H0, &H0, &H1, _
                 &H0, &H2C, &H0, &H0, &H0, _
                 &H0, &H5, &H0, &H7, &H0, _
                 &H0, &H2, &HA, &H8C, &HF, _
                 &H69, &H10, &HDC, &HFF, &H5C, _
                 &H72, &H27, &H14, &H0, &H3B})

        gifImages.Add(New Byte() { _
                 &H47, &H49, &H46, &H38, &H39, &H61, &H5, _
                 &H0, &H7, &H0, &H80, &H0, &H0, _
                 GifMagicNum, byte1, byte2, _
                 &HFF, &HFF, &HFF, &H21, &HF9, _
                 &H4, &H1, &H0, &H0, &H1, _
                 &H0, &H2C, &H0, &H0, &H0, _
                 &H0, &H5, &H0, &H7, &H0, _
                 &H0, &H2, &H8, &H8C, &H1F, _
                 &H80, &H7A, &H6C, &H9E, &HD0, _
                 &H29, &H0, &H3B})

        gifImages.Add(New Byte() { _
                 &H47, &H49, &H46, &H38, &H39, &H61, &H5, _
                 &H0, &H7, &H0, &H80, &H1, &H0, _
                 GifMagicNum, byte1, byte2, _
                 &HFF, &HFF, &HFF, &H21, &HF9, _
                 &H4, &H1, &H0, &H0, &H1, _
                 &H0, &H2C, &H0, &H0, &H0, _
                 &H0, &H5, &H0, &H7, &H0, _
                 &H0, &H2, &HA, &H8C, &HF, _
                 &H79, &H1, &H96, &HCD, &HD6, _
                 &H5B, &HA6, &H0, &H0, &H3B})

        gifImages.Add(New Byte() { _
                 &H47, &H49, &H46, &H38, &H39, &H61, &H5, _
                 &H0, &H7, &H0, &H80, &H1, &H0, _
                 GifMagicNum, byte1, byte2, _
                 &HFF, &HFF, &HFF, &H21, &HF9, _
                 &H4, &H1, &H0, &H0, &H1, _
                 &H0, &H2C, &H0, &H0, &H0, _
                 &H0, &H5, &H0, &H7, &H0, _
                 &H0, &H2, &HA, &H8C, &HF, _
                 &H79, &H1, &H96, &H8D, &H9C, _
                 &H5A, &HA1, &H0, &H0, &H3B})

        gifImages.Add(New Byte() { _
                 &H47, &H49, &H46, &H38, &H39, &H61, &H5, _
                 &H0, &H7, &H0, &H80, &H1, &H0, _
                 GifMagicNum, byte1, byte2, _
                 &HFF, &HFF, &HFF, &H21, &HF9, _
                 &H4, &H1, &H0, &H0, &H1, _
                 &H0, &H2C, &H0, &H0, &H0, _
                 &H0, &H5, &H0, &H7, &H0, _
                 &H0, &H2, &H9, &H8C, &HF, _
                 &H91, &HCA, &HBC, &H0, &H4F, _
                 &H93, &H5, &H0, &H3B})

        gifImages.Add(New Byte() { _
                 &H47, &H49, &H46, &H38, &H39, &H61, &H5, _
                 &H0, &H7, &H0, &H80, &H1, &H0, _
                 GifMagicNum, byte1, byte2, _
                 &HFF, &HFF, &HFF, &H21, &HF9, _
                 &H4, &H1, &H0, &H0, &H1, _
                 &H0, &H2C, &H0, &H0, &H0, _
                 &H0, &H5, &H0, &H7, &H0, _
                 &H0, &H2, &HA, &H8C, &HF, _
                 &H69, &H70, &H91, &H8C, &H96, _
                 &H6A, &HA1, &H0, &H0, &H3B})

        gifImages.Add(New Byte() { _
                 &H47, &H49, &H46, &H38, &H39, &H61, &H5, _
                 &H0, &H7, &H0, &H80, &H0, &H0, _
                 GifMagicNum, byte1, byte2, _
                 &HFF, &HFF, &HFF, &H21, &HF9, _
                 &H4, &H1, &H0, &H0, &H1, _
                 &H0, &H2C, &H0, &H0, &H0, _
                 &H0, &H5, &H0, &H7, &H0, _
                 &H0, &H2, &HA, &H8C, &HF, _
                 &H69, &H70, &H91, &HEC, &HA2, _
                 &H53, &H2D, &H14, &H0, &H3B})

        gifImages.Add(New Byte() { _
                 &H47, &H49, &H46, &H38, &H39, &H61, &H5, _
                 &H0, &H7, &H0, &H80, &H1, &H0, _
                 GifMagicNum, byte1, byte2, _
                 &HFF, &HFF, &HFF, &H21, &HF9, _
                 &H4, &H1, &H0, &H0, &H1, _
                 &H0, &H2C, &H0, &H0, &H0, _
                 &H0, &H5, &H0, &H7, &H0, _
                 &H0, &H2, &H9, &H8C, &HF, _
                 &H79, &H1, &HDB, &HF6, &HD8, _
                 &H5A, &H5, &H0, &H3B})

        gifImages.Add(New Byte() { _
                 &H47, &H49, &H46, &H38, &H39, &H61, &H5, _
                 &H0, &H7, &H0, &H80, &H1, &H0, _
                 GifMagicNum, byte1, byte2, _
                 &HFF, &HFF, &HFF, &H21, &HF9, _
                 &H4, &H1, &H0, &H0, &H1, _
                 &H0, &H2C, &H0, &H0, &H0, _
                 &H0, &H5, &H0, &H7, &H0, _
                 &H0, &H2, &HA, &H8C, &HF, _
                 &H69, &H10, &HDC, &HDA, &HE2, _
                 &H73, &H27, &H14, &H0, &H3B})

        gifImages.Add(New Byte() { _
                 &H47, &H49, &H46, &H38, &H39, &H61, &H5, _
                 &H0, &H7, &H0, &H80, &H0, &H0, _
                 GifMagicNum, byte1, byte2, _
                 &HFF, &HFF, &HFF, &H21, &HF9, _
                 &H4, &H1, &H0, &H0, &H1, _
                 &H0, &H2C, &H0, &H0, &H0, _
                 &H0, &H5, &H0, &H7, &H0, _
                 &H0, &H2, &HA, &H8C, &HF, _
                 &H69, &H10, &HDC, &H8A, &H16, _
                 &H3C, &HA1, &H0, &H0, &H3B})

        Return CType(gifImages.Item(i), Byte())

    End Function

End Class
