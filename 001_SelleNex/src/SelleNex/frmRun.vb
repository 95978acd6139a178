Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' The progress form of the TIN and topology runs (both languages): a title, a step text, a
''' progress bar and a Cancel button. Its size stays 306 by 222, as runTIN centres it.
''' </summary>
Public Class frmRun
    Inherits Form

    Private lblStep As New Label With {.Location = New Point(12, 16), .Size = New Size(276, 40)}
    Private lblMessage As New Label With {.Location = New Point(12, 60), .Size = New Size(276, 40)}
    Private pbStep As New ProgressBar With {.Location = New Point(12, 108), .Size = New Size(276, 20)}
    Private WithEvents btnCancel As New Button With {.Location = New Point(110, 144), .Size = New Size(80, 26), .Text = "Cancel"}
    Private m_Step As Integer = 1

    ''' <summary>True once the user has pressed Cancel.</summary>
    Public cancelPressed As Boolean

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.Manual
        ControlBox = False
        Size = New Size(306, 222)
        Controls.AddRange(New Control() {lblStep, lblMessage, pbStep, btnCancel})
    End Sub

    Public WriteOnly Property titleText As String
        Set(value As String)
            Text = value
        End Set
    End Property

    Public WriteOnly Property progressMessage As String
        Set(value As String)
            lblMessage.Text = value
        End Set
    End Property

    ''' <summary>Starts a step: its text, a sub-text, and the bar's range from iStart to iMax, updated every iStep.</summary>
    Public Sub initStep(ByVal sText As String, ByVal sSub As String, ByVal iStart As Integer, ByVal iMax As Integer, ByVal iStep As Integer)
        lblStep.Text = sText
        lblMessage.Text = sSub
        pbStep.Minimum = iStart
        pbStep.Maximum = Math.Max(iStart, iMax)
        pbStep.Value = iStart
        m_Step = Math.Max(1, iStep)
        If Not Visible Then Show()
        Application.DoEvents()
    End Sub

    ''' <summary>Moves the bar to iValue; a text that is not empty replaces the step's text.</summary>
    Public Sub updateProgress(ByVal sText As String, ByVal sSub As String, ByVal iValue As Integer)
        If sText <> "" Then lblStep.Text = sText
        If sSub <> "" Then lblMessage.Text = sSub
        pbStep.Value = Math.Min(pbStep.Maximum, Math.Max(pbStep.Minimum, iValue))
        Application.DoEvents()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        cancelPressed = True
    End Sub

End Class
