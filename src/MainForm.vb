' Drives one camera through the native device manager and shows its frames in Picture1 through the
' native display library. Load sets up the display and the manager. Init opens the first device
' whose serial matches a wildcard. Snap requests one image, waits for it and hands its data
' pointer to the display. Invert reads the held image, flips every bit, writes it back and
' redraws. All handlers share hDrv and currRequest: a finished request stays locked in
' currRequest, with -1 meaning none is held, until the next snap, Close or form closing unlocks
' it. The enabled state of the buttons tracks whether a device is open.
Option Explicit On

Friend Class MainForm

#Region "Upgrade Support "
    ''' <summary>
    ''' Shared form instance returned by DefInstance, replaced whenever it is missing or disposed.
    ''' </summary>
    Private Shared m_vb6FormDefInstance As MainForm
    ''' <summary>
    ''' True only while DefInstance's getter is constructing a form, so the constructor knows to
    ''' register itself as the default.
    ''' </summary>
    Private Shared m_InitializingDefInstance As Boolean

    ''' <summary>
    ''' The getter builds a new form when none exists or the old one was disposed, so callers always
    ''' receive a form that has not been disposed.
    ''' </summary>
    Public Shared Property DefInstance() As MainForm
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New MainForm()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal value As MainForm)
            m_vb6FormDefInstance = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        ' Only the first instance constructed can become the default; later instances leave it
        ' untouched.
        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            Else
                ' Any failure of the entry point lookup, such as EntryPoint being Nothing, is
                ' swallowed and leaves no default instance set.
                Try
                    'For the start-up form, the first instance created is the default instance.
                    If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
                        m_vb6FormDefInstance = Me
                    End If
                Catch
                End Try
            End If
        End If

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
#End Region

    ''' <summary>
    ''' Device handle filled by DMR_GetDevice and passed to open and close.
    ''' </summary>
    Private hDev As Integer
    ''' <summary>
    ''' Driver handle from DMR_OpenDevice; every image request call is keyed by it.
    ''' </summary>
    Private hDrv As Integer
    ''' <summary>
    ''' pDisp holds the display handle from mvDispInit, used for every drawing call.
    ''' </summary>
    Private pDisp, hDisp As Long
    ''' <summary>
    ''' Number of the request currently locked by this form, or -1 when none is held.
    ''' </summary>
    Private currRequest As Integer
    ''' <summary>
    ''' The display is released first. Device teardown runs only when CloseBtn is enabled, which is
    ''' the state after a successful Init. DMR_Close always runs, matching the DMR_Init in Load.
    ''' </summary>
    Private Sub MainForm_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        mvDisplay.mvDispDeinit(pDisp)
        If CloseBtn.Enabled = True Then
            If currRequest <> -1 Then
                mvDeviceManager.DMR_ImageRequestUnlock(hDrv, currRequest)
                currRequest = -1
            End If
            mvDeviceManager.DMR_CloseDevice(hDev, hDrv)
        End If
        mvDeviceManager.DMR_Close()
    End Sub

    Private Sub MainForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim errMsg As TDMR_ERROR
        Dim hDmr As Long

        ' No device action is possible until Init succeeds.
        CloseBtn.Enabled = False
        SnapBtn.Enabled = False
        InvertBtn.Enabled = False

        ' The display draws into the picture box through its native window handle.
        pDisp = mvDisplay.mvDispInit(Picture1.Handle.ToInt32)
        errMsg = mvDeviceManager.DMR_Init(hDmr)
        ' If the manager fails to initialise, Init stays disabled, so no device can ever be
        ' opened.
        If errMsg = TDMR_ERROR.DMR_NO_ERROR Then
            InitBtn.Enabled = True
        Else
            InitBtn.Enabled = False
        End If

    End Sub

    Private Sub InitBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles InitBtn.Click
        Dim errMsg As TDMR_ERROR

        hDev = -1
        ' Searches by serial with pattern "*" and wildcard '*', taking match number 0. Only the
        ' DMR_OpenDevice result below decides whether the buttons change.
        errMsg = mvDeviceManager.DMR_GetDevice(hDev, TDMR_DeviceSearchMode.dmdsmSerial, "*", 0, "*"c)

        hDrv = -1
        errMsg = mvDeviceManager.DMR_OpenDevice(hDev, hDrv)
        If errMsg = TDMR_ERROR.DMR_NO_ERROR Then
            InitBtn.Enabled = False
            CloseBtn.Enabled = True
            SnapBtn.Enabled = True
            InvertBtn.Enabled = True
            ' A freshly opened device has no locked request.
            currRequest = -1
        End If

    End Sub

    Private Sub CloseBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CloseBtn.Click
        Dim errMsg As TDMR_ERROR

        ' The held request is unlocked before the device closes, so the driver gets its buffer
        ' back.
        If currRequest <> -1 Then
            mvDeviceManager.DMR_ImageRequestUnlock(hDrv, currRequest)
            currRequest = -1
        End If
        errMsg = mvDeviceManager.DMR_CloseDevice(hDev, hDrv)

        ' The buttons are reset whatever DMR_CloseDevice returns, so the user can run Init again.
        InitBtn.Enabled = True
        CloseBtn.Enabled = False
        SnapBtn.Enabled = False
        InvertBtn.Enabled = False
    End Sub

    Private Sub SnapBtn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SnapBtn.Click
        Dim errMsg As TDMR_ERROR
        Dim channelDesc As String
        Dim linePitch, height, width, pixelPitch As Integer
        Dim pData As Long


        ' Releases the previously shown request before asking for a new one.
        If currRequest <> -1 Then
            mvDeviceManager.DMR_ImageRequestUnlock(hDrv, currRequest)
            currRequest = -1
        End If

        ' Writable string that serves as an output buffer for the channel description; its length
        ' is passed as the buffer size.
        channelDesc = "xxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxx"
        ' Queues one request, then waits up to 500 ms on queue 0. On success currRequest receives
        ' the finished request, which stays locked.
        mvDeviceManager.DMR_ImageRequestSingle(hDrv, 0, 0)
        errMsg = mvDeviceManager.DMR_ImageRequestWaitFor(hDrv, 500, 0, currRequest)
        If errMsg = TDMR_ERROR.DMR_NO_ERROR Then
            ' Requests raw format; pData receives the address of the pixel data, and height and
            ' width receive the image size.
            mvDeviceManager.DMR_GetImageRequestBufferData(hDrv, currRequest, 0, 0, height, width, 0, TImageBufferPixelFormat.ibpfRaw, pData)
            mvDeviceManager.DMR_GetImageRequestBufferChannelData(hDrv, currRequest, 0, 0, linePitch, pixelPitch, channelDesc, Len(channelDesc))
            ' The display expects bits per pixel, so the byte pitch is scaled. For example, 1 byte
            ' gives 8 and 3 bytes give 24. linePitch is in bytes per row.
            mvDisplay.mvDispSetImage(pDisp, pData, width, height, pixelPitch * 8, linePitch)
            mvDisplay.mvDispUpdate(pDisp)
        End If

    End Sub

    Private Sub InvertBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InvertBtn.Click
        Dim x As Integer
        Dim bufSize As Integer
        Dim height As Integer
        Dim width As Integer
        Dim bytesPerPixel As Integer

        If currRequest <> -1 Then
            ' This first call only reads the dimensions and bytes per pixel. For example, 640 by
            ' 480 at 1 byte per pixel gives a bufSize of 307200.
            mvDeviceManager.DMR_GetImageRequestBufferData(hDrv, currRequest, bytesPerPixel, 0, height, width, 0, TImageBufferPixelFormat.ibpfRaw, 0)
            bufSize = width * height * bytesPerPixel
            ' The VB bound is the upper index, so the array has bufSize + 1 elements, and the loop
            ' below runs from 0 to bufSize inclusive.
            Dim image_buffer(bufSize) As Byte

            ' Passing image_buffer(0) ByRef gives the native call the address of the array's first
            ' element.
            mvDeviceManager.DMR_GetImageRequestBufferImageData(hDrv, currRequest, 0, 0, width, height, image_buffer(0), bufSize)

            For x = 0 To bufSize
                ' Not on a Byte flips all eight bits, so 0 becomes 255 and 200 becomes 55.
                image_buffer(x) = Not image_buffer(x)
            Next

            ' Writes the inverted bytes back into the request buffer. mvDispUpdate then redraws
            ' from the pointer set during Snap without a new mvDispSetImage.
            mvDeviceManager.DMR_SetImageRequestBufferImageData(hDrv, currRequest, 0, 0, width, height, image_buffer(0), bufSize)

            mvDisplay.mvDispUpdate(pDisp)
        End If

    End Sub
End Class
