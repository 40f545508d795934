' Declares the native upgrade entry point from LeASUpSdk.dll so managed code can call it.
Imports System.Runtime.InteropServices
Class lesdk
    'My DLL Import 
    <DllImport("LeASUpSdk.dll", EntryPoint:="requestUpgrade")> _
    Public Shared Function requestUpgrade(ByVal upgradeMode As Integer, <MarshalAs(UnmanagedType.LPStr)> ByRef sUpDetail As String, ByVal nMaxSize As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal sChannel As String) As Integer
    End Function
End Class
