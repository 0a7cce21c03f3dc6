Imports System.Windows
Imports Alrevo.Tools

Public Class frmError : Inherits Window
    Public Sub New(ErrorMessage As String)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        imgIcon.Source = SystemTools.GetSystemIcon(System.Drawing.SystemIcons.Error)
        Me.Icon = imgIcon.Source
        ' Owner must be set for CenterOwner placement, and it keeps the dialog above the main
        ' window. When this is the first window, it is the main window and has no owner.
        If Application.Current.MainWindow IsNot Me Then Me.Owner = Application.Current.MainWindow

        ' Informationstext einfügen
        txtStackTrace.Text = ErrorMessage
    End Sub

    Private Sub btnCopy_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnCopy.Click
        My.Computer.Clipboard.SetText(txtStackTrace.Text)
    End Sub

    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnContinue.Click
        ' Setting DialogResult needs the window to be shown with ShowDialog. The caller gets False
        ' for Continue and True for Close.
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnClose.Click
        Me.DialogResult = True
        Me.Close()
    End Sub
End Class
