' Stand-in for the DTM framework library: the DTM object's base and its user-interface control.
Imports IKS.DTM.FDT.Runtime

Namespace DtmMainLib.DtmMain

    ''' <summary>
    ''' Base of a HART DTM: keeps the installation folder and the context the frame hands in.
    ''' </summary>
    Public Class CDtmMainPrototypeHART

        Private ReadOnly m_InstallationPath As String
        Private m_RTContext As CRTContext

        ''' <param name="installationPath">the folder that holds the DTM's files</param>
        ''' <param name="b">kept for the framework; the stand-in does not use it</param>
        Public Sub New(ByVal installationPath As String, ByVal b As Boolean)
            m_InstallationPath = installationPath
        End Sub

        Public ReadOnly Property InstallationPath() As String
            Get
                Return m_InstallationPath
            End Get
        End Property

        ''' <summary>
        ''' Nothing until the frame has called SetRTContext.
        ''' </summary>
        Public ReadOnly Property RTContext() As CRTContext
            Get
                Return m_RTContext
            End Get
        End Property

        Public Sub SetRTContext(ByVal a_Context As CRTContext)
            m_RTContext = a_Context
        End Sub

        Public Overridable Sub AboutDialog()
        End Sub

    End Class

End Namespace

Namespace DtmMainLib.GUI

    ''' <summary>
    ''' The DTM's user-interface control that the frame shows; the pages are placed inside it.
    ''' </summary>
    Public Class CJaldetoActiveXInterface
        Inherits UserControl
    End Class

End Namespace
