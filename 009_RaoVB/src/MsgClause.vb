''' <summary>
''' A yes/no dialog about one clause, whose answer reaches the caller through DialogResult. Callers
''' set ClauseName and TextMsg before showing it. The detail button toggles between a compact and an
''' expanded size and loads the clause's standard RTF and its "_o" personalized RTF into two rich
''' text boxes.
''' </summary>
Public Class MsgClause

    Private Shared log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(MsgClause))

#Region "Propriété"

    Private m_TextMsg As String

    Private m_ClauseName As String

    ''' <summary>
    ''' Text du message
    ''' </summary>
    ''' <remarks></remarks>
    Public Property TextMsg() As String
        Get
            Return m_TextMsg
        End Get
        Set(ByVal value As String)
            m_TextMsg = value
            ' The label is refreshed on every set, so it always shows the current message.
            Me.LbMsg.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Nom de la clause
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ClauseName() As String
        Get
            Return m_ClauseName
        End Get
        Set(ByVal value As String)
            m_ClauseName = value
        End Set
    End Property

#End Region

    Private Sub MsgClause_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The compact size must match the one in BtDetail_Click, which tests the width against 744
        ' to decide whether to expand.
        Me.Width = 336
        Me.Height = 135
    End Sub

    Private Sub BtDetail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtDetail.Click
        ' A width of 744 collapses back to 336; any other width, such as 336 after load, expands.
        If Me.Width = 744 Then
            Me.Width = 336
            Me.Height = 135
        Else
            Me.Width = 744
            Me.Height = 559

        End If

        ' Both texts reload on every click, collapsing included; a failure is only logged, and the
        ' dialog stays open.
        Try
            'Afficher la clause

            Dim Rtf As String = gRaoFileProvider.EtudeProvider.LoadClauseContent(m_ClauseName & ".rtf", gVersionBibleHisto, Nothing)

            Rtf = MoulRtf(Rtf)
            Rtf = ReplaceVarRtf(Rtf, m_ClauseName, "@@@", NumIndexe, 0, 0, 0, False, False, "")
            Rtf = RemoveAddinRtf(Rtf)
            Rtf = RemoveVarRtf(Rtf, "")
            Me.TextOriClause.Rtf = Rtf

            Rtf = gRaoFileProvider.EtudeProvider.LoadClausePersoContent(m_ClauseName & "_o.rtf")
            Rtf = MoulRtf(Rtf)
            ' Both texts go through the same transform chain; this call uses the "_o" name and 1
            ' instead of 0 as the seventh argument.
            Rtf = ReplaceVarRtf(Rtf, m_ClauseName & "_o", "@@@", NumIndexe, 0, 0, 1, False, False, "")
            Rtf = RemoveAddinRtf(Rtf)
            Rtf = RemoveVarRtf(Rtf, "")
            Me.TextNewClause.Rtf = Rtf

        Catch ex As Exception
            WriteTrace("Erreur détail clauses personnalisées")
            WriteTraceException(ex)
        End Try

    End Sub

    Private Sub BtOui_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtOui.Click
        Me.DialogResult = Windows.Forms.DialogResult.Yes
        Me.Close()
    End Sub

    Private Sub BtNon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtNon.Click
        Me.DialogResult = Windows.Forms.DialogResult.No
        Me.Close()
    End Sub
End Class
