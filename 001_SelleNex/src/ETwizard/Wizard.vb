Namespace ETwizard
''' <summary>
''' The wizard control of the plug-in's three wizard forms. It holds its pages (Pages), shows only
''' the current one, a help panel (pnlHelp: labTitle shows HelpTitle, labDescription the current
''' page's HelpText) and the buttons Help, Back, Next, Finish and Cancel. Each button's Enabled state
''' follows the current page's flags at once. Next and Back change the page first and then raise
''' OnMoveNext/OnMoveBack with the new page; Help, Cancel and Finish only raise their events (the
''' form closes itself). The current page is set as soon as pages are added (or StartItemIndex is
''' set), so it is there while the form's designer code runs.
''' </summary>
Public Class Wizard
    Inherits UserControl

    Public Event HelpClick()
    Public Event CancelClick()
    Public Event FinishClick()
    Public Event OnMoveNext(ByVal page As WizardPage)
    Public Event OnMoveBack(ByVal page As WizardPage)

    Public pnlHelp As New Panel With {.Location = New Point(290, 0), .Size = New Size(165, 250), .BackColor = SystemColors.Info}
    Public labTitle As New Label With {.Location = New Point(5, 5), .Size = New Size(155, 20), .Font = New Font(Control.DefaultFont, FontStyle.Bold)}
    Public labDescription As New Label With {.Location = New Point(5, 28), .Size = New Size(155, 215)}
    Public WithEvents btnHelp As New Button With {.Text = "?", .Size = New Size(30, 25)}
    Public WithEvents btnBack As New Button With {.Text = "< Back", .Size = New Size(80, 25)}
    Public WithEvents btnNext As New Button With {.Text = "Next >", .Size = New Size(80, 25)}
    Public WithEvents btnFinish As New Button With {.Text = "Finish", .Size = New Size(80, 25)}
    Public WithEvents btnCancel As New Button With {.Text = "Cancel", .Size = New Size(80, 25)}

    Private ReadOnly m_Pages As WizardPageCollection
    Private m_CurrentPage As WizardPage
    Private m_StartItemIndex As Integer

    Public Sub New()
        m_Pages = New WizardPageCollection(Me)
        Size = New Size(460, 290)
        pnlHelp.Controls.Add(labTitle)
        pnlHelp.Controls.Add(labDescription)
        Controls.AddRange(New Control() {pnlHelp, btnHelp, btnBack, btnNext, btnFinish, btnCancel})
        UpdateButtons()
    End Sub

    ''' <summary>
    ''' Keeps the buttons along the bottom edge, Help on the left and the others on the right, and
    ''' the help panel above them, whatever size the control is given or scaled to.
    ''' </summary>
    Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
        MyBase.OnLayout(e)
        Dim y As Integer = ClientSize.Height - btnNext.Height - 5
        pnlHelp.Height = y - 5 - pnlHelp.Top
        btnHelp.Location = New Point(5, y)
        Dim x As Integer = ClientSize.Width
        For Each btn As Button In {btnCancel, btnFinish, btnNext, btnBack}
            x -= btn.Width + 5
            btn.Location = New Point(x, y)
        Next
    End Sub

    Public ReadOnly Property Pages() As WizardPageCollection
        Get
            Return m_Pages
        End Get
    End Property

    Public Property HelpTitle() As String
        Get
            Return labTitle.Text
        End Get
        Set(ByVal value As String)
            labTitle.Text = value
        End Set
    End Property

    ''' <summary>
    ''' The page shown first; setting it shows that page.
    ''' </summary>
    Public Property StartItemIndex() As Integer
        Get
            Return m_StartItemIndex
        End Get
        Set(ByVal value As Integer)
            m_StartItemIndex = value
            If value >= 0 AndAlso value < m_Pages.Count Then ShowPage(m_Pages(value))
        End Set
    End Property

    Public ReadOnly Property CurrentPage() As WizardPage
        Get
            Return m_CurrentPage
        End Get
    End Property

    ''' <summary>
    ''' Shows the page in front of the help panel (the buttons stay in front of it), wide enough for
    ''' its controls: a page whose controls reach past the panel (a grid with a help box of its
    ''' own) covers it.
    ''' </summary>
    Private Sub ShowPage(ByVal page As WizardPage)
        m_CurrentPage = page
        For Each p As WizardPage In m_Pages
            p.Visible = p Is page
        Next
        page.BringToFront()
        For Each c As Control In page.Controls
            page.Width = Math.Max(page.Width, c.Right)
        Next
        For Each btn As Button In {btnHelp, btnBack, btnNext, btnFinish, btnCancel}
            btn.BringToFront()
        Next
        labDescription.Text = page.HelpText
        UpdateButtons()
    End Sub

    ''' <summary>
    ''' Called when a page is added or one of its flags or its help text changes.
    ''' </summary>
    Friend Sub PageChanged(ByVal page As WizardPage)
        If m_CurrentPage Is Nothing Then
            ShowPage(page)
        ElseIf page Is m_CurrentPage Then
            labDescription.Text = page.HelpText
            UpdateButtons()
        Else
            page.Visible = False
        End If
    End Sub

    Private Sub UpdateButtons()
        Dim idx As Integer = m_Pages.IndexOf(m_CurrentPage)
        btnBack.Enabled = m_CurrentPage IsNot Nothing AndAlso m_CurrentPage.BackEnabled AndAlso idx > 0
        btnNext.Enabled = m_CurrentPage IsNot Nothing AndAlso m_CurrentPage.NextEnabled AndAlso idx < m_Pages.Count - 1
        btnFinish.Enabled = m_CurrentPage IsNot Nothing AndAlso m_CurrentPage.FinishEnabled
    End Sub

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNext.Click
        Dim idx As Integer = m_Pages.IndexOf(m_CurrentPage)
        If idx < 0 OrElse idx >= m_Pages.Count - 1 Then Exit Sub
        ShowPage(m_Pages(idx + 1))
        RaiseEvent OnMoveNext(m_CurrentPage)
    End Sub

    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBack.Click
        Dim idx As Integer = m_Pages.IndexOf(m_CurrentPage)
        If idx <= 0 Then Exit Sub
        ShowPage(m_Pages(idx - 1))
        RaiseEvent OnMoveBack(m_CurrentPage)
    End Sub

    Private Sub btnFinish_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFinish.Click
        RaiseEvent FinishClick()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        RaiseEvent CancelClick()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnHelp.Click
        RaiseEvent HelpClick()
    End Sub

