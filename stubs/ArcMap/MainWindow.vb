' Stand-in for ArcMap's main window, the start of LMS Analyst. It does the host's part and no
' more: it loads the plug-in assembly, builds a tool strip for each IToolBarDef class in it,
' creates each item by its ProgID, and makes the files named on the command line layers of the
' focus map.
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.SystemUI

Public Class MainWindow
    Inherits Form
    Private ReadOnly m_app As New ArcMapApplication
    Private ReadOnly m_plugin As Assembly
    Private ReadOnly m_objects As New Dictionary(Of String, Object)
    Private ReadOnly m_status As New ToolStripStatusLabel
    Private ReadOnly m_layers As New ListBox With {.Dock = DockStyle.Fill}

    Public Sub New(ByVal files() As String)
        Text = "ArcMap"
        ClientSize = New Size(640, 400)
        m_app.Window = Me
        Controls.Add(m_layers)
        Dim status As New StatusStrip
        status.Items.Add(m_status)
        Controls.Add(status)
        AddHandler CType(m_app.StatusBar, ArcMapApplication.Panes).Changed, Sub(pane, message) If pane = 0 Then m_status.Text = message
        For Each file As String In files
            Dim layer As ESRI.ArcGIS.Carto.ILayer = LayerFiles.Load(file)
            m_app.Map.AddLayer(layer)
            m_layers.Items.Add(layer.Name)
        Next
        m_plugin = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RENLAREXLMSAnalyst.dll"))
        For Each type As Type In m_plugin.GetTypes()
            If type.IsClass AndAlso GetType(IToolBarDef).IsAssignableFrom(type) Then
                Dim toolbar As IToolBarDef = CType(Activator.CreateInstance(type), IToolBarDef)
                Dim strip As New ToolStrip With {.Text = toolbar.Caption}
                AddItems(strip.Items, toolbar.ItemCount, AddressOf toolbar.GetItemInfo)
                Controls.Add(strip)
            End If
        Next
    End Sub

    Private Class ItemDef
        Implements IItemDef
        Private m_id As String
        Private m_group As Boolean

        Public Property ID() As String Implements IItemDef.ID
            Get
                Return m_id
            End Get
            Set(ByVal value As String)
                m_id = value
            End Set
        End Property

        Public Property Group() As Boolean Implements IItemDef.Group
            Get
                Return m_group
            End Get
            Set(ByVal value As Boolean)
                m_group = value
            End Set
        End Property
    End Class

    ''' <summary>A menu becomes a drop-down of its items, a command an item; a Group item starts
    ''' after a separator.</summary>
    Private Sub AddItems(ByVal items As ToolStripItemCollection, ByVal count As Integer, ByVal getItemInfo As Action(Of Integer, IItemDef))
        For pos As Integer = 0 To count - 1
            Dim info As New ItemDef
            getItemInfo(pos, info)
            If info.Group AndAlso items.Count > 0 Then items.Add(New ToolStripSeparator)
            Dim target As Object = Create(info.ID)
            If TypeOf target Is IMenuDef Then
                Dim menu As IMenuDef = CType(target, IMenuDef)
                Dim dropDown As New ToolStripDropDownButton(menu.Caption)
                AddItems(dropDown.DropDownItems, menu.ItemCount, AddressOf menu.GetItemInfo)
                AddHandler dropDown.DropDownOpening, Sub() RefreshEnabled(dropDown.DropDownItems)
                items.Add(dropDown)
            Else
                Dim command As ICommand = CType(target, ICommand)
                Dim item As New ToolStripMenuItem(command.Caption, CommandImage(command.Bitmap), Sub() command.OnClick())
                item.ToolTipText = command.Tooltip
                item.Tag = command
                items.Add(item)
            End If
        Next
    End Sub

    ''' <summary>Reads each command's Enabled before its menu is shown.</summary>
    Private Shared Sub RefreshEnabled(ByVal items As ToolStripItemCollection)
        For Each item As ToolStripItem In items
            If TypeOf item.Tag Is ICommand Then item.Enabled = CType(item.Tag, ICommand).Enabled
        Next
    End Sub

    ''' <summary>The plug-in's class whose ProgId or full name is progID, created once; a command
    ''' is handed the application through OnCreate.</summary>
    Private Function Create(ByVal progID As String) As Object
        If Not m_objects.ContainsKey(progID) Then
            Dim type As Type = Array.Find(m_plugin.GetTypes(), Function(t) t.FullName = progID OrElse _
                TryCast(Attribute.GetCustomAttribute(t, GetType(ProgIdAttribute)), ProgIdAttribute)?.Value = progID)
            If type Is Nothing Then Throw New TypeLoadException("No class of the plug-in has the ProgID " & progID & ".")
            Dim target As Object = Activator.CreateInstance(type)
            If TypeOf target Is ICommand Then CType(target, ICommand).OnCreate(m_app)
            m_objects(progID) = target
        End If
        Return m_objects(progID)
    End Function

    ''' <summary>ICommand.Bitmap is a 32-bit GDI handle, as in 32-bit ArcMap. On a 64-bit runtime its
    ''' upper half is lost, and is taken from a handle made at once on the same heap.</summary>
    Private Shared Function CommandImage(ByVal handle As Integer) As Image
        If handle = 0 Then Return Nothing
        Dim full As Long = handle And &HFFFFFFFFL
        If IntPtr.Size = 8 Then
            Using probe As New Bitmap(1, 1)
                full = full Or (probe.GetHbitmap().ToInt64() And &HFFFFFFFF00000000L)
            End Using
        End If
        Return Image.FromHbitmap(New IntPtr(full))
    End Function
End Class

Module Program
    <STAThread()> _
    Sub Main(ByVal args() As String)
        Application.Run(New MainWindow(args))
    End Sub
End Module
