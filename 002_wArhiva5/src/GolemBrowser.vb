''' <summary>
''' Golem pregled na dokumentot sto se gleda vo browser-ot na maskata (istata adresa, na cel ekran).
''' </summary>
Public Class GolemBrowser
    Inherits Form

    Private wbGolem As New WebBrowser

    Public Sub New(ByVal Browser As WebBrowser)
        MyBase.New()
        Me.Text = resTek.GetStrRob("meni-OE")
        Me.WindowState = FormWindowState.Maximized
        wbGolem.Dock = DockStyle.Fill
        wbGolem.ScrollBarsEnabled = True
        Me.Controls.Add(wbGolem)
        If Browser.Url IsNot Nothing Then wbGolem.Navigate(Browser.Url)
    End Sub
End Class
