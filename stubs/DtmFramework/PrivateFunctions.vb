' Stand-in for the DTM framework library: the arguments, the environment and the communication
' channel that the frame hands the private functions (pages).

Namespace IKS.DTM.PrivateFunctions

    Public Enum TValidateType
        CompleteValidation
    End Enum

    ''' <summary>
    ''' One parameter handed to a page. Values are strings in invariant culture.
    ''' </summary>
    Public Interface IFunctionArgument
        ReadOnly Property ID() As String
        ReadOnly Property Name() As String
        Property Value() As String
        ReadOnly Property IntValue() As Integer
        ReadOnly Property DoubleValue() As Double
        ReadOnly Property Unit() As String
        ReadOnly Property CommunicationItem() As String
    End Interface

    Public Class CFunctionArgument
        Implements IFunctionArgument

        Public Sub New(ByVal a_ID As String, ByVal a_Name As String, ByVal a_Value As String, ByVal a_Unit As String, ByVal a_CommunicationItem As String)
            ID = a_ID
            Name = a_Name
            Value = a_Value
            Unit = a_Unit
            CommunicationItem = a_CommunicationItem
        End Sub

        Public ReadOnly Property ID As String Implements IFunctionArgument.ID
        Public ReadOnly Property Name As String Implements IFunctionArgument.Name
        Public Property Value As String Implements IFunctionArgument.Value
        Public ReadOnly Property Unit As String Implements IFunctionArgument.Unit
        Public ReadOnly Property CommunicationItem As String Implements IFunctionArgument.CommunicationItem

        Public ReadOnly Property IntValue() As Integer Implements IFunctionArgument.IntValue
            Get
                Return CInt(DoubleValue)
            End Get
        End Property

        Public ReadOnly Property DoubleValue() As Double Implements IFunctionArgument.DoubleValue
            Get
                Return Val(Value)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' What the frame lends a page: the language, the channel to the device (Nothing when there is
    ''' none) and its way of showing messages.
    ''' </summary>
    Public Interface IAppEnvironment
        ReadOnly Property Language() As String
        ReadOnly Property Communication() As ICommunication
        Function ShowMessage(ByVal a_Text As String, ByVal a_Caption As String, ByVal a_Buttons As MessageBoxButtons, ByVal a_Icon As MessageBoxIcon, ByVal a_DefaultButton As MessageBoxDefaultButton) As DialogResult
    End Interface

    Public Class CAppEnvironment
        Implements IAppEnvironment

        Public Sub New(ByVal a_Language As String, ByVal a_Communication As ICommunication)
            Language = a_Language
            Communication = a_Communication
        End Sub

        Public ReadOnly Property Language As String Implements IAppEnvironment.Language
        Public ReadOnly Property Communication As ICommunication Implements IAppEnvironment.Communication

        Public Function ShowMessage(ByVal a_Text As String, ByVal a_Caption As String, ByVal a_Buttons As MessageBoxButtons, ByVal a_Icon As MessageBoxIcon, ByVal a_DefaultButton As MessageBoxDefaultButton) As DialogResult Implements IAppEnvironment.ShowMessage
            Return MessageBox.Show(a_Text, a_Caption, a_Buttons, a_Icon, a_DefaultButton)
        End Function
    End Class

    ''' <summary>
    ''' The channel to the device. Requests are answered later, through one of the three events.
    ''' </summary>
    Public Interface ICommunication
        Event ReadAsyncEvent(ByVal a_args As IReadItemEventArgs)
        Event WriteAsyncEvent(ByVal a_args As ICommunicationItemEventArgs)
        Event ErrorAsyncEvent(ByVal a_args As ICommunicationItemEventArgs)
        Sub openConnection(ByVal a_Validate As TValidateType)
        Sub closeConnection()
        Sub ReadAsync(ByVal a_Item As String)
        Sub WriteAsync(ByVal a_Item As String, ByVal a_Value As String)
    End Interface

    Public Interface ICommunicationItemEventArgs
        ReadOnly Property Item() As String
        ReadOnly Property ResponseCode() As Byte()
        ReadOnly Property ResponseCodeText() As String
        ReadOnly Property ResponseCodeClass() As String
    End Interface

    Public Interface IReadItemEventArgs
        Inherits ICommunicationItemEventArgs
        ReadOnly Property Value() As String
        ReadOnly Property IntValue() As Integer
        ReadOnly Property DoubleValue() As Double
    End Interface

    ''' <summary>
    ''' One reply of the device: the item, its response code and, for a read, the value.
    ''' </summary>
    Public Class CReadItemEventArgs
        Implements IReadItemEventArgs

        Public Sub New(ByVal a_Item As String, ByVal a_Code As Byte, ByVal a_Value As String, ByVal a_Text As String, ByVal a_Class As String)
            Item = a_Item
            ResponseCode = New Byte() {a_Code}
            Value = a_Value
            ResponseCodeText = a_Text
            ResponseCodeClass = a_Class
        End Sub

        Public ReadOnly Property Item As String Implements ICommunicationItemEventArgs.Item
        Public ReadOnly Property ResponseCode As Byte() Implements ICommunicationItemEventArgs.ResponseCode
        Public ReadOnly Property ResponseCodeText As String Implements ICommunicationItemEventArgs.ResponseCodeText
        Public ReadOnly Property ResponseCodeClass As String Implements ICommunicationItemEventArgs.ResponseCodeClass
        Public ReadOnly Property Value As String Implements IReadItemEventArgs.Value

        Public ReadOnly Property IntValue() As Integer Implements IReadItemEventArgs.IntValue
            Get
                Return CInt(DoubleValue)
            End Get
        End Property

        Public ReadOnly Property DoubleValue() As Double Implements IReadItemEventArgs.DoubleValue
            Get
                Return Val(Value)
            End Get
        End Property
    End Class

End Namespace
