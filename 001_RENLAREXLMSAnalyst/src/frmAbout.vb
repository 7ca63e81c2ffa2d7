' About dialog for the LMS Analyst add-in. The constructor fills the credits box and shows the
' version of the running assembly. OK closes the form, while the link label and the two logo
' pictures each open a web site through WebSite.Open.
Imports System
Imports System.Reflection
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem

Partial Public Class frmAbout

    ''' <summary>
    ''' InitializeComponent must run first, because tbAbout and labelVersion do not exist until the
    ''' designer code creates them.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'populate the about text
        Dim aboutText As String
        ' The doubled vbCrLf pairs leave a blank line between each block of the credits.
        aboutText = "LMS Analyst for ArcGIS is written by:" & vbCrLf & vbCrLf & _
         "Jane Doe - jdoe@college.example" & vbCrLf & vbCrLf & _
         "Copyright © 2003-2004" & vbCrLf & _
         "Example College. All rights reserved"
        tbAbout.Text = aboutText

        labelVersion.Text = "Version: " & Assembly.GetExecutingAssembly.GetName.Version.ToString

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub LinkRENLAREX_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkRENLAREX.LinkClicked
        ' The RENLAREX logo click opens this same site; change both together.
        WebSite.Open("http://www.forestlab.example")
    End Sub

    Private Sub pictureUWLogo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pictureUWLogo.Click
        WebSite.Open("http://www.college.example")
    End Sub

    Private Sub pictureRENLAREXLogo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pictureRENLAREXLogo.Click
        WebSite.Open("http://www.forestlab.example")
    End Sub
End Class
