' Stand-in for the DTM framework library: the base of a method page, a wizard with a headline
' and a bar of Back, Next and Cancel buttons.
Imports IKS.DTM.PrivateFunctions
Imports JALDETO.GUI.Controls

Namespace JALDETO.GUI

    Public Class CJaldetoAuxGUIMethod
        Inherits CJaldetoAuxPrivateGUI

        Private ReadOnly m_Headline As New Label
        Protected Friend WithEvents CJaldetoProgressBar1 As New CJaldetoProgressBar

        Public Sub New()
            MyBase.New()
            InitializeBase()
        End Sub

        Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            MyBase.New(a_args, a_env)
            InitializeBase()
        End Sub

        Private Sub InitializeBase()
            m_Headline.Dock = DockStyle.Top
            m_Headline.Height = 32
            m_Headline.Font = New Font("Arial", 9.5!, FontStyle.Bold)
            m_Headline.TextAlign = ContentAlignment.MiddleLeft
            m_Headline.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION
            CJaldetoProgressBar1.Dock = DockStyle.Bottom
            Controls.Add(m_Headline)
            Controls.Add(CJaldetoProgressBar1)
        End Sub

        ''' <summary>
        ''' Re-texts the registered controls and the headline from TranslatorKey.
        ''' </summary>
        Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
            MyBase.SetLanguage(a_strLanguage)
            m_Headline.Text = Translator.GetEntry(TranslatorKey)
        End Sub

        ''' <summary>
        ''' Called after a button of the bar has set the new state.
        ''' </summary>
        Protected Overridable Sub StateChanged(ByVal sender As CJaldetoButton, ByVal NewState As Integer)
        End Sub

        ''' <summary>
        ''' The user has typed a valid value into the editor. Next is disabled only where a step
        ''' refused the editor's value, so Next is enabled again and the bar steps back one state:
        ''' Next then runs the refused step again.
        ''' </summary>
        Friend Sub EditorValueCorrected()
            If CJaldetoProgressBar1.NextButton.Enabled OrElse CJaldetoProgressBar1.State = 0 Then Return
            CJaldetoProgressBar1.NextButton.Enabled = True
            CJaldetoProgressBar1.State -= 1
        End Sub

        Private Sub CJaldetoProgressBar1_StateChanged(ByVal sender As CJaldetoButton, ByVal NewState As Integer) Handles CJaldetoProgressBar1.StateChanged
            StateChanged(sender, NewState)
        End Sub

    End Class

End Namespace
