' Makes the load-time preparation (the ajusteGrafica fitting step, the theme and double buffering
' of container controls) finish before the form first appears, and records whether that worked. On
' the first request to show, SetVisibleCore forces the handle and child controls to be created.
' OnLoad then runs the preparation while layout is suspended and sets prepared at the end.
' OnVisibleChanged and WndProc each record once whether prepared was already true at their first
' event, and WndProc also counts &HF messages that arrive while the form is visible but
' unprepared. The read-only properties only expose these recorded values.
Imports System.ComponentModel
Imports System.Reflection

Public Class StudioForm
    Inherits Form

    ''' <summary>
    ''' Set to True only at the end of a non-designer OnLoad, and never reset.
    ''' </summary>
    Private prepared As Boolean
    ''' <summary>
    ''' Stays Nothing until Visible first turns True. It then holds the value prepared had at that
    ''' moment, so False means the form showed before preparation ended.
    ''' </summary>
    Private firstVisible As Boolean?
    Private firstNativeShow As Boolean?
    Private earlyPaints As Integer
    Private preparedSize As Size
    Private firstVisibleSize As Size
    Private preparationTime As Double
    Private nativeShowDiagnostic As String
    ''' <summary>
    ''' Guard that stops SetVisibleCore from starting the hidden creation again if it is called
    ''' while that creation is still running.
    ''' </summary>
    Private creatingHiddenControls As Boolean
    ''' <summary>
    ''' DoubleBuffered is protected on Control, so reflection is the only way to set it on child
    ''' controls. If the lookup gives Nothing, BufferLayoutContainers leaves buffering unchanged.
    ''' </summary>
    Private Shared ReadOnly BufferProperty As PropertyInfo = GetType(Control).GetProperty("DoubleBuffered", BindingFlags.Instance Or BindingFlags.NonPublic)
    ''' <summary>
    ''' This is the non-public CreateControl(Boolean) overload. If the runtime has no such overload
    ''' (Mono), this is Nothing and the handle is created hidden instead; Mono's CreateControl()
    ''' does nothing while the form is hidden, and it raises Load before mapping a form whose
    ''' handle already exists.
    ''' </summary>
    Private Shared ReadOnly CreateHiddenControls As MethodInfo = GetType(Control).GetMethod("CreateControl", BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {GetType(Boolean)}, Nothing)

    Public Sub New()
        DoubleBuffered = True
        SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
    End Sub

    Public ReadOnly Property PresentationPrepared As Boolean
        Get
            Return prepared
        End Get
    End Property

    Public ReadOnly Property FirstVisibleWasPrepared As Boolean?
        Get
            Return firstVisible
        End Get
    End Property

    Public ReadOnly Property FirstShowWindowWasPrepared As Boolean?
        Get
            Return firstNativeShow
        End Get
    End Property

    Public ReadOnly Property UnpreparedVisiblePaints As Integer
        Get
            Return earlyPaints
        End Get
    End Property

    Public ReadOnly Property PreparedClientSize As Size
        Get
            Return preparedSize
        End Get
    End Property

    Public ReadOnly Property FirstVisibleClientSize As Size
        Get
            Return firstVisibleSize
        End Get
    End Property

    Public ReadOnly Property PreparationMilliseconds As Double
        Get
            Return preparationTime
        End Get
    End Property

    Public ReadOnly Property FirstNativeShowDiagnostic As String
        Get
            Return nativeShowDiagnostic
        End Get
    End Property

    Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
        ' Create the child controls before the form is first shown.
        If value AndAlso Not prepared AndAlso Not creatingHiddenControls AndAlso Not DesignMode AndAlso LicenseManager.UsageMode <> LicenseUsageMode.Designtime Then
            creatingHiddenControls = True
            Try
                If CreateHiddenControls Is Nothing Then
                    If Not IsHandleCreated Then CreateHandle()
                Else
                    CreateHiddenControls.Invoke(Me, New Object() {True})
                End If
            Finally
                creatingHiddenControls = False
            End Try
        End If
        MyBase.SetVisibleCore(value)
    End Sub

    Protected Overrides Sub SetClientSizeCore(ByVal x As Integer, ByVal y As Integer)
        ' Mono's Form clamps the requested client size with MinimumSize, which bounds the outer
        ' window, so there the outer size is set instead.
        If RunsOnMono Then
            ' SizeFromClientSize adds the border and title-bar sizes to the requested client size,
            ' so the outer window ends up with the requested client area.
            Size = SizeFromClientSize(New Size(x, y))
        Else
            MyBase.SetClientSizeCore(x, y)
        End If
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' In the designer, Load runs without preparation and prepared stays False.
        If DesignMode OrElse LicenseManager.UsageMode = LicenseUsageMode.Designtime Then
            MyBase.OnLoad(e)
            Return
        End If

        Dim clock = Stopwatch.StartNew()
        ' Layout is suspended so that the fitting, theme and buffering changes do not each start
        ' their own layout pass. ResumeLayout(True) in Finally runs the pending layout even if a
        ' step throws.
        SuspendLayout()
        Try
            MyBase.OnLoad(e)
            ' Only forms that are also ajusteGrafica get PrepareFitPresentation. For other forms
            ' TryCast gives Nothing and the step is skipped.
            Dim fitGrafica = TryCast(Me, ajusteGrafica)
            If fitGrafica IsNot Nothing Then fitGrafica.PrepareFitPresentation()
            LegacyTheme.ApplyTo(Me)
            BufferLayoutContainers(Me)
        Finally
            ResumeLayout(True)
        End Try

        ' Forces one more layout pass before ClientSize is captured, so preparedSize reflects the
        ' final layout.
        PerformLayout()
        preparedSize = ClientSize
        ' The time covers the base Load handlers, the preparation and the final layout.
        preparationTime = clock.Elapsed.TotalMilliseconds
        ' Set last, so an exception in any step above leaves the form marked as unprepared.
        prepared = True
    End Sub

    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        If Visible AndAlso Not firstVisible.HasValue Then
            firstVisible = prepared
            firstVisibleSize = ClientSize
        End If
        MyBase.OnVisibleChanged(e)
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef message As Message, ByVal keyData As Keys) As Boolean
        ' F1 is caught before base key handling. Returning True marks the key as handled, so it is
        ' not passed on.
        If keyData = Keys.F1 AndAlso Not DesignMode Then
            LegacyHelp.ShowContext(Me)
            Return True
        End If
        Return MyBase.ProcessCmdKey(message, keyData)
    End Function

    Protected Overrides Sub WndProc(ByRef message As Message)
        ' Only the first message 24 with a nonzero WParam is recorded. When the form is
        ' unprepared, the text adds the visible flag, the window state, LParam and the current
        ' stack trace.
        If message.Msg = 24 AndAlso message.WParam <> IntPtr.Zero AndAlso Not firstNativeShow.HasValue Then
            firstNativeShow = prepared
            nativeShowDiagnostic = If(prepared,
                                      "Native show reached after presentation was prepared.",
                                      "Visible=" & Visible.ToString() & "; State=" & WindowState.ToString() & "; LParam=" & message.LParam.ToInt64().ToString() & Environment.NewLine & Environment.StackTrace)
        End If
        If message.Msg = &HF AndAlso Visible AndAlso Not prepared Then earlyPaints += 1
        MyBase.WndProc(message)
    End Sub

    ''' <summary>
    ''' Walks the control tree depth-first and sets DoubleBuffered on Panel, SplitContainer,
    ''' GroupBox and DataGridView.
    ''' </summary>
    Private Shared Sub BufferLayoutContainers(ByVal parent As Control)
        For Each child As Control In parent.Controls
            If TypeOf child Is Panel OrElse TypeOf child Is SplitContainer OrElse TypeOf child Is GroupBox OrElse TypeOf child Is DataGridView Then
                If BufferProperty IsNot Nothing Then BufferProperty.SetValue(child, True, Nothing)
            End If
            ' The walk does not descend into the listed control types, so their inner child
            ' controls keep their own buffering.
            If child.HasChildren AndAlso Not TypeOf child Is DataGridView AndAlso Not TypeOf child Is ModernPlotControl AndAlso Not TypeOf child Is WebBrowser AndAlso Not TypeOf child Is TextBoxBase Then
                BufferLayoutContainers(child)
            End If
        Next
    End Sub
End Class
