<System.Runtime.InteropServices.ComVisible(True)> _
Partial Public Class XLLModule
    Inherits AddinExpress.MSO.ADXXLLModule

    'ADXXLLModule overrides Dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by Add-in Express
    Private components As System.ComponentModel.IContainer

    'Do not modify the contents of this method with the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Me.AdxxllAdditionalModuleItem1 = New AddinExpress.MSO.ADXXLLAdditionalModuleItem(Me.components)
        '
        'AdxxllAdditionalModuleItem1
        '
        Me.AdxxllAdditionalModuleItem1.ModuleProgID = "CyraDor.XLLBrokersAdditionalModule"
        '
        'XLLModule
        '
        Me.AddinName = "CyraDor"
        Me.Modules.Add(Me.AdxxllAdditionalModuleItem1)

    End Sub
    Friend WithEvents AdxxllAdditionalModuleItem1 As AddinExpress.MSO.ADXXLLAdditionalModuleItem

    'NOTE: The following procedure is required by Add-in Express
    Public Overrides Function GetContainer() As System.ComponentModel.IContainer

        If components Is Nothing Then
            components = New System.ComponentModel.Container
        End If

        Return components

    End Function
    'It is used by Add-in Express to register the XLL
    <System.Runtime.InteropServices.ComRegisterFunctionAttribute()> _
     Public Shared Sub RegisterXLL(ByVal t As System.Type)

        AddinExpress.MSO.ADXXLLModule.RegisterXLLInternal(t)

    End Sub

    'It is used by Add-in Express to unregister the XLL
    <System.Runtime.InteropServices.ComUnregisterFunctionAttribute()> _
     Public Shared Sub UnregisterXLL(ByVal t As System.Type)

        AddinExpress.MSO.ADXXLLModule.UnregisterXLLInternal(t)

    End Sub
End Class
