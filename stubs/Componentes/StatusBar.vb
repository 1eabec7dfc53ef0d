' Stand-in for the Syncfusion status bar (a paid package that is not used here): a docked
' bar whose panel shows its Text. Only the members that frmMain.Designer.vb sets are here.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace Syncfusion.Windows.Forms.Tools.Controls.StatusBar

    Public Enum VisualStyle
        [Default]
    End Enum

    Public Class StatusBarExt
        Inherits Panel
        Implements ISupportInitialize

        Public Property BeforeTouchSize As Size
        Public Property BorderColor As Color
        Public Property CustomLayoutBounds As Rectangle
        Public Property Spacing As Size
        Public Property ThemesEnabled As Boolean
        Public Property VisualStyle As VisualStyle

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace Syncfusion.Windows.Forms.Tools

    Public Class StatusBarAdvPanel
        Inherits Label
        Implements ISupportInitialize

        Public Property BeforeTouchSize As Size
        Public Property Border3DStyle As Border3DStyle
        Public Property ThemesEnabled As Boolean

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
