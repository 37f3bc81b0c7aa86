' Stand-in for the Stimulsoft control library (Stimulsoft.Controls.StiButton), which no package
' registry serves: a plain Windows Forms button with the members the window sets.
Namespace Stimulsoft.Controls

    Public Class StiButton
        Inherits Button

    End Class

End Namespace
