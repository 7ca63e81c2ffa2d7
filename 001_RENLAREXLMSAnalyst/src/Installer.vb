Imports System.ComponentModel
Imports System.Configuration.Install

''' <summary>
''' RunInstaller(True) lets an installation tool run this class against the assembly.
''' </summary>
<RunInstaller(True)> Public Class Installer
    Inherits System.Configuration.Install.Installer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    'Installer overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Registration runs each class's ComRegisterFunction, so the category keys and the per-user
    ''' toolbar entry are written for the account running setup. SetCodeBase records the DLL's path
    ''' so COM can load it from its install folder.
    ''' </summary>
    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        ' Overriden to register the DLL.
        MyBase.Install(stateSaver)

        ' Register the assembly for COM interop
        Dim regAsm As System.Runtime.InteropServices.RegistrationServices = _
            New System.Runtime.InteropServices.RegistrationServices()
        regAsm.RegisterAssembly(Me.GetType.Assembly, System.Runtime.InteropServices.AssemblyRegistrationFlags.SetCodeBase)
    End Sub

    ''' <summary>
    ''' Unregistration runs each ComUnregisterFunction, which removes what those functions added at
    ''' install.
    ''' </summary>
    Public Overrides Sub Uninstall(ByVal savedState As System.Collections.IDictionary)
        ' Override to remove the registry entry for this assembly.

        MyBase.Uninstall(savedState)

        ' Unregister the assembly from COM interop
        Dim regAsm As System.Runtime.InteropServices.RegistrationServices = _
            New System.Runtime.InteropServices.RegistrationServices()
        regAsm.UnregisterAssembly(Me.GetType.Assembly)
    End Sub
End Class
