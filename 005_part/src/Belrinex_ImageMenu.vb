' An owner-drawn menu item that draws a 16 by 16 image to the left of its text, with any shortcut
' right-aligned. OnMeasureItem and OnDrawItem share the same margin constants, so the measured
' width and the painted layout agree. Disabled items draw an embossed grey copy of the image,
' which is built lazily and cached in pNonImage. Setting ImageFile or disposing the item releases
' that cache. Pic style limits the selection highlight to the text area and frames the image,
' while Normal style highlights the whole row.
Imports System.ComponentModel

Public Class Belrinex_ImageMenu
    Inherits MenuItem


    Public Enum MenuStyle
        Normal
        Pic
    End Enum

    Private Const pCon_imageHeight As Integer = 16
    Private Const pCon_imageWidth As Integer = 16

    Private Const pCon_topMargin As Integer = 1
    Private Const pCon_leftMargin As Integer = 2
    Private Const pCon_ImageTextSpace As Integer = 4
    Private Const pCon_rightMargin As Integer = 20


    ''' <summary>
    ''' textLeft is 2 + 16 + 4 = 22 pixels from the item's left edge. widthExceptText adds the 20
    ''' pixel right margin, giving 42, which is added to the measured text width.
    ''' </summary>
    Private Const textLeft As Integer = pCon_leftMargin + pCon_imageWidth + pCon_ImageTextSpace
    Private Const widthExceptText As Integer = pCon_leftMargin + pCon_imageWidth + pCon_ImageTextSpace + pCon_rightMargin

    ''' <summary>
    ''' This is 20, two pixels left of where the text starts, so a Pic-style highlight begins just
    ''' before the text and leaves the image column unhighlighted.
    ''' </summary>
    Private Const selectedColorLeft As Integer = pCon_leftMargin + pCon_imageWidth + pCon_ImageTextSpace - 2

    Private pimage As Image
    Private pmenuStyle As MenuStyle
    Private pNonImage As Image
    Private piIndex As Integer
    Private psItemData As String


    Public Property ItemData() As String
        Get
            Return psItemData
        End Get
        Set(ByVal Value As String)
            psItemData = Value
        End Set
    End Property


    Public Property ItemIndex() As Integer
        Get
            Return piIndex
        End Get
        Set(ByVal Value As Integer)
            piIndex = Value
        End Set
    End Property
    Public Property Style() As MenuStyle
        Get
            Return pmenuStyle
        End Get
        Set(ByVal Value As MenuStyle)
            pmenuStyle = Value
        End Set
    End Property

    Public Property ImageFile() As Image
        Get
            Return (pimage)
        End Get
        Set(ByVal Value As Image)
            ' The cached disabled image was made from the old image, so it is dropped here and
            ' NonImage rebuilds it from the new one on the next disabled draw. The old pimage
            ' itself is not disposed.
            If Not pNonImage Is Nothing Then
                pNonImage.Dispose()
                pNonImage = Nothing
            End If
            pimage = Value
        End Set
    End Property

    ''' <summary>
    ''' The image is built on first use and then reused; it is Nothing while no image is set.
    ''' </summary>
    Private ReadOnly Property NonImage() As Image
        Get
            If pNonImage Is Nothing Then
                pNonImage = CreateNonImage(pimage)
            End If
            Return pNonImage
        End Get
    End Property


    Public Sub New(ByVal text As String)
        MyBase.New(text)
        ' OwnerDraw makes the menu call OnMeasureItem and OnDrawItem below instead of drawing the
        ' item itself.
        Me.OwnerDraw = True
        Me.pmenuStyle = MenuStyle.Pic
    End Sub


    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If Not pNonImage Is Nothing Then
            pNonImage.Dispose()
            pNonImage = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub


    Protected Overrides Sub OnMeasureItem(ByVal e As MeasureItemEventArgs)
        Dim format As New StringFormat
        MyBase.OnMeasureItem(e)
        Dim text As String = Me.Text
        ' The shortcut name is appended with no separator, so only its width counts. The right
        ' margin in widthExceptText provides the gap where OnDrawItem right-aligns it.
        If (Me.ShowShortcut AndAlso (Me.Shortcut <> Shortcut.None)) Then
            text = text + TypeDescriptor.GetConverter(GetType(Keys)).ConvertToString(CType(Me.Shortcut, Keys))
        End If
        format.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show
        ' An Integer.MaxValue layout width keeps the text on one line. The Show hotkey prefix
        ' matches the drawing code, so an ampersand is measured the way it is painted.
        e.ItemWidth = CInt(e.Graphics.MeasureString(text, SystemInformation.MenuFont, Integer.MaxValue, format).Width) + widthExceptText
        format.Dispose()
        ' The height is the larger of the font height and the image height, plus 2. For example, a
        ' 15 pixel font gives 18.
        e.ItemHeight = System.Math.Max(SystemInformation.MenuFont.Height, pCon_imageHeight) + 2
    End Sub


    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        MyBase.OnDrawItem(e)
        Dim foreColor As Color
        If ((e.State And DrawItemState.Disabled) <> DrawItemState.None) Then
            e.Graphics.FillRectangle(SystemBrushes.Menu, e.Bounds)
            foreColor = SystemColors.ControlDark
        Else
            If (e.State And DrawItemState.Selected) = DrawItemState.None Then
                e.Graphics.FillRectangle(SystemBrushes.Menu, e.Bounds)
                foreColor = SystemColors.MenuText
            Else
                ' And binds tighter than Or, so the whole row is highlighted when the style is
                ' Normal, or when there is no image and the item is unchecked. Otherwise the
                ' highlight starts at selectedColorLeft.
                If pmenuStyle = MenuStyle.Normal Or pimage Is Nothing And Checked = False Then
                    e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
                Else
                    e.Graphics.FillRectangle(SystemBrushes.Highlight, selectedColorLeft, e.Bounds.Top, e.Bounds.Width - selectedColorLeft, e.Bounds.Height)
                End If
                foreColor = SystemColors.HighlightText
            End If
        End If
        Dim itemloc As New Point
        itemloc.X = e.Bounds.Left + pCon_leftMargin
        ' This centres the image vertically. A 19 pixel row gives (19 - 16) / 2 = 1.5, a Double
        ' that CInt rounds to 2.
        itemloc.Y = CInt((e.Bounds.Top + ((e.Bounds.Height - pCon_imageHeight) / 2)))
        If Not pimage Is Nothing Then
            DrawMenuImage(e, pimage, itemloc.X, itemloc.Y)
        End If
        Dim format As New StringFormat
        format.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show
        Dim textloc As New PointF
        textloc.X = e.Bounds.Left + textLeft
        textloc.Y = CInt((e.Bounds.Top + ((e.Bounds.Height - SystemInformation.MenuFont.Height) / 2)))
        Dim foreBrush As System.Drawing.Brush = New SolidBrush(foreColor)
        DrawMenuText(e, Text, foreBrush, textloc, format)
        ' The shortcut is placed so that it ends 20 pixels left of the item's right edge.
        If (Me.ShowShortcut And Not (Me.Shortcut = Shortcut.None)) Then
            Dim str As String = TypeDescriptor.GetConverter(GetType(Keys)).ConvertToString(CType(Me.Shortcut, Keys))
            Dim width As Integer = CInt(e.Graphics.MeasureString(str, SystemInformation.MenuFont, Integer.MaxValue, format).Width)
            textloc.X = e.Bounds.Right - width - pCon_rightMargin
            DrawMenuText(e, str, foreBrush, textloc, format)
        End If
        foreBrush.Dispose()
        format.Dispose()
    End Sub

    Private Shared Sub DrawMenuText(ByVal e As DrawItemEventArgs, ByVal Text As String, ByVal TextBrush As Brush, ByVal point As PointF, ByVal sfData As StringFormat)
        ' Disabled text is drawn twice: first a light copy offset by one pixel, then the
        ' ControlDark foreground on top, which gives an etched look.
        If (e.State And DrawItemState.Disabled) <> DrawItemState.None Then
            e.Graphics.DrawString(Text, SystemInformation.MenuFont, SystemBrushes.ControlLightLight, point.X + 1, point.Y + 1, sfData)
        End If
        e.Graphics.DrawString(Text, SystemInformation.MenuFont, TextBrush, point, sfData)
    End Sub

    Private Sub DrawMenuImage(ByVal e As DrawItemEventArgs, ByVal img As Image, ByVal x As Integer, ByVal y As Integer)
        If CBool(e.State And DrawItemState.Disabled) = False Then


            ' A selected Pic-style item gets a raised frame around the image, because the
            ' highlight skips that column.
            If (pmenuStyle = MenuStyle.Pic) And ((e.State And DrawItemState.Selected) <> 0) Then
                DrawImageFrame(e, x, y, False)
            End If
            e.Graphics.DrawImage(img, x, y, pCon_imageWidth, pCon_imageHeight)
        Else
            ' The disabled image is drawn at 17 by 17 because CreateNonImage makes it one pixel
            ' wider and taller than the source.
            e.Graphics.DrawImage(NonImage, x, y, pCon_imageWidth + 1, pCon_imageHeight + 1)
        End If
    End Sub


    Private Shared Function CreateNonImage(ByVal img As Image) As Image
        If img Is Nothing Then
            Return Nothing
        End If
        Dim srcBitmap As Bitmap
        ' The extra row and column hold the light pixel offset from the bottom and right edges.
        Dim nonBitmap As New Bitmap(img.Width + 1, img.Height + 1)
        srcBitmap = New Bitmap(img)
        Dim y As Integer
        For y = 0 To srcBitmap.Height - 1
            Dim x As Integer
            For x = 0 To srcBitmap.Width - 1
                Dim color As Color = srcBitmap.GetPixel(x, y)
                ' Only fully opaque pixels that are not pure white (brightness 1) are marked;
                ' every other pixel stays as the new bitmap left it. A light pixel written at
                ' (x+1, y+1) is overwritten with dark if that source pixel qualifies later in the
                ' scan, so the dark shape stays on top.
                If color.A = 255 And color.GetBrightness() < 1 Then
                    nonBitmap.SetPixel(x, y, SystemColors.ControlDark)
                    nonBitmap.SetPixel(x + 1, y + 1, SystemColors.ControlLightLight)
                End If
            Next x
        Next y
        srcBitmap.Dispose()
        Return nonBitmap
    End Function

    ''' <summary>
    ''' A false down draws a raised frame, with a light top-left and a dark bottom-right; true
    ''' reverses the pens to draw a sunken frame.
    ''' </summary>
    Private Shared Sub DrawImageFrame(ByVal e As DrawItemEventArgs, ByVal x As Integer, ByVal y As Integer, ByVal down As Boolean)
        Dim penBottomRight As Pen
        Dim penTopLeft As Pen
        If Not down Then
            penTopLeft = SystemPens.ControlLightLight
            penBottomRight = SystemPens.ControlDark
        Else
            penTopLeft = SystemPens.ControlDark
            penBottomRight = SystemPens.ControlLightLight
        End If
        ' The frame sits one pixel outside the 16 by 16 image.
        e.Graphics.DrawLines(penTopLeft, New Point() {New Point(x - 1, y + pCon_imageHeight - 1), New Point(x - 1, y - 1), New Point(x + pCon_imageWidth - 1, y - 1)})
        e.Graphics.DrawLines(penBottomRight, New Point() {New Point(x - 1, y + pCon_imageHeight), New Point(x + pCon_imageWidth, y + pCon_imageHeight), New Point(x + pCon_imageWidth, y - 1)})
    End Sub


End Class
