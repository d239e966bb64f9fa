Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Windows.Media
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging

Partial Class MainWindow
    Private Declare Function SetCursorPos Lib "user32" _
    (ByVal x As Integer, ByVal y As Integer) As Boolean

    'マウス移動Sub
    Private Declare Function apimouse_event Lib "user32" Alias "mouse_event" (
ByVal dwFlags As Integer, ByVal dx As Integer, ByVal dy As Integer,
ByVal cButtons As Integer, ByVal dwExtraInfo As Integer) As Boolean

    Private Const MOUSEEVENTF_MOVE As Integer = &H1
    Private Const MOUSEEVENTF_LEFTDOWN As Integer = &H2 '左ボタンを押す
    Private Const MOUSEEVENTF_LEFTUP As Integer = &H4 '左ボタンを離す

    Private leap As New Leap.Controller
    Private touchIndicator As New System.Windows.Ink.DrawingAttributes   'StylusPointの描画に使用するDrawingAttributes
    Public touchPoint As System.Windows.Input.StylusPoint
    Private rect As System.Windows.Shapes.Rectangle
    Private p As System.Windows.Point
    Private savePath As String
    ' Leap Motionの座標を画面の座標へ変換
    Private windowWidth As Double = 1920.0
    Private windowHeight As Double = 1080.0
    Private x As Integer
    Private y As Integer
    Private tx As Double
    Private ty As Double
    Private FingersCount As Integer
    Private leftButtonDown As Boolean   'Updateが左ボタンを押しているか
  
    ''' <summary>
    ''' Creates the save folder before any save can run, and attaches Update so it runs on every
    ''' rendered frame.
    ''' </summary>
    Private Sub MainWindow_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        savePath = "C:\LeapmotionTrimmingImage"
        If Not Directory.Exists(savePath) Then
            Directory.CreateDirectory(savePath)
        End If

        inkCanvas1.EditingMode = InkCanvasEditingMode.None

        AddHandler CompositionTarget.Rendering, AddressOf Update    'Update関数を登録

        'touchIndicatorの設定
        touchIndicator.Width = 20
        touchIndicator.Height = 20
        touchIndicator.StylusTip = System.Windows.Ink.StylusTip.Ellipse

    End Sub

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Runs on every rendered frame: moves the pointer to the frontmost finger, shows the finger on
    ''' paintCanvas, and holds the left button down while the finger touches.
    ''' </summary>
    Private Sub Update(sender As Object, e As EventArgs)
        Dim frame = leap.Frame()
        paintCanvas.Strokes.Clear()

        FingersCount = frame.Fingers.Count
        If FingersCount = 0 Then
            If leftButtonDown Then apimouse_event(MOUSEEVENTF_LEFTUP, 0, 0, 0, 0)
            leftButtonDown = False
            Return
        End If

        ' Leap Motionの座標を画面の座標へ変換 (the Leap's y grows upward, the screen's downward)
        Dim finger = frame.Fingers.Frontmost
        Dim normalized = frame.InteractionBox.NormalizePoint(finger.StabilizedTipPosition)
        tx = normalized.x * windowWidth
        ty = windowHeight - normalized.y * windowHeight
        x = CType(tx, Integer)
        y = CType(ty, Integer)
        SetCursorPos(x, y)

        Dim touching = finger.TouchZone = Global.Leap.Pointable.Zone.ZONE_TOUCHING
        Dim canvasPoint = paintCanvas.PointFromScreen(New Point(x, y))
        touchPoint = New System.Windows.Input.StylusPoint(canvasPoint.X, canvasPoint.Y)
        touchIndicator.Color = If(touching, Colors.Red, Colors.Blue)
        paintCanvas.Strokes.Add(New System.Windows.Ink.Stroke(New System.Windows.Input.StylusPointCollection({touchPoint}), touchIndicator))

        ' 触れたら左ボタンを押し、離れたら離す
        If touching <> leftButtonDown Then
            apimouse_event(If(touching, MOUSEEVENTF_LEFTDOWN, MOUSEEVENTF_LEFTUP), 0, 0, 0, 0)
            leftButtonDown = touching
        End If
    End Sub

    Private Sub inkCanvas1_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles inkCanvas1.MouseDown
        messageTextBlock.Text = String.Empty
        ' Removing the old rectangle keeps a single selection on the canvas; trimming becomes
        ' possible from the first press.
        inkCanvas1.Children.Clear()
        Button1.IsEnabled = True

        If inkCanvas1.EditingMode = InkCanvasEditingMode.None Then
            rect = New System.Windows.Shapes.Rectangle
            '起点を取得
            p = e.GetPosition(inkCanvas1)

            ' The press point stays in p as the fixed corner; the rectangle starts 0 × 0 there, and
            ' MouseMove resizes it relative to that corner.
            rect.SetValue(InkCanvas.LeftProperty, p.X)
            rect.SetValue(InkCanvas.TopProperty, p.Y)

            rect.Width = 0
            rect.Height = 0

            Dim dashPattern = New DoubleCollection()
            dashPattern.Add(2)
            dashPattern.Add(2)
            rect.StrokeDashArray = dashPattern

            rect.StrokeThickness = 3
            rect.Stroke = New SolidColorBrush(Colors.Gold)
            rect.Fill = New SolidColorBrush(Colors.Transparent)
            inkCanvas1.Children.Add(rect)
        End If


    End Sub

    Private Sub inkCanvas1_MouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles inkCanvas1.MouseMove

        ' There is nothing to resize until the first press has created rect, and after the release
        ' the selection stays as it was dragged.
        If rect Is Nothing OrElse e.LeftButton <> System.Windows.Input.MouseButtonState.Pressed Then Return


        Dim w As Double
        Dim h As Double

        Dim p As Point = e.GetPosition(inkCanvas1)


        ' A Rectangle cannot have a negative size, so when the pointer is left of or above the
        ' start, that edge moves to the pointer instead, and back to the start when the pointer
        ' passes it again. Example: start X 100, pointer X 40 gives Left 40, Width 60.
        w = p.X - Me.p.X
        h = p.Y - Me.p.Y

        ' サイズを確定
        If w <= 0.1 Then

            rect.SetValue(InkCanvas.LeftProperty, p.X)
            rect.Width = Me.p.X - p.X
        Else
            rect.SetValue(InkCanvas.LeftProperty, Me.p.X)
            rect.Width = w
        End If
        If h <= 0.1 Then

            rect.SetValue(InkCanvas.TopProperty, p.Y)
            rect.Height = Me.p.Y - p.Y
        Else
            rect.SetValue(InkCanvas.TopProperty, Me.p.Y)
            rect.Height = h
        End If


    End Sub

    Private Sub Button1_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button1.Click


        ' Canvas positions are used as pixel offsets into this file, which relies on Image1
        ' showing it unscaled at the top-left of the same cell. CType rounds each Double to the
        ' nearest Integer.
        Using fs = File.OpenRead("Image/冬の桜.jpg")

            Dim bmp As New BitmapImage()
            bmp.BeginInit()
            bmp.StreamSource = fs
            bmp.EndInit()

            'Pbgra32 形式 bitmap に変換して取得
            Dim wb = BitmapFactory.ConvertToPbgra32Format(bmp)


            'cropする
            Dim croppedBmp As WriteableBitmap = wb.Crop(CType(rect.GetValue(InkCanvas.LeftProperty), Integer), CType(rect.GetValue(InkCanvas.TopProperty), Integer), CType(rect.Width, Integer), CType(rect.Height, Integer))

            resultImage.Source = Nothing
            resultImage.Source = croppedBmp

        End Using


        saveButton.IsEnabled = True

    End Sub

    Private Sub inkCanvas1_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles inkCanvas1.MouseUp
        inkCanvas1.ReleaseAllTouchCaptures()

    End Sub

    Private Sub saveButton_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles saveButton.Click

        ' saveButton is enabled only after a crop, so resultImage.Source holds the cropped bitmap
        ' here.
        Dim croppedWb As New WriteableBitmap(CType(resultImage.Source, BitmapSource))
        Dim pbe = New PngBitmapEncoder()
        pbe.Frames.Add(BitmapFrame.Create(croppedWb))

        ' FileMode.Create overwrites the previous TrimmingTest.png on every save.
        Using out_stream = File.Open(IO.Path.Combine(savePath, "TrimmingTest.png"), FileMode.Create)
            pbe.Save(out_stream)
        End Using

        messageTextBlock.Text = savePath + "フォルダーにTrimmingTest.pngとして保存しました。"

        ' Trimming is enabled again by the next press on the canvas, and saving needs a new crop.
        Button1.IsEnabled = False
        saveButton.IsEnabled = False
    End Sub

End Class
