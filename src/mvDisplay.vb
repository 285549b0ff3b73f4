' Declares the native entry points of the mvDisplay library. The form calls mvDispInit with a
' window handle to get a display handle, and mvDispSetImage to give it pixel data with width,
' height, bits per pixel and line pitch. It calls mvDispUpdate to redraw and mvDispDeinit to
' release the handle.
Option Explicit On

Friend Module mvDisplay
    Public Declare Function mvInitDisplayWindow Lib "mvDisplay" (ByRef title As String) As Integer
    Public Declare Sub mvShowDisplayWindow Lib "mvDisplay" (ByVal hDisp As Integer)
    Public Declare Sub mvDestroyImageWindow Lib "mvDisplay" (ByVal hDisp As Integer)
    Public Declare Function mvGetDisplayStructure Lib "mvDisplay" (ByVal hDisp As Integer) As Integer
    Public Declare Function mvDispInit Lib "mvDisplay" (ByVal hwnd As Integer) As Integer
    Public Declare Sub mvDispDeinit Lib "mvDisplay" (ByRef pDisp As Integer)
    Public Declare Sub mvDispSetImage Lib "mvDisplay" (ByVal pDisp As Integer, ByVal pData As Integer, ByVal width As Integer, ByVal height As Integer, ByVal bpp As Integer, ByVal pitch As Integer)
    Public Declare Sub mvDispUpdate Lib "mvDisplay" (ByVal pDisp As Integer)
End Module
