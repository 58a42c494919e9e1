' Stand-in for DirectShow: a small player for the MJPEG AVI segments the program writes.
' It reads the AVI index, keeps a position clock, and draws the JPEG frame at the current
' position into a child control of the window given to SetParentWindow.
' The project's RootNamespace is DirectShowUtility, so this class is DirectShowUtility.FilterGraphManager.
Imports System.Diagnostics
Imports System.Drawing
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms

Public Class FilterGraphManager

    Public Enum AdjustTypeValue
        OriginalSize
        KeepAspectRate
    End Enum

    ' Stop/Pause/Play/Unknown are distinct values; Busy is a separate bit.
    Public Enum GraphState
        [Stop] = 0
        Pause = 1
        Play = 2
        Unknown = 3
        Busy = &H100
    End Enum

    Private mData As Byte()                 ' whole file, Nothing when no file is open
    Private mFrameOffsets As New List(Of Integer)
    Private mFrameSizes As New List(Of Integer)
    Private mUsPerFrame As Integer
    Private mTotalFrames As Integer
    Private mWidth As Integer
    Private mHeight As Integer

    Private mState As GraphState = GraphState.Stop
    Private mBasePos As Double              ' position when the clock was last restarted
    Private mClock As New Stopwatch
    Private mRate As Double = 1
    Private mVolume As Integer

    Private mFrame As Bitmap                ' decoded frame mFrameIndex
    Private mFrameIndex As Integer = -1
    Private mAdjust As AdjustTypeValue = AdjustTypeValue.OriginalSize

    Private mView As ViewControl
    Private WithEvents mTimer As System.Windows.Forms.Timer

    Private mSeeking As MediaSeeking
    Private mAudio As BasicAudio
    Private mVideo As BasicVideo

    Public Sub New()
        mSeeking = New MediaSeeking(Me)
        mAudio = New BasicAudio(Me)
        mVideo = New BasicVideo(Me)
    End Sub

    Public Sub OpenFile(ByVal path As String)
        Dim d As Byte() = File.ReadAllBytes(path)
        Close()
        mData = d
        mUsPerFrame = BitConverter.ToInt32(d, 32)
        mTotalFrames = BitConverter.ToInt32(d, 48)
        mWidth = BitConverter.ToInt32(d, 64)
        mHeight = BitConverter.ToInt32(d, 68)

        ' These files have 'LIST' at 500, the movi size at 504 and 'movi' at 508; the 'idx1'
        ' chunk follows the movi list. idx1 entries are ckid, flags, offset, size, with the offset
        ' counted from the 'movi' fourcc.
        Dim idxPos As Integer = 508 + BitConverter.ToInt32(d, 504)
        If idxPos + 8 <= d.Length AndAlso Encoding.ASCII.GetString(d, idxPos, 4) = "idx1" Then
            Dim n As Integer = Math.Min(BitConverter.ToInt32(d, idxPos + 4), d.Length - idxPos - 8) \ 16
            For i As Integer = 0 To n - 1
                Dim e As Integer = idxPos + 8 + i * 16
                If Encoding.ASCII.GetString(d, e, 4) = "00dc" Then
                    mFrameOffsets.Add(516 + BitConverter.ToInt32(d, e + 8))
                    mFrameSizes.Add(BitConverter.ToInt32(d, e + 12))
                End If
            Next
        End If
    End Sub

    Public Sub SetParentWindow(ByVal ctl As Control, ByVal flag As Boolean)
        RemoveView()
        mView = New ViewControl(Me)
        mView.Dock = DockStyle.Fill
        ctl.Controls.Add(mView)
        mView.BringToFront()
        mTimer = New System.Windows.Forms.Timer()
        mTimer.Interval = 66
        mTimer.Start()
    End Sub

    Public Sub Play()
        If mState <> GraphState.Play Then
            mClock.Restart()
            mState = GraphState.Play
        End If
    End Sub

    Public Sub Pause()
        Freeze(GraphState.Pause)
    End Sub

    Public Sub [Stop]()
        Freeze(GraphState.Stop)
    End Sub

    Public Sub StopWhenReady()
        Freeze(GraphState.Stop)
        If mView IsNot Nothing Then mView.Refresh()
    End Sub

    Public Sub Destroy()
        RemoveView()
        Close()
    End Sub

    Public Property AdjustType() As AdjustTypeValue
        Get
            Return mAdjust
        End Get
        Set(ByVal value As AdjustTypeValue)
            mAdjust = value
            If mView IsNot Nothing Then mView.Invalidate()
        End Set
    End Property

    Public ReadOnly Property State() As GraphState
        Get
            Return mState
        End Get
    End Property

    Public ReadOnly Property Duration() As Double
        Get
            If mData Is Nothing Then Return 0
            Return CDbl(mTotalFrames) * mUsPerFrame / 1000000.0
        End Get
    End Property

    Public Property CurrentPosition() As Double
        Get
            If mState <> GraphState.Play Then Return mBasePos
            Return Math.Min(Duration, mBasePos + mClock.Elapsed.TotalSeconds * mRate)
        End Get
        Set(ByVal value As Double)
            mBasePos = Math.Max(0, Math.Min(Duration, value))
            mClock.Restart()
            If mView IsNot Nothing Then mView.Invalidate()
        End Set
    End Property

    Public ReadOnly Property IMediaSeeking() As MediaSeeking
        Get
            Return mSeeking
        End Get
    End Property

    Public ReadOnly Property IBasicAudio() As BasicAudio
        Get
            Return mAudio
        End Get
    End Property

    Public ReadOnly Property IBasicVideo2() As BasicVideo
        Get
            Return mVideo
        End Get
    End Property

    ' ---- helpers ----

    Private Sub Freeze(ByVal s As GraphState)
        mBasePos = CurrentPosition
        mState = s
    End Sub

    Private Sub Close()
        mData = Nothing
        mFrameOffsets.Clear()
        mFrameSizes.Clear()
        mUsPerFrame = 0
        mTotalFrames = 0
        mWidth = 0
        mHeight = 0
        mState = GraphState.Stop
        mBasePos = 0
        mRate = 1
        mVolume = 0
        If mFrame IsNot Nothing Then mFrame.Dispose()
        mFrame = Nothing
        mFrameIndex = -1
    End Sub

    Private Sub RemoveView()
        If mTimer IsNot Nothing Then
            mTimer.Stop()
            mTimer.Dispose()
            mTimer = Nothing
        End If
        If mView IsNot Nothing Then
            If mView.Parent IsNot Nothing Then mView.Parent.Controls.Remove(mView)
            mView.Dispose()
            mView = Nothing
        End If
    End Sub

    ' Index of the frame shown at the current position, -1 when there is none.
    Private Function FrameIndexNow() As Integer
        If mFrameOffsets.Count = 0 OrElse mUsPerFrame <= 0 Then Return -1
        Dim k As Integer = CInt(Math.Floor(CurrentPosition * 1000000.0 / mUsPerFrame + 0.000001))
        Return Math.Max(0, Math.Min(mFrameOffsets.Count - 1, k))
    End Function

    ' The decoded frame for the current position (cached), Nothing when no file is open.
    Friend Function CurrentFrame() As Bitmap
        Dim k As Integer = FrameIndexNow()
        If k < 0 Then Return Nothing
        If k <> mFrameIndex Then
            Dim bmp As Bitmap
            Using ms As New MemoryStream(mData, mFrameOffsets(k), mFrameSizes(k))
                Using img As Image = Image.FromStream(ms)
                    bmp = New Bitmap(img)
                End Using
            End Using
            If mFrame IsNot Nothing Then mFrame.Dispose()
            mFrame = bmp
            mFrameIndex = k
        End If
        Return mFrame
    End Function

    Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mTimer.Tick
        If mView IsNot Nothing AndAlso FrameIndexNow() <> mView.ShownIndex Then mView.Invalidate()
    End Sub

    ' ---- child control that draws the current frame ----

    Private Class ViewControl
        Inherits Control

        Private mOwner As FilterGraphManager
        Public ShownIndex As Integer = -1

        Public Sub New(ByVal owner As FilterGraphManager)
            mOwner = owner
            BackColor = Color.Black
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or
                     ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            e.Graphics.Clear(BackColor)
            Dim f As Bitmap = mOwner.CurrentFrame()
            ShownIndex = mOwner.mFrameIndex
            If f Is Nothing Then Return
            If mOwner.mAdjust = AdjustTypeValue.OriginalSize Then
                e.Graphics.DrawImage(f, 0, 0, f.Width, f.Height)
            Else
                Dim s As Double = Math.Min(ClientSize.Width / f.Width, ClientSize.Height / f.Height)
                Dim w As Integer = CInt(f.Width * s)
                Dim h As Integer = CInt(f.Height * s)
                e.Graphics.DrawImage(f, (ClientSize.Width - w) \ 2, (ClientSize.Height - h) \ 2, w, h)
            End If
        End Sub
    End Class

    ' ---- the three interfaces the program asks for ----

    Public Class MediaSeeking
        Private mOwner As FilterGraphManager

        Friend Sub New(ByVal owner As FilterGraphManager)
            mOwner = owner
        End Sub

        ''' <summary>
        ''' This stub always returns 0 and accepts any rate, including zero or a negative rate, and
        ''' uses it only to scale the position clock. DirectShow's IMediaSeeking.SetRate returns a
        ''' failure code for a zero rate and for a rate the filters cannot play.
        ''' </summary>
        Public Function SetRate(ByVal rate As Double) As Integer
            mOwner.mBasePos = mOwner.CurrentPosition
            mOwner.mClock.Restart()
            mOwner.mRate = rate
            Return 0
        End Function

        Public Sub GetRate(ByRef rate As Double)
            rate = mOwner.mRate
        End Sub
    End Class

    Public Class BasicAudio
        Private mOwner As FilterGraphManager

        Friend Sub New(ByVal owner As FilterGraphManager)
            mOwner = owner
        End Sub

        Public Sub get_Volume(ByRef v As Integer)
            v = mOwner.mVolume
        End Sub

        ''' <summary>
        ''' This stub only stores the value and plays no sound. DirectShow's IBasicAudio.put_Volume
        ''' sets the audio attenuation in hundredths of a decibel, from -10000 to 0, and rejects
        ''' values outside that range.
        ''' </summary>
        Public Sub put_Volume(ByVal v As Integer)
            mOwner.mVolume = v
        End Sub
    End Class

    Public Class BasicVideo
        Private mOwner As FilterGraphManager

        Friend Sub New(ByVal owner As FilterGraphManager)
            mOwner = owner
        End Sub

        Public Sub get_SourceWidth(ByRef w As Integer)
            w = mOwner.mWidth
        End Sub

        Public Sub get_SourceHeight(ByRef h As Integer)
            h = mOwner.mHeight
        End Sub

        ' Packed DIB: 40-byte BITMAPINFOHEADER, then 32-bit BGRX rows bottom-up.
        ' With a zero buffer only size is set.
        Public Sub GetCurrentImage(ByRef size As Integer, ByVal buffer As IntPtr)
            Dim f As Bitmap = mOwner.CurrentFrame()
            If f Is Nothing Then
                size = 0
                Return
            End If
            Dim w As Integer = f.Width
            Dim h As Integer = f.Height
            ' The incoming size is overwritten and never compared with the caller's buffer, so the
            ' full image is always copied. DirectShow's IBasicVideo.GetCurrentImage instead fails
            ' when the buffer size passed in is too small.
            size = 40 + w * h * 4
            If buffer = IntPtr.Zero Then Return

            Dim dib(size - 1) As Byte
            BitConverter.GetBytes(40).CopyTo(dib, 0)
            BitConverter.GetBytes(w).CopyTo(dib, 4)
            BitConverter.GetBytes(h).CopyTo(dib, 8)
            BitConverter.GetBytes(CShort(1)).CopyTo(dib, 12)
            BitConverter.GetBytes(CShort(32)).CopyTo(dib, 14)
            BitConverter.GetBytes(w * h * 4).CopyTo(dib, 20)

            Dim bd = f.LockBits(New Rectangle(0, 0, w, h), Imaging.ImageLockMode.ReadOnly,
                                Imaging.PixelFormat.Format32bppArgb)
            For y As Integer = 0 To h - 1
                Marshal.Copy(bd.Scan0 + y * bd.Stride, dib, 40 + (h - 1 - y) * w * 4, w * 4)
            Next
            f.UnlockBits(bd)
            Marshal.Copy(dib, 0, buffer, size)
        End Sub
    End Class

End Class
