' Stand-in for OTUtility2009.ctlCurvePlot, the maker's plot control, which is not to be had. It draws
' one or two curves of values per epoch as lines on a 0..top axis, with the titles; nothing more.
Namespace OTUtility2009

    Public Class ctlCurvePlot
        Inherits OTBase2009.ctlBase

        Private msTitle As String
        Private msSecondTitle As String
        Private msXAxisTitle As String
        Private mfTop As Single
        Private mnCount As Integer
        Private mafValues() As Single
        Private mnSecondCount As Integer
        Private mafSecondValues() As Single

        Public Sub New()
            BackColor = Color.White
            DoubleBuffered = True
        End Sub

        ''' <summary>
        ''' Each curve holds its values at indices 1..count (index 0 unused); a count of 0 or Nothing
        ''' for the values leaves that curve out. The arguments marked unused are not drawn here.
        ''' </summary>
        Public Sub Initialize(ByVal sTitle As String, ByVal sSecondTitle As String, ByVal sXAxisTitle As String, _
                              ByVal fTop As Single, ByVal nCount As Integer, _
                              ByVal oUnused1 As Object, ByVal oUnused2 As Object, ByVal afValues() As Single, _
                              ByVal nSecondCount As Integer, ByVal oUnused3 As Object, ByVal afSecondValues() As Single, _
                              ByVal bUnused As Boolean)
            msTitle = sTitle
            msSecondTitle = sSecondTitle
            msXAxisTitle = sXAxisTitle
            mfTop = fTop
            mnCount = nCount
            mafValues = afValues
            mnSecondCount = nSecondCount
            mafSecondValues = afSecondValues
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim oArea As New Rectangle(30, 18, Width - 40, Height - 40)
            If oArea.Width <= 0 OrElse oArea.Height <= 0 OrElse mfTop <= 0 Then Exit Sub

            e.Graphics.DrawRectangle(Pens.Black, oArea)
            e.Graphics.DrawString(msTitle & " " & msSecondTitle, Font, Brushes.Black, oArea.Left, 2)
            e.Graphics.DrawString(msXAxisTitle, Font, Brushes.Black, oArea.Left + oArea.Width \ 2, oArea.Bottom + 4)
            e.Graphics.DrawString(CStr(mfTop), Font, Brushes.Black, 2, oArea.Top)
            e.Graphics.DrawString("0", Font, Brushes.Black, 2, oArea.Bottom - Font.Height)

            Dim nLast As Integer = Math.Max(mnCount, mnSecondCount)
            DrawCurve(e.Graphics, Pens.Blue, oArea, mafValues, mnCount, nLast)
            DrawCurve(e.Graphics, Pens.Red, oArea, mafSecondValues, mnSecondCount, nLast)
        End Sub

        Private Sub DrawCurve(ByVal oGraphics As Graphics, ByVal oPen As Pen, ByVal oArea As Rectangle, _
                              ByVal afValues() As Single, ByVal nCount As Integer, ByVal nLast As Integer)
            If afValues Is Nothing OrElse nCount < 2 Then Exit Sub
            nCount = Math.Min(nCount, afValues.Length - 1)
            Dim aoPoints(nCount - 1) As PointF
            For i As Integer = 1 To nCount
                Dim fValue As Single = Math.Min(Math.Max(afValues(i), 0), mfTop)
                aoPoints(i - 1) = New PointF(oArea.Left + CSng(oArea.Width * (i - 1) / Math.Max(nLast - 1, 1)), _
                                             oArea.Bottom - oArea.Height * fValue / mfTop)
            Next
            oGraphics.DrawLines(oPen, aoPoints)
        End Sub
    End Class

End Namespace
