' Stand-in for the Elysium control library, which NuGet does not serve: the one control the
' download window uses, a plain WPF ProgressBar.
Namespace Elysium.Controls
    Public Class ProgressBar
        Inherits System.Windows.Controls.ProgressBar
    End Class
End Namespace