End Class

''' <summary>
''' The wizard's pages in their order; adding one hands it to the wizard.
''' </summary>
Public Class WizardPageCollection
    Inherits System.Collections.ObjectModel.Collection(Of WizardPage)

    Private ReadOnly m_Wizard As Wizard

    Friend Sub New(ByVal owner As Wizard)
        m_Wizard = owner
    End Sub

    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As WizardPage)
        MyBase.InsertItem(index, item)
        item.OwnerWizard = m_Wizard
        m_Wizard.PageChanged(item)
    End Sub

End Class

''' <summary>
''' One page of the wizard: its controls, its help text and which buttons it allows.
''' </summary>
Public Class WizardPage
    Inherits Panel

    Private m_BackEnabled As Boolean = True
    Private m_NextEnabled As Boolean = True
    Private m_FinishEnabled As Boolean
    Private m_HelpText As String = String.Empty
    Friend OwnerWizard As Wizard

    Public Property BackEnabled() As Boolean
        Get
            Return m_BackEnabled
        End Get
        Set(ByVal value As Boolean)
            m_BackEnabled = value
            Changed()
        End Set
    End Property

    Public Property NextEnabled() As Boolean
        Get
            Return m_NextEnabled
        End Get
        Set(ByVal value As Boolean)
            m_NextEnabled = value
            Changed()
        End Set
    End Property

    Public Property FinishEnabled() As Boolean
        Get
            Return m_FinishEnabled
        End Get
        Set(ByVal value As Boolean)
            m_FinishEnabled = value
            Changed()
        End Set
    End Property

    Public Property HelpText() As String
        Get
            Return m_HelpText
        End Get
        Set(ByVal value As String)
            m_HelpText = value
            Changed()
        End Set
    End Property

    Private Sub Changed()
        If OwnerWizard IsNot Nothing Then OwnerWizard.PageChanged(Me)
    End Sub

End Class
End Namespace
