Imports System
Imports System.Windows.Forms

Namespace Gui

    ''' <summary>
    ''' To use any Form inside of VS, you have to make it a child of VS window. This class provides proper hwnd. Allocation
    ''' of this wrapper should be done inside of the UI thread.
    ''' </summary>
    Friend Class WinWrapper
        Implements IWin32Window
        ''' <summary>
        ''' hWnd of the VS main window
        ''' </summary>
        Private ReadOnly mHandle As IntPtr

        Public Sub New(dte As EnvDTE80.DTE2)
            If dte Is Nothing Then
                ' A null dte raises NullReferenceException, not ArgumentNullException; callers
                ' must catch that type.
                Throw New NullReferenceException("dte")
            End If

            ' HWnd is already an IntPtr and serves as the owner handle for forms as it is.
            mHandle = dte.MainWindow.HWnd
        End Sub

        Public Sub New(hwnd As IntPtr)
            ' A zero handle is rejected because it would not parent the form to any window.
            If hwnd = IntPtr.Zero Then
                Throw New ArgumentException("hwnd")
            End If

            mHandle = hwnd
        End Sub


        Public ReadOnly Property Handle() As IntPtr Implements IWin32Window.Handle
            Get
                Return mHandle
            End Get
        End Property
    End Class
End Namespace
