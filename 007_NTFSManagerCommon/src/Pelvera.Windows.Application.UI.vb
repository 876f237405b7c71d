' The product's own UI framework, written from its callers across the parts: the status updater
' that runs a named process while a status window shows its progress lines, and the wizard
' views (FormView) with the navigator (NavigatorBase) that steps through them by name.

Namespace Global.Pelvera.Windows.Application.UI

    Public Class ProcessStartEventArgs
        Inherits EventArgs
        Private _processName As String
        Private _argument As Object
        Public Sub New(ByVal processName As String, ByVal argument As Object)
            _processName = processName
            _argument = argument
        End Sub
        Public ReadOnly Property ProcessName() As String
            Get
                Return _processName
            End Get
        End Property
        Public ReadOnly Property Argument() As Object
            Get
                Return _argument
            End Get
        End Property
    End Class

    Public Class ProcessCancelEventArgs
        Inherits EventArgs
        Private _processName As String
        Public Sub New(ByVal processName As String)
            _processName = processName
        End Sub
        Public ReadOnly Property ProcessName() As String
            Get
                Return _processName
            End Get
        End Property
    End Class

    Public Class ProcessStatusUpdateEventArgs
        Inherits EventArgs
        Private _statusText As String
        Private _percentageCompleted As Integer
        Public Sub New(ByVal statusText As String)
            Me.New(statusText, 0)
        End Sub
        Public Sub New(ByVal statusText As String, ByVal percentageCompleted As Integer)
            _statusText = statusText
            _percentageCompleted = percentageCompleted
        End Sub
        Public ReadOnly Property StatusText() As String
            Get
                Return _statusText
            End Get
        End Property
        Public ReadOnly Property PercentageCompleted() As Integer
            Get
                Return _percentageCompleted
            End Get
        End Property
    End Class

    Public Interface IProcessStatusUpdatable
        Event ProcessStatusUpdate(ByVal sender As Object, ByVal pse As ProcessStatusUpdateEventArgs)
        Sub OnProcessStatusUpdate(ByVal statusText As String)
        Sub OnProcessStatusUpdate(ByVal statusText As String, ByVal percentageCompleted As Integer)
    End Interface

    ''' <summary>
    ''' StartProcess shows a modal status window over the owner and, once it is shown, raises
    ''' ProcessStart on the UI thread; the handler does the work and reports lines through
    ''' OnProcessStatusUpdate. The window closes when the handler returns. Its Cancel button calls
    ''' CancelProcess, which raises ProcessCancel once; the handler decides what a cancel means.
    ''' </summary>
    Public Class ProcessStatusUpdater
        Public Event ProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs)
        Public Event ProcessCancel(ByVal sender As Object, ByVal e As ProcessCancelEventArgs)

        Private _canCancel As Boolean
        Private _marqueeStyle As Boolean
        Private _showProgressBar As Boolean = True
        Private _processName As String = String.Empty
        Private _cancelled As Boolean
        Private WithEvents _ui As StatusForm

        Public Sub New(ByVal canCancel As Boolean)
            _canCancel = canCancel
        End Sub

        Public Property CanCancel() As Boolean
            Get
                Return _canCancel
            End Get
            Set(ByVal value As Boolean)
                _canCancel = value
                If _ui IsNot Nothing Then _ui.CancelProcessButton.Enabled = value
            End Set
        End Property

        Public Property MarqueeStyle() As Boolean
            Get
                Return _marqueeStyle
            End Get
            Set(ByVal value As Boolean)
                _marqueeStyle = value
                If _ui IsNot Nothing Then _ui.StatusProgress.Style = IIf(value, ProgressBarStyle.Marquee, ProgressBarStyle.Blocks)
            End Set
        End Property

        Public Property ShowProgressBar() As Boolean
            Get
                Return _showProgressBar
            End Get
            Set(ByVal value As Boolean)
                _showProgressBar = value
                If _ui IsNot Nothing Then _ui.StatusProgress.Visible = value
            End Set
        End Property

        ''' <summary>
        ''' The status window of the running process (Nothing when none runs); owner for the
        ''' dialogs a process shows.
        ''' </summary>
        Public ReadOnly Property UpdaterUI() As Form
            Get
                Return _ui
            End Get
        End Property

        Public Sub StartProcess(ByVal owner As IWin32Window, ByVal processName As String, Optional ByVal arg As Object = Nothing)
            _processName = processName
            _cancelled = False
            _ui = New StatusForm
            _ui.Tag = New ProcessStartEventArgs(processName, arg)
            _ui.CancelProcessButton.Enabled = _canCancel
            _ui.StatusProgress.Visible = _showProgressBar
            _ui.StatusProgress.Style = IIf(_marqueeStyle, ProgressBarStyle.Marquee, ProgressBarStyle.Blocks)
            Try
                _ui.ShowDialog(owner)
            Finally
                _ui.Dispose()
                _ui = Nothing
            End Try
        End Sub

        Public Sub CancelProcess()
            If _cancelled Then Return
            _cancelled = True
            RaiseEvent ProcessCancel(Me, New ProcessCancelEventArgs(_processName))
        End Sub

        Public Sub OnProcessStatusUpdate(ByVal statusText As String)
            Dim ui As StatusForm = _ui
            If ui Is Nothing Then Return
            If ui.InvokeRequired Then
                ui.BeginInvoke(New Action(Of String)(AddressOf OnProcessStatusUpdate), statusText)
                Return
            End If
            ui.StatusLabel.Text = statusText
            ui.StatusLabel.Refresh()
            System.Windows.Forms.Application.DoEvents()
        End Sub

        Private Sub _ui_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles _ui.Shown
            Dim ui As StatusForm = _ui
            Try
                ui.Refresh()
                RaiseEvent ProcessStart(Me, CType(ui.Tag, ProcessStartEventArgs))
            Finally
                ui.Close()
            End Try
        End Sub

        Private Sub _ui_CancelClicked(ByVal sender As Object, ByVal e As EventArgs) Handles _ui.CancelClicked
            CancelProcess()
        End Sub

        Private Class StatusForm
            Inherits Form
            Public Event CancelClicked(ByVal sender As Object, ByVal e As EventArgs)
            Friend StatusLabel As New Label
            Friend StatusProgress As New ProgressBar
            Friend WithEvents CancelProcessButton As New Button

            Public Sub New()
                Me.Text = "NTFS Security Manager"
                Me.FormBorderStyle = FormBorderStyle.FixedDialog
                Me.ControlBox = False
                Me.ShowInTaskbar = False
                Me.StartPosition = FormStartPosition.CenterParent
                Me.ClientSize = New Size(400, 100)
                StatusLabel.SetBounds(12, 12, 376, 30)
                StatusLabel.AutoEllipsis = True
                StatusProgress.SetBounds(12, 46, 376, 16)
                StatusProgress.MarqueeAnimationSpeed = 50
                CancelProcessButton.Text = "Cancel"
                CancelProcessButton.SetBounds(313, 68, 75, 23)
                Me.Controls.AddRange(New Control() {StatusLabel, StatusProgress, CancelProcessButton})
            End Sub

            Private Sub CancelProcessButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CancelProcessButton.Click
                RaiseEvent CancelClicked(Me, e)
            End Sub
        End Class
    End Class

    Public Interface IWizardViewTransition
        ReadOnly Property SupportsBack() As Boolean
        ReadOnly Property SupportsNext() As Boolean
        ReadOnly Property SupportsFinish() As Boolean
        ReadOnly Property SupportsCancel() As Boolean
        ReadOnly Property ValidateOnBack() As Boolean
    End Interface

    ''' <summary>
    ''' One page of a wizard. The navigator calls Load once when it creates the view, Activate each
    ''' time it is shown, Validate before leaving it forward, Save when it is dirty and Deactivate
    ''' when it is left.
    ''' </summary>
    Public Class FormView
        Inherits UserControl

        Private _viewName As String
        Private _title As String = String.Empty
        Private _description As String = String.Empty
        Private _isDirty As Boolean
        Private _navigator As NavigatorBase
        Protected WithEvents FormViewError As ErrorProvider

        Public Sub New()
            Me.New(String.Empty)
        End Sub

        Public Sub New(ByVal viewName As String)
            _viewName = viewName
            FormViewError = New ErrorProvider(Me)
        End Sub

        Public ReadOnly Property ViewName() As String
            Get
                Return _viewName
            End Get
        End Property

        Public Property Title() As String
            Get
                Return _title
            End Get
            Set(ByVal value As String)
                _title = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return _description
            End Get
            Set(ByVal value As String)
                _description = value
            End Set
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property IsDirty() As Boolean
            Get
                Return _isDirty
            End Get
            Set(ByVal value As Boolean)
                _isDirty = value
            End Set
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Navigator() As NavigatorBase
            Get
                Return _navigator
            End Get
            Set(ByVal value As NavigatorBase)
                _navigator = value
            End Set
        End Property

        Public Overridable Shadows Function Validate() As Boolean
            Return True
        End Function

        Public Overridable Shadows Sub Load()
        End Sub

        Public Overridable Sub Activate()
        End Sub

        Public Overridable Sub Deactivate()
        End Sub

        Public Overridable Sub Save()
            _isDirty = False
        End Sub
    End Class

    Public Class ViewActivatedEventArgs
        Inherits EventArgs
        Private _view As FormView
        Private _currentStep As Integer
        Private _maxStep As Integer
        Public Sub New(ByVal view As FormView, ByVal currentStep As Integer, ByVal maxStep As Integer)
            _view = view
            _currentStep = currentStep
            _maxStep = maxStep
        End Sub
        Public ReadOnly Property View() As FormView
            Get
                Return _view
            End Get
        End Property
        Public ReadOnly Property CurrentStep() As Integer
            Get
                Return _currentStep
            End Get
        End Property
        Public ReadOnly Property MaxStep() As Integer
            Get
                Return _maxStep
            End Get
        End Property
        Public ReadOnly Property BannerTitle() As String
            Get
                Return IIf(_view Is Nothing, String.Empty, _view.Title)
            End Get
        End Property
        Public ReadOnly Property BannerDescription() As String
            Get
                Return IIf(_view Is Nothing, String.Empty, _view.Description)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Steps through the view names a subclass puts into Views (in Initialize), creating each
    ''' view once through CreateFormView and showing it docked in the container panel. With
    ''' IsWelcomeViewAttached the first view is a welcome page that the step count leaves out.
    ''' </summary>
    Public Class NavigatorBase
        Public Event ViewActivated(ByVal sender As Object, ByVal e As ViewActivatedEventArgs)

        Private _container As Panel
        Private _views As New LinkedList(Of String)
        Private _created As New Dictionary(Of String, FormView)
        Private _current As LinkedListNode(Of String)
        Private _isWelcomeViewAttached As Boolean

        Public Sub New(ByVal containerPanel As Panel)
            _container = containerPanel
        End Sub

        Public Property IsWelcomeViewAttached() As Boolean
            Get
                Return _isWelcomeViewAttached
            End Get
            Set(ByVal value As Boolean)
                _isWelcomeViewAttached = value
            End Set
        End Property

        ''' <summary>The view names in page order.</summary>
        Protected ReadOnly Property Views() As LinkedList(Of String)
            Get
                Return _views
            End Get
        End Property

        Protected Overridable Sub Initialize()
        End Sub

        Protected Overridable Function CreateFormView(ByVal viewName As String) As FormView
            Return Nothing
        End Function

        Public ReadOnly Property CurrentView() As FormView
            Get
                If _current Is Nothing Then Return Nothing
                Return _created(_current.Value)
            End Get
        End Property

        Public ReadOnly Property NextViewName() As String
            Get
                If _current Is Nothing OrElse _current.Next Is Nothing Then Return String.Empty
                Return _current.Next.Value
            End Get
        End Property

        Public ReadOnly Property PreviousViewName() As String
            Get
                If _current Is Nothing OrElse _current.Previous Is Nothing Then Return String.Empty
                Return _current.Previous.Value
            End Get
        End Property

        Public Sub StartNavigation()
            _views.Clear()
            _created.Clear()
            _current = Nothing
            Initialize()
            If _views.Count > 0 Then ShowView(_views.First)
        End Sub

        ''' <summary>
        ''' "next" and "finish" need the current view to validate (then it is saved when dirty and
        ''' deactivated); "back" validates only when the view asks for it. Returns False when the
        ''' move did not happen.
        ''' </summary>
        Public Function Navigate(ByVal direction As String) As Boolean
            Dim view As FormView = CurrentView
            Select Case LCase(direction)
                Case "next", "finish"
                    If view IsNot Nothing Then
                        If Not view.Validate() Then Return False
                        If view.IsDirty Then view.Save()
                    End If
                    If LCase(direction) = "next" Then
                        If _current Is Nothing OrElse _current.Next Is Nothing Then Return False
                        If view IsNot Nothing Then view.Deactivate()
                        ShowView(_current.Next)
                    ElseIf view IsNot Nothing Then
                        view.Deactivate()
                    End If
                    Return True
                Case "back"
                    If _current Is Nothing OrElse _current.Previous Is Nothing Then Return False
                    If view IsNot Nothing Then
                        If TypeOf view Is IWizardViewTransition AndAlso CType(view, IWizardViewTransition).ValidateOnBack Then
                            If Not view.Validate() Then Return False
                        End If
                        view.Deactivate()
                    End If
                    ShowView(_current.Previous)
                    Return True
            End Select
            Return False
        End Function

        Public Function CanCancel() As Boolean
            If TypeOf CurrentView Is IWizardViewTransition Then Return CType(CurrentView, IWizardViewTransition).SupportsCancel
            Return True
        End Function

        ''' <summary>
        ''' A view asks the host to read its transition state again (e.g. after it disabled Back).
        ''' </summary>
        Public Sub SendInvalidateRequest(ByVal view As FormView)
            If _container.InvokeRequired Then
                _container.Invoke(New Action(Of FormView)(AddressOf SendInvalidateRequest), view)
                Return
            End If
            OnViewActivated(view)
        End Sub

        Private Sub ShowView(ByVal node As LinkedListNode(Of String))
            Dim view As FormView = Nothing
            If Not _created.TryGetValue(node.Value, view) Then
                view = CreateFormView(node.Value)
                _created(node.Value) = view
                If view IsNot Nothing Then
                    view.Navigator = Me
                    view.Dock = DockStyle.Fill
                    view.Load()
                End If
            End If
            _current = node
            _container.Controls.Clear()
            If view IsNot Nothing Then
                _container.Controls.Add(view)
                view.Activate()
            End If
            OnViewActivated(view)
        End Sub

        Private Sub OnViewActivated(ByVal view As FormView)
            Dim skip As Integer = IIf(_isWelcomeViewAttached, 1, 0)
            Dim index As Integer = 0
            Dim node As LinkedListNode(Of String) = _views.First
            While node IsNot Nothing AndAlso node IsNot _current
                index += 1
                node = node.Next
            End While
            RaiseEvent ViewActivated(Me, New ViewActivatedEventArgs(view, index - skip, _views.Count - 1 - skip))
        End Sub
    End Class

End Namespace
