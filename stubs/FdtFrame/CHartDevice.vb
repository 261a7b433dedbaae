' Stand-in for the HART flowmeter at the other end of the communication channel. It holds one value
' per item and answers each request after a short delay on the UI thread, in order. Reading
' 2249_12 starts a zero measurement: it answers 13 (delayed response) with the measuring time in
' 100 ms, keeps bit &H40 of _STATE_BYTE clear until that time is over, then sets it and puts the
' measured value (that of 2249_12) into CALIB_STAT; while it measures, 2249_12 answers 32 (busy).
Imports IKS.DTM.PrivateFunctions

Public Class CHartDevice
    Implements ICommunication

    Private Const ITEM_MEASURE As String = "2249_12"
    Private Const ITEM_STATE As String = "_STATE_BYTE"
    Private Const ITEM_RESULT As String = "CALIB_STAT"
    Private Const STATE_MEASURED As Integer = &H40

    Public Event ReadAsyncEvent(ByVal a_args As IReadItemEventArgs) Implements ICommunication.ReadAsyncEvent
    Public Event WriteAsyncEvent(ByVal a_args As ICommunicationItemEventArgs) Implements ICommunication.WriteAsyncEvent
    Public Event ErrorAsyncEvent(ByVal a_args As ICommunicationItemEventArgs) Implements ICommunication.ErrorAsyncEvent

    Private ReadOnly m_Values As New Dictionary(Of String, String)
    ''' <summary>Item and value to write; the value is Nothing for a read.</summary>
    Private ReadOnly m_Requests As New Queue(Of KeyValuePair(Of String, String))
    Private WithEvents m_Timer As New Timer With {.Interval = 50}
    Private m_MeasuringUntil As Date?

    ''' <summary>The time a zero measurement takes, in 100 ms.</summary>
    Public Property MeasuringTime As Integer = 20
    Public ReadOnly Property Connected As Boolean

    ''' <summary>
    ''' Holds the values of every argument that names a communication item.
    ''' </summary>
    Public Sub New(ByVal a_args As IEnumerable(Of IFunctionArgument))
        For Each arg As IFunctionArgument In a_args.Where(Function(a) a.CommunicationItem <> "")
            m_Values(arg.CommunicationItem) = arg.Value
        Next
    End Sub

    ''' <summary>
    ''' The value the device holds for an item.
    ''' </summary>
    Default Public Property Item(ByVal a_Item As String) As String
        Get
            Return m_Values(a_Item)
        End Get
        Set(ByVal value As String)
            m_Values(a_Item) = value
        End Set
    End Property

    Public Sub openConnection(ByVal a_Validate As TValidateType) Implements ICommunication.openConnection
        _Connected = True
    End Sub

    Public Sub closeConnection() Implements ICommunication.closeConnection
        _Connected = False
    End Sub

    Public Sub ReadAsync(ByVal a_Item As String) Implements ICommunication.ReadAsync
        m_Requests.Enqueue(New KeyValuePair(Of String, String)(a_Item, Nothing))
        m_Timer.Start()
    End Sub

    Public Sub WriteAsync(ByVal a_Item As String, ByVal a_Value As String) Implements ICommunication.WriteAsync
        m_Requests.Enqueue(New KeyValuePair(Of String, String)(a_Item, a_Value))
        m_Timer.Start()
    End Sub

    Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
        If m_Requests.Count = 0 Then
            m_Timer.Stop()
            Return
        End If
        Dim request As KeyValuePair(Of String, String) = m_Requests.Dequeue()
        If Not m_Values.ContainsKey(request.Key) Then
            RaiseEvent ErrorAsyncEvent(New CReadItemEventArgs(request.Key, 2, Nothing, "Invalid selection", "Error"))
        ElseIf request.Value IsNot Nothing Then
            m_Values(request.Key) = request.Value
            RaiseEvent WriteAsyncEvent(New CReadItemEventArgs(request.Key, 0, request.Value, "Success", "Success"))
        Else
            RaiseEvent ReadAsyncEvent(Read(request.Key))
        End If
    End Sub

    Private Function Read(ByVal a_Item As String) As CReadItemEventArgs
        If m_MeasuringUntil.HasValue AndAlso Date.Now >= m_MeasuringUntil.Value Then
            m_MeasuringUntil = Nothing
            m_Values(ITEM_STATE) = CStr(CInt(Val(m_Values(ITEM_STATE))) Or STATE_MEASURED)
            m_Values(ITEM_RESULT) = m_Values(ITEM_MEASURE)
        End If
        If a_Item <> ITEM_MEASURE Then Return New CReadItemEventArgs(a_Item, 0, m_Values(a_Item), "Success", "Success")
        If m_MeasuringUntil.HasValue Then Return New CReadItemEventArgs(a_Item, 32, Nothing, "Busy", "Warning")
        If MeasuringTime = 0 Then
            m_Values(ITEM_RESULT) = m_Values(ITEM_MEASURE)
            Return New CReadItemEventArgs(a_Item, 0, m_Values(a_Item), "Success", "Success")
        End If
        m_MeasuringUntil = Date.Now.AddMilliseconds(MeasuringTime * 100)
        m_Values(ITEM_STATE) = CStr(CInt(Val(m_Values(ITEM_STATE))) And Not STATE_MEASURED)
        Return New CReadItemEventArgs(a_Item, 13, CStr(MeasuringTime), "Delayed response", "Warning")
    End Function

End Class
