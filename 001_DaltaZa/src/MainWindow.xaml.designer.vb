<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class MainWindow
    Inherits Global.System.Windows.Window
    Implements Global.System.Windows.Markup.IComponentConnector

    Friend WithEvents ProxyLabel As Global.System.Windows.Controls.Label

    Friend WithEvents ProgBar As Global.System.Windows.Controls.ProgressBar

    Friend WithEvents MainViewport3D As Global.System.Windows.Controls.Viewport3D

    Friend WithEvents __AllModelsGroup As Global.System.Windows.Media.Media3D.Model3DGroup

    Friend WithEvents Shape1 As Global.System.Windows.Media.Media3D.Model3DGroup

    Friend WithEvents Blue_F As Global.System.Windows.Media.Media3D.GeometryModel3D

    Friend WithEvents Red_R As Global.System.Windows.Media.Media3D.GeometryModel3D

    Friend WithEvents __AllModelsGroup2 As Global.System.Windows.Media.Media3D.Model3DGroup

    Friend WithEvents myAngleRotation As Global.System.Windows.Media.Media3D.AxisAngleRotation3D

    Friend WithEvents CancelButton As Global.System.Windows.Controls.Button

    Friend WithEvents Label1 As Global.System.Windows.Controls.Label

    Friend WithEvents lblProgress As Global.System.Windows.Controls.Label

    Friend WithEvents LinkLabel As Global.System.Windows.Controls.Label

    Friend WithEvents ForceUpdateButton As Global.System.Windows.Controls.Button

    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements Global.System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As Global.System.Uri = New Global.System.Uri("/2017DaltaZa;component/mainwindow.xaml", Global.System.UriKind.Relative)

        Global.System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements Global.System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.ProxyLabel = CType(target, Global.System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 2) Then
            Me.ProgBar = CType(target, Global.System.Windows.Controls.ProgressBar)
            Return
        End If
        If (connectionId = 3) Then
            Me.MainViewport3D = CType(target, Global.System.Windows.Controls.Viewport3D)
            Return
        End If
        If (connectionId = 4) Then
            Me.__AllModelsGroup = CType(target, Global.System.Windows.Media.Media3D.Model3DGroup)
            Return
        End If
        If (connectionId = 5) Then
            Me.Shape1 = CType(target, Global.System.Windows.Media.Media3D.Model3DGroup)
            Return
        End If
        If (connectionId = 6) Then
            Me.Blue_F = CType(target, Global.System.Windows.Media.Media3D.GeometryModel3D)
            Return
        End If
        If (connectionId = 7) Then
            Me.Red_R = CType(target, Global.System.Windows.Media.Media3D.GeometryModel3D)
            Return
        End If
        If (connectionId = 8) Then
            Me.__AllModelsGroup2 = CType(target, Global.System.Windows.Media.Media3D.Model3DGroup)
            Return
        End If
        If (connectionId = 9) Then
            Me.myAngleRotation = CType(target, Global.System.Windows.Media.Media3D.AxisAngleRotation3D)
            Return
        End If
        If (connectionId = 10) Then
            Me.CancelButton = CType(target, Global.System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 11) Then
            Me.Label1 = CType(target, Global.System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 12) Then
            Me.lblProgress = CType(target, Global.System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 13) Then
            Me.LinkLabel = CType(target, Global.System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 14) Then
            Me.ForceUpdateButton = CType(target, Global.System.Windows.Controls.Button)
            Return
        End If
        Me._contentLoaded = True
    End Sub
End Class
