Imports System.Runtime.InteropServices

''' <summary>
''' Class holding P/Invoke declarations.
''' </summary>
Public Class Win32
#Region "public structs"
    ''' <summary>
    ''' POINT aka POINTAPI
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure POINT
        ''' <summary>
        ''' x coordinate of point.
        ''' </summary>
        Public X As Integer
        ''' <summary>
        ''' y coordinate of point.
        ''' </summary>
        Public Y As Integer

        ''' <summary>
        ''' Construct a point of coordinates (x,y).
        ''' </summary>
        Public Sub New(ByVal xCoord As Integer, ByVal yCoord As Integer)
            Me.X = xCoord
            Me.Y = yCoord
        End Sub
        Public Sub New(ByVal pt As POINT)
            Me.X = pt.X
            Me.Y = pt.Y
        End Sub
    End Structure
#End Region

    ''' <summary>
    ''' The ClientToScreen function converts the client-area coordinates of a specified point to screen coordinates.
    ''' </summary>
    ''' <param name="hWnd">Handle to the window whose client area is used for the conversion.</param>
    ''' <param name="lpPoint">Pointer to a POINT structure that contains the client coordinates to be converted. The new screen coordinates are copied into this structure if the function succeeds.</param>
    ''' <returns>MSDN: If the function succeeds, the return value is true. If the function fails, the return value is false. To get extended error information, call Marshal.GetLastWin32Error().</returns>
    <DllImport("user32.dll")>
    Friend Shared Function ClientToScreen(ByVal hWnd As IntPtr, ByRef lpPoint As POINT) As Boolean
    End Function
    ''' <summary>
    ''' Change the position and dimensions of the specified window.
    ''' </summary>
    ''' <param name="hWnd">Handle to the window.</param>
    ''' <param name="X">Specifies the new position of the left side of the window.</param>
    ''' <param name="Y">Specifies the new position of the top of the window.</param>
    ''' <param name="nWidth">Specifies the new width of the window.</param>
    ''' <param name="nHeight">Specifies the new height of the window.</param>
    ''' <param name="bRepaint">Specifies whether the window is to be repainted. If this parameter is true, the window receives a message. If the parameter is false, no repainting of any kind occurs.</param>
    ''' <returns>MSDN: If the function succeeds, the return value is true. If the function fails, the return value is false. To get extended error information, call Marshal.GetLastWin32Error().</returns>
    <DllImport("user32.dll")>
    Friend Shared Function MoveWindow(ByVal hWnd As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal bRepaint As Boolean) As Boolean
    End Function

    ' Hide default public constructor.
    Private Sub New()
    End Sub
End Class
