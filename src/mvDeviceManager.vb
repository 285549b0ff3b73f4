' Declares the native entry points of the mvDeviceManager library, plus enums for search modes,
' error codes and pixel formats. The form calls DMR_Init once, then DMR_GetDevice and
' DMR_OpenDevice to get a driver handle. Request calls are keyed by that handle and a request
' number. The form unlocks each locked request with DMR_ImageRequestUnlock before DMR_CloseDevice,
' and calls DMR_Close last. Each function returns a TDMR_ERROR, and ByRef parameters receive
' values written by the library.
Option Explicit On

Friend Module mvDeviceManager
    ''' <summary>
    ''' Called once at form load; the manager handle is written into hdmr.
    ''' </summary>
    Public Declare Function DMR_Init Lib "mvDeviceManager" (ByRef hdmr As Integer) As TDMR_ERROR
    Enum TDMR_DeviceSearchMode
        dmdsmSerial = 1
        dmdsmFamily = 2
        dmdsmProduct = 3
        dmdsmUseDevID = 32768
    End Enum
    ''' <summary>
    ''' Declare marshals strings as ANSI by default, so pSearchString and the single wildcard Char
    ''' are passed as narrow characters. devNr picks which match is returned.
    ''' </summary>
    Public Declare Function DMR_GetDevice Lib "mvDeviceManager" (ByRef hDev As Integer, ByVal searchMode As TDMR_DeviceSearchMode, ByVal pSearchString As String, ByVal devNr As Integer, ByVal wildcard As Char) As TDMR_ERROR
    ''' <summary>
    ''' hDrv receives the driver handle that every request function needs.
    ''' </summary>
    Public Declare Function DMR_OpenDevice Lib "mvDeviceManager" (ByVal hDev As Integer, ByRef hDrv As Integer) As TDMR_ERROR
    Public Declare Function DMR_CloseDevice Lib "mvDeviceManager" (ByVal hDev As Integer, ByVal hDrv As Integer) As TDMR_ERROR
    Public Declare Function DMR_Close Lib "mvDeviceManager" () As TDMR_ERROR
    ''' <summary>
    ''' Queues one image request; pRequestUsed receives the number of the queued request.
    ''' </summary>
    Public Declare Function DMR_ImageRequestSingle Lib "mvDeviceManager" (ByVal hDrv As Integer, ByVal requestCtrl As Integer, ByRef pRequestUsed As Integer) As TDMR_ERROR
    ''' <summary>
    ''' Blocks for up to timeout_ms; requestNr receives the number of the finished request, which
    ''' remains locked until it is unlocked.
    ''' </summary>
    Public Declare Function DMR_ImageRequestWaitFor Lib "mvDeviceManager" (ByVal hDrv As Integer, ByVal timeout_ms As Integer, ByVal queueNr As Integer, ByRef requestNr As Integer) As TDMR_ERROR
    ''' <summary>
    ''' Every parameter after requestNr is ByRef and receives a value; pData receives the address of
    ''' the image data as a 32-bit Integer.
    ''' </summary>
    Public Declare Function DMR_GetImageRequestBufferData Lib "mvDeviceManager" (ByVal hDrv As Integer, ByVal requestNr As Integer, ByRef bytesPerPixel As Integer, ByRef channelCount As Integer, ByRef height As Integer, ByRef width As Integer, ByRef size As Integer, ByRef pixelFormat As TImageBufferPixelFormat, ByRef pData As Integer) As TDMR_ERROR
    ''' <summary>
    ''' Zero means success; every failure code is negative, in the range from -2100 to -2133.
    ''' </summary>
    Enum TDMR_ERROR
        DMR_NO_ERROR = 0
        DMR_DEV_NOT_FOUND = -2100
        DMR_INIT_FAILED = -2101
        DMR_DRV_ALREADY_IN_USE = -2102
        DMR_DEV_CANNOT_OPEN = -2103
        DMR_NOT_INITIALIZED = -2104
        DMR_DRV_CANNOT_OPEN = -2105
        DMR_DEV_REQUEST_QUEUE_EMPTY = -2106
        DMR_DEV_REQUEST_CREATION_FAILED = -2107
        DMR_INVALID_PARAMETER = -2108
        DMR_EXPORTED_SYMBOL_NOT_FOUND = -2109
        DEV_UNKNOWN_ERROR = -2110
        DEV_HANDLE_INVALID = -2111
        DEV_INPUT_PARAM_INVALID = -2112
        DEV_WRONG_INPUT_PARAM_COUNT = -2113
        DEV_CREATE_SETTING_FAILED = -2114
        DEV_REQUEST_CANT_UNLOCKED = -2115
        DEV_INVALID_REQUEST_NUMBER = -2116
        DEV_LOCKED_REQUEST_IN_QUEUE = -2117
        DEV_NO_FREE_REQUEST_AVAILABLE = -2118
        DEV_WAIT_FOR_REQUEST_FAILED = -2119
        DEV_UNSUPPORTED_PARAMETER = -2120
        DEV_INVALID_RTC_NUMBER = -2121
        DMR_INTERNAL_ERROR = -2122
        DMR_INPUT_BUFFER_TOO_SMALL = -2123
        DEV_INTERNAL_ERROR = -2124
        DMR_LIBRARY_NOT_FOUND = -2125
        DMR_FUNCTION_NOT_IMPLEMENTED = -2126
        DMR_EXECUTION_PROHIBITED = -2128
        DMR_FILE_NOT_FOUND = -2129
        DMR_INVALID_LICENCE = -2130
        DEV_SENSOR_TYPE_ERROR = -2131
        DMR_CAMERA_DESCRIPTION_INVALID = -2132
        DMR_NEWER_LIBRARY_REQUIRED = -2133
    End Enum
    ''' <summary>
    ''' Selects the pixel layout requested from the buffer; the form uses only ibpfRaw.
    ''' </summary>
    Enum TImageBufferPixelFormat
        ibpfRaw = 0
        ibpfMono8 = 1
        ibpfMono16 = 2
        ibpfRGBx888Packed = 3
        ibpfYUV422Packed = 4
        ibpfRGBx888Planar = 5
        ibpfMono10 = 6
        ibpfMono12 = 7
        ibpfMono14 = 8
        ibpfRGB888Packed = 9
    End Enum
    ''' <summary>
    ''' channelDesc is copied to an ANSI buffer of channelDescSize characters, so the caller's
    ''' string must be at least that long.
    ''' </summary>
    Public Declare Function DMR_GetImageRequestBufferChannelData Lib "mvDeviceManager" (ByVal hDrv As Integer, ByVal requestNr As Integer, ByVal channelNr As Integer, ByRef channelOffset As Integer, ByRef linePitch As Integer, ByRef pixelPitch As Integer, ByVal channelDesc As String, ByVal channelDescSize As Integer) As TDMR_ERROR
    ''' <summary>
    ''' buffer takes the first element of a Byte array ByRef, so the native side receives its
    ''' address; bufSize limits how many bytes it may touch.
    ''' </summary>
    Public Declare Function DMR_GetImageRequestBufferImageData Lib "mvDeviceManager" (ByVal hDrv As Integer, ByVal requestNr As Integer, ByVal xOff As Integer, ByVal yOff As Integer, ByVal width As Integer, ByVal height As Integer, ByRef buffer As Byte, ByVal bufSize As Integer) As TDMR_ERROR
    ''' <summary>
    ''' Same layout as the Get call; the bytes in buffer are written into the request's image.
    ''' </summary>
    Public Declare Function DMR_SetImageRequestBufferImageData Lib "mvDeviceManager" (ByVal hDrv As Integer, ByVal requestNr As Integer, ByVal xOff As Integer, ByVal yOff As Integer, ByVal width As Integer, ByVal height As Integer, ByRef buffer As Byte, ByVal bufSize As Integer) As TDMR_ERROR
    ''' <summary>
    ''' Returns a locked request to the driver; the request number is invalid after this call.
    ''' </summary>
    Public Declare Function DMR_ImageRequestUnlock Lib "mvDeviceManager" (ByVal hDrv As Integer, ByVal requestNr As Integer) As TDMR_ERROR
End Module
