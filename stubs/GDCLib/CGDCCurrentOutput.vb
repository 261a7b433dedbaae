' Stand-in for the maker's current-output chart in GDCLib.dll. It keeps every property that a page
' sets and paints only the straight characteristic from (0 %, Current0Percent) to
' (100 %, Current100Percent), the minimum, maximum and error currents as lines, the axis end values
' with XAxisUnit, and the polarity's name.
Imports System.Globalization

Namespace GDC.GUI.Controls

    Public Class CGDCCurrentOutput
        Inherits UserControl

        Public Enum ePolarity
            POLARITY_NEG_CURR_2_VOLT
            POLARITY_POS_CURR_20_VOLT
            POLARITY_POS_CURR_2_VOLT
            POLARITY_DISCONTINUED
        End Enum

        Private m_Current0Percent, m_Current100Percent, m_CurrentMin, m_CurrentMax, m_ErrorCurrent As Double
        Private m_Value0Percent, m_Value100Percent As Double
        Private m_XAxisUnit As String = ""
        Private m_Polarity As ePolarity

        Public Property ToolTipTextErrorCurrent As String
        Public Property ToolTipTextCurrent0Percent As String
        Public Property ToolTipTextCurrent100Percent As String
        Public Property RangeMin As Double
        Public Property RangeMax As Double
        Public Property LFC As Double
        Public Property LFCHyst As Double

        Public Sub New()
            DoubleBuffered = True
            BackColor = Color.White
        End Sub

        ''' <summary>Current in mA at 0 % of the range.</summary>
        Public Property Current0Percent() As Double
            Get
                Return m_Current0Percent
            End Get
            Set(ByVal value As Double)
                m_Current0Percent = value
                Invalidate()
            End Set
        End Property

        ''' <summary>Current in mA at 100 % of the range.</summary>
        Public Property Current100Percent() As Double
            Get
                Return m_Current100Percent
            End Get
            Set(ByVal value As Double)
                m_Current100Percent = value
                Invalidate()
            End Set
        End Property

        Public Property CurrentMin() As Double
            Get
                Return m_CurrentMin
            End Get
            Set(ByVal value As Double)
                m_CurrentMin = value
                Invalidate()
            End Set
        End Property

        Public Property CurrentMax() As Double
            Get
                Return m_CurrentMax
            End Get
            Set(ByVal value As Double)
                m_CurrentMax = value
                Invalidate()
            End Set
        End Property

        Public Property ErrorCurrent() As Double
            Get
                Return m_ErrorCurrent
            End Get
            Set(ByVal value As Double)
                m_ErrorCurrent = value
                Invalidate()
            End Set
        End Property

        Public Property Value0Percent() As Double
            Get
                Return m_Value0Percent
            End Get
            Set(ByVal value As Double)
                m_Value0Percent = value
                Invalidate()
            End Set
        End Property

        Public Property Value100Percent() As Double
            Get
                Return m_Value100Percent
            End Get
            Set(ByVal value As Double)
                m_Value100Percent = value
                Invalidate()
            End Set
        End Property

        Public Property XAxisUnit() As String
            Get
                Return m_XAxisUnit
            End Get
            Set(ByVal value As String)
                m_XAxisUnit = value
                Invalidate()
            End Set
        End Property

        Public Property Polarity() As ePolarity
            Get
                Return m_Polarity
            End Get
            Set(ByVal value As ePolarity)
                m_Polarity = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim plot As New Rectangle(60, 30, Math.Max(Width - 90, 10), Math.Max(Height - 70, 10))
            Dim top As Double = Math.Max(Math.Max(m_CurrentMax, m_ErrorCurrent), Math.Max(m_Current0Percent, m_Current100Percent)) + 2
            Dim y As Func(Of Double, Single) = Function(mA) CSng(plot.Bottom - mA / top * plot.Height)
            Dim g As Graphics = e.Graphics

            g.DrawRectangle(Pens.Gray, plot)
            Using dashed As New Pen(Color.DarkGray) With {.DashStyle = Drawing2D.DashStyle.Dash}, errorPen As New Pen(Color.Red) With {.DashStyle = Drawing2D.DashStyle.Dash}
                For Each mA As Double In {m_CurrentMin, m_CurrentMax}
                    g.DrawLine(dashed, plot.Left, y(mA), plot.Right, y(mA))
                    g.DrawString(Format(mA) & " mA", Font, Brushes.Black, 2, y(mA) - 7)
                Next
                g.DrawLine(errorPen, plot.Left, y(m_ErrorCurrent), plot.Right, y(m_ErrorCurrent))
                g.DrawString(Format(m_ErrorCurrent) & " mA", Font, Brushes.Red, 2, y(m_ErrorCurrent) - 7)
            End Using
            Using curve As New Pen(Color.Blue, 2)
                g.DrawLine(curve, plot.Left, y(m_Current0Percent), plot.Right, y(m_Current100Percent))
            End Using
            g.DrawString(Format(m_Value0Percent) & " " & m_XAxisUnit, Font, Brushes.Black, plot.Left, plot.Bottom + 6)
            Dim right As String = Format(m_Value100Percent) & " " & m_XAxisUnit
            g.DrawString(right, Font, Brushes.Black, plot.Right - g.MeasureString(right, Font).Width, plot.Bottom + 6)
            g.DrawString(m_Polarity.ToString(), Font, Brushes.Black, plot.Left, 8)
        End Sub

        Private Shared Function Format(ByVal a_Value As Double) As String
            Return a_Value.ToString("0.###", CultureInfo.CurrentCulture)
        End Function

    End Class

End Namespace
