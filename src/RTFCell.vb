' A RichTextBox with word wrap off that paints its own content onto any Graphics through the
' EM_FORMATRANGE message. RenderTo draws into an offscreen bitmap the size of the target rectangle
' and then copies it across, while RenderToDirect converts pixels to twips and asks the control to
' format and render the whole text into the device context.
Option Explicit On 

Imports System
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Public Class RTFCell
    Inherits System.Windows.Forms.RichTextBox

    <DllImport("USER32.DLL", EntryPoint:="SendMessage", CharSet:=CharSet.Auto)> _
    Public Shared Function SendMessageFormatRange(ByVal hWnd As IntPtr, ByVal wMsg As Int32, ByVal wParam As Int32, ByRef lParam As FORMATRANGE) As IntPtr

    End Function

    Private Const WM_USER As Integer = &H400
    Private Const EM_FORMATRANGE As Integer = WM_USER + 57

    <StructLayout(LayoutKind.Sequential)> _
    Structure FORMATRANGE
        Dim hdc As IntPtr
        Dim hdcTarget As IntPtr
        Dim rc As Rectangle
        Dim rcPage As Rectangle
        Dim cpMin As Integer
        Dim cpMax As Integer
    End Structure

    Sub New()
        MyBase.WordWrap = False
    End Sub


    Public Sub RenderTo(ByVal g As Graphics, ByVal rc As Rectangle)

        Dim bmp As New Bitmap(rc.Width, rc.Height)
        Dim rcImage As New Rectangle(0, 0, rc.Width, rc.Height)
        Dim gImage As Graphics = Graphics.FromImage(bmp)

        RenderToDirect(gImage, rcImage)

        g.DrawImage(bmp, rc, rcImage, GraphicsUnit.Pixel)

        gImage.Dispose()
        bmp.Dispose()

    End Sub


    Public Sub RenderToDirect(ByVal g As Graphics, ByVal rc As Rectangle)

        ' Twips are 1440 per inch, so at 96 DPI X=10 becomes 150 and Width=100 becomes
        ' 150+1500=1650. Width and Height end up holding right and bottom, which fits the native
        ' RECT field order.
        rc.X = CInt(rc.X * 1440 / g.DpiX)
        rc.Y = CInt(rc.Y * 1440 / g.DpiY)
        rc.Width = CInt(rc.X + (rc.Width * 1440 / g.DpiX))
        rc.Height = CInt(rc.Y + (rc.Height * 1440 / g.DpiY))

        Dim hdc As IntPtr = g.GetHdc
        Dim fmtRng As FORMATRANGE

        With fmtRng
            .hdc = hdc
            .hdcTarget = hdc
            .rc = rc
            .rcPage = rc
            .cpMin = 0
            ' A range from 0 to -1 covers all of the text.
            .cpMax = -1
        End With

        ' wParam 1 renders the text; the zero-wParam call after it only measures.
        SendMessageFormatRange(Me.Handle, EM_FORMATRANGE, 1, fmtRng)
        SendMessageFormatRange(Me.Handle, EM_FORMATRANGE, 0, Nothing)
        ' The Graphics cannot be drawn with again until its HDC is released.
        g.ReleaseHdc(hdc)

    End Sub

End Class 'rtfcell
