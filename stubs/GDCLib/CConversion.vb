' Stand-in for the conversion methods of GDCLib.dll.
Imports IKS.DTM.PrivateFunctions

Namespace GDC

    Public Class CConversion

        ''' <summary>
        ''' Converts between degrees Celsius (the argument's unit) and the unit that a_args(0) names:
        ''' F or K; any other name means Celsius.
        ''' </summary>
        Public Shared Function TemperatureConversion(ByVal a_Value As Double, ByVal a_ToDisplay As Boolean, ByVal a_args() As IFunctionArgument) As Double
            Dim factor As Double = 1
            Dim offset As Double = 0
            Select Case a_args(0).Value.Trim("°"c).ToUpperInvariant()
                Case "F"
                    factor = 1.8
                    offset = 32
                Case "K"
                    offset = 273.15
            End Select
            If a_ToDisplay Then Return a_Value * factor + offset
            Return (a_Value - offset) / factor
        End Function

    End Class

End Namespace
