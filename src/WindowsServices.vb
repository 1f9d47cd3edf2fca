''' <summary>
''' Sets or clears WS_EX_TRANSPARENT on the window, so that Locked lets mouse clicks pass through
''' to the windows beneath it.
''' </summary>
Public Class WindowsServices

    Const WS_EX_TRANSPARENT As Integer = &H20
    Const GWL_EXSTYLE As Integer = -20

    Private Declare Function GetWindowLong Lib "user32.dll" (hwnd As IntPtr, index As Integer) As Integer
    Private Declare Function SetWindowLong Lib "user32.dll" (hwnd As IntPtr, index As Integer, newStyle As Integer) As Integer

    Dim hwnd As IntPtr

    Public Sub New(hwnd As IntPtr)
        Me.hwnd = hwnd
    End Sub

    Public Sub SetWindowExTransparent()
        SetWindowLong(hwnd, GWL_EXSTYLE, GetWindowLong(hwnd, GWL_EXSTYLE) Or WS_EX_TRANSPARENT)
    End Sub

    Public Sub SetWindowExOpaque()
        SetWindowLong(hwnd, GWL_EXSTYLE, GetWindowLong(hwnd, GWL_EXSTYLE) And Not WS_EX_TRANSPARENT)
    End Sub

End Class
