Imports System.Reflection
Imports ESRI.ArcGIS.SystemUI
Imports RENLAREX.LMSAnalyst

''' <summary>
''' Checks how the plug-in appears in ArcMap and its About and progress forms. Toolbar and menu
''' definitions are read the way ArcMap reads them: a fresh ItemDef goes to GetItemInfo for each
''' position, and each ID that comes back is resolved as a type name in the plug-in assembly. The
''' About command runs inside WhileOpen, whose handler gets the dialog while it is showing and
''' closes it with OK.
''' </summary>
Public Class CommandsTests
    Private Class ItemDef
        Implements IItemDef
        Public Property ID As String Implements IItemDef.ID
        Public Property Group As Boolean Implements IItemDef.Group
    End Class

    ''' <summary>
    ''' Builds one item for each position from 0 to count - 1, each filled by getItemInfo, so a
    ''' count of 0 gives an empty list.
    ''' </summary>
    Private Shared Function Items(ByVal count As Integer, ByVal getItemInfo As Action(Of Integer, IItemDef)) As List(Of ItemDef)
        Dim result As New List(Of ItemDef)
        For pos As Integer = 0 To count - 1
            Dim item As New ItemDef
            getItemInfo(pos, item)
            result.Add(item)
        Next
        Return result
    End Function

    <Fact()> Public Sub ToolbarHoldsTheMenuAndTheMenuBothCommandsAboutInANewGroup()
        Dim plugin As Assembly = GetType(LMSAnalystToolbar).Assembly
        Dim toolbar As IToolBarDef = New LMSAnalystToolbar
        Dim toolbarItems As List(Of ItemDef) = Items(toolbar.ItemCount, AddressOf toolbar.GetItemInfo)
        Assert.Equal(1, toolbarItems.Count)
        ' GetType with True throws when the ID names no type in the plug-in assembly, so a bad ID
        ' fails the test here instead of yielding Nothing.
        Assert.True(GetType(IMenuDef).IsAssignableFrom(plugin.GetType(toolbarItems(0).ID, True)))

        Dim menu As IMenuDef = CType(Activator.CreateInstance(plugin.GetType(toolbarItems(0).ID, True)), IMenuDef)
        Dim menuItems As List(Of ItemDef) = Items(menu.ItemCount, AddressOf menu.GetItemInfo)
        Assert.Equal(New String() {GetType(ZonalTopographyCommand).FullName, GetType(AboutCommand).FullName}, menuItems.Select(Function(i) i.ID))
        Assert.True(menuItems.All(Function(i) GetType(ICommand).IsAssignableFrom(plugin.GetType(i.ID, True))))
        ' Group True on the About item makes it begin a new group in the menu.
        Assert.Equal(New Boolean() {False, True}, menuItems.Select(Function(i) i.Group))
    End Sub

    <Fact()> Public Sub AboutShowsVersionAndAuthorsModallyAndOKClosesIt()
        Dim about As frmAbout = Nothing
        Dim modal As Boolean
        Dim command As ICommand = New AboutCommand
        WhileOpen(AddressOf command.OnClick, Sub(f)
                                                  about = CType(f, frmAbout)
                                                  ' Modal has to be read while the dialog is showing;
                                                  ' after the OK click the form is hidden, as the last
                                                  ' assertion checks.
                                                  modal = about.Modal
                                                  about.btnOK.PerformClick()
                                              End Sub)
        Assert.True(modal)
        Assert.Equal("Version: " & GetType(AboutCommand).Assembly.GetName().Version.ToString(), about.labelVersion.Text)
        Assert.StartsWith("LMS Analyst for ArcGIS is written by:", about.tbAbout.Text)
        Assert.NotNull(about.pictureRENLAREXLogo.Image)
        Assert.False(about.Visible)
    End Sub

    <Fact()> Public Sub ProgressFormOpensWithItsResourcesAndOKDisposesIt()
        Dim progress As New frmProgressBar
        progress.Show()
        Assert.NotNull(progress.Icon)
        ' PerformClick does nothing on a disabled or hidden button, so OK is enabled and shown
        ' first.
        progress.btnOK.Enabled = True
        progress.btnOK.Visible = True
        progress.btnOK.PerformClick()
        Assert.True(progress.IsDisposed)
    End Sub
End Class
