' Stand-in for the DTM framework library: the base of every page (private function) that a DTM
' shows, with its arguments, translator and communication with the device.
Imports IKS.DTM.GUI.ParameterControl
Imports IKS.DTM.PrivateFunctions

Namespace JALDETO.GUI

    Public Class CJaldetoAuxPrivateGUI
        Inherits UserControl

        ''' <summary>
        ''' Items sent to the device and not yet answered, per kind of transaction.
        ''' </summary>
        Public Class CTransactionCounter
            Public Enum eTransactionType
                READ
                WRITE
            End Enum

            Private ReadOnly m_Pending As New List(Of KeyValuePair(Of String, eTransactionType))

            Public Sub Add(ByVal a_Item As String, ByVal a_Type As eTransactionType)
                m_Pending.Add(New KeyValuePair(Of String, eTransactionType)(a_Item, a_Type))
            End Sub

            Public Function Contains(ByVal a_Item As String, ByVal a_Type As eTransactionType) As Boolean
                Return m_Pending.Contains(New KeyValuePair(Of String, eTransactionType)(a_Item, a_Type))
            End Function

            Public Function Remove(ByVal a_Item As String, ByVal a_Type As eTransactionType) As Boolean
                Return m_Pending.Remove(New KeyValuePair(Of String, eTransactionType)(a_Item, a_Type))
            End Function
        End Class

        ''' <summary>
        ''' Raised by UpdateDataToExternalControl once the page holds the frame's data.
        ''' </summary>
        Public Event UpdateDataToExternalControlFinished()

        ''' <summary>
        ''' Raised by RaiseUpdateDataEvent: the page changed its data and the frame should take it.
        ''' </summary>
        Public Event UpdateData(ByVal sender As CJaldetoAuxPrivateGUI)

        Private ReadOnly m_FunctionArguments As New List(Of IFunctionArgument)
        Private ReadOnly m_Translator As New CTranslator
        Private ReadOnly m_AppEnvironment As IAppEnvironment
        Private ReadOnly m_Counter As New CTransactionCounter
        Protected WithEvents ICommunication As IKS.DTM.PrivateFunctions.ICommunication

        Public Sub New()
        End Sub

        Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            m_FunctionArguments.AddRange(a_args)
            m_AppEnvironment = a_env
            ICommunication = a_env.Communication
        End Sub

        Public ReadOnly Property FunctionArguments() As List(Of IFunctionArgument)
            Get
                Return m_FunctionArguments
            End Get
        End Property

        Public ReadOnly Property Translator() As CTranslator
            Get
                Return m_Translator
            End Get
        End Property

        Public ReadOnly Property AppEnvironment() As IAppEnvironment
            Get
                Return m_AppEnvironment
            End Get
        End Property

        ''' <summary>
        ''' The dictionary key of the page's headline.
        ''' </summary>
        Public Property TranslatorKey As String

        Public Overridable Sub SetLanguage(ByVal a_strLanguage As String)
            Translator.RunTranslation(a_strLanguage)
        End Sub

        ''' <summary>
        ''' The frame asks the page to hand its data into the arguments.
        ''' </summary>
        Public Overridable Sub UpdateDataFromExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        End Sub

        ''' <summary>
        ''' The frame hands the page its current data: the values are taken over, the bound parameter
        ''' controls show them, then UpdateDataToExternalControlFinished is raised.
        ''' </summary>
        Public Sub UpdateDataToExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            For i As Integer = 0 To Math.Min(a_parameters.Length, m_FunctionArguments.Count) - 1
                m_FunctionArguments(i).Value = a_parameters(i).Value
            Next
            For Each ctrl As ParameterControl In Controls.OfType(Of ParameterControl)()
                ctrl.ShowValue()
            Next
            RaiseEvent UpdateDataToExternalControlFinished()
        End Sub

        Protected Friend Sub RaiseUpdateDataEvent()
            RaiseEvent UpdateData(Me)
        End Sub

#Region "Communication"

        Protected Sub ReadFromDevice(ByVal a_arg As IFunctionArgument)
            m_Counter.Add(a_arg.CommunicationItem, CTransactionCounter.eTransactionType.READ)
            ICommunication.ReadAsync(a_arg.CommunicationItem)
        End Sub

        Protected Sub ReadFromDevice(ByVal a_args() As IFunctionArgument)
            For Each arg As IFunctionArgument In a_args
                ReadFromDevice(arg)
            Next
        End Sub

        Protected Sub WriteToDevice(ByVal a_arg As IFunctionArgument)
            m_Counter.Add(a_arg.CommunicationItem, CTransactionCounter.eTransactionType.WRITE)
            ICommunication.WriteAsync(a_arg.CommunicationItem, a_arg.Value)
        End Sub

        Protected Sub WriteToDevice(ByVal a_args() As IFunctionArgument)
            For Each arg As IFunctionArgument In a_args
                WriteToDevice(arg)
            Next
        End Sub

        ''' <summary>
        ''' True while this page waits for the device's answer on the item.
        ''' </summary>
        Protected Function CommItemInCounter(ByVal a_Item As String, ByVal a_Type As CTransactionCounter.eTransactionType) As Boolean
            Return m_Counter.Contains(a_Item, a_Type)
        End Function

        ''' <summary>
        ''' Takes an answered read off the counter and stores the value read into every argument
        ''' with that communication item. Replies to other pages' requests are left alone.
        ''' </summary>
        Protected Overridable Sub ICommunication_ReadAsyncEvent(ByVal a_args As IReadItemEventArgs) Handles ICommunication.ReadAsyncEvent
            If Not m_Counter.Remove(a_args.Item, CTransactionCounter.eTransactionType.READ) Then Return
            For Each arg As IFunctionArgument In m_FunctionArguments.Where(Function(a) a.CommunicationItem = a_args.Item)
                arg.Value = a_args.Value
            Next
        End Sub

        Protected Overridable Sub ICommunication_WriteAsyncEvent(ByVal a_args As ICommunicationItemEventArgs) Handles ICommunication.WriteAsyncEvent
            m_Counter.Remove(a_args.Item, CTransactionCounter.eTransactionType.WRITE)
        End Sub

        Protected Overridable Sub ICommunication_ErrorAsyncEvent(ByVal a_args As ICommunicationItemEventArgs) Handles ICommunication.ErrorAsyncEvent
            If Not m_Counter.Remove(a_args.Item, CTransactionCounter.eTransactionType.READ) Then
                m_Counter.Remove(a_args.Item, CTransactionCounter.eTransactionType.WRITE)
            End If
        End Sub

#End Region

    End Class

End Namespace
