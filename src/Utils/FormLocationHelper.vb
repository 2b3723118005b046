' Saves and restores the main window's position and size, and places child windows so that they
' stay visible on the attached monitors. Width and height are stored in logical pixels, meaning
' divided by the DPI scale from GetDpiScale, and are multiplied back on restore, so a window keeps
' its apparent size when the DPI changes; X and Y are stored as raw screen pixels.
' RestoreMainFormBounds reads the XML that SaveMainFormBounds writes, sizes the form, and then
' passes the location to FormLocationAdjustment. That method picks a monitor that shows enough of
' the title bar and clamps the form into its working area.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Utils

    ''' <summary>
    ''' WinForms 96dpi 基準の論理座標・サイズを DPI スケールで実ピクセルに変換し、
    ''' モニター作業領域へクランプするウィンドウ配置ヘルパー（XML 保存／復元付き）。
    ''' </summary>
    Public NotInheritable Class FormLocationHelper

        ''' <summary>子ページを表示する場合のオフセット（論理 px／96dpi 基準）</summary>
        Private Const ChildLogicalOffset As Double = 80.0

        ''' <summary>XML 保存先（ExePath 非依存のフォルダ保存）</summary>
        Private Const AppDataCompanyFolder As String = "WELDALIA"
        ''' <summary>
        ''' These folder names sit under the per-user LocalApplicationData folder that
        ''' GetPlacementFilePath combines them with.
        ''' </summary>
        Private Const AppDataProductFolder As String = "SiteRescueExtractor"
        Private Const PlacementFileName As String = "window_placement.xml"

        ''' <summary>Windows 10 1607 以降</summary>
        <DllImport("user32.dll")>
        Private Shared Function GetDpiForWindow(hWnd As IntPtr) As UInteger
        End Function

        Private Sub New()
        End Sub

        Public Shared Function GetPlacementFilePath() As String
            Return Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                AppDataCompanyFolder,
                AppDataProductFolder,
                PlacementFileName)
        End Function

        ''' <summary>DPI スケール（1.0 = 96dpi 基準）</summary>
        Public Shared Function GetDpiScale(form As Form) As Double
            ' Starting from 96 dpi means a Nothing form yields a scale of 1.0.
            Dim dpi As Double = 96.0
            If form IsNot Nothing Then
                Try
                    ' Reading form.Handle would force the handle to be created, so the native
                    ' query runs only when a handle already exists.
                    If form.IsHandleCreated Then
                        Dim msDpi As UInteger = GetDpiForWindow(form.Handle)
                        ' Values outside 72–480 are treated as implausible and fall through to the
                        ' Graphics check; 144 dpi, for example, gives a scale of 1.5. On systems
                        ' without this export the call throws and the exception is caught.
                        If msDpi >= 72UI AndAlso msDpi <= 480UI Then
                            Return msDpi / 96.0
                        End If
                    End If
                Catch
                End Try

                Try
                    ' DpiX comes from the form's device context; 120 dpi, for example, gives a
                    ' scale of 1.25.
                    Using g As Graphics = form.CreateGraphics()
                        If g.DpiX > 0 Then dpi = g.DpiX
                    End Using
                Catch
                    ' DeviceDpi is used only when CreateGraphics throws. It is bound late because Mono's
                    ' Control has no DeviceDpi, and an early-bound call stops this whole method there.
                    Dim lateForm As Object = form
                    If lateForm.DeviceDpi > 0 Then dpi = lateForm.DeviceDpi
                End Try
            End If
            If dpi <= 0 Then dpi = 96.0
            Return dpi / 96.0
        End Function

        ''' <summary>通常表示のときだけ保存する（最大化・最小化時は位置を上書きせず、復元を壊さない）</summary>
        Public Shared Sub SaveMainFormBounds(form As Form)
            ' Maximized or minimized bounds are not the normal window size, so the save is skipped
            ' and any earlier file is kept.
            If form Is Nothing OrElse form.WindowState <> FormWindowState.Normal Then
                Return
            End If

            Try
                Dim scale As Double = GetDpiScale(form)
                ' Size is converted to logical pixels, so 1500 px at scale 1.5 is saved as 1000,
                ' while the location is written unscaled.
                Dim logicalWidth As Integer = CInt(form.Size.Width / scale)
                Dim logicalHeight As Integer = CInt(form.Size.Height / scale)

                If logicalWidth <= 0 OrElse logicalHeight <= 0 Then Return

                Dim placementPath As String = GetPlacementFilePath()
                Dim placementDir As String = Path.GetDirectoryName(placementPath)
                ' The directory is created on first save, because the per-user folder may not
                ' exist yet.
                If Not String.IsNullOrEmpty(placementDir) Then
                    Directory.CreateDirectory(placementDir)
                End If

                Dim doc As New XDocument(
                    New XDeclaration("1.0", "utf-8", "yes"),
                    New XElement("WindowPlacement",
                        New XElement("X", form.Location.X.ToString(CultureInfo.InvariantCulture)),
                        New XElement("Y", form.Location.Y.ToString(CultureInfo.InvariantCulture)),
                        New XElement("LogicalWidth", logicalWidth.ToString(CultureInfo.InvariantCulture)),
                        New XElement("LogicalHeight", logicalHeight.ToString(CultureInfo.InvariantCulture))))
                ' Any earlier file is overwritten, and any IO or access error is swallowed so that
                ' a failed save never throws.
                doc.Save(placementPath)
            Catch
            End Try
        End Sub

        Public Shared Function RestoreMainFormBounds(form As Form) As Boolean
            If form Is Nothing Then Return False

            Dim placementPath As String = GetPlacementFilePath()
            ' A missing file means nothing has been saved yet, and the caller keeps its default
            ' placement.
            If Not File.Exists(placementPath) Then Return False

            Try
                Dim doc As XDocument = XDocument.Load(placementPath)
                Dim root As XElement = doc.Root
                If root Is Nothing Then Return False

                Dim x, y, logicalWidth, logicalHeight As Integer
                ' All four elements must parse as invariant-culture integers; one missing or
                ' malformed element rejects the whole file.
                If Not TryParseIntElement(root, "X", x) OrElse
                   Not TryParseIntElement(root, "Y", y) OrElse
                   Not TryParseIntElement(root, "LogicalWidth", logicalWidth) OrElse
                   Not TryParseIntElement(root, "LogicalHeight", logicalHeight) Then
                    Return False
                End If

                ' Logical sizes below 200 px are rejected as unusable.
                If logicalWidth < 200 OrElse logicalHeight < 200 Then Return False

                Dim virtualScreen As Rectangle = SystemInformation.VirtualScreen
                Dim scale As Double = GetDpiScale(form)
                ' The logical size is multiplied by the current scale, rounded, and capped at the
                ' virtual screen: 1000 at scale 1.25 becomes 1250, limited to the virtual screen
                ' width.
                Dim pixelWidth As Integer = CInt(Math.Min(virtualScreen.Width, Math.Round(logicalWidth * scale)))
                Dim pixelHeight As Integer = CInt(Math.Min(virtualScreen.Height, Math.Round(logicalHeight * scale)))

                ' A positive MinimumSize raises the size again, even above the virtual screen cap.
                If form.MinimumSize.Width > 0 Then pixelWidth = Math.Max(form.MinimumSize.Width, pixelWidth)
                If form.MinimumSize.Height > 0 Then pixelHeight = Math.Max(form.MinimumSize.Height, pixelHeight)

                ' X may range from one full window width left of the virtual screen up to its
                ' right edge, and Y stays within its vertical range; the final fit is done by
                ' FormLocationAdjustment.
                Dim left As Integer = Math.Max(virtualScreen.Left - pixelWidth, Math.Min(x, virtualScreen.Right))
                Dim top As Integer = Math.Max(virtualScreen.Top, Math.Min(y, virtualScreen.Bottom))

                ' Manual start position is required, or WinForms would replace the location when
                ' the form is shown.
                form.StartPosition = FormStartPosition.Manual
                ' The size must be set before placement, because FormLocationAdjustment measures
                ' the form's current Width and Height.
                form.Size = New Size(pixelWidth, pixelHeight)
                FormLocationAdjustment(form, New Point(left, top))
                Return True
            Catch
                Return False
            End Try
        End Function

        Private Shared Function TryParseIntElement(parent As XElement, elementName As String, ByRef value As Integer) As Boolean
            ' The out value is reset to 0, so callers never see a stale number when parsing fails.
            value = 0
            Dim el As XElement = parent.Element(elementName)
            If el Is Nothing Then Return False
            Return Integer.TryParse(el.Value, NumberStyles.Integer, CultureInfo.InvariantCulture, value)
        End Function

        ''' <summary>マルチモニターの作業領域内に収まるよう位置を補正する</summary>
        Public Shared Sub FormLocationAdjustment(form As Form, desiredLocation As Point)
            If form Is Nothing Then Return

            ' The title bar height is estimated as the form height clamped to 24–44 px, and only
            ' this strip is tested for visibility; a 30 px tall form, for example, uses 30.
            Dim approxTitleBarHeight As Integer = Math.Max(24, Math.Min(44, form.Height))
            Dim desiredRectangle As New Rectangle(desiredLocation.X, desiredLocation.Y, form.Width, approxTitleBarHeight)

            ' A third of the width, bounded to 40–120 px, must be visible: a 900 px wide form
            ' needs 120 px, and a 90 px one needs 40.
            Dim minVisibleTitle As Integer = Math.Min(120, Math.Max(40, form.Width \ 3))

            ' The first monitor in Screen.AllScreens order that shows enough of the title strip,
            ' at least 20 px tall, is used, and the monitors after it are not checked.
            For Each monitor As Screen In Screen.AllScreens
                Dim visible As Rectangle = Rectangle.Intersect(monitor.WorkingArea, desiredRectangle)
                If visible.Width >= minVisibleTitle AndAlso visible.Height >= 20 Then
                    ClampIntoWorkingArea(form, desiredLocation, monitor.WorkingArea)
                    Return
                End If
            Next

            ' When no monitor shows enough of the strip, the monitor nearest the desired point is
            ' used, with the primary screen as a fallback.
            Dim nearestMonitor As Screen = Screen.FromPoint(desiredLocation)
            If nearestMonitor Is Nothing Then nearestMonitor = Screen.PrimaryScreen
            ClampIntoWorkingArea(form, desiredLocation, nearestMonitor.WorkingArea)
        End Sub

        Private Shared Sub ClampIntoWorkingArea(form As Form, desiredLocation As Point, wa As Rectangle)
            ' The form is shrunk to the working area first, so the clamps below can normally place
            ' it fully inside.
            Dim targetWidth As Integer = Math.Min(form.Width, wa.Width)
            Dim targetHeight As Integer = Math.Min(form.Height, wa.Height)
            If targetWidth <> form.Width OrElse targetHeight <> form.Height Then
                form.Size = New Size(targetWidth, targetHeight)
            End If

            Dim left As Integer = desiredLocation.X
            Dim top As Integer = desiredLocation.Y

            ' The right and bottom edges are clamped before left and top, so a form still larger
            ' than the area, for example one held large by MinimumSize, keeps its top-left corner
            ' visible.
            If left + form.Width > wa.Right Then left = wa.Right - form.Width
            If top + form.Height > wa.Bottom Then top = wa.Bottom - form.Height
            If left < wa.Left Then left = wa.Left
            If top < wa.Top Then top = wa.Top

            form.Location = New Point(left, top)
        End Sub

        ''' <summary>モードレス子画面を親フォーム付近の既存モニター内に配置する</summary>
        Public Shared Sub ApplyChildFormLocation(child As Form, owner As Form)
            If child Is Nothing Then Return

            child.StartPosition = FormStartPosition.Manual

            ' Without an owner, the child is centred on the primary working area; the Max with 0
            ' pins a child larger than that area to its top-left corner.
            If owner Is Nothing Then
                Dim p As Rectangle = Screen.PrimaryScreen.WorkingArea
                Dim x0 As Integer = p.Left + Math.Max(0, (p.Width - child.Width) \ 2)
                Dim y0 As Integer = p.Top + Math.Max(0, (p.Height - child.Height) \ 2)
                child.Location = New Point(x0, y0)
                Return
            End If

            ' The offset is 80 logical px scaled by the child's DPI, for example 100 px at scale
            ' 1.25, down and to the right of the owner's top-left corner.
            Dim offsetPx As Integer = CInt(ChildLogicalOffset * GetDpiScale(child))
            ' The clamp uses the monitor that holds most of the owner, not the monitor under the
            ' offset point.
            Dim wa As Rectangle = Screen.FromControl(owner).WorkingArea

            Dim left As Integer = owner.Left + offsetPx
            Dim top As Integer = owner.Top + offsetPx

            ' The clamp order matches ClampIntoWorkingArea, but the child is never resized, so a
            ' child larger than the area ends up aligned to the area's top-left corner.
            If left + child.Width > wa.Right Then left = wa.Right - child.Width
            If top + child.Height > wa.Bottom Then top = wa.Bottom - child.Height
            If left < wa.Left Then left = wa.Left
            If top < wa.Top Then top = wa.Top

            child.Location = New Point(left, top)
        End Sub

    End Class

End Namespace
