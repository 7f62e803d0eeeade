' Replaces the grid's built-in cell tips with a separate tooltip that shows the hovered cell's
' full text in that cell's own font, when a shared settings flag turns it on. The flag and the two
' delays are read once into shared fields the first time a grid is wrapped. RefreshToolTipSettings
' reloads them for grids wrapped later. The constructor either restores the default tip style and
' stops, or hooks the grid so that entering an element shows the tooltip and leaving it hides the
' tooltip. Every exception is swallowed, which leaves the grid without the custom tip.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports System.Drawing

Public Class UGridToolTip
    ''' <summary>
    ''' WithEvents handlers are attached only when this field is assigned, so an instance that
    ''' returns early never receives mouse events.
    ''' </summary>
    Private WithEvents _ug As UltraGrid = Nothing
    Private _tt As ToolTip = Nothing

    ''' <summary>
    ''' Nothing until the first load, and shared by every instance.
    ''' </summary>
    Private Shared _ToolTipMode As Boolean? = Nothing
    Private Shared _ToolTipInitialDelay As Integer? = Nothing
    Private Shared _ToolTipAutoPopDelay As Integer? = Nothing

    Public Shared Sub RefreshToolTipSettings()
        Try
            Dim settings As New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFileCam())
            _ToolTipMode = settings("UgToolTipMode", False)
            _ToolTipInitialDelay = settings("UgToolTipInitialDelay", 300)
            _ToolTipAutoPopDelay = settings("UgToolTipAutoPopDelay", 5000)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub New(ByRef ug As UltraGrid)
        Try
            If (Not _ToolTipMode.HasValue) Then
                RefreshToolTipSettings()
            End If

            If (Not _ToolTipMode) Then
                ug.DisplayLayout.Override.TipStyleCell = TipStyle.Default
                Return
            End If

            _ug = ug
            ' Hiding the grid's own cell tip keeps two tips from appearing at once.
            _ug.DisplayLayout.Override.TipStyleCell = TipStyle.Hide
            _tt = New ToolTip(_ug)

            _tt.InitialDelay = _ToolTipInitialDelay.Value
            _tt.AutoPopDelay = _ToolTipAutoPopDelay.Value

        Catch ex As Exception

        End Try
    End Sub

    Private Sub _ug_MouseEnterElement(sender As Object, e As UIElementEventArgs) Handles _ug.MouseEnterElement
        Try
            Dim p As New Point(e.Element.Rect.X, e.Element.Rect.Y)
            Dim cell As UltraGridCell = e.Element.GetContext(GetType(UltraGridCell))

            If (cell IsNot Nothing) Then
                If (cell.Text.Length > 0) Then
                    _tt.ToolTipText = cell.Text
                    Dim appData As New AppearanceData()
                    ' resolve the cell's appearance...
                    cell.ResolveAppearance(appData)

                    ' ...and from that get its font-data
                    _tt.Font = ConvertFontDataToFont(appData.FontData)
                    ' The tip appears at the screen position of the hovered element's top-left
                    ' corner.
                    _tt.Show(_ug.PointToScreen(e.Element.Rect.Location))
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
    Private Sub _ug_MouseLeaveElement(sender As Object, e As UIElementEventArgs) Handles _ug.MouseLeaveElement
        Try
            _tt.Hide()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' An empty name falls back to the system default font name, and a size of zero or less falls
    ''' back to the default size. Each style flag that is exactly True adds its FontStyle, while
    ''' Default or False adds Regular, which is zero. For example, Bold True with Italic Default
    ''' yields Bold only.
    ''' </summary>
    Private Function ConvertFontDataToFont(fontData As FontData) As Font
        If fontData Is Nothing Then Throw New ArgumentNullException("fontData")

        Return New Font(If(String.IsNullOrEmpty(fontData.Name), _
        SystemFonts.DefaultFont.Name, fontData.Name),
        If(fontData.SizeInPoints > 0.0F, fontData.SizeInPoints, SystemFonts.DefaultFont.Size),
        If(fontData.Bold = DefaultableBoolean.[True], FontStyle.Bold, FontStyle.Regular) Or
        If(fontData.Italic = DefaultableBoolean.[True], FontStyle.Italic, FontStyle.Regular) Or
        If(fontData.Underline = DefaultableBoolean.[True], FontStyle.Underline, FontStyle.Regular) Or
        If(fontData.Strikeout = DefaultableBoolean.[True], FontStyle.Strikeout, FontStyle.Regular),
        GraphicsUnit.Point)
    End Function
End Class
