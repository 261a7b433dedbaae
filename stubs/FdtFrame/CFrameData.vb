' Part of the FDT frame stand-in: the argument lists that the frame hands the DTM's pages.
Imports System.IO
Imports IKS.DTM.PrivateFunctions

Public Module CFrameData

    ''' <summary>
    ''' Reads &lt;name&gt;.args from the application folder: a header line, then one argument a line,
    ''' ID, Name, Value, Unit and CommunicationItem separated by tabs.
    ''' </summary>
    Public Function LoadArguments(ByVal a_Name As String) As IFunctionArgument()
        Return File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, a_Name & ".args")).Skip(1) _
            .Select(Function(line) line.Split(ControlChars.Tab)) _
            .Select(Function(f) CType(New CFunctionArgument(f(0), f(1), f(2), f(3), f(4)), IFunctionArgument)).ToArray()
    End Function

End Module
